' Stand-in for the TeamPortal exporter (Export2tp.exe), which can't be had here.
' Command line: "http" "file 1" "file 2" "log file" "error file", as XML Portal builds it.
' It checks that both files exist and are well-formed XML, hands them to the portal (a folder on
' this machine named by the Portal setting), appends to the log and returns 0; otherwise it
' writes the reason to the error file and returns 1.
Module Export2tp
    Function Main(ByVal args As String()) As Integer
        If args.Length < 5 Then
            Console.Error.WriteLine("usage: Export2tp http file1 file2 log err")
            Return 2
        End If
        Dim files As String() = {Local(args(1)), Local(args(2))}
        Dim szLog As String = Local(args(3)), szErr As String = Local(args(4))
        Try
            For Each szFile As String In files
                Dim doc As New System.Xml.XmlDocument
                doc.Load(szFile)
            Next
            Dim szPortal As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Configuration.ConfigurationManager.AppSettings("Portal"))
            Directory.CreateDirectory(szPortal)
            For Each szFile As String In files
                File.Copy(szFile, Path.Combine(szPortal, Path.GetFileName(szFile)), True)
            Next
            File.AppendAllText(szLog, Now.ToString("s") & " " & args(0) & " " & Path.GetFileName(files(0)) & " " & Path.GetFileName(files(1)) & " OK" & Environment.NewLine)
            Return 0
        Catch ex As Exception
            File.WriteAllText(szErr, ex.Message)
            File.AppendAllText(szLog, Now.ToString("s") & " " & args(0) & " ERROR" & Environment.NewLine)
            Return 1
        End Try
    End Function

    ''' <summary>XML Portal writes Windows paths; here a backslash is a folder separator.</summary>
    Private Function Local(ByVal szPath As String) As String
        Return szPath.Replace("\"c, "/"c)
    End Function
End Module
