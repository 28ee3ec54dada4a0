''' <summary>
''' The host's part of LexReport: creates XReport, sets its properties and calls a job, all from
''' the command line:
'''   LexReportExample.exe Job [JobArgument ...] Property=Value Property(i)=Value ...
''' e.g. Preview False PathReport=/srv/report/ "Query(0)=SELECT * FROM dbo.Anagrafica"
'''      "NomeDataset(0)=Q_Anagrafica" "NomeReport(1)=Clienti" "Param(0)=Cliente=12" Ambiente=Agenda
''' An argument without "=" is an argument of the job; the others set properties in the order given.
''' </summary>
Module Main

    Sub Main(ByVal args As String())
        Dim x As New LexReport.XReport
        Dim jobArgs As New List(Of Object)
        Try
            For Each a As String In args.Skip(1)
                If a.Contains("=") Then
                    Dim name As String = a.Substring(0, a.IndexOf("="))
                    Dim value As String = a.Substring(a.IndexOf("=") + 1)
                    If name.Contains("(") Then
                        CallByName(x, name.Substring(0, name.IndexOf("(")), CallType.Let, CInt(name.Substring(name.IndexOf("(") + 1).TrimEnd(")"c)), value)
                    Else
                        CallByName(x, name, CallType.Let, value)
                    End If
                Else
                    jobArgs.Add(a)
                End If
            Next
            CallByName(x, args(0), CallType.Method, jobArgs.ToArray())
            ' Previews and designers are not modal: keep their messages going until they close, through
            ' Application.Run, whose loop (unlike DoEvents) hands Enter and Tab to the grids and dialogs.
            AddHandler Application.Idle, Sub() If Application.OpenForms.Count = 0 Then Application.ExitThread()
            Application.Run()
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Environment.Exit(1)
        End Try
    End Sub

End Module
