' Stand-in for Microsoft SQL Server. A TDS 7.4 server on 127.0.0.1 that keeps each catalog in
' a SQLite file and carries out the T-SQL that the parts send through System.Data.SqlClient.
'
'   mono SqlServer.exe PORT DATAFOLDER [SCRIPT.sql]
'
' DATAFOLDER holds one file per catalog, <catalog>.db. SCRIPT.sql, when given, creates the
' catalog named after the script file (Forum32.sql makes Forum32.db) if that file does not
' exist yet; the script is split into batches at lines that hold only GO.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading

Module Program

    Friend DataFolder As String

    ''' <summary>Requests run one at a time over all connections, so SQLite never finds its file busy.</summary>
    Friend ReadOnly Gate As New Object

    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: mono SqlServer.exe PORT DATAFOLDER [SCRIPT.sql]")
            Return 2
        End If
        DataFolder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(DataFolder)
        SqlFunctions.Register()
        If args.Length > 2 Then
            Try
                CreateCatalog(args(2))
            Catch ex As Exception
                Console.Error.WriteLine("SCRIPT " & args(2) & ": " & ex.Message)
                Return 1
            End Try
        End If

        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in ready on 127.0.0.1," & args(0) & " with catalogs in " & DataFolder)
        Console.Out.Flush()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New Session(client)
            Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Function

    Friend Function CatalogFile(catalog As String) As String
        Return Path.Combine(DataFolder, catalog & ".db")
    End Function

    ''' <summary>
    ''' Runs the script into a new catalog named after the file. The catalog is built under a
    ''' temporary name and renamed at the end, so a failing script leaves no catalog behind.
    ''' </summary>
    Private Sub CreateCatalog(script As String)
        Dim catalog As String = Path.GetFileNameWithoutExtension(script)
        Dim target As String = CatalogFile(catalog)
        If File.Exists(target) Then Return
        Dim building As String = target & ".new"
        If File.Exists(building) Then File.Delete(building)
        Try
            Using engine As New Engine(catalog, building)
                For Each batch As String In Regex.Split(File.ReadAllText(script), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If batch.Trim() <> "" Then engine.Execute(batch, New Dictionary(Of String, Object), New List(Of Result))
                Next
            End Using
        Catch
            File.Delete(building)
            Throw
        End Try
        File.Move(building, target)
    End Sub

End Module
