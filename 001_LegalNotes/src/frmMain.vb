' Shows active alarm rows as appointments in a DevExpress scheduler, grouped by user, and emails a
' user when one of their reminders fires. SettaAllarmi loads the Allarmi and Utenti tables into
' one DataSet over the shared connection. It maps their columns to the scheduler, builds the
' adapter's insert, update and delete commands and turns each row's TimeSpan text into a reminder.
' Each insert, change or delete in the scheduler storage is written back through that same
' adapter. When a reminder fires, the SMTP settings are read from ConfigAllarmi, the user's
' address is looked up and the row is marked as sent after a successful mail.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Net.Mail

Public Class frmMain
    ''' <summary>
    ''' Holds both the Allarmi and Utenti tables; each SettaAllarmi call replaces it with a new
    ''' DataSet, so the binding sources are pointed at the new one every time.
    ''' </summary>
    Dim AllarmiDataset As DataSet
    Dim AllarmiDAdapter As SqlDataAdapter
    ''' <summary>
    ''' Shared by all the database work in this form; SettaAllarmi replaces it with a new connection
    ''' on each call.
    ''' </summary>
    Public dbConn As SqlConnection
    ''' <summary>
    ''' Keys HostSMTP, SMTPPassword, SMTPPort, MailAddress and SSL, filled by ReadHostSMTP and read
    ''' by the reminder and mail code.
    ''' </summary>
    Dim SMTPMail As New Hashtable

    Public clsBase As New clsLegalBase

    Public Sub New()
        Dim currentDomain As AppDomain = AppDomain.CurrentDomain
        ' Registered before InitializeComponent, so unhandled exceptions from then on go to
        ' Main.GestoreEccezioni.
        AddHandler currentDomain.UnhandledException, AddressOf Main.GestoreEccezioni
        ' Initialize and prepare your form components for execution here.
        InitializeComponent()

        ' Add custom code after the call to InitializeComponent.
        SettaAllarmi("")
    End Sub

    Private Sub ReadHostSMTP()
        Dim cmdSegnalazione As New SqlCommand("SELECT HostSMTP,SMTPPassword,SMTPPort,MailAddress,isSSL FROM ConfigAllarmi ", dbConn)
        Dim myReader As SqlDataReader

        Try
            dbConn.Open()
            myReader = cmdSegnalazione.ExecuteReader()
            ' Cleared first because each reminder alert reads the settings again. Hashtable.Add
            ' refuses a key already present, so only a ConfigAllarmi table with one row loads
            ' without error; with a second row the next Add throws, the catch logs it and the
            ' first row's values stay. With no rows the table stays empty.
            SMTPMail.Clear()
            While myReader.Read
                SMTPMail.Add("HostSMTP", myReader(0).ToString)
                SMTPMail.Add("SMTPPassword", myReader(1).ToString)
                SMTPMail.Add("SMTPPort", myReader(2).ToString)
                SMTPMail.Add("MailAddress", myReader(3).ToString)
                SMTPMail.Add("SSL", myReader(4).ToString)
            End While

            dbConn.Close()

        Catch ex As Exception
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
            CreaLogFile("ReadHostSMTP: " & ex.Message)

        End Try
    End Sub


    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub


    ''' <summary>
    ''' After an insert, reads the identity that this connection's insert made (@@IDENTITY, not the
    ''' table-wide IDENT_CURRENT, which may be another user's newer row) and writes it into
    ''' ID_Allarme. Later updates or deletes of that row then target the right record.
    ''' </summary>
    Private Sub AllarmiDAdapter_RowUpdated(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlRowUpdatedEventArgs)
        ' In the case of an insert, 
        ' add the new identity to the DataTable.
        If (e.Status = UpdateStatus.Continue AndAlso _
            e.StatementType = StatementType.Insert) Then

            ' Get the new ID and add it to the DataRow.
            Dim newID As Integer = 0
            ' Runs on dbConn, which the adapter holds open while Update runs, so it sees the last
            ' insert of the same session.
            Using idCmd As New SqlCommand( _
                "SELECT @@IDENTITY", dbConn)
                newID = Convert.ToInt32(idCmd.ExecuteScalar)
            End Using
            e.Row("ID_Allarme") = newID
        End If
    End Sub


    Private Sub OnApptChangedInsertedDeleted(ByVal sender As Object, ByVal e As DevExpress.XtraScheduler.PersistentObjectsEventArgs) Handles SchedulerStorage1.AppointmentsChanged, SchedulerStorage1.AppointmentsInserted, SchedulerStorage1.AppointmentsDeleted
        ' With this set, a failing row only gets a RowError and the remaining changed rows are
        ' still sent. Each RowError is then logged and shown, so a refused edit is not lost unseen.
        AllarmiDAdapter.ContinueUpdateOnError = True
        AllarmiDAdapter.Update(AllarmiDataset.Tables("Allarmi"))
        ' GetErrors returns only the rows that the update marked with a RowError; with no failure
        ' the loop does nothing.
        For Each r As DataRow In AllarmiDataset.Tables("Allarmi").GetErrors()
            CreaLogFile("OnApptChangedInsertedDeleted: " & r.RowError)
            MessageBox.Show(r.RowError)
        Next
    End Sub

    Private Sub SettaAllarmi(ByVal szFilter As String)
        Dim szUtenti As String = clsBase.FiltroVisualizzazioneAdempimenti(0)
        Try
            ' In VB an empty string compares equal to Nothing, so an empty or Nothing result adds
            ' no user condition and all users' alarms are loaded.
            If szUtenti <> Nothing Then szUtenti = " AND R_IDUtente=" & szUtenti
            AllarmiDataset = New DataSet()
            Dim szSql As String = "SELECT * FROM Allarmi WHERE IsAttivato='True' " & szUtenti
            ' szFilter is appended as raw SQL text after the user condition, so it must begin with
            ' its own AND; every caller here passes an empty string.
            szSql = szSql & szFilter

            SchedulerControl1.GroupType = DevExpress.XtraScheduler.SchedulerGroupType.Resource
            SchedulerControl1.Start = Now()

            ' A new connection, DataSet and adapter are built on every call, so a reload drops row
            ' edits not yet saved and the previous adapter is no longer used.
            dbConn = New SqlConnection(clsBase.StringaConnessione)

            dbConn.Open()

            AllarmiDAdapter = New SqlDataAdapter(szSql, dbConn)
            AddHandler AllarmiDAdapter.RowUpdated, AddressOf Me.AllarmiDAdapter_RowUpdated
            'Fill the dataset
            AllarmiDAdapter.Fill(AllarmiDataset, "Allarmi")

            Dim UtentiDAdapter As New SqlDataAdapter("SELECT * FROM Utenti", dbConn)
            UtentiDAdapter.Fill(AllarmiDataset, "Utenti")

            Me.appointmentsBS.DataSource = AllarmiDataset
            Me.appointmentsBS.DataMember = "Allarmi"
            Me.appointmentsBS.Position = 0

            Me.utentiBS.DataSource = AllarmiDataset
            Me.utentiBS.DataMember = "Utenti"
            Me.utentiBS.Position = 0

            ' The storage reads appointments through appointmentsBS and resources through
            ' utentiBS; ResourceId R_IDUtente ties each alarm to the user with the matching
            ' ID_Utente, which gives the grouping by user.
            Me.SchedulerStorage1.Appointments.DataSource = Me.appointmentsBS
            Me.SchedulerStorage1.Resources.DataSource = Me.utentiBS
            'Appointment Mapping
            With SchedulerStorage1.Appointments.Mappings
                .AllDay = "AllDay"
                .Description = "Descrizione"
                .End = "EndTime"
                .Label = "Etichetta"
                .Location = "Location"
                .RecurrenceInfo = "RecurrenceInfo"
                .ReminderInfo = "ReminderInfo"
                .Start = "StartTime"
                .Status = "Stato"
                .Subject = "Oggetto"
                .Type = "EventType"
                .ResourceId = "R_IDUtente"

            End With
            'Resource Mapping
            With SchedulerStorage1.Resources.Mappings
                .Id = "ID_Utente"
                .Caption = "NomeUtente"
            End With

            ' The builder derives the insert, update and delete statements from the SELECT above,
            ' so that query has to stay on the single table Allarmi and return its key column.
            Dim cs As New SqlCommandBuilder(AllarmiDAdapter)

            AllarmiDAdapter.InsertCommand = cs.GetInsertCommand
            AllarmiDAdapter.DeleteCommand = cs.GetDeleteCommand
            AllarmiDAdapter.UpdateCommand = cs.GetUpdateCommand

            dbConn.Close()

            Dim app As DataRowView
            '---
            For i As Integer = 0 To SchedulerStorage1.Appointments.Count - 1
                app = DirectCast(SchedulerStorage1.Appointments(i).GetRow(SchedulerStorage1), DataRowView)
                app.DataView.AllowEdit = True
                ' Only rows with a TimeSpan text and ReminderIsSet empty or 0 get a reminder;
                ' setting ReminderIsSet to 1 stops a later load from setting it up again. The
                ' edited row stays in the DataSet and reaches the database only on the next
                ' adapter Update.
                If Not app.Row("TimeSpan") Is DBNull.Value Then
                    If app.Row("ReminderIsSet") Is DBNull.Value OrElse app.Row("ReminderIsSet") = 0 Then
                        SchedulerStorage1.Appointments(i).HasReminder = True
                        SchedulerStorage1.Appointments(i).Reminder.TimeBeforeStart = SettaIntervalloAllarmi(app.Row("TimeSpan"))
                        '
                        app.BeginEdit()
                        app.Row("ReminderIsSet") = 1
                        app.EndEdit()
                        '
                    End If
                End If
            Next
            '---------------
        Catch ex As Exception
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
            CreaLogFile("SettaAllarmi: " & ex.Message)
        End Try
    End Sub


    Private Sub AggiornaAllarmi()
        SchedulerStorage1.RefreshData()

    End Sub

    Private Function SettaIntervalloAllarmi(ByVal szVal As String) As TimeSpan
        Dim nIntervallo As Integer
        Dim szTipo As String
        Dim tsTempoInterval = New TimeSpan()

        ' The last character is the unit and the rest the amount: "2w" gives 14 days, "3d" 3 days,
        ' "45m" 45 minutes, "6h" 6 hours. Any other unit leaves a zero TimeSpan, and Val gives 0
        ' for a non-numeric amount. An empty string makes Mid throw, since its start would be 0.
        szTipo = Mid(szVal, Len(szVal), 1)
        szVal = Mid(szVal, 1, Len(szVal) - 1)
        Select Case szTipo
            Case "w"
                ' Val returns a Double that is rounded to an Integer on assignment, so "1.5w"
                ' gives 10.5, rounded to 10 days.
                nIntervallo = Val(szVal) * 7
                tsTempoInterval = TimeSpan.FromDays(nIntervallo)
            Case "d"
                nIntervallo = Val(szVal)
                tsTempoInterval = TimeSpan.FromDays(nIntervallo)
            Case "m"
                nIntervallo = Val(szVal)
                tsTempoInterval = TimeSpan.FromMinutes(nIntervallo)
            Case "h"
                nIntervallo = Val(szVal)
                tsTempoInterval = TimeSpan.FromHours(nIntervallo)
        End Select

        Return tsTempoInterval
    End Function

    Private Sub SchedulerStorage1_ReminderAlert(ByVal sender As Object, ByVal e As DevExpress.XtraScheduler.ReminderEventArgs) Handles SchedulerStorage1.ReminderAlert
        Dim apt As DevExpress.XtraScheduler.Appointment
        Dim app As DataRowView
        Try
            ReadHostSMTP()
            ' With an empty settings table HostSMTP is Nothing, which VB compares equal to "", so
            ' no mail is sent.
            If SMTPMail("HostSMTP") <> "" Then

                For k As Integer = 0 To e.AlertNotifications.Count - 1
                    apt = e.AlertNotifications(k).Reminder.Appointment
                    app = DirectCast(apt.GetRow(SchedulerStorage1), DataRowView)
                    app.DataView.AllowEdit = True
                    If Not IsDBNull(app.Row("SendMail")) Then
                        If app.Row("SendMail") = True Then
                            ' IsInviato stops a reminder that fires again from mailing the user a
                            ' second time.
                            If app.Row("IsInviato") = False Then
                                dbConn.Open()
                                Dim cmdSegnalazione As New SqlCommand("SELECT emailute FROM Utenti WHERE id_utente=@IDUtente", dbConn)
                                cmdSegnalazione.Parameters.AddWithValue("@IDUtente", app.Row("R_IDUtente"))
                                Try
                                    Dim myReader As SqlDataReader
                                    myReader = cmdSegnalazione.ExecuteReader
                                    Dim szEmail As String = ""
                                    While myReader.Read
                                        ' If several Utenti rows match, the last one read gives
                                        ' the address.
                                        szEmail = myReader("emailute").ToString
                                    End While
                                    myReader.Close()

                                    If szEmail <> "" Then
                                        If SendEmailMessage(SMTPMail("MailAddress"), szEmail, app.Row("Oggetto").ToString, app.Row("Descrizione").ToString, "") = True Then
                                            ' The loaded row is marked and saved first, so that a
                                            ' later alert does not send the mail again and a later
                                            ' edit of the row still matches the database.
                                            app.Row("IsInviato") = True
                                            ' Update runs on dbConn, which is already open here,
                                            ' so the adapter leaves it open for the UPDATE command
                                            ' below. The handler does not use its event argument,
                                            ' so Nothing is passed.
                                            OnApptChangedInsertedDeleted(Me, Nothing)
                                            cmdSegnalazione.CommandText = "UPDATE Allarmi SET IsInviato=1  WHERE id_Allarme=@IDAllarme"
                                            cmdSegnalazione.Parameters.Clear()
                                            cmdSegnalazione.Parameters.AddWithValue("@IDAllarme", app.Row("Id_Allarme"))
                                            ' This marks the database row also when the save
                                            ' above was refused.
                                            cmdSegnalazione.ExecuteScalar()

                                        End If

                                    End If

                                Finally
                                    ' Runs whether or not a mail was sent, so the command is
                                    ' disposed on every path through the inner block.
                                    If Not cmdSegnalazione Is Nothing Then cmdSegnalazione.Dispose()

                                End Try

                                dbConn.Close()
                            End If
                        End If
                    End If
                Next

            End If
        Catch ex As Exception
            CreaLogFile("ReminderAlert: " & ex.Message)
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Function SendEmailMessage(ByVal strFrom As String, _
                   ByVal strTo As String, ByVal strSubject As String, _
                   ByVal strMessage As String, ByVal file As String) As Boolean

        Try
            Dim SendMailMessage As New MailMessage(New _
                System.Net.Mail.MailAddress(strFrom.Trim), _
                New System.Net.Mail.MailAddress(strTo))

            SendMailMessage.BodyEncoding = System.Text.Encoding.Default

            SendMailMessage.Subject = strSubject.Trim
            SendMailMessage.Body = strMessage.Trim() & vbCrLf
            SendMailMessage.Priority = MailPriority.High
            SendMailMessage.IsBodyHtml = True

            ' Callers here pass an empty path, so no attachment is added.
            If Not file = "" Then

                Dim msAttachment As New Attachment(file)

                SendMailMessage.Attachments.Add(msAttachment)

            End If


            Dim SMTPInstance As New SmtpClient()

            ' The sender address doubles as the SMTP user name, paired with the stored password.
            SMTPInstance.Credentials = New _
                    System.Net.NetworkCredential(strFrom.Trim, CStr(SMTPMail("SMTPPassword")))

            SMTPInstance.Host = SMTPMail("HostSMTP")
            ' CInt throws on an empty or non-numeric port; the catch then logs, shows the message
            ' and returns False, so the row stays unsent.
            SMTPInstance.Port = CInt(SMTPMail("SMTPPort"))
            ' SSL is turned off only for the exact text "False", which is how a bit column prints;
            ' any other value, empty included, turns it on.
            If SMTPMail("SSL") = "False" Then
                SMTPInstance.EnableSsl = False
            Else
                SMTPInstance.EnableSsl = True
            End If

            SMTPInstance.Send(SendMailMessage)
            SMTPInstance.Dispose()
            SendMailMessage.Dispose()

            ' True is returned only after Send has finished without throwing; the reminder code
            ' marks the row as sent only on True.
            Return True

        Catch ex As Exception
            CreaLogFile("SendMailMessage: " & ex.Message)
            MessageBox.Show(ex.Message)
            Return False

        End Try
    End Function


    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        ' Using disposes the report once the preview dialog closes; the report takes its
        ' appointments from the scheduler control as it is shown.
        Using report As New DailyReport
            report.SchedulerAdapter.SetSourceObject(SchedulerControl1)
            report.ShowPreviewDialog()
        End Using
    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Loads again once the form is visible, after the load done in the constructor.
        SettaAllarmi("")
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        ' Reloads everything from the database with no extra filter.
        SettaAllarmi("")

    End Sub
End Class
