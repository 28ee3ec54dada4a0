Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports DevExpress.XtraScheduler
Imports LegalNotes

''' <summary>LegalNotes (001): the alarms calendar on Forum32, its reminders and mails, the daily report and the tray start.</summary>
Public Class LegalNotesTests
    Implements IDisposable
    ''' <summary>
    ''' A fresh directory per test instance, so tests never share mail. aiosmtpd's Mailbox handler
    ''' writes a maildir here, and Dispose removes it. The "N" format gives 32 hex digits with no
    ''' hyphens, which keeps the path a single plain segment.
    ''' </summary>
    Private ReadOnly Mail As String = Path.Combine(Path.GetTempPath(), "mail_" & Guid.NewGuid().ToString("N"))
    ''' <summary>Beside LegalNotes' assembly (My.Application.Info.DirectoryPath), shadow-copied by the runner.</summary>
    Private ReadOnly Log As String = Path.Combine(Path.GetDirectoryName(GetType(frmMain).Assembly.Location), "LegalNotes.log")
    ''' <summary>
    ''' Set only when SmtpServer is called with serve True; Dispose kills the process if it is still
    ''' running.
    ''' </summary>
    Private Smtp As Process

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts without a log and its
        ' log assertions see only lines written during that test. File.Delete does nothing when
        ' the file is absent.
        File.Delete(Log)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is killed before its maildir is deleted. HasExited is checked first because
        ' Kill throws on a process that has already exited.
        If Smtp IsNot Nothing AndAlso Not Smtp.HasExited Then Smtp.Kill()
        ' The recursive delete also removes the maildir's subfolders.
        If Directory.Exists(Mail) Then Directory.Delete(Mail, True)
    End Sub

    ''' <summary>The user avv, with a mail address; returns its ID_Utente (SUPERVISORE is 2).</summary>
    Private Shared Function User(ByVal db As Forum32) As Long
        ' IDENT_CURRENT gives the last identity generated for Utenti. The tests compare this value
        ' with Allarmi.R_IDUtente.
        Return db.Sql("INSERT INTO Utenti (NomeUtente, EmailUte) VALUES ('avv', 'avv@studio.test'); SELECT IDENT_CURRENT('Utenti')")
    End Function

    ''' <summary>An alarm of one hour, not yet mailed; returns its ID_Allarme.</summary>
    Private Shared Function Alarm(ByVal db As Forum32, ByVal user As Long, ByVal szOggetto As String, ByVal start As Date, Optional ByVal szTimeSpan As String = Nothing, Optional ByVal attivo As Boolean = True, Optional ByVal sendMail As Boolean = False) As Integer
        ' @p0 to @p6 bind in order to the arguments below. EndTime is always one hour after start,
        ' and IsInviato starts at 0. CObj gives the If operator a common Object type, so a missing
        ' szTimeSpan is stored as NULL.
        Return db.Sql("INSERT INTO Allarmi (R_IDUtente, IsAttivato, StartTime, EndTime, Oggetto, Descrizione, TimeSpan, SendMail, IsInviato) VALUES (@p0, @p1, @p2, @p3, @p4, 'Portare il fascicolo', @p5, @p6, 0); SELECT IDENT_CURRENT('Allarmi')",
                      user, attivo, start, start.AddHours(1), szOggetto, If(szTimeSpan, CObj(DBNull.Value)), sendMail)
    End Function

    ''' <summary>ConfigAllarmi names plain SMTP on 127.0.0.1 at a free port; with serve, aiosmtpd listens there and keeps the mails in a maildir.</summary>
    Private Sub SmtpServer(ByVal db As Forum32, ByVal serve As Boolean)
        ' Binding to port 0 lets the system choose a free loopback port. The port is read and then
        ' released so that aiosmtpd can bind it.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        ' ConfigAllarmi is pointed at the port even when serve is False. In that case nothing
        ' listens there, and the FailedMail test relies on that.
        db.Sql("UPDATE ConfigAllarmi SET HostSMTP='127.0.0.1', SMTPPort=@p0, MailAddress='studio@studio.test', isSSL=0", port)
        If Not serve Then Return
        ' -n stops aiosmtpd from trying to setuid, -l sets the listen address, and -c selects the
        ' Mailbox handler with the maildir path as its argument. UseShellExecute False is required
        ' to start python3 directly.
        Smtp = Process.Start(New ProcessStartInfo("/usr/bin/python3", String.Format("-m aiosmtpd -n -l 127.0.0.1:{0} -c aiosmtpd.handlers.Mailbox ""{1}""", port, Mail)) With {.UseShellExecute = False})
        ' Polls up to 100 times at 100 ms, about ten seconds, and returns at the first connection
        ' that succeeds. If every attempt fails, it returns silently.
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", port)
                End Using
                Return
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>The mails received so far.</summary>
    Private Function Mails() As String()
        ' The Mailbox handler stores each delivered message as its own file in the maildir's new
        ' folder. If that folder is missing, nothing has arrived yet and the result is an empty
        ' array.
        Dim box As String = Path.Combine(Mail, "new")
        Return If(Directory.Exists(box), Directory.GetFiles(box).Select(AddressOf File.ReadAllText).ToArray(), New String() {})
    End Function

    ''' <summary>The scheduler's lines: resource captions, and "- subject" for their appointments.</summary>
    Private Shared Function Shown(ByVal f As frmMain) As String()
        ' Appointment lines begin with four spaces. The greedy .* consumes everything up to the
        ' last double space, which is replaced by "- ". Resource captions have no such indent and
        ' pass through unchanged.
        Return CType(f.SchedulerControl1.Controls("lstAppointments"), ListBox).Items.Cast(Of String).Select(Function(l) Regex.Replace(l, "^    .*  ", "- ")).ToArray()
    End Function

    Private Shared Function Header(ByVal f As frmMain) As String
        ' The header text begins with the view name, as in "Month: ".
        Return f.SchedulerControl1.Controls("lblHeader").Text
    End Function

    Private Shared Function Apt(ByVal f As frmMain, ByVal szSubject As String) As Appointment
        ' Appointments is read by index. First throws if no subject matches, which fails the
        ' calling test.
        Return Enumerable.Range(0, f.SchedulerStorage1.Appointments.Count).Select(Function(i) f.SchedulerStorage1.Appointments(i)).First(Function(a) a.Subject = szSubject)
    End Function

    ''' <summary>The user opens the ribbon page and clicks the item's button there.</summary>
    Private Shared Sub Click(ByVal f As frmMain, ByVal page As DevExpress.XtraBars.Ribbon.RibbonPage, ByVal szItem As String)
        ' The page is selected before the search, as a user would do. Find searches all nested
        ' controls, and Single requires exactly one button with that name.
        f.RibbonControl1.SelectedPage = page
        CType(f.RibbonControl1.Controls.Find(szItem, True).Single(), Button).PerformClick()
        Ui.Pump(100)
    End Sub

    Private Shared Function Open() As frmMain
        Dim f As New frmMain
        f.Show()
        Ui.Pump()
        Return f
    End Function

    <Fact>
    Public Sub StartShowsTheActiveAlarmsByUserAndRefreshReloads()
        Using db As New Forum32
            Dim avv As Long = User(db)
            ' Two active alarms for avv, one for user 2, and one inactive alarm that must never be
            ' listed.
            Alarm(db, avv, "Udienza Rossi", Today.AddHours(10))
            Alarm(db, 2, "Deposito atto", Today.AddHours(9))
            Alarm(db, avv, "Annullato", Today.AddHours(11), attivo:=False)
            Ui.Run(Sub()
                       Dim f As frmMain = Open()
                       ' Resources are listed SUPERVISORE first, each followed by its
                       ' appointments. "Annullato" is missing because it is not active.
                       Assert.Equal({"SUPERVISORE", "- Deposito atto", "avv", "- Udienza Rossi"}, Shown(f))
                       ' This alarm is inserted after the form has loaded. It appears only after
                       ' cmdRefresh, sorted after the 10:00 appointment.
                       Alarm(db, avv, "Nuova udienza", Today.AddHours(12))
                       f.cmdRefresh.PerformClick()
                       Ui.Pump()
                       Assert.Equal({"SUPERVISORE", "- Deposito atto", "avv", "- Udienza Rossi", "- Nuova udienza"}, Shown(f))
                   End Sub)
            ' Checked after Ui.Run has returned.
            Assert.Empty(Ui.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub RibbonItemsSwitchTheViewAndNavigate()
        Using db As New Forum32
            ' Today.AddDays(15 - Today.Day) is the 15th of this month. AddMonths(1) then moves it
            ' into next month. For example, from 20 March: 20 + (15 - 20) = 15 March, then 15
            ' April at 09:00. The date is therefore always outside the current month's view.
            Dim next15 As Date = Today.AddDays(15 - Today.Day).AddMonths(1).AddHours(9)
            Alarm(db, User(db), "Udienza futura", next15)
            Ui.Run(Sub()
                       Dim f As frmMain = Open()
                       Click(f, f.ViewSelectorRibbonPage1, "ViewSelectorItem4")
                       ' The month view's header starts at the first of the month, which is
                       ' Today.AddDays(1 - Today.Day).
                       Assert.StartsWith("Month: " & Today.AddDays(1 - Today.Day).ToString("g"), Header(f))
                       Assert.DoesNotContain("- Udienza futura", Shown(f))
                       ' Forward moves the month view to next month, where the alarm is shown.
                       Click(f, f.ViewNavigatorRibbonPage1, "ViewNavigatorForwardItem1")
                       Assert.Contains("- Udienza futura", Shown(f))
                       Click(f, f.ViewNavigatorRibbonPage1, "ViewNavigatorTodayItem1")
                       Assert.Equal(Today, f.SchedulerControl1.Start)
                       Click(f, f.ViewSelectorRibbonPage1, "ViewSelectorItem1")
                       ' In the day view, zooming in gives the 15-minute scale that the header
                       ' ends with.
                       Click(f, f.ViewNavigatorRibbonPage1, "ViewNavigatorZoomInItem1")
                       Assert.Equal("Day: " & Today.ToString("g") & " - " & Today.AddDays(1).ToString("g") & " (00:15:00)", Header(f))
                       ' The Timeline at 1-hour cells moves by its ten cells.
                       Click(f, f.ViewSelectorRibbonPage1, "ViewSelectorItem5")
                       ' Zooming in on the Timeline gives 1-hour cells, shown as "(01:00:00)" in
                       ' the header.
                       Click(f, f.ViewNavigatorRibbonPage1, "ViewNavigatorZoomInItem1")
                       Click(f, f.ViewNavigatorRibbonPage1, "ViewNavigatorForwardItem1")
                       Click(f, f.ViewNavigatorRibbonPage1, "ViewNavigatorForwardItem1")
                       ' Two forwards of ten cells from midnight give 00:00 + 20 h = 20:00. The
                       ' view ends 10 hours later, at 06:00 the next day.
                       Assert.Equal("Timeline: " & Today.AddHours(20).ToString("g") & " - " & Today.AddHours(30).ToString("g") & " (01:00:00)", Header(f))
                       Click(f, f.ViewNavigatorRibbonPage1, "ViewNavigatorBackwardItem1")
                       ' One step back gives 20:00 - 10 h = 10:00.
                       Assert.StartsWith("Timeline: " & Today.AddHours(10).ToString("g"), Header(f))
                   End Sub)
        End Using
    End Sub

    ''' <summary>Each unit of TimeSpan; an alarm already armed (ReminderIsSet) or without TimeSpan gets none.</summary>
    <Fact>
    Public Sub TimeSpanGivesTheReminderLeadTime()
        Using db As New Forum32
            ' Each of the first four alarms uses its TimeSpan as its subject, so Apt can find it.
            ' All start in 30 days, so no reminder is due during the test.
            Dim avv As Long = User(db), start As Date = Today.AddDays(30).AddHours(9)
            For Each szTs As String In {"2w", "3d", "4h", "30m"}
                Alarm(db, avv, szTs, start, szTs)
            Next
            ' The id returned by Alarm binds to @p0, which marks only that alarm as already armed.
            db.Sql("UPDATE Allarmi SET ReminderIsSet=1 WHERE ID_Allarme=@p0", Alarm(db, avv, "armato", start, "1d"))
            Alarm(db, avv, "senza", start)
            Ui.Run(Sub()
                       Dim f As frmMain = Open()
                       ' Alarms with no reminder become "-". TimeSpan.ToString prints days as
                       ' "d.", so 2w gives "14.00:00:00" and 4h gives "04:00:00".
                       Dim lead As String() = {"2w", "3d", "4h", "30m", "armato", "senza"}.Select(Function(s) If(Apt(f, s).HasReminder, Apt(f, s).Reminder.TimeBeforeStart.ToString(), "-")).ToArray()
                       Assert.Equal({"14.00:00:00", "3.00:00:00", "04:00:00", "00:30:00", "-", "-"}, lead)
                   End Sub)
            ' Exactly the four reminded alarms must have ReminderInfo stored, while "armato" and
            ' "senza" must not.
            Assert.Equal(4, db.Sql("SELECT COUNT(*) FROM Allarmi WHERE ReminderInfo IS NOT NULL"))
        End Using
    End Sub

    ''' <summary>The user double-clicks the list's line of a user, or of an appointment by its subject (followed by its reminder's time, if any).</summary>
    Private Shared Sub DoubleClick(ByVal f As frmMain, ByVal szLine As String)
        Dim lst As ListBox = f.SchedulerControl1.Controls("lstAppointments")
        ' A line matches if it is exactly the user caption, if it ends with two spaces and the
        ' subject, or if the subject is followed by the reminder part "  [". A missing line yields
        ' index -1, on which GetItemRectangle throws.
        Dim r As Drawing.Rectangle = lst.GetItemRectangle(lst.Items.Cast(Of String).ToList().FindIndex(Function(l) l = szLine OrElse l.EndsWith("  " & szLine) OrElse l.Contains("  " & szLine & "  [")))
        ' OnMouseDoubleClick is protected, so it is invoked by reflection. The point lies 2 pixels
        ' inside the item's rectangle, so the list can map it to that item.
        GetType(Control).GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lst, {New MouseEventArgs(MouseButtons.Left, 2, r.X + 2, r.Y + 2, 0)})
        Ui.Pump()
    End Sub

    ''' <summary>Fills the appointment form that the next double-click opens and presses OK; start and end only when given.</summary>
    Private Shared Sub Form(ByVal szSubject As String, Optional ByVal start As Date? = Nothing, Optional ByVal seen As List(Of Date) = Nothing)
        ' Must be registered before the DoubleClick that opens the form.
        Ui.OnShown(Of DevExpress.XtraScheduler.UI.AppointmentForm)(Sub(d)
                                              Dim dtpStart As DateTimePicker = d.Controls("dtpStart"), dtpEnd As DateTimePicker = d.Controls("dtpEnd")
                                              ' Records the start the form opened with, before
                                              ' anything is changed.
                                              If seen IsNot Nothing Then seen.Add(dtpStart.Value)
                                              d.Controls("txtSubject").Text = szSubject
                                              If start.HasValue Then
                                                  ' Start is set before end, and end is always one
                                                  ' hour later.
                                                  dtpStart.Value = start.Value
                                                  dtpEnd.Value = start.Value.AddHours(1)
                                              End If
                                              d.AcceptButton.PerformClick()
                                          End Sub)
    End Sub

    <Fact>
    Public Sub EditsReachAllarmiAndANewAlarmGetsItsId()
        Using db As New Forum32
            Dim avv As Long = User(db)
            Dim kept As Integer = Alarm(db, avv, "Udienza", Today.AddHours(10))
            Dim gone As Integer = Alarm(db, avv, "Da togliere", Today.AddHours(11))
            Dim newId As Object = Nothing
            Dim seen As New List(Of Date)
            Ui.Run(Sub()
                       Dim f As frmMain = Open()
                       ' Moves "Udienza" to 12:00-13:00 and renames it.
                       Form("Udienza rinviata", Today.AddHours(12))
                       DoubleClick(f, "Udienza")
                       ' Another user adds an alarm just after this form's insert, before the new row learns its ID.
                       Dim adapter As SqlClient.SqlDataAdapter = GetType(frmMain).GetField("AllarmiDAdapter", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                       ' StatementCompleted fires right after the adapter's INSERT. The other
                       ' user's row therefore takes a later identity before the new row reads its
                       ' own, so newId matches the database only if the ID comes from this form's
                       ' insert.
                       AddHandler adapter.InsertCommand.StatementCompleted, Sub() Alarm(db, 2, "Altro utente", Today.AddHours(16))
                       ' A double-click on the user's line adds an appointment for that user, from the view's start.
                       Form("Nuovo appuntamento", Today.AddHours(15), seen)
                       DoubleClick(f, "avv")
                       ' GetRow returns the DataRowView bound to the appointment, which holds the
                       ' ID the program assigned.
                       newId = CType(Apt(f, "Nuovo appuntamento").GetRow(f.SchedulerStorage1), DataRowView)("ID_Allarme")
                       Form("Nuovo appuntamento in Tribunale")
                       ' No start is given, so the appointment keeps 15:00 and only its subject
                       ' changes.
                       DoubleClick(f, "Nuovo appuntamento")
                       Dim lst As ListBox = f.SchedulerControl1.Controls("lstAppointments")
                       ' Shown maps lines one to one, so its index is also the ListBox index.
                       lst.SelectedIndex = Shown(f).ToList().IndexOf("- Da togliere")
                       ' OnKeyDown is protected. Pressing Delete on the selected line deletes that
                       ' appointment.
                       GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lst, {New KeyEventArgs(Keys.Delete)})
                       Ui.Pump()
                       ' "Altro utente" is absent because the list is not reloaded after the other
                       ' user's insert.
                       Assert.Equal({"SUPERVISORE", "avv", "- Udienza rinviata", "- Nuovo appuntamento in Tribunale"}, Shown(f))
                   End Sub)
            Assert.Empty(Ui.Messages)
            ' A single entry equal to Today means the new appointment's form opened at the view's
            ' start, today at midnight.
            Assert.Equal({Today}, seen)
            Assert.Equal({"Udienza rinviata", Today.AddHours(12), Today.AddHours(13)}, db.Rows("SELECT Oggetto, StartTime, EndTime FROM Allarmi WHERE ID_Allarme=@p0", kept)(0).ItemArray)
            ' The renamed new row must keep the ID read right after its insert, the 15:00 start,
            ' and avv as its user.
            Assert.Equal({newId, Today.AddHours(15), avv}, db.Rows("SELECT ID_Allarme, StartTime, R_IDUtente FROM Allarmi WHERE Oggetto='Nuovo appuntamento in Tribunale'")(0).ItemArray)
            Assert.Equal(0, db.Sql("SELECT COUNT(*) FROM Allarmi WHERE ID_Allarme=@p0", gone))
        End Using
    End Sub

    ''' <summary>Another user has changed the alarm since it was loaded: the user's edit is refused, and that is logged and shown.</summary>
    <Fact>
    Public Sub ConflictingEditIsLoggedAndShown()
        Using db As New Forum32
            Dim id As Integer = Alarm(db, User(db), "Udienza", Today.AddHours(10))
            Ui.Run(Sub()
                       Dim f As frmMain = Open()
                       ' The row is changed after the form loaded it, so the values the form holds
                       ' no longer match the database.
                       db.Sql("UPDATE Allarmi SET Location='Aula 3' WHERE ID_Allarme=@p0", id)
                       Form("Udienza rinviata")
                       DoubleClick(f, "Udienza")
                   End Sub)
            ' The list's form sets subject, start and end one by one: each save is refused.
            Assert.NotEmpty(Ui.Messages)
            ' "Concurrency violation" is how the DataAdapter's concurrency error message starts.
            Assert.StartsWith("Concurrency violation", Ui.Messages(0))
            ' The log line is the message prefixed with the handler's name.
            Assert.Contains("OnApptChangedInsertedDeleted: " & Ui.Messages(0), File.ReadAllText(Log))
            ' The refused edit leaves the subject as it was.
            Assert.Equal("Udienza", db.Sql("SELECT Oggetto FROM Allarmi WHERE ID_Allarme=@p0", id))
        End Using
    End Sub

    <Fact>
    Public Sub DueReminderMailsTheUserAndMarksTheAlarmSent()
        Using db As New Forum32
            SmtpServer(db, True)
            ' Starting in 30 minutes with a 1-hour lead, the reminder is already due when the form
            ' opens.
            Dim id As Integer = Alarm(db, User(db), "Scadenza ricorso", Now.AddMinutes(30), "1h", sendMail:=True)
            Ui.Run(Sub()
                       Dim f As frmMain = Open()
                       ' Waits up to 50 × 200 ms, ten seconds, for the first mail.
                       For i As Integer = 1 To 50
                           If Mails().Length > 0 Then Exit For
                           Ui.Pump(200)
                       Next
                       ' The user then edits the alarm, and its reminder alerts again before a reload.
                       Form("Scadenza ricorso rinviata")
                       DoubleClick(f, "Scadenza ricorso")
                       ' A 2-hour lead makes the reminder due again.
                       Apt(f, "Scadenza ricorso rinviata").Reminder.TimeBeforeStart = TimeSpan.FromHours(2)
                       Ui.Pump(3000)
                   End Sub)
            Assert.Empty(Ui.Messages)
            Assert.Equal("Scadenza ricorso rinviata", db.Sql("SELECT Oggetto FROM Allarmi WHERE ID_Allarme=@p0", id))
            ' Single: the second alert must not send another mail.
            Dim msg As String = Mails().Single()
            Assert.Contains("From: studio@studio.test", msg)
            Assert.Contains("To: avv@studio.test", msg)
            Assert.Contains("Subject: Scadenza ricorso", msg)
            ' The seeded Descrizione is compared in its base64 form, as the body is encoded in the
            ' mail file.
            Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Portare il fascicolo" & vbCrLf)), msg)
            ' Checked after the run: the mailed alarm is marked sent.
            Assert.Equal(True, db.Sql("SELECT IsInviato FROM Allarmi WHERE ID_Allarme=@p0", id))
        End Using
    End Sub

    <Fact>
    Public Sub FailedMailIsLoggedAndTheAlarmStaysUnsent()
        Using db As New Forum32
            ' Nothing listens on the configured port, so sending fails.
            SmtpServer(db, False)
            Dim id As Integer = Alarm(db, User(db), "Scadenza ricorso", Now.AddMinutes(30), "1h", sendMail:=True)
            Ui.Run(Sub()
                       Open()
                       ' Leaves three seconds for the due reminder to try sending.
                       Ui.Pump(3000)
                   End Sub)
            Assert.Single(Ui.Messages)
            ' The failure must be logged with the sending method's name in front of the message
            ' text.
            Assert.Contains("SendMailMessage: " & Ui.Messages(0), File.ReadAllText(Log))
            ' A failed send leaves IsInviato at 0.
            Assert.Equal(False, db.Sql("SELECT IsInviato FROM Allarmi WHERE ID_Allarme=@p0", id))
        End Using
    End Sub

    <Fact>
    Public Sub AnteprimaPreviewsTheShownAlarms()
        Using db As New Forum32
            Alarm(db, User(db), "Udienza Rossi", Today.AddHours(10))
            Dim text As String = Nothing
            Ui.Run(Sub()
                       Dim f As frmMain = Open()
                       ' Started before the click, the timer looks for the preview window every
                       ' 100 ms. It stops at its first hit, so the text is read and the window
                       ' closed only once.
                       Dim tm As New Timer With {.Interval = 100}
                       AddHandler tm.Tick, Sub()
                                               Dim p As Form = Application.OpenForms("frmPreview")
                                               If p Is Nothing Then Return
                                               tm.Stop()
                                               text = p.Controls("txtPreview").Text
                                               p.Close()
                                           End Sub
                       tm.Start()
                       f.cmdPreview.PerformClick()
                   End Sub)
            ' Checked after Ui.Run has returned, from the text taken before the preview closed.
            Assert.Contains("avv", text)
            Assert.Contains("Udienza Rossi", text)
        End Using
    End Sub

    ''' <summary>Main -tray: only the icon; the hidden window still mails due reminders; Apri shows it, closing hides it, Esci ends the program.</summary>
    <Fact>
    Public Sub TrayStartKeepsRemindersRunningUntilEsci()
        Using db As New Forum32
            SmtpServer(db, True)
            Dim id As Integer = Alarm(db, User(db), "Scadenza ricorso", Now.AddMinutes(30), "1h", sendMail:=True)
            Dim ctx As LegalNotes.AppContext = Nothing
            Dim seen As New List(Of Boolean)
            Dim failure As Exception = Nothing
            Ui.Run(Sub()
                       ' Main runs its own message loop, so the test's steps run from this
                       ' one-shot Tick inside that loop.
                       Dim tm As New Timer With {.Interval = 100}
                       AddHandler tm.Tick, Sub()
                                               tm.Stop()
                                               ' Mono keeps the running context on its internal
                                               ' MWFThread. Reading Current from it gives the
                                               ' LegalNotes.AppContext that Main started.
                                               ctx = GetType(Application).GetNestedType("MWFThread", BindingFlags.NonPublic).GetProperty("Current").GetValue(Nothing).Context
                                               Try
                                                   ' The first two entries are the icon visible (True)
                                                   ' and the window hidden (False).
                                                   seen.AddRange({ctx.NotifyIcon1.Visible, ctx.frm.Visible})
                                                   ' Waits up to ten seconds for the hidden window's
                                                   ' reminder mail.
                                                   For i As Integer = 1 To 50
                                                       If Mails().Length > 0 Then Exit For
                                                       Ui.Pump(200)
                                                   Next
                                                   ctx.mnuApri.PerformClick()
                                                   seen.Add(ctx.frm.Visible)
                                                   ' Closing must hide the window and not dispose it,
                                                   ' giving False and False.
                                                   ctx.frm.Close()
                                                   seen.AddRange({ctx.frm.Visible, ctx.frm.IsDisposed})
                                                   AddHandler ctx.ThreadExit, Sub() seen.Add(True)
                                                   ' ThreadExit fires during Esci, so True comes before
                                                   ' the icon's False and the form's IsDisposed True.
                                                   ctx.mnuEsci.PerformClick()
                                                   seen.AddRange({ctx.NotifyIcon1.Visible, ctx.frm.IsDisposed})
                                               Catch ex As Exception
                                                   ' Kept for assertion after Main returns, so that the
                                                   ' exit below still runs.
                                                   failure = ex
                                               End Try
                                               ' Mono posts the quit of a context without a main form to the thread that first used Windows Forms: send it through a window of this one.
                                               Dim q As New Form
                                               ' Reading Handle creates the window on this thread.
                                               ' With it as MainForm, ExitThread ends the loop that
                                               ' Main is running.
                                               If q.Handle <> IntPtr.Zero Then ctx.MainForm = q
                                               ctx.ExitThread()
                                           End Sub
                       tm.Start()
                       ' Returns only when the context's loop ends.
                       LegalNotes.Main.Main(New String() {"-TRAY"})
                   End Sub)
            Assert.Null(failure)
            ' Take(8) ignores any entries added if the final ExitThread raises ThreadExit again.
            Assert.Equal({True, False, True, False, False, True, False, True}, seen.Take(8))
            Assert.Contains("To: avv@studio.test", Mails().Single())
            Assert.Equal(True, db.Sql("SELECT IsInviato FROM Allarmi WHERE ID_Allarme=@p0", id))
        End Using
    End Sub
End Class
