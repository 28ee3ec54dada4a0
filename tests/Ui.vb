Imports System.Reflection
Imports System.Threading

''' <summary>
''' Drives the parts' forms as a user does, on one STA thread with a message loop. Message boxes
''' are recorded and answered; a dialog of a given type is handed to the test when it shows.
''' </summary>
Public Module Ui
    ''' <summary>The texts of the message boxes shown during the last Run.</summary>
    Public Messages As New List(Of String)
    ''' <summary>How the next message boxes are answered; the first button when empty.</summary>
    Public Answers As New Queue(Of DialogResult)
    Private ReadOnly Handlers As New List(Of KeyValuePair(Of Type, Action(Of Form)))
    Private ReadOnly Seen As New HashSet(Of Form)

    Public Sub Run(ByVal body As Action)
        Messages.Clear()
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                ' Gives this thread its message queue first: under Mono, a timer started on a thread without one waits for a window to be activated.
                                Application.DoEvents()
                                Dim tm As New System.Windows.Forms.Timer With {.Interval = 50}
                                AddHandler tm.Tick, AddressOf Sweep
                                tm.Start()
                                Try
                                    body()
                                Catch ex As Exception
                                    failure = ex
                                End Try
                                tm.Stop()
                                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                    f.Dispose()
                                Next
                                Handlers.Clear()
                                Seen.Clear()
                                Answers.Clear()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        If Not t.Join(300000) Then Throw New TimeoutException("UI thread did not end")
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>The next form of type T that shows is handed to handle, from the message loop.</summary>
    Public Sub OnShown(Of T As Form)(ByVal handle As Action(Of T))
        Handlers.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) handle(DirectCast(f, T))))
    End Sub

    ''' <summary>Lets the message loop run for the given time.</summary>
    Public Sub Pump(Optional ByVal ms As Integer = 300)
        Dim until As Date = Now.AddMilliseconds(ms)
        Do While Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    Private Sub Sweep(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse Seen.Contains(f) Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Seen.Add(f)
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                Dim buttons As Button() = f.GetType().GetField("buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                Dim answer As DialogResult = If(Answers.Count > 0, Answers.Dequeue(), buttons(0).DialogResult)
                f.BeginInvoke(New Action(Sub() buttons.First(Function(b) b IsNot Nothing AndAlso b.DialogResult = answer).PerformClick()))
            Else
                Dim h = Handlers.FirstOrDefault(Function(p) p.Key.IsInstanceOfType(f))
                If h.Value Is Nothing Then Continue For
                Seen.Add(f)
                AddHandler f.VisibleChanged, Sub() If Not f.Visible Then Seen.Remove(f) ' a dialog shown again is met again
                Handlers.Remove(h)
                Dim handle As Action(Of Form) = h.Value
                f.BeginInvoke(New Action(Sub() handle.Invoke(f)))
            End If
        Next
    End Sub
End Module
