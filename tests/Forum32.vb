Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32

''' <summary>
''' A fresh Forum32 for one test: the SQL Server stand-in started on a free port with a catalog
''' made from Database/Forum32.sql, and the registry values the suite's main program writes
''' pointing the parts at it (SQL Server edition).
''' </summary>
Public Class Forum32
    Implements IDisposable

    Public Const Key As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32"
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "f32_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly ConnectionString As String
    Private ReadOnly server As Process

    Public Sub New()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim bin As String = Application.StartupPath
        ' Runs SqlServer.exe under mono with the port, database folder and script as arguments;
        ' standard output is redirected so the next line can wait on it.
        server = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}"" ""{3}""", Path.Combine(bin, "SqlServer.exe"), port, Path.Combine(Folder, "db"), Path.Combine(bin, "Forum32.sql"))) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        If server.StandardOutput.ReadLine() Is Nothing Then Throw New Exception("SQL Server stand-in did not start")
        Dim szServer As String = "Data Source=127.0.0.1," & port
        Dim szSecurity As String = ";User ID=sa;Password=x;Persist Security Info=True;"
        ConnectionString = szServer & ";Initial Catalog=Forum32" & szSecurity
        ' False means a missing key raises no error; values left from an earlier run are cleared.
        Registry.CurrentUser.DeleteSubKeyTree("Software\VB and VBA Program Settings\Forum32", False)
        Registry.SetValue(Key & "\Startup", "Edition", "1")
        Registry.SetValue(Key & "\Settings", "EDITION", "1")
        Registry.SetValue(Key & "\Startup", "Server", szServer)
        Registry.SetValue(Key & "\Startup", "Security", szSecurity)
        Registry.SetValue(Key & "\Startup", "FiltraOutlook", "0")
        For Each szName As String In {"PathExe", "PathRicerche", "PathMDB"}
            Directory.CreateDirectory(Path.Combine(Folder, szName))
            Registry.SetValue(Key & "\Startup", szName, Path.Combine(Folder, szName))
        Next
    End Sub

    ''' <summary>Runs a statement with @p0, @p1… bound to args; returns the first column of the first row.</summary>
    Public Function Sql(ByVal szSql As String, ParamArray args As Object()) As Object
        Using cn As New SqlConnection(ConnectionString), cmd As New SqlCommand(szSql, cn)
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, args(i))
            Next
            cn.Open()
            ' ExecuteScalar returns Nothing when the statement gives no rows.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>All rows of a query.</summary>
    Public Function Rows(ByVal szSql As String, ParamArray args As Object()) As DataRowCollection
        Dim dt As New DataTable
        Using cn As New SqlConnection(ConnectionString), cmd As New SqlCommand(szSql, cn)
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, args(i))
            Next
            Call New SqlDataAdapter(cmd).Fill(dt)
        End Using
        Return dt.Rows
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Empties the connection pools first, since their connections lead to the server about to
        ' be stopped.
        SqlConnection.ClearAllPools()
        If Not server.HasExited Then server.Kill()
        ' Waits for the process to end before its database folder is deleted.
        server.WaitForExit()
        ' A failed delete is ignored and the folder stays behind.
        Try
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub
End Class
