' Starts the Windows Forms app and sends unhandled exceptions to a handler that appends them to
' LegalNotes.log next to the executable. A "-tray" argument decides whether AppContext or frmMain
' runs the message loop.
Imports System
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32


Module Main
    <STAThread()> Public Sub Main(ByVal cmdArgs() As String)
        Application.EnableVisualStyles()
        Dim currentAppDomain As AppDomain = AppDomain.CurrentDomain
        ' The handler is attached before either message loop starts, so both start paths log their
        ' failures.
        AddHandler currentAppDomain.UnhandledException, AddressOf GestoreEccezioni

        Dim bStartTray As Boolean = False
        For Each str As String In cmdArgs
            ' The argument is lowercased first, so "-TRAY" also matches, and the first match ends
            ' the scan.
            If str.ToLower = "-tray" Then
                bStartTray = True
                Exit For
            End If
        Next

        If bStartTray Then
            Application.Run(New AppContext)
        Else
            Application.Run(New frmMain)
        End If

    End Sub
    Sub GestoreEccezioni(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        Dim e As Exception = CType(args.ExceptionObject, Exception)
        CreaLogFile("Gestore Eccezioni caught : " & e.Message)
    End Sub
    Sub CreaLogFile(ByVal err_message As String)
        Dim mText As String
        Dim percorso As String = My.Application.Info.DirectoryPath
        percorso &= "\LegalNotes.log"
        Dim file As System.IO.FileInfo = New System.IO.FileInfo(percorso)
        ' Passing True opens the file for appending, so earlier entries are kept.
        Dim writer As System.IO.StreamWriter = New System.IO.StreamWriter(file.FullName, True)
        ' Each entry is three lines: a day/month/year timestamp with dots between the time parts,
        ' the message, then a separator.
        mText = Date.Now.ToString("dd/MM/yyyy HH.mm.ss")
        writer.WriteLine(mText)
        writer.WriteLine(err_message)
        writer.WriteLine("*********************************************************")
        writer.Close()
    End Sub


End Module
