Imports DevExpress.XtraReports.UI
Imports Microsoft.Win32

''' <summary>LexReport (005) as its host drives it: XReport's properties set, then one job called.</summary>
Public Class LexReportTests
    Private Shared Function Host(db As Forum32, ambiente As String, reports As String(), queries As String(), tables As String(), Optional params As String() = Nothing) As LexReport.XReport
        Registry.SetValue(Forum32.Key & "\Startup", "PathEXE", Path.Combine(db.Folder, "PathExe"))
        Directory.CreateDirectory(Path.Combine(db.Folder, "PathExe", "XML"))
        Directory.CreateDirectory(Path.Combine(db.Folder, "report"))
        Dim x As New LexReport.XReport
        x.PathReport = Path.Combine(db.Folder, "report") & "/"
        x.Ambiente = ambiente
        For i As Integer = 0 To reports.Length - 1
            x.NomeReport(i) = reports(i)
        Next
        For i As Integer = 0 To queries.Length - 1
            x.Query(i) = queries(i)
            x.NomeDataset(i) = tables(i)
        Next
        params = If(params, {""})
        For i As Integer = 0 To params.Length - 1
            x.Param(i) = params(i)
        Next
        Return x
    End Function

    ''' <summary>A layout file in the report folder: its data member and parameters.</summary>
    Private Shared Sub Layout(db As Forum32, szFile As String, szDataMember As String, ParamArray nomi As String())
        Dim r As New XtraReport With {.DataMember = szDataMember}
        For Each n As String In nomi
            r.Parameters.Add(New Parameter With {.Name = n, .Value = ""})
        Next
        Directory.CreateDirectory(Path.Combine(db.Folder, "report"))
        r.SaveLayout(Path.Combine(db.Folder, "report", szFile))
    End Sub

    Private Shared Function Anteprime() As List(Of Form)
        Return Application.OpenForms.Cast(Of Form).Where(Function(f) f.Text = "Anteprima").ToList()
    End Function

    ''' <summary>The rows a preview shows, as the values of one column joined by "|".</summary>
    Private Shared Function Righe(f As Form, szCol As String) As String
        Dim g As DataGridView = f.Controls("Righe")
        Return String.Join("|", g.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(szCol).Value)))
    End Function

    Private Shared Function Valore(f As Form, szParam As String) As Object
        Dim g As DataGridView = f.Controls("Parametri")
        Return DirectCast(g.DataSource, ParameterCollection)(szParam).Value
    End Function

    Private Shared Sub Clienti(db As Forum32)
        db.Sql("INSERT INTO Anagrafica (Cognome, Nome) VALUES ('Rossi', 'Mario'), ('Verdi', 'Anna')")
    End Sub

    <Fact>
    Public Sub PreviewRunsTheQueriesAndShowsTheLayoutWithItsParameters()
        Using db As New Forum32
            Clienti(db)
            Layout(db, "Clienti.repx", "Q_Anagrafica", "Cliente")
            Dim x As LexReport.XReport = Host(db, "", {"", "Clienti"}, {"SELECT * FROM dbo.Anagrafica WHERE ID_Ana <> 1"}, {"Q_Anagrafica"})
            Ui.Run(Sub()
                       x.Preview(False)
                       Dim f As Form = Anteprime().Single()
                       Assert.Equal("Rossi|Verdi", Righe(f, "Cognome"))
                   End Sub)
            Assert.Empty(Ui.Messages)
            Assert.Contains("Q_Anagrafica", File.ReadAllText(Path.Combine(db.Folder, "PathExe", "XML", "Clienti.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub StampaGoesToThePrintDialog()
        Using db As New Forum32
            Clienti(db)
            Layout(db, "Clienti.repx", "Q_Anagrafica", "Cliente")
            Dim x As LexReport.XReport = Host(db, "", {"", "Clienti"}, {"SELECT * FROM dbo.Anagrafica WHERE ID_Ana <> 1"}, {"Q_Anagrafica"})
            Dim dialog As String = ""
            Ui.Run(Sub()
                       Ui.OnShown(Of Form)(Sub(d)
                                               dialog = d.GetType().FullName & "|" & d.Text & "|" & String.Join(",", d.Controls.Cast(Of Control).Select(Function(c) c.GetType().Name & ":" & c.Text))
                                               d.AcceptButton.PerformClick()
                                           End Sub)
                       x.Stampa(False)
                   End Sub)
            Assert.Equal("", dialog & "#" & String.Join("|", Ui.Messages))
        End Using
    End Sub
End Class
