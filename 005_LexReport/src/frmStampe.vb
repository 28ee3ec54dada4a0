' Builds, shows and exports the practice-file, agenda and invoice reports with DevExpress
' XtraReports, and opens their layouts in the report designer. Stampa_Report reads
' XReport.szAmbiente and hands the call to the matching Stampa_ routine. Each routine runs SQL
' texts from XReport.szQuery through the shared Cmd2 command on conn2, fills the form's DataSet,
' and writes that DataSet's schema to an XML file named after the layout. It then loads the .repx
' layout, sets parameters and the row filter from XReport.szParam and XReport.szFiltro, and
' previews or exports the report. The preview and export buttons pass iTipo 1 and 2, while the
' edit button fills the same kind of data and opens each layout in a designer window instead.
Imports DevExpress.XtraReports.UI
Imports System.IO
Imports DevExpress.XtraReports.UserDesigner
Imports System.Data.SqlClient

Public Class frmStampe
    ''' <summary>
    ''' SQL texts queued for the current run. Each routine creates a new list, appends the query
    ''' texts it uses and reads them back by position to set Cmd2.CommandText, so a position read
    ''' must match the order of the earlier Add calls.
    ''' </summary>
    Dim ListSql As List(Of String)
    Dim szPathPDF As String
    ''' <summary>
    ''' DataSet for the report section being built. It is recreated for each report and set to
    ''' Nothing after use, so tables from one section are not carried into the next.
    ''' </summary>
    Dim Ds As DataSet
    ''' <summary>
    ''' Starting folder offered by the save dialog in every export branch.
    ''' </summary>
    Dim szPathExe As String
    ''' <summary>
    ''' Path the user picked in the last save dialog. The export writes there, and the same path is
    ''' then handed to Process.Start.
    ''' </summary>
    Dim szPathFile As String

#Region " Sub New "
    ''' <summary>
    ''' Dispatches on XReport.szAmbiente. iTipo 1 previews; any other value exports through
    ''' SaveFileDialog1. The environment name must match one of the three Case texts exactly.
    ''' </summary>
    Public Sub Stampa_Report(ByVal iTipo As Integer)
        Select Case XReport.szAmbiente
            '---------------------------------------------------------------------------
            Case "FascicoloPratica"
                'Chiamo la routine che mi genera il report del fascicolo pratica
                Stampa_Fascicolo_Pratica(iTipo)
            Case "Agenda"
                'Chiamo la routine che mi genera il report dell'agenda in base ai filtri selezionati
                Stampa_Agenda(iTipo)
            Case "Fattura"
                'Chiamo la routine che mi genera il report della fatturazione
                Stampa_Fattura(iTipo)
            ' Any other environment name falls through: no report is built and no message is
            ' shown.
            Case Else


        End Select

    End Sub
#End Region

#Region " Pulsanti "
    ''' <summary>
    ''' Preview button: runs the dispatcher with iTipo 1, so each report selected by the XReport
    ''' flags opens in its own preview window.
    ''' </summary>
    Private Sub cmdAnteprima_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnteprima.Click
        Dispose()
        Call Stampa_Report(1)
    End Sub
#End Region

#Region " Fascicolo Pratica "
    ''' <summary>
    ''' Prints the practice file. Every query in XReport.szQuery, from index 0 to its upper bound,
    ''' becomes a table in one DataSet, named by the XReport.szNomeDataset entry at the same index,
    ''' and that DataSet feeds the layout named in XReport.szNomeReport(1). When szParam(4) is
    ''' exactly "Privacy = True", a second layout, szNomeReport(2), is printed from the last query
    ''' alone. szQuery and szNomeDataset are read with the same index, so szNomeDataset needs an
    ''' entry for every query index.
    ''' </summary>
    Public Sub Stampa_Fascicolo_Pratica(ByVal iTipo As Integer)
        Dim r As New DevExpress.XtraReports.UI.XtraReport

        Dim x As Integer               'Variabile utile per scorrere le query del Fascicolo Pratica
        Dim szNomeReport As String     'Variabile utilizzata per memorizzare il nome del report
        Dim sStringFile As New IO.StringWriter      'Variabile utilizzata per lo scorrimento dei file
        Try
            Me.Cursor = Cursors.WaitCursor

            Cmd2 = New SqlCommand

            ' A new command is made on conn2 for each run, with no Open or Close here;
            ' SqlDataAdapter.Fill opens a closed connection itself and returns it to its earlier
            ' state when done.
            Cmd2.Connection = conn2
            ListSql = New List(Of String)
            Ds = New DataSet
            ' Each pass replaces CommandText and the adapter but fills the same Ds, so the tables
            ' accumulate. ListSql starts empty, so ListSql(x) is always the szQuery(x) just added.
            ' When the loop ends, x is one past UBound, and the privacy block below uses x - 1 to
            ' reach the last query.
            For x = 0 To UBound(XReport.szQuery) Step 1
                ListSql.Add(XReport.szQuery(x))
                Cmd2.CommandText = ListSql(x)
                Dt2 = New SqlDataAdapter(Cmd2)
                Dt2.Fill(Ds, XReport.szNomeDataset(x))
            Next
            szNomeReport = XReport.szNomeReport(1)
            ' The schema file name is the report name with ".repx" removed plus ".xml":
            ' XFASCPRA.repx becomes szPathXml & "XFASCPRA.xml". Replace compares case-sensitively
            ' by default, so a name ending in ".REPX" keeps that text and gets ".xml" appended
            ' after it.
            Ds.WriteXmlSchema(szPathXml & Replace(szNomeReport, ".repx", "") & ".xml")

            r.XmlDataPath = szPathXml & Replace(szNomeReport, ".repx", "") & ".xml"
            ' FromFile loads the layout at szPathReport plus the report name and returns a new
            ' report object in r. After it, INTESTATARIO becomes False only when szParam(1) is
            ' exactly "SingoloInt = False", and True for any other text, empty included.
            r = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & szNomeReport, True)

            'Inseriamo i parametri del report
            If XReport.szParam(1) = "SingoloInt = False" Then
                'Singolo Intestatario
                r.Parameters("INTESTATARIO").Value = False
            Else
                'Intestatari
                r.Parameters("INTESTATARIO").Value = True
            End If
            ' ALTRI_DATI and ALTRI_DATI2 receive szParam(2) and szParam(3) unchanged, as text.
            ' These names must match parameters defined in the loaded layout.
            r.Parameters("ALTRI_DATI").Value = XReport.szParam(2)
            r.Parameters("ALTRI_DATI2").Value = XReport.szParam(3)
            ' Turning off RequestParameters keeps the preview from asking the user for the
            ' parameter values just set in code.
            r.RequestParameters = False
            ' The DataSet is bound after FromFile because loading the layout replaced r, and only
            ' settings made on the loaded object reach the report.
            r.DataSource = Ds

            ' iTipo 1 opens the interactive preview. Any other value goes to the save dialog,
            ' where the chosen file type picks the exporter, not the extension typed in the name.
            If iTipo = 1 Then
                'Preparo il Layout all'anteprima di stampa
                r.ShowPreview()
            Else
                'Esportiamo il file
                'Preparo il Layout all'anteprima di stampa
                'Imposto anche lo scaricamento delle immagini nel pdf
                SaveFileDialog1.FileName = szNomeReport
                ' DefaultExt is added only when the typed name has no extension; it does not
                ' change which exporter runs.
                SaveFileDialog1.DefaultExt = "pdf"
                SaveFileDialog1.InitialDirectory = szPathExe
                ' The nine filter entries are in a fixed order that the Select Case below reads
                ' back through FilterIndex, which counts from 1: 1 PDF, 2 RTF, 3 HTML, 4 MHT, 5
                ' XLS, 6 XLSX, 7 CSV, 8 text, 9 bitmap. Adding or reordering an entry means
                ' changing every Select Case that follows this same filter text.
                SaveFileDialog1.Filter = _
                "Documento PDF (*.pdf)|*.pdf|Documento RTF (*.rtf)|*.rtf|Documento HTML (*.html)|*.html|Documento MHT (*.mht)|*.mht|Documento XLS (*.xls)|*.xls|Documento XLSX (*.xlsx)|*.xlsx|Documento CSV (*.csv)|*.csv|Documento di Testo (*.txt)|*.txt|Immagine Bitmap (*.bmp)|*.bmp"
                ' Cancelling the dialog skips both the export and the opening of the file, and the
                ' routine carries on with the optional privacy report.
                If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                    szPathFile = SaveFileDialog1.FileName
                    ' Example: picking the sixth entry gives FilterIndex 6 and ExportToXlsx, even
                    ' if the typed name ends in .pdf.
                    Select Case SaveFileDialog1.FilterIndex
                        Case 1
                            r.ExportToPdf(szPathFile)
                        Case 2
                            r.ExportToRtf(szPathFile)
                        Case 3
                            r.ExportToHtml(szPathFile)
                        Case 4
                            r.ExportToMht(szPathFile)
                        Case 5
                            r.ExportToXls(szPathFile)
                        Case 6
                            r.ExportToXlsx(szPathFile)
                        Case 7
                            r.ExportToCsv(szPathFile)
                        Case 8
                            r.ExportToText(szPathFile)
                        Case 9
                            ' The bitmap export sets a resolution of 96 on the report's image
                            ' export options just before writing.
                            r.ExportOptions.Image.Resolution = 96
                            r.ExportToImage(szPathFile)
                    End Select
                    ' Opens the written file with the program the shell associates with its
                    ' extension.
                    Process.Start(szPathFile)
                End If
            End If

            ' The first DataSet is dropped before the optional privacy report builds its own.
            Ds = Nothing
            'Totale report singolo
            If XReport.szParam(4) = "Privacy = True" Then
                ' Privacy report: reruns only the last query, szQuery(x - 1). With queries 0 to 3
                ' the loop left x at 4, so index 3 is used; ListSql then holds that text twice, at
                ' positions 3 and 4, and position 3 is read, which is the same text.
                Ds = New DataSet
                ListSql.Add(XReport.szQuery(x - 1))
                Cmd2.CommandText = ListSql(x - 1)
                Dt2 = New SqlDataAdapter(Cmd2)
                Dt2.Fill(Ds, XReport.szNomeDataset(x - 1))
                ' The second layout comes from szNomeReport(2). No parameters are set on it; only
                ' the row filter from szFiltro(1) is applied.
                szNomeReport = XReport.szNomeReport(2)
                Ds.WriteXmlSchema(szPathXml & Replace(szNomeReport, ".repx", "") & ".xml")
                r.XmlDataPath = szPathXml & Replace(szNomeReport, ".repx", "") & ".xml"
                ' This FromFile again replaces r, so the first report object is no longer
                ' referenced from here on.
                r = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & szNomeReport, True)
                ' The filter is assigned here without the empty-text check that the agenda and
                ' invoice routines make.
                r.FilterString = XReport.szFiltro(1)
                r.DataSource = Ds
                If iTipo = 1 Then
                    'Preparo il Layout all'anteprima di stampa
                    r.ShowPreview()
                Else
                    'Esportiamo il file
                    'Preparo il Layout all'anteprima di stampa
                    'Imposto anche lo scaricamento delle immagini nel pdf
                    SaveFileDialog1.FileName = szNomeReport
                    SaveFileDialog1.DefaultExt = "pdf"
                    SaveFileDialog1.InitialDirectory = szPathExe
                    SaveFileDialog1.Filter = _
                    "Documento PDF (*.pdf)|*.pdf|Documento RTF (*.rtf)|*.rtf|Documento HTML (*.html)|*.html|Documento MHT (*.mht)|*.mht|Documento XLS (*.xls)|*.xls|Documento XLSX (*.xlsx)|*.xlsx|Documento CSV (*.csv)|*.csv|Documento di Testo (*.txt)|*.txt|Immagine Bitmap (*.bmp)|*.bmp"
                    If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                        szPathFile = SaveFileDialog1.FileName
                        Select Case SaveFileDialog1.FilterIndex
                            Case 1
                                r.ExportToPdf(szPathFile)
                            Case 2
                                r.ExportToRtf(szPathFile)
                            Case 3
                                r.ExportToHtml(szPathFile)
                            Case 4
                                r.ExportToMht(szPathFile)
                            Case 5
                                r.ExportToXls(szPathFile)
                            Case 6
                                r.ExportToXlsx(szPathFile)
                            Case 7
                                r.ExportToCsv(szPathFile)
                            Case 8
                                r.ExportToText(szPathFile)
                            Case 9
                                r.ExportOptions.Image.Resolution = 96
                                r.ExportToImage(szPathFile)
                        End Select
                        Process.Start(szPathFile)
                    End If
                End If
                Ds = Nothing
            End If
            ' The cursor is reset on the normal path here and again in the Catch block, so an
            ' exception does not leave the wait cursor showing.
            r = Nothing
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Runtime error number 5 only disposes the save dialog and keeps the form open, with
            ' no message; every other exception shows its message and closes the form. One Try
            ' wraps the whole routine, so a failure in the first report also skips the privacy
            ' report.
            If Err.Number = 5 Then
                SaveFileDialog1.Dispose()
            Else
                MsgBox(ex.Message)
                Me.Close()
            End If
        End Try
    End Sub
#End Region

#Region " Agenda "
    ''' <summary>
    ''' Prints up to four agenda reports in a fixed order, Scadenza (szParam(4)), Memo (szParam(5)),
    ''' Adempimenti (szParam(6)) and UfficiGiudiziari (szParam(8)), each only when its flag string
    ''' matches exactly. Each section fills a new DataSet from one query, loads its own layout and
    ''' previews or exports it on its own, so an export run shows the save dialog once per selected
    ''' section. szParam(2) sets Param_Note in every section, and szParam(3) picks the daily, weekly
    ''' or monthly range in the first two.
    ''' </summary>
    Public Sub Stampa_Agenda(ByVal iTipo As Integer)
        Dim r As New DevExpress.XtraReports.UI.XtraReport
        Dim szNomeReport As String     'Variabile utilizzata per memorizzare il nome del report
        Dim sStringFile As New IO.StringWriter      'Variabile utilizzata per lo scorrimento dei file
        Dim dDal As Date
        Dim dAl As Date
        ' The wait cursor is set before the Try, and both the normal path and the Catch reset it.
        Me.Cursor = Cursors.WaitCursor
        Try
            Cmd2 = New SqlCommand
            Cmd2.Connection = conn2
            ' One ListSql serves all four sections. Its first item is always szQuery(1), whichever
            ' section adds it first, so ListSql(0) read by a later section always holds
            ' szQuery(1).
            ListSql = New List(Of String)
            ' Scadenza section: query, dataset name and layout all come from index 1, and the
            ' filter from szFiltro(1).
            If XReport.szParam(4) = "Scadenza = True" Then
                Ds = New DataSet
                ListSql.Add(XReport.szQuery(1))
                Cmd2.CommandText = ListSql(0)
                Dt2 = New SqlDataAdapter(Cmd2)
                ' Fill creates the table under the name szNomeDataset(1), and that table name is
                ' what the schema file written next records.
                Dt2.Fill(Ds, XReport.szNomeDataset(1))
                szNomeReport = XReport.szNomeReport(1)
                Ds.WriteXmlSchema(szPathXml & Replace(szNomeReport, ".repx", "") & ".xml")
                r.XmlDataPath = szPathXml & Replace(szNomeReport, ".repx", "") & ".xml"
                r = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & szNomeReport, True)
                'Inseriamo i parametri del report
                r.Parameters("Data").Value = XReport.dDataAgenda
                ' Param_Note is set only for the two exact texts; any other value of szParam(2)
                ' leaves the value stored in the layout.
                If XReport.szParam(2) = "Param_Note = True" Then
                    'Visualizza Note
                    r.Parameters("Param_Note").Value = True
                ElseIf XReport.szParam(2) = "Param_Note = False" Then
                    'Visualizza Note
                    r.Parameters("Param_Note").Value = False
                End If

                ' Daily mode clears and hides Dal and Al and shows the single Data parameter. Text
                ' in szParam(3) that matches none of the three modes leaves visibility and range
                ' as stored in the layout.
                If XReport.szParam(3) = "TipoAgenda = Giornaliera" Then
                    r.Parameters("Dal").Value = ""
                    r.Parameters("Al").Value = ""
                    r.Parameters("Data").Value = XReport.dDataAgenda
                    r.Parameters("Dal").Visible = False
                    r.Parameters("Al").Visible = False
                    r.Parameters("Data").Visible = True
                ElseIf XReport.szParam(3) = "TipoAgenda = Settimanale" Then
                    ' Weekly range: Dal is the agenda date and Al six days later, so a date D
                    ' gives D to D+6, seven days counting both ends.
                    dDal = XReport.dDataAgenda
                    dAl = DateAdd(DateInterval.Day, 6, XReport.dDataAgenda)
                    r.Parameters("Dal").Value = dDal
                    r.Parameters("Al").Value = dAl
                    r.Parameters("Dal").Visible = True
                    r.Parameters("Al").Visible = True
                    r.Parameters("Data").Visible = False
                ElseIf XReport.szParam(3) = "TipoAgenda = Mensile" Then
                    ' The monthly range adds a fixed thirty days rather than a calendar month: D
                    ' gives D to D+30, thirty-one days counting both ends, whatever the length of
                    ' the month.
                    dDal = XReport.dDataAgenda
                    dAl = DateAdd(DateInterval.Day, 30, XReport.dDataAgenda)
                    r.Parameters("Dal").Value = dDal
                    r.Parameters("Al").Value = dAl
                    r.Parameters("Dal").Visible = True
                    r.Parameters("Al").Visible = True
                    r.Parameters("Data").Visible = False
                End If

                ' An empty filter leaves the layout's own FilterString in place instead of
                ' clearing it.
                If XReport.szFiltro(1) <> "" Then
                    'Memorizziamo il filtro
                    r.FilterString = XReport.szFiltro(1)
                End If

                r.RequestParameters = False
                r.DataSource = Ds
                ' ShowPreview does not wait for the window to close, so when several sections are
                ' selected their preview windows open one after another.
                If iTipo = 1 Then
                    'Preparo il Layout all'anteprima di stampa
                    r.ShowPreview()
                Else
                    'Esportiamo il file
                    'Preparo il Layout all'anteprima di stampa
                    'Imposto anche lo scaricamento delle immagini nel pdf
                    SaveFileDialog1.FileName = szNomeReport
                    SaveFileDialog1.DefaultExt = "pdf"
                    SaveFileDialog1.InitialDirectory = szPathExe
                    SaveFileDialog1.Filter = _
                    "Documento PDF (*.pdf)|*.pdf|Documento RTF (*.rtf)|*.rtf|Documento HTML (*.html)|*.html|Documento MHT (*.mht)|*.mht|Documento XLS (*.xls)|*.xls|Documento XLSX (*.xlsx)|*.xlsx|Documento CSV (*.csv)|*.csv|Documento di Testo (*.txt)|*.txt|Immagine Bitmap (*.bmp)|*.bmp"
                    If SaveFileDialog1.ShowDialog() = DialogResult.OK Then

                        szPathFile = SaveFileDialog1.FileName
                        Select Case SaveFileDialog1.FilterIndex
                            Case 1
                                r.ExportToPdf(szPathFile)
                            Case 2
                                r.ExportToRtf(szPathFile)
                            Case 3
                                r.ExportToHtml(szPathFile)
                            Case 4
                                r.ExportToMht(szPathFile)
                            Case 5
                                r.ExportToXls(szPathFile)
                            Case 6
                                r.ExportToXlsx(szPathFile)
                            Case 7
                                r.ExportToCsv(szPathFile)
                            Case 8
                                r.ExportToText(szPathFile)
                            Case 9
                                r.ExportOptions.Image.Resolution = 96
                                r.ExportToImage(szPathFile)
                        End Select
                        Process.Start(szPathFile)
                    End If
                End If
                Ds = Nothing
            End If


            ' Memo section. When Scadenza also ran, the memo data and layout move to index 2
            ' (szQuery(2), szNomeDataset(2), szNomeReport(2)) and the query is read from
            ' ListSql(1); otherwise Memo is the first section to run and uses index 1 and
            ' ListSql(0). The filter here always comes from szFiltro(2).
            If XReport.szParam(5) = "Memo = True" Then
                Ds = New DataSet
                ' Example: with both flags set, ListSql already holds szQuery(1) at position 0, so
                ' adding szQuery(2) puts it at position 1, the position read next.
                If XReport.szParam(4) = "Scadenza = True" Then
                    ListSql.Add(XReport.szQuery(2))
                    Cmd2.CommandText = ListSql(1)
                    Dt2 = New SqlDataAdapter(Cmd2)
                    Dt2.Fill(Ds, XReport.szNomeDataset(2))
                    szNomeReport = XReport.szNomeReport(2)
                Else
                    ListSql.Add(XReport.szQuery(1))
                    Cmd2.CommandText = ListSql(0)
                    Dt2 = New SqlDataAdapter(Cmd2)
                    Dt2.Fill(Ds, XReport.szNomeDataset(1))
                    szNomeReport = XReport.szNomeReport(1)
                End If
                ' The schema file and layout are named from the szNomeReport just chosen, so with
                ' Scadenza on, the memo writes the index-2 schema file and leaves the index-1 file
                ' as the Scadenza section wrote it.
                Ds.WriteXmlSchema(szPathXml & Replace(szNomeReport, ".repx", "") & ".xml")
                r.XmlDataPath = szPathXml & Replace(szNomeReport, ".repx", "") & ".xml"
                r = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & szNomeReport, True)

                'Inseriamo i parametri del report
                r.Parameters("Data").Value = XReport.dDataAgenda
                If XReport.szParam(2) = "Param_Note = True" Then
                    'Visualizza Note
                    r.Parameters("Param_Note").Value = True
                ElseIf XReport.szParam(2) = "Param_Note = False" Then
                    'Visualizza Note
                    r.Parameters("Param_Note").Value = False
                End If

                ' Unlike the Scadenza section, daily mode here does not reassign Data; it keeps
                ' the agenda date set just above.
                If XReport.szParam(3) = "TipoAgenda = Giornaliera" Then
                    r.Parameters("Dal").Value = ""
                    r.Parameters("Al").Value = ""
                    r.Parameters("Dal").Visible = False
                    r.Parameters("Al").Visible = False
                    r.Parameters("Data").Visible = True
                ElseIf XReport.szParam(3) = "TipoAgenda = Settimanale" Then
                    dDal = XReport.dDataAgenda
                    dAl = DateAdd(DateInterval.Day, 6, XReport.dDataAgenda)
                    r.Parameters("Dal").Value = dDal
                    r.Parameters("Al").Value = dAl
                    r.Parameters("Dal").Visible = True
                    r.Parameters("Al").Visible = True
                    r.Parameters("Data").Visible = False
                ElseIf XReport.szParam(3) = "TipoAgenda = Mensile" Then
                    dDal = XReport.dDataAgenda
                    dAl = DateAdd(DateInterval.Day, 30, XReport.dDataAgenda)
                    r.Parameters("Dal").Value = dDal
                    r.Parameters("Al").Value = dAl
                    r.Parameters("Dal").Visible = True
                    r.Parameters("Al").Visible = True
                    r.Parameters("Data").Visible = False
                End If

                ' szFiltro(2) is applied only when it is not empty.
                If XReport.szFiltro(2) <> "" Then
                    'Memorizziamo il filtro
                    r.FilterString = XReport.szFiltro(2)
                End If

                r.RequestParameters = False
                r.DataSource = Ds
                If iTipo = 1 Then
                    r.ShowPreview()
                Else
                    'Esportiamo il file
                    'Preparo il Layout all'anteprima di stampa
                    'Imposto anche lo scaricamento delle immagini nel pdf
                    SaveFileDialog1.FileName = szNomeReport
                    SaveFileDialog1.DefaultExt = "pdf"
                    SaveFileDialog1.InitialDirectory = szPathExe
                    SaveFileDialog1.Filter = _
                    "Documento PDF (*.pdf)|*.pdf|Documento RTF (*.rtf)|*.rtf|Documento HTML (*.html)|*.html|Documento MHT (*.mht)|*.mht|Documento XLS (*.xls)|*.xls|Documento XLSX (*.xlsx)|*.xlsx|Documento CSV (*.csv)|*.csv|Documento di Testo (*.txt)|*.txt|Immagine Bitmap (*.bmp)|*.bmp"
                    If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                        szPathFile = SaveFileDialog1.FileName
                        Select Case SaveFileDialog1.FilterIndex
                            Case 1
                                r.ExportToPdf(szPathFile)
                            Case 2
                                r.ExportToRtf(szPathFile)
                            Case 3
                                r.ExportToHtml(szPathFile)
                            Case 4
                                r.ExportToMht(szPathFile)
                            Case 5
                                r.ExportToXls(szPathFile)
                            Case 6
                                r.ExportToXlsx(szPathFile)
                            Case 7
                                r.ExportToCsv(szPathFile)
                            Case 8
                                r.ExportToText(szPathFile)
                            Case 9
                                r.ExportOptions.Image.Resolution = 96
                                r.ExportToImage(szPathFile)
                        End Select
                        Process.Start(szPathFile)
                    End If
                End If
                Ds = Nothing
            End If

            ' Adempimenti section: always uses dataset and layout index 1 and filter szFiltro(1),
            ' and passes the agenda date through a parameter named DataAgenda instead of Data. No
            ' Dal or Al range is set.
            If XReport.szParam(6) = "Adempimenti = True" Then
                Ds = New DataSet
                ListSql.Add(XReport.szQuery(1))
                ' ListSql(0) is read instead of the item just added, but both hold szQuery(1), so
                ' the same query text runs either way.
                Cmd2.CommandText = ListSql(0)
                Dt2 = New SqlDataAdapter(Cmd2)
                Dt2.Fill(Ds, XReport.szNomeDataset(1))
                szNomeReport = XReport.szNomeReport(1)
                Ds.WriteXmlSchema(szPathXml & Replace(szNomeReport, ".repx", "") & ".xml")
                r.XmlDataPath = szPathXml & Replace(szNomeReport, ".repx", "") & ".xml"
                r = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & szNomeReport, True)

                'Inseriamo i parametri del report
                r.Parameters("DataAgenda").Value = XReport.dDataAgenda
                If XReport.szParam(2) = "Param_Note = True" Then
                    'Visualizza Note
                    r.Parameters("Param_Note").Value = True
                ElseIf XReport.szParam(2) = "Param_Note = False" Then
                    'Visualizza Note
                    r.Parameters("Param_Note").Value = False
                End If
                If XReport.szFiltro(1) <> "" Then
                    'Memorizziamo il filtro
                    r.FilterString = XReport.szFiltro(1)
                End If

                r.RequestParameters = False
                r.DataSource = Ds
                If iTipo = 1 Then
                    'Preparo il Layout all'anteprima di stampa
                    r.ShowPreview()
                Else
                    'Esportiamo il file
                    'Preparo il Layout all'anteprima di stampa
                    'Imposto anche lo scaricamento delle immagini nel pdf
                    SaveFileDialog1.FileName = szNomeReport
                    SaveFileDialog1.DefaultExt = "pdf"
                    SaveFileDialog1.InitialDirectory = szPathExe
                    SaveFileDialog1.Filter = _
                    "Documento PDF (*.pdf)|*.pdf|Documento RTF (*.rtf)|*.rtf|Documento HTML (*.html)|*.html|Documento MHT (*.mht)|*.mht|Documento XLS (*.xls)|*.xls|Documento XLSX (*.xlsx)|*.xlsx|Documento CSV (*.csv)|*.csv|Documento di Testo (*.txt)|*.txt|Immagine Bitmap (*.bmp)|*.bmp"
                    If SaveFileDialog1.ShowDialog() = DialogResult.OK Then

                        szPathFile = SaveFileDialog1.FileName
                        Select Case SaveFileDialog1.FilterIndex
                            Case 1
                                r.ExportToPdf(szPathFile)
                            Case 2
                                r.ExportToRtf(szPathFile)
                            Case 3
                                r.ExportToHtml(szPathFile)
                            Case 4
                                r.ExportToMht(szPathFile)
                            Case 5
                                r.ExportToXls(szPathFile)
                            Case 6
                                r.ExportToXlsx(szPathFile)
                            Case 7
                                r.ExportToCsv(szPathFile)
                            Case 8
                                r.ExportToText(szPathFile)
                            Case 9
                                r.ExportOptions.Image.Resolution = 96
                                r.ExportToImage(szPathFile)
                        End Select
                        Process.Start(szPathFile)
                    End If
                End If
                Ds = Nothing
            End If

            ' UfficiGiudiziari section: sets only Param_Note and the filter, with no date
            ' parameter. szParam(7) is not read anywhere in this routine.
            If XReport.szParam(8) = "UfficiGiudiziari = True" Then
                Ds = New DataSet
                ListSql.Add(XReport.szQuery(1))
                Cmd2.CommandText = ListSql(0)
                Dt2 = New SqlDataAdapter(Cmd2)
                Dt2.Fill(Ds, XReport.szNomeDataset(1))
                szNomeReport = XReport.szNomeReport(1)
                Ds.WriteXmlSchema(szPathXml & Replace(szNomeReport, ".repx", "") & ".xml")
                r.XmlDataPath = szPathXml & Replace(szNomeReport, ".repx", "") & ".xml"
                ' Same pattern as the sections above: szNomeReport(1) layout, szNomeDataset(1)
                ' table, with the schema file written before the layout is loaded.
                r = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & szNomeReport, True)

                If XReport.szParam(2) = "Param_Note = True" Then
                    'Visualizza Note
                    r.Parameters("Param_Note").Value = True
                ElseIf XReport.szParam(2) = "Param_Note = False" Then
                    'Visualizza Note
                    r.Parameters("Param_Note").Value = False
                End If

                If XReport.szFiltro(1) <> "" Then
                    'Memorizziamo il filtro
                    r.FilterString = XReport.szFiltro(1)
                End If

                r.RequestParameters = False
                r.DataSource = Ds
                If iTipo = 1 Then
                    'Preparo il Layout all'anteprima di stampa
                    r.ShowPreview()
                Else
                    'Esportiamo il file
                    'Preparo il Layout all'anteprima di stampa
                    'Imposto anche lo scaricamento delle immagini nel pdf
                    SaveFileDialog1.FileName = szNomeReport
                    SaveFileDialog1.DefaultExt = "pdf"
                    SaveFileDialog1.InitialDirectory = szPathExe
                    SaveFileDialog1.Filter = _
                    "Documento PDF (*.pdf)|*.pdf|Documento RTF (*.rtf)|*.rtf|Documento HTML (*.html)|*.html|Documento MHT (*.mht)|*.mht|Documento XLS (*.xls)|*.xls|Documento XLSX (*.xlsx)|*.xlsx|Documento CSV (*.csv)|*.csv|Documento di Testo (*.txt)|*.txt|Immagine Bitmap (*.bmp)|*.bmp"
                    If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                        szPathFile = SaveFileDialog1.FileName
                        Select Case SaveFileDialog1.FilterIndex
                            Case 1
                                r.ExportToPdf(szPathFile)
                            Case 2
                                r.ExportToRtf(szPathFile)
                            Case 3
                                r.ExportToHtml(szPathFile)
                            Case 4
                                r.ExportToMht(szPathFile)
                            Case 5
                                r.ExportToXls(szPathFile)
                            Case 6
                                r.ExportToXlsx(szPathFile)
                            Case 7
                                r.ExportToCsv(szPathFile)
                            Case 8
                                r.ExportToText(szPathFile)
                            Case 9
                                r.ExportOptions.Image.Resolution = 96
                                r.ExportToImage(szPathFile)
                        End Select
                        Process.Start(szPathFile)
                    End If
                End If
            End If
            ' All references are released once every selected section has finished. This last
            ' section does not clear Ds itself, so it is cleared here.
            ListSql = Nothing
            Ds = Nothing
            r = Nothing
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Error number 5 disposes the save dialog without a message; anything else shows the
            ' message and closes the form. Sections after the failing one do not run.
            If Err.Number = 5 Then
                SaveFileDialog1.Dispose()
            Else
                MsgBox(ex.Message)
                Me.Close()
            End If
        End Try

       
    End Sub
#End Region

#Region " Fattura "
    ''' <summary>
    ''' Prints the invoice from one query, szQuery(1), into a table named szNomeDataset(1), using
    ''' layout szNomeReport(1). The four flag strings szParam(1) to szParam(4) become the
    ''' DICITURA2008, INSERISCIDICITURASCONTO, INTESTATARIO and MODPAGAMENTO parameters, and
    ''' szFiltro(1), when not empty, becomes the row filter.
    ''' </summary>
    Public Sub Stampa_Fattura(ByVal iTipo As Integer)
        Dim r As New DevExpress.XtraReports.UI.XtraReport

        Dim szNomeReport As String     'Variabile utilizzata per memorizzare il nome del report
        Dim sStringFile As New IO.StringWriter      'Variabile utilizzata per lo scorrimento dei file
        Dim x As Integer
        Try
            Me.Cursor = Cursors.WaitCursor
            Cmd2 = New SqlCommand
            Cmd2.Connection = conn2
            ListSql = New List(Of String)
            ' szQuery(1) is added twice, so ListSql holds it at positions 0 and 1; only position 0
            ' is read.
            ListSql.Add(XReport.szQuery(1))
            Ds = New DataSet
            ListSql.Add(XReport.szQuery(1))
            Cmd2.CommandText = ListSql(0)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, XReport.szNomeDataset(1))
            szNomeReport = XReport.szNomeReport(1)
            ' Schema path example: if szNomeReport(1) is "XFATTURA2.repx", the file is szPathXml &
            ' "XFATTURA2.xml", the same path the edit button writes for the invoice.
            Ds.WriteXmlSchema(szPathXml & Replace(szNomeReport, ".repx", "") & ".xml")
            r.XmlDataPath = szPathXml & Replace(szNomeReport, ".repx", "") & ".xml"


            r = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & szNomeReport, True)
            'Inseriamo i parametri del report
            'Parametro DICITURA E LEGGE 633/1941
            If XReport.szParam(1) = "DICITURA2008 = 1" Then
                ' Each boolean flag is True only when its string matches in full, spaces included,
                ' such as "DICITURA2008 = 1"; any other text, empty included, gives False.
                r.Parameters("DICITURA2008").Value = True
            Else
                r.Parameters("DICITURA2008").Value = False
            End If
            If XReport.szParam(2) = "INSERISCI_DICITURA_SCONTO = 1" Then
                r.Parameters("INSERISCIDICITURASCONTO").Value = True
            Else
                r.Parameters("INSERISCIDICITURASCONTO").Value = False
            End If
            If XReport.szParam(3) = "INTESTAZIONE = 1" Then
                r.Parameters("INTESTATARIO").Value = True
            Else
                r.Parameters("INTESTATARIO").Value = False
            End If
            ' MODPAGAMENTO is numeric: "MODPAGAMENTO = 0" gives 0, "MODPAGAMENTO = 1" gives 1, and
            ' every other text, empty or unexpected, gives 2.
            If XReport.szParam(4) = "MODPAGAMENTO = 0" Then
                r.Parameters("MODPAGAMENTO").Value = 0
            ElseIf XReport.szParam(4) = "MODPAGAMENTO = 1" Then
                r.Parameters("MODPAGAMENTO").Value = 1
            Else
                r.Parameters("MODPAGAMENTO").Value = 2
            End If


            ' An empty filter keeps whatever filter the layout already stores.
            If XReport.szFiltro(1) <> "" Then
                'Memorizziamo il filtro
                r.FilterString = XReport.szFiltro(1)
            End If
            ' Parameters are fixed in code, so the preview must not prompt for them again.
            r.RequestParameters = False
            r.DataSource = Ds
            ' Only one report is produced here, so an export run shows the save dialog once.
            If iTipo = 1 Then
                'Preparo il Layout all'anteprima di stampa
                r.ShowPreview()
            Else
                'Esportiamo il file
                'Preparo il Layout all'anteprima di stampa
                'Imposto anche lo scaricamento delle immagini nel pdf
                SaveFileDialog1.FileName = szNomeReport
                SaveFileDialog1.DefaultExt = "pdf"
                SaveFileDialog1.InitialDirectory = szPathExe
                SaveFileDialog1.Filter = _
                "Documento PDF (*.pdf)|*.pdf|Documento RTF (*.rtf)|*.rtf|Documento HTML (*.html)|*.html|Documento MHT (*.mht)|*.mht|Documento XLS (*.xls)|*.xls|Documento XLSX (*.xlsx)|*.xlsx|Documento CSV (*.csv)|*.csv|Documento di Testo (*.txt)|*.txt|Immagine Bitmap (*.bmp)|*.bmp"
                If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                    szPathFile = SaveFileDialog1.FileName
                    Select Case SaveFileDialog1.FilterIndex
                        Case 1
                            r.ExportToPdf(szPathFile)
                        Case 2
                            r.ExportToRtf(szPathFile)
                        Case 3
                            r.ExportToHtml(szPathFile)
                        Case 4
                            r.ExportToMht(szPathFile)
                        Case 5
                            r.ExportToXls(szPathFile)
                        Case 6
                            r.ExportToXlsx(szPathFile)
                        Case 7
                            r.ExportToCsv(szPathFile)
                        Case 8
                            r.ExportToText(szPathFile)
                        Case 9
                            r.ExportOptions.Image.Resolution = 96
                            r.ExportToImage(szPathFile)
                    End Select
                    Process.Start(szPathFile)
                End If
            End If
            ' Ds still holds the invoice data here; the next run replaces it.
            ListSql = Nothing
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Error number 5 disposes the save dialog and leaves the form open; other errors show
            ' the message and close the form.
            If Err.Number = 5 Then
                SaveFileDialog1.Dispose()
            Else
                MsgBox(ex.Message)
                Me.Close()
            End If
        End Try

    End Sub
#End Region

#Region " Esci "
    ''' <summary>
    ''' Disposing the form closes its window and releases its components, SaveFileDialog1 included.
    ''' </summary>
    Private Sub cmdEsci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsci.Click
        'Chiudiamo la maschera

        Dispose()
    End Sub
#End Region

#Region " Esporta "
    ''' <summary>
    ''' Export button: iTipo 2 sends every selected report through SaveFileDialog1 instead of the
    ''' preview, then opens each written file.
    ''' </summary>
    Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        Call Stampa_Report(2)
    End Sub
#End Region

#Region " Edita "
    ''' <summary>
    ''' Opens report layouts in DevExpress designer windows instead of printing them. For each
    ''' layout it runs the query the print routine uses at the matching index, writes the DataSet
    ''' schema to szPathXml under the fixed layout name plus ".xml", and points the report's
    ''' XmlDataPath at that file, so the designer can list the data fields. Setting the designer's
    ''' FileName to the .repx path makes a save from the designer write to that path. Layout names
    ''' here are fixed texts, while the print routines take theirs from XReport.szNomeReport.
    ''' </summary>
    Private Sub cmdEdita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdita.Click
        Dim xr1 As New DevExpress.XtraReports.UI.XtraReport
        Dim xrDesign As New DevExpress.XtraReports.UserDesigner.XRDesignFormEx
        Dim x As Integer
        Dispose()
        Avvio()
        Try
            Me.Cursor = Cursors.WaitCursor
            Select Case XReport.szAmbiente
                Case "FascicoloPratica"
                    ' With Privacy set, the last query is kept for the separate XPRIVACY layout,
                    ' so the XFASCPRA loop stops at UBound - 1; without it, every query goes into
                    ' XFASCPRA.
                    If XReport.szParam(4) = "Privacy = True" Then
                        'Memorizziamo il file xml
                        'e il nome della procedura
                        Dim NomeReport1 As String = "XFASCPRA"
                        Cmd2 = New SqlCommand
                        'Colleghiamo il comando alla connessione
                        Cmd2.Connection = conn2
                        ListSql = New List(Of String)
                        Ds = New DataSet
                        ' Example: with queries 0 to 3, this loop fills tables from queries 0, 1
                        ' and 2 and leaves query 3 for XPRIVACY.
                        For x = 0 To UBound(XReport.szQuery) - 1 Step 1
                            ListSql.Add(XReport.szQuery(x))
                            Cmd2.CommandText = ListSql(x)
                            Dt2 = New SqlDataAdapter(Cmd2)
                            Dt2.Fill(Ds, XReport.szNomeDataset(x))
                        Next

                        'Creo il file xml
                        Ds.WriteXmlSchema(szPathXml & NomeReport1 & ".xml")
                        xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeReport1 & ".repx", True)
                        ' XmlDataPath is set after FromFile, on the loaded object, so the report
                        ' opened in the designer points at the schema file just written.
                        xr1.XmlDataPath = szPathXml & NomeReport1 & ".xml"
                        xrDesign.OpenReport(xr1)
                        xrDesign.FileName = szPathReport & NomeReport1 & ".repx"
                        xrDesign.Show()
                        ' The DataSet and adapter are released once the schema file exists; the
                        ' designer reads only the file.
                        Ds = Nothing
                        ListSql = Nothing
                        Dt2 = Nothing


                        ' A second designer form is created so XPRIVACY opens in its own window
                        ' next to XFASCPRA instead of going into xrDesign.
                        Dim xrDesign1 As New DevExpress.XtraReports.UserDesigner.XRDesignFormEx
                        Cmd2 = New SqlCommand
                        'Colleghiamo il comando alla connessione
                        Cmd2.Connection = conn2
                        ListSql = New List(Of String)
                        Ds = New DataSet
                        Dim xPri As Integer
                        NomeReport1 = "XPRIVACY"
                        ' xPri is the upper bound of szQuery, the one query the loop above left
                        ' out.
                        xPri = UBound(XReport.szQuery)
                        ListSql.Add(XReport.szQuery(xPri))
                        Cmd2.CommandText = ListSql(0)
                        Dt2 = New SqlDataAdapter(Cmd2)
                        Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                        'Creo il file xml
                        Ds.WriteXmlSchema(szPathXml & NomeReport1 & ".xml")
                        xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeReport1 & ".repx", True)
                        xr1.XmlDataPath = szPathXml & NomeReport1 & ".xml"
                        xrDesign1.OpenReport(xr1)
                        xrDesign1.FileName = szPathReport & NomeReport1 & ".repx"
                        xrDesign1.Show()
                        Ds = Nothing
                        ListSql = Nothing
                    Else


                        'Memorizziamo il file xml
                        'e il nome della procedura
                        Dim NomeReport1 As String = "XFASCPRA"
                        Cmd2 = New SqlCommand
                        'Colleghiamo il comando alla connessione
                        Cmd2.Connection = conn2
                        ListSql = New List(Of String)
                        Ds = New DataSet
                        ' Without Privacy, every query from 0 to UBound fills XFASCPRA, the same
                        ' range the print routine uses.
                        For x = 0 To UBound(XReport.szQuery) Step 1
                            ListSql.Add(XReport.szQuery(x))
                            Cmd2.CommandText = ListSql(x)
                            Dt2 = New SqlDataAdapter(Cmd2)
                            Dt2.Fill(Ds, XReport.szNomeDataset(x))
                        Next

                        'Creo il file xml
                        Ds.WriteXmlSchema(szPathXml & NomeReport1 & ".xml")
                        xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeReport1 & ".repx", True)
                        xr1.XmlDataPath = szPathXml & NomeReport1 & ".xml"
                        xrDesign.OpenReport(xr1)
                        xrDesign.FileName = szPathReport & NomeReport1 & ".repx"
                        xrDesign.Show()
                        Ds = Nothing
                        ListSql = Nothing
                    End If
                Case "Agenda"
                    Dim NomeXML As String = szPathXml & "Q_ScadAge.xml"

                    ' Both Scadenza and Memo set: the first designer gets the Scadenza layout from
                    ' query 1 and the second gets the Memo layout from query 2, matching the index
                    ' shift in Stampa_Agenda. In this branch the Adempimenti and UfficiGiudiziari
                    ' layouts are not opened.
                    If XReport.szParam(4) = "Scadenza = True" And XReport.szParam(5) = "Memo = True" Then
                        'Report Agenda Per Scadenza e Memo
                        If XReport.szParam(1) = "Ordinamento = False" Then
                            'Ordinamento Non per studio
                            Dim NomeRepx1 As String = "XAGENDAG1NOTE"
                            Cmd2 = New SqlCommand
                            'Colleghiamo il comando alla connessione
                            Cmd2.Connection = conn2
                            ListSql = New List(Of String)
                            Ds = New DataSet
                            Dim xPri As Integer
                            xPri = 1
                            ListSql.Add(XReport.szQuery(xPri))
                            Cmd2.CommandText = ListSql(0)
                            Dt2 = New SqlDataAdapter(Cmd2)
                            Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                            'Creo il file xml
                            Ds.WriteXmlSchema(szPathXml & NomeRepx1 & ".xml")
                            xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeRepx1 & ".repx", True)
                            xr1.XmlDataPath = szPathXml & NomeRepx1 & ".xml"
                            xrDesign.OpenReport(xr1)
                            xrDesign.FileName = szPathReport & NomeRepx1 & ".repx"
                            xrDesign.Show()
                            Ds = Nothing
                            ListSql = Nothing

                        End If
                        ' szParam(1) chooses the variant: exactly "Ordinamento = False" opens the
                        ' plain layout and exactly "Ordinamento = True" the _TUTTI one; any other
                        ' text opens neither.
                        If XReport.szParam(1) = "Ordinamento = True" Then
                            Dim NomeRepx1 As String = "XAGENDAG1NOTE_TUTTI"
                            Cmd2 = New SqlCommand
                            'Colleghiamo il comando alla connessione
                            Cmd2.Connection = conn2
                            ListSql = New List(Of String)
                            Ds = New DataSet
                            Dim xPri As Integer
                            xPri = 1
                            ListSql.Add(XReport.szQuery(xPri))
                            Cmd2.CommandText = ListSql(0)
                            Dt2 = New SqlDataAdapter(Cmd2)
                            Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                            'Creo il file xml
                            Ds.WriteXmlSchema(szPathXml & NomeRepx1 & ".xml")
                            xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeRepx1 & ".repx", True)
                            xr1.XmlDataPath = szPathXml & NomeRepx1 & ".xml"
                            xrDesign.OpenReport(xr1)
                            xrDesign.FileName = szPathReport & NomeRepx1 & ".repx"
                            xrDesign.Show()
                            Ds = Nothing
                            ListSql = Nothing

                        End If

                        ' xrDesign1 holds the Memo layout so it does not take the place of the
                        ' Scadenza layout in xrDesign.
                        Dim xrDesign1 As New DevExpress.XtraReports.UserDesigner.XRDesignFormEx
                        If XReport.szParam(1) = "Ordinamento = False" Then
                            'Ordinamento Non per studio
                            Dim NomeRepx2 As String = "XAGENDAG2NOTE"
                            Cmd2 = New SqlCommand
                            'Colleghiamo il comando alla connessione
                            Cmd2.Connection = conn2
                            ListSql = New List(Of String)
                            Ds = New DataSet
                            Dim xPri As Integer
                            xPri = 2
                            ListSql.Add(XReport.szQuery(xPri))
                            Cmd2.CommandText = ListSql(0)
                            Dt2 = New SqlDataAdapter(Cmd2)
                            Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                            'Creo il file xml
                            Ds.WriteXmlSchema(szPathXml & NomeRepx2 & ".xml")
                            xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeRepx2 & ".repx", True)
                            xr1.XmlDataPath = szPathXml & NomeRepx2 & ".xml"
                            xrDesign1.OpenReport(xr1)
                            xrDesign1.FileName = szPathReport & NomeRepx2 & ".repx"
                            xrDesign1.Show()
                            Ds = Nothing
                            ListSql = Nothing

                        End If

                        If XReport.szParam(1) = "Ordinamento = True" Then
                            Dim NomeRepx2 As String = "XAGENDAG2NOTE_TUTTI"
                            Cmd2 = New SqlCommand
                            'Colleghiamo il comando alla connessione
                            Cmd2.Connection = conn2
                            ListSql = New List(Of String)
                            Ds = New DataSet
                            Dim xPri As Integer
                            xPri = 2
                            ListSql.Add(XReport.szQuery(xPri))
                            Cmd2.CommandText = ListSql(0)
                            Dt2 = New SqlDataAdapter(Cmd2)
                            Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                            'Creo il file xml
                            Ds.WriteXmlSchema(szPathXml & NomeRepx2 & ".xml")
                            xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeRepx2 & ".repx", True)
                            xr1.XmlDataPath = szPathXml & NomeRepx2 & ".xml"
                            xrDesign1.OpenReport(xr1)
                            xrDesign1.FileName = szPathReport & NomeRepx2 & ".repx"
                            xrDesign1.Show()
                            Ds = Nothing
                            ListSql = Nothing

                        End If

                    Else
                        ' At most one of Scadenza and Memo is set here, so both use query index 1.
                        ' The Adempimenti and UfficiGiudiziari layouts below also use query 1 and
                        ' are opened in the same xrDesign object.
                        If XReport.szParam(4) = "Scadenza = True" Then
                            If XReport.szParam(1) = "Ordinamento = False" Then
                                'Ordinamento Non per studio
                                Dim NomeRepx1 As String = "XAGENDAG1NOTE"
                                Cmd2 = New SqlCommand
                                'Colleghiamo il comando alla connessione
                                Cmd2.Connection = conn2
                                ListSql = New List(Of String)
                                Ds = New DataSet
                                Dim xPri As Integer
                                xPri = 1
                                ListSql.Add(XReport.szQuery(xPri))
                                Cmd2.CommandText = ListSql(0)
                                Dt2 = New SqlDataAdapter(Cmd2)
                                Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                                'Creo il file xml
                                Ds.WriteXmlSchema(szPathXml & NomeRepx1 & ".xml")
                                xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeRepx1 & ".repx", True)
                                xr1.XmlDataPath = szPathXml & NomeRepx1 & ".xml"
                                xrDesign.OpenReport(xr1)
                                xrDesign.FileName = szPathReport & NomeRepx1 & ".repx"
                                xrDesign.Show()
                                Ds = Nothing
                                ListSql = Nothing
                                Dt2 = Nothing

                            End If
                            If XReport.szParam(1) = "Ordinamento = True" Then
                                Dim NomeRepx1 As String = "XAGENDAG1NOTE_TUTTI"
                                Cmd2 = New SqlCommand
                                'Colleghiamo il comando alla connessione
                                Cmd2.Connection = conn2
                                ListSql = New List(Of String)
                                Ds = New DataSet
                                Dim xPri As Integer
                                xPri = 1
                                ListSql.Add(XReport.szQuery(xPri))
                                Cmd2.CommandText = ListSql(0)
                                Dt2 = New SqlDataAdapter(Cmd2)
                                Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                                'Creo il file xml
                                Ds.WriteXmlSchema(szPathXml & NomeRepx1 & ".xml")
                                xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeRepx1 & ".repx", True)
                                xr1.XmlDataPath = szPathXml & NomeRepx1 & ".xml"
                                xrDesign.OpenReport(xr1)
                                xrDesign.FileName = szPathReport & NomeRepx1 & ".repx"
                                xrDesign.Show()
                                Ds = Nothing
                                ListSql = Nothing
                                Dt2 = Nothing
                            End If
                        End If

                        ' Memo alone uses query 1, since with Scadenza off the memo query sits at
                        ' index 1, as in Stampa_Agenda.
                        If XReport.szParam(5) = "Memo = True" Then
                            If XReport.szParam(1) = "Ordinamento = False" Then
                                'Ordinamento Non per studio
                                Dim NomeRepx2 As String = "XAGENDAG2NOTE"
                                Cmd2 = New SqlCommand
                                'Colleghiamo il comando alla connessione
                                Cmd2.Connection = conn2
                                ListSql = New List(Of String)
                                Ds = New DataSet
                                Dim xPri As Integer
                                xPri = 1
                                ListSql.Add(XReport.szQuery(xPri))
                                Cmd2.CommandText = ListSql(0)
                                Dt2 = New SqlDataAdapter(Cmd2)
                                Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                                'Creo il file xml
                                Ds.WriteXmlSchema(szPathXml & NomeRepx2 & ".xml")
                                xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeRepx2 & ".repx", True)
                                xr1.XmlDataPath = szPathXml & NomeRepx2 & ".xml"
                                xrDesign.OpenReport(xr1)
                                xrDesign.FileName = szPathReport & NomeRepx2 & ".repx"
                                xrDesign.Show()
                                Ds = Nothing
                                ListSql = Nothing
                                Dt2 = Nothing

                            End If
                            If XReport.szParam(1) = "Ordinamento = True" Then
                                Dim NomeRepx2 As String = "XAGENDAG2NOTE_TUTTI"
                                Cmd2 = New SqlCommand
                                'Colleghiamo il comando alla connessione
                                Cmd2.Connection = conn2
                                ListSql = New List(Of String)
                                Ds = New DataSet
                                Dim xPri As Integer
                                xPri = 1
                                ListSql.Add(XReport.szQuery(xPri))
                                Cmd2.CommandText = ListSql(0)
                                Dt2 = New SqlDataAdapter(Cmd2)
                                Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                                'Creo il file xml
                                Ds.WriteXmlSchema(szPathXml & NomeRepx2 & ".xml")
                                xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeRepx2 & ".repx", True)
                                xr1.XmlDataPath = szPathXml & NomeRepx2 & ".xml"
                                xrDesign.OpenReport(xr1)
                                xrDesign.FileName = szPathReport & NomeRepx2 & ".repx"
                                xrDesign.Show()
                                Ds = Nothing
                                ListSql = Nothing
                                Dt2 = Nothing
                            End If
                        End If

                        ' Adempimenti: szParam(7) picks the layout, XAGENDA3NOTEA for exactly
                        ' "Delega = True" and XAGENDA3NOTEB for any other text.
                        If XReport.szParam(6) = "Adempimenti = True" Then
                            If XReport.szParam(7) = "Delega = True" Then
                                Dim NomeRepx3 As String = "XAGENDA3NOTEA"
                                Cmd2 = New SqlCommand
                                'Colleghiamo il comando alla connessione
                                Cmd2.Connection = conn2
                                ListSql = New List(Of String)
                                Ds = New DataSet
                                Dim xPri As Integer
                                xPri = 1
                                ListSql.Add(XReport.szQuery(xPri))
                                Cmd2.CommandText = ListSql(0)
                                Dt2 = New SqlDataAdapter(Cmd2)
                                Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                                'Creo il file xml
                                Ds.WriteXmlSchema(szPathXml & NomeRepx3 & ".xml")
                                xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeRepx3 & ".repx", True)
                                xr1.XmlDataPath = szPathXml & NomeRepx3 & ".xml"
                                xrDesign.OpenReport(xr1)
                                xrDesign.FileName = szPathReport & NomeRepx3 & ".repx"
                                xrDesign.Show()
                                Ds = Nothing
                                ListSql = Nothing
                                Dt2 = Nothing
                            Else
                                Dim NomeRepx3 As String = "XAGENDA3NOTEB"
                                Cmd2 = New SqlCommand
                                'Colleghiamo il comando alla connessione
                                Cmd2.Connection = conn2
                                ListSql = New List(Of String)
                                Ds = New DataSet
                                Dim xPri As Integer
                                xPri = 1
                                ListSql.Add(XReport.szQuery(xPri))
                                Cmd2.CommandText = ListSql(0)
                                Dt2 = New SqlDataAdapter(Cmd2)
                                Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                                'Creo il file xml
                                Ds.WriteXmlSchema(szPathXml & NomeRepx3 & ".xml")
                                xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeRepx3 & ".repx", True)
                                xr1.XmlDataPath = szPathXml & NomeRepx3 & ".xml"
                                xrDesign.OpenReport(xr1)
                                xrDesign.FileName = szPathReport & NomeRepx3 & ".repx"
                                xrDesign.Show()
                                Ds = Nothing
                                ListSql = Nothing
                                Dt2 = Nothing

                            End If

                        End If
                        ' UfficiGiudiziari opens XAGENDA4NOTE, again with data from query 1.
                        If XReport.szParam(8) = "UfficiGiudiziari = True" Then
                            Dim NomeRepx4 As String = "XAGENDA4NOTE"
                            Cmd2 = New SqlCommand
                            'Colleghiamo il comando alla connessione
                            Cmd2.Connection = conn2
                            ListSql = New List(Of String)
                            Ds = New DataSet
                            Dim xPri As Integer
                            xPri = 1
                            ListSql.Add(XReport.szQuery(xPri))
                            Cmd2.CommandText = ListSql(0)
                            Dt2 = New SqlDataAdapter(Cmd2)
                            Dt2.Fill(Ds, XReport.szNomeDataset(xPri))
                            'Creo il file xml
                            Ds.WriteXmlSchema(szPathXml & NomeRepx4 & ".xml")
                            xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeRepx4 & ".repx", True)
                            xr1.XmlDataPath = szPathXml & NomeRepx4 & ".xml"
                            xrDesign.OpenReport(xr1)
                            xrDesign.FileName = szPathReport & NomeRepx4 & ".repx"
                            xrDesign.Show()
                            Ds = Nothing
                            ListSql = Nothing
                            Dt2 = Nothing
                        End If

                    End If
                ' The invoice layout name is fixed as XFATTURA2 here, and its data comes from
                ' szQuery(1) only.
                Case "Fattura"
                    'Memorizziamo il file xml
                    'e il nome della procedura
                    Dim NomeReport1 As String = "XFATTURA2"
                    Cmd2 = New SqlCommand
                    'Colleghiamo il comando alla connessione
                    Cmd2.Connection = conn2
                    ListSql = New List(Of String)
                    Ds = New DataSet
                    ListSql.Add(XReport.szQuery(1))
                    Cmd2.CommandText = ListSql(0)
                    Dt2 = New SqlDataAdapter(Cmd2)
                    Dt2.Fill(Ds, XReport.szNomeDataset(1))
                    'Creo il file xml
                    Ds.WriteXmlSchema(szPathXml & NomeReport1 & ".xml")
                    xr1 = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & NomeReport1 & ".repx", True)
                    xr1.XmlDataPath = szPathXml & NomeReport1 & ".xml"
                    xrDesign.OpenReport(xr1)
                    xrDesign.FileName = szPathReport & NomeReport1 & ".repx"
                    xrDesign.Show()
                    Ds = Nothing
                    ListSql = Nothing
                    Dt2 = Nothing
                ' Any other environment name opens no designer.
                Case Else


            End Select
            ' The cursor is reset only after every designer window for the chosen environment has
            ' been opened.
            Me.Cursor = Cursors.Default
            xr1 = Nothing

        Catch ex As Exception
            ' Unlike the print routines, every exception here, error number 5 included, shows its
            ' message and closes the form.
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message)
            Me.Close()
        End Try

    End Sub
#End Region

End Class
