' Stand-in for DevExpress XtraReports (the report, its parameters, preview, print, exports and the
' end-user designer), which no registry serves: only the members LexReport (005) calls. A plain
' stand-in, not a renderer. The layout file is a small XML with the report's data member, filter
' and parameters: SaveLayout writes it and FromFile reads it back. Preview and print show the
' parameter values and the bound rows, filtered by FilterString; the exports write those rows as
' text into the file asked for; the designer window edits the data member and the parameters and
' saves the layout.
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports System.Linq

Namespace DevExpress.XtraReports.UI

    Public Class XtraReport
        Inherits System.ComponentModel.Component

        Public ReadOnly Property Parameters As New ParameterCollection
        Public ReadOnly Property ExportOptions As New ExportOptions
        Public Property DataSource As Object
        ''' <summary>The table of the data source that the report shows; the first when empty.</summary>
        Public Property DataMember As String = ""
        ''' <summary>The schema file the designer lists the tables from when there is no DataSource.</summary>
        Public Property XmlDataPath As String = ""
        ''' <summary>Row filter in DataColumn expression syntax, e.g. "[Codice_Pra] = 12"; ?Name stands
        ''' for the value of the parameter Name, e.g. "[Codice_Pra] = ?IdPra".</summary>
        Public Property FilterString As String = ""
        ''' <summary>True lets the user edit the parameter values in the preview.</summary>
        Public Property RequestParameters As Boolean = True
        Private frmPreview As Form

        Public Shared Function FromFile(ByVal path As String, ByVal loadState As Boolean) As XtraReport
            Dim doc As New Xml.XmlDocument
            Using s As New FileStream(path, FileMode.Open, FileAccess.Read)
                doc.Load(s)
            End Using
            Dim r As New XtraReport
            r.DataMember = doc.DocumentElement.GetAttribute("DataMember")
            r.FilterString = doc.DocumentElement.GetAttribute("FilterString")
            For Each n As Xml.XmlElement In doc.DocumentElement.SelectNodes("Parameter")
                Dim p As New Parameter With {.Name = n.GetAttribute("Name"), .Visible = n.GetAttribute("Visible") <> "False"}
                If n.GetAttribute("Type") <> "" Then p.Value = Convert.ChangeType(n.GetAttribute("Value"), Type.GetType(n.GetAttribute("Type")), CultureInfo.InvariantCulture)
                r.Parameters.Add(p)
            Next
            Return r
        End Function

        Public Sub SaveLayout(ByVal path As String)
            Using w As Xml.XmlWriter = Xml.XmlWriter.Create(New FileStream(path, FileMode.Create), New Xml.XmlWriterSettings With {.Indent = True, .CloseOutput = True})
                w.WriteStartElement("XtraReport")
                w.WriteAttributeString("DataMember", DataMember)
                w.WriteAttributeString("FilterString", FilterString)
                For Each p As Parameter In Parameters
                    w.WriteStartElement("Parameter")
                    w.WriteAttributeString("Name", p.Name)
                    w.WriteAttributeString("Type", If(p.Value Is Nothing, "", p.Value.GetType().FullName))
                    w.WriteAttributeString("Value", Convert.ToString(p.Value, CultureInfo.InvariantCulture))
                    w.WriteAttributeString("Visible", p.Visible.ToString())
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            End Using
        End Sub

        ''' <summary>The DataSource, or a DataSet with the tables of the schema at XmlDataPath.</summary>
        Friend Function Dati() As DataSet
            Dim ds As DataSet = TryCast(DataSource, DataSet)
            If ds IsNot Nothing Then Return ds
            ds = New DataSet
            If XmlDataPath <> "" AndAlso File.Exists(XmlDataPath) Then
                Using s As New FileStream(XmlDataPath, FileMode.Open, FileAccess.Read)
                    ds.ReadXmlSchema(s)
                End Using
            End If
            Return ds
        End Function

        ''' <summary>The rows of the data member's table (or the first table), filtered.</summary>
        Friend Function Righe() As DataView
            Dim ds As DataSet = Dati()
            Dim t As DataTable = If(ds.Tables.Contains(DataMember), ds.Tables(DataMember), If(ds.Tables.Count > 0, ds.Tables(0), New DataTable))
            Dim filtro As String = Text.RegularExpressions.Regex.Replace(FilterString, "\?(\w+)", Function(m) Letterale(Parameters(m.Groups(1).Value).Value))
            Return New DataView(t, filtro, "", DataViewRowState.CurrentRows)
        End Function

        ''' <summary>A parameter's value written as a constant of a DataColumn expression.</summary>
        Private Shared Function Letterale(ByVal v As Object) As String
            If TypeOf v Is String Then Return "'" & CStr(v).Replace("'", "''") & "'"
            If TypeOf v Is Date Then Return "#" & CDate(v).ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "#"
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function

        Private Function Testo(ByVal sep As String) As List(Of String)
            Dim v As DataView = Righe()
            Dim l As New List(Of String)
            l.Add(String.Join(sep, v.Table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each r As DataRowView In v
                l.Add(String.Join(sep, r.Row.ItemArray.Select(Function(o) Convert.ToString(o))))
            Next
            Return l
        End Function

        Public Sub ShowPreview()
            Dim grdRighe As New DataGridView With {.Name = "Righe", .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .DataSource = Righe()}
            Dim grdParametri As New DataGridView With {.Name = "Parametri", .Dock = DockStyle.Top, .ReadOnly = Not RequestParameters, .AllowUserToAddRows = False, .DataSource = Parameters}
            AddHandler grdParametri.CellValueChanged, Sub() grdRighe.DataSource = Righe()
            frmPreview = New Form With {.Text = "Anteprima", .Width = 800, .Height = 500}
            frmPreview.Controls.Add(grdRighe)
            frmPreview.Controls.Add(grdParametri)
            frmPreview.Show()
        End Sub

        Public Sub BringToFront()
            If frmPreview IsNot Nothing Then frmPreview.BringToFront()
        End Sub

        ''' <summary>Prints the parameter values and the rows as lines of text.</summary>
        Public Sub PrintDialog()
            Dim linee As List(Of String) = Parameters.Select(Function(p) p.Name & " = " & Convert.ToString(p.Value)).Concat(Testo(vbTab)).ToList()
            Dim n As Integer
            Dim doc As New PrintDocument With {.DocumentName = DataMember}
            AddHandler doc.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                          Dim y As Single = e.MarginBounds.Top
                                          Do While n < linee.Count AndAlso y + Control.DefaultFont.Height <= e.MarginBounds.Bottom
                                              e.Graphics.DrawString(linee(n), Control.DefaultFont, Brushes.Black, e.MarginBounds.Left, y)
                                              y += Control.DefaultFont.Height
                                              n += 1
                                          Loop
                                          e.HasMorePages = n < linee.Count
                                      End Sub
            Using d As New Global.System.Windows.Forms.PrintDialog With {.Document = doc}
                If d.ShowDialog() = DialogResult.OK Then
                    ' Mono's dialog wraps the controller in its "Printing" status window, which a failed print leaves open.
                    doc.PrintController = New StandardPrintController
                    doc.Print()
                End If
            End Using
        End Sub

        Private Sub Esporta(ByVal path As String, ByVal sep As String)
            File.WriteAllLines(path, Testo(sep))
        End Sub
        Public Sub ExportToCsv(ByVal path As String)
            Esporta(path, ",")
        End Sub
        Public Sub ExportToText(ByVal path As String)
            Esporta(path, vbTab)
        End Sub
        Public Sub ExportToPdf(ByVal path As String)
            Esporta(path, vbTab)
        End Sub
        Public Sub ExportToRtf(ByVal path As String)
            Esporta(path, vbTab)
        End Sub
        Public Sub ExportToHtml(ByVal path As String)
            Esporta(path, vbTab)
        End Sub
        Public Sub ExportToMht(ByVal path As String)
            Esporta(path, vbTab)
        End Sub
        Public Sub ExportToXls(ByVal path As String)
            Esporta(path, vbTab)
        End Sub
        Public Sub ExportToXlsx(ByVal path As String)
            Esporta(path, vbTab)
        End Sub
        Public Sub ExportToImage(ByVal path As String)
            Esporta(path, vbTab)
        End Sub
    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Value As Object
        Public Property Visible As Boolean = True
    End Class

    Public Class ParameterCollection
        Inherits System.ComponentModel.BindingList(Of Parameter)

        ''' <summary>The parameter of that name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Parameter
            Get
                Return Me.FirstOrDefault(Function(p) p.Name = name)
            End Get
        End Property
    End Class

    Public Class ExportOptions
        Public ReadOnly Property Image As New ImageExportOptions
    End Class

    Public Class ImageExportOptions
        Public Property Resolution As Integer = 96
    End Class

End Namespace

Namespace DevExpress.XtraReports.UserDesigner

    Public Enum ReportCommand
        NewReport
        NewReportWizard
    End Enum

    ''' <summary>
    ''' The designer surface: the report's data member, its parameters (edited in the grid, added by
    ''' name with Aggiungi) and a Save button.
    ''' </summary>
    Public Class XRDesignPanel
        Inherits Panel

        Private rep As UI.XtraReport
        Private ReadOnly cmbDataMember As New ComboBox With {.Name = "DataMember", .Dock = DockStyle.Top}
        Private ReadOnly grdParametri As New DataGridView With {.Name = "Parametri", .Dock = DockStyle.Fill, .AllowUserToAddRows = False}
        Private ReadOnly txtParametro As New TextBox With {.Name = "NuovoParametro", .Dock = DockStyle.Bottom}
        Private WithEvents cmdAggiungi As New Button With {.Name = "Aggiungi", .Text = "Aggiungi parametro", .Dock = DockStyle.Bottom}
        Private WithEvents cmdSalva As New Button With {.Name = "Salva", .Text = "Salva", .Dock = DockStyle.Bottom}
        Friend FileName As String = ""

        Public Sub New()
            Dock = DockStyle.Fill
            Controls.Add(grdParametri)
            Controls.Add(cmdSalva)
            Controls.Add(cmdAggiungi)
            Controls.Add(txtParametro)
            Controls.Add(cmbDataMember)
            AddHandler cmbDataMember.TextChanged, Sub() rep.DataMember = cmbDataMember.Text
            Report = New UI.XtraReport
        End Sub

        Public Property Report As UI.XtraReport
            Get
                Return rep
            End Get
            Set(ByVal value As UI.XtraReport)
                Dim dm As String = value.DataMember
                rep = value
                cmbDataMember.Items.Clear()
                For Each t As DataTable In rep.Dati().Tables
                    cmbDataMember.Items.Add(t.TableName)
                Next
                cmbDataMember.Text = dm
                grdParametri.DataSource = rep.Parameters
            End Set
        End Property

        ''' <summary>NewReport starts an empty report; the wizard then lets the user fill it in.</summary>
        Public Sub ExecCommand(ByVal command As ReportCommand)
            Report = New UI.XtraReport
            If command = ReportCommand.NewReportWizard Then FindForm().ShowDialog()
        End Sub

        Private Sub cmdAggiungi_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAggiungi.Click
            If txtParametro.Text <> "" Then rep.Parameters.Add(New UI.Parameter With {.Name = txtParametro.Text, .Value = ""})
            txtParametro.Text = ""
        End Sub

        Private Sub cmdSalva_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSalva.Click
            grdParametri.EndEdit()
            If FileName <> "" Then rep.SaveLayout(FileName)
        End Sub
    End Class

    Public Class XRDesignFormEx
        Inherits Form

        Public ReadOnly Property DesignPanel As New XRDesignPanel

        Public Sub New()
            Text = "Progettazione report"
            Width = 600
            Height = 400
            Controls.Add(DesignPanel)
        End Sub

        Public Property FileName As String
            Get
                Return DesignPanel.FileName
            End Get
            Set(ByVal value As String)
                DesignPanel.FileName = value
            End Set
        End Property

        Public Sub OpenReport(ByVal report As UI.XtraReport)
            DesignPanel.Report = report
        End Sub
    End Class

End Namespace
