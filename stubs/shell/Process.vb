' Stand-in for the Windows shell's "open" under Mono, compiled into the parts that start files.
' Mono 6.8's Process.Start looks up xdg-open for a file that is not a program, but then never runs
' it and fails with "Access denied". This class, found before System.Diagnostics.Process in the
' part's own namespace, hands such a file to xdg-open on PATH (stubs/shell/xdg-open) instead.
Public Class Process
    Inherits System.Diagnostics.Process

    Public Shadows Function Start() As Boolean
        If StartInfo.UseShellExecute AndAlso Not StartInfo.FileName.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then
            StartInfo.Arguments = """" & StartInfo.FileName & """"
            StartInfo.FileName = "xdg-open"
            StartInfo.UseShellExecute = False
        End If
        Return MyBase.Start()
    End Function

    Public Shared Shadows Function Start(ByVal fileName As String) As System.Diagnostics.Process
        Dim p As New Process
        p.StartInfo = New System.Diagnostics.ProcessStartInfo(fileName)
        p.Start()
        Return p
    End Function
End Class
