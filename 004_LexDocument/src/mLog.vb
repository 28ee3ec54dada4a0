''' <summary>
''' The two logs beside the exe: LogAttivita.log records each step of the reordering, and
''' LexDocument.log the errors and the end of each run.
''' </summary>
Module mLog

    Sub LogAttivita(ByVal messaggio As String)
        ScriviLog("LogAttivita.log", messaggio)
    End Sub

    Sub CreaLogLexDocument(ByVal err_message As String)
        ScriviLog("LexDocument.log", err_message)
    End Sub

    Private Sub ScriviLog(ByVal nomeFile As String, ByVal mText As String)
        Dim percorso As String = My.Application.Info.DirectoryPath & "\" & nomeFile
        ' True opens in append mode, so earlier entries are kept and the file is created if missing.
        Dim writer As System.IO.StreamWriter = New System.IO.StreamWriter(percorso, True)
        writer.WriteLine(Date.Now.ToString("dd/MM/yyyy hh.mm.ss"))
        writer.WriteLine(mText)
        writer.WriteLine("*********************************************************")
        writer.Close()
    End Sub

End Module
