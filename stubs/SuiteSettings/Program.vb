' Stand-in for the suite's main program, which is not in this repository. It writes the
' registry values that the parts read, under
' HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32, from name=value arguments:
'
'   mono SuiteSettings.exe Startup\Edition=1 Startup\Server="Data Source=127.0.0.1,14330"
'       Startup\Security=";User ID=sa;Password=x;Persist Security Info=True;" Settings\EDITION=1
'
' Each name is SubKey\ValueName (Startup, Shared or Settings); every value is written as text.
Imports Microsoft.Win32

Module Program

    Private Const Root As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32\"

    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: mono SuiteSettings.exe SubKey\ValueName=value ...")
            Return 2
        End If
        For Each arg As String In args
            Dim equals As Integer = arg.IndexOf("="c)
            Dim slash As Integer = arg.LastIndexOf("\"c, Math.Max(equals, 0))
            If equals < 0 OrElse slash < 0 Then
                Console.Error.WriteLine("not SubKey\ValueName=value: " & arg)
                Return 2
            End If
            Registry.SetValue(Root & arg.Substring(0, slash), arg.Substring(slash + 1, equals - slash - 1), arg.Substring(equals + 1))
        Next
        Return 0
    End Function

End Module
