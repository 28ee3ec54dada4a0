''' <summary>
''' Public front end of the reporting module: callers set the paths and the indexed properties
''' (report name at index 1, queries, table names, parameters), then call an action such as Preview,
''' Stampa or Edit_Report, which runs Avvio and then the matching ModGenerale routine. All state
''' lives in Shared fields, so every instance and the module see the same values, and the values
''' persist between calls. Properties are typed Object and are converted to the field types on
''' assignment.
''' </summary>
Public Class XReport
    ''' <summary>
    ''' Set by OpzioniDataMember before its form opens.
    ''' </summary>
    Friend Shared lId_Rep As Long
    Friend Shared szNomeReport() As String
    Friend Shared dDataAgenda As Date
    Friend Shared bProsegui As Boolean
    Friend Shared szPercorsoReport As String
    Friend Shared szAmbiente As String
    Friend Shared szNomeDataset() As String
    Friend Shared szFiltro() As String
    Friend Shared szQuery() As String
    Friend Shared szParam() As String

    'metodo Stampa
    'I parametri richiesti sono:
    'il nome del report, il percorso dove sono salvati, lo strumento (database e/o file XML),
    'il filtro e la query
    Public Sub Stampa(ByVal bModello As Boolean)

        Avvio()
        Avvia_Stampa_Report(bModello)

    End Sub
    Public Sub GoogleMap(ByVal szCitta As String, ByVal Indirizzo As String, ByVal szStato As String, ByVal szCap As String, ByVal szCivico As String)

        Mappa(Indirizzo, szCitta, szStato, szCap, szCivico)

    End Sub
    ''' <summary>
    ''' As the default property, it lets an instance be indexed directly: x(1) = "Fatture" sets the
    ''' name that every routine reads. Reading past the end returns Nothing; a negative index
    ''' throws.
    ''' </summary>
    Default Public Property NomeReport(ByVal i As Integer) As Object
        Get
            ' Writing index i resizes the array to upper bound i, so setting a lower index drops
            ' every higher entry. Set the indexes in ascending order.
            If szNomeReport Is Nothing OrElse i > UBound(szNomeReport) Then Return Nothing
            Return szNomeReport(i)
        End Get

        Set(ByVal value As Object)
            ReDim Preserve szNomeReport(i)
            szNomeReport(i) = value

        End Set
    End Property
    Public Property PathReport() As Object
        Get
            Return szPercorsoReport
        End Get
        Set(ByVal value As Object)
            szPercorsoReport = value
        End Set
    End Property


    Public Property DataAgenda() As Object
        Get
            Return dDataAgenda
        End Get
        Set(ByVal value As Object)
            ' A value that does not convert to Date throws here.
            dDataAgenda = value
        End Set
    End Property
    Public Property Indirizzo() As Object
        Get
            ' Shares ModGenerale.szIndirizzo, which every Mappa call overwrites.
            Return ModGenerale.szIndirizzo
        End Get
        Set(ByVal value As Object)
            ModGenerale.szIndirizzo = value
        End Set
    End Property
    'metodo Preview
    Public Sub Preview(ByVal bModello As Boolean)

        Avvio()
        Anteprima_Report(bModello)

    End Sub

    'metodo Edit_Report
    Public Sub Edit_Report(ByVal bModello As Boolean)

        Avvio()
        Modifica_Report(bModello)

    End Sub
    ''' <summary>
    ''' Runs Avvio, opens frmStampe modally and disposes it once it closes.
    ''' </summary>
    Public Sub StampaReport()

        Dim frmPrint As New frmStampe
        Avvio()

        frmPrint.ShowDialog()
        frmPrint.Dispose()

    End Sub


    Public Sub CreaReport_Vuoto()

        ' Runs without Avvio; the routine reads szPercorsoReport itself, so only PathReport and
        ' NomeReport(1) need to be set.
        Crea_Report_Vuoto()

    End Sub
    Public Sub CreaReport_Wizard()

        Crea_Report_Wizard()

    End Sub
    Public Sub Report_Predefinito()

        Avvio()
        ' True opens the default model in the designer rather than in a preview.
        Report_Default(True)

    End Sub
    Public Sub OpzioniDataMember(ByVal lid_Report As Long)
        Dim frmDataMember As New frmDataMember
        lId_Rep = lid_Report
        Avvio()
        frmDataMember.ShowDialog()
        frmDataMember.Dispose()

    End Sub
    Public Property Query(ByVal i As Integer) As Object
        Get
            If szQuery Is Nothing OrElse i > UBound(szQuery) Then Return Nothing
            Return szQuery(i)
        End Get

        Set(ByVal value As Object)
            ' Resizes in the same way as NomeReport, and the upper bound of this array sets how
            ' many queries the routines run.
            ReDim Preserve szQuery(i)
            szQuery(i) = value

        End Set
    End Property
    Public ReadOnly Property Prosegui_Datamember() As Object
        Get
            Return bProsegui
        End Get
    End Property
    Public Property Ambiente() As Object
        Get
            Return szAmbiente

        End Get
        Set(ByVal value As Object)
            szAmbiente = value
        End Set
    End Property

    Public Property Param(ByVal i As Integer) As Object
        Get
            If szParam Is Nothing OrElse i > UBound(szParam) Then Return Nothing
            Return szParam(i)
        End Get

        Set(ByVal value As Object)
            ' Entries are name=value strings, parsed by the default-model routines.
            ReDim Preserve szParam(i)
            szParam(i) = value

        End Set
    End Property


    Public Property Filtro(ByVal i As Integer) As Object
        Get
            If szFiltro Is Nothing OrElse i > UBound(szFiltro) Then Return Nothing
            Return szFiltro(i)
        End Get

        Set(ByVal value As Object)
            ReDim Preserve szFiltro(i)
            szFiltro(i) = value

        End Set
    End Property

    Public Property NomeDataset(ByVal i As Integer) As Object
        Get
            If szNomeDataset Is Nothing OrElse i > UBound(szNomeDataset) Then Return Nothing
            Return szNomeDataset(i)
        End Get

        Set(ByVal value As Object)
            ' Entry i names the table that query i fills, so it must be set for every index used
            ' in Query.
            ReDim Preserve szNomeDataset(i)
            szNomeDataset(i) = value

        End Set
    End Property

End Class
