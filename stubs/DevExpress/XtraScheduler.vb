' Stand-in for DevExpress XtraScheduler (the scheduler control and its storage, the date
' navigator, the ribbon view selector and navigator, the resources combo and the scheduler report)
' and for XtraEditors' PanelControl, which no registry serves. Called members only (LegalNotes,
' 001), no calendar renderer: the control lists, as lines of text, the appointments of its visible
' interval, grouped by resource. The storage reads and writes the bound rows through its Mappings.
' The user edits in the list: a double-click on an appointment opens AppointmentForm (subject,
' start, end), on a user's line adds one through the same form, and the Delete key removes the
' selected one; these go through Appointment's setters and Appointments.Add/Remove, which raise
' AppointmentsChanged/Inserted/Deleted. A reminder is kept in the ReminderInfo field as
' <Reminder TimeBeforeStart="d.hh:mm:ss"/>; a timer raises ReminderAlert once for each reminder
' whose time (start minus TimeBeforeStart) has come, counted again after each reload.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Linq

Namespace DevExpress.XtraScheduler

    ''' <summary>
    ''' Imitates the scheduler's data binding and navigation with plain WinForms controls.
    ''' AppointmentStorage wraps each bound row in an Appointment kept under the row's key, which is
    ''' the DataRow behind a DataRowView. An edit or a list change therefore rebuilds only the
    ''' ordered list, while the Appointment objects and their reminders' Alerted flags last until a
    ''' Reset or RefreshData. The storage turns list changes and appointment edits into DataChanged;
    ''' SchedulerControl answers it by redrawing at most once per message, and only after its handle
    ''' exists. Each redraw raises Changed, which the date navigator and the resources combo follow,
    ''' and the ribbon controllers reach only the ribbon items that exist when the ribbon or the
    ''' scheduler is set.
    ''' </summary>
    Public Enum SchedulerViewType
        Day
        WorkWeek
        Week
        Month
        Timeline
    End Enum

    Public Enum SchedulerGroupType
        None
        Resource
    End Enum

    Public Class TimeRuler
    End Class

    Public Class PersistentObjectsEventArgs
        Inherits EventArgs
    End Class

    Public Class AppointmentMappings
        Public AllDay, Description, [End], Label, Location, RecurrenceInfo, ReminderInfo, Start, Status, Subject, Type, ResourceId As String
    End Class

    Public Class ResourceMappings
        Public Id, Caption As String
    End Class

    Public Class Reminder
        Public ReadOnly Appointment As Appointment
        Friend Alerted As Boolean

        Friend Sub New(ByVal apt As Appointment)
            Appointment = apt
        End Sub

        Public Property TimeBeforeStart As TimeSpan
            Get
                Return Appointment.ReminderTime().GetValueOrDefault()
            End Get
            Set(ByVal value As TimeSpan)
                Alerted = False
                Appointment.SetReminder(value)
            End Set
        End Property

        Public ReadOnly Property AlertTime As Date
            Get
                Return Appointment.Start - TimeBeforeStart
            End Get
        End Property
    End Class

    Public Class ReminderAlertNotification
        Public ReadOnly Reminder As Reminder
        Friend Sub New(ByVal r As Reminder)
            Reminder = r
        End Sub
    End Class

    Public Class ReminderEventArgs
        Inherits EventArgs
        Public ReadOnly AlertNotifications As New List(Of ReminderAlertNotification)
    End Class

    ''' <summary>One bound row seen through the storage's mappings; a new one keeps its values until it is added.</summary>
    Public Class Appointment
        Private ReadOnly mStorage As SchedulerStorage
        Friend Row As Object
        Private ReadOnly mValues As New Dictionary(Of String, Object)
        Private mReminder As Reminder

        Friend Sub New(ByVal storage As SchedulerStorage, ByVal row As Object)
            mStorage = storage
            Me.Row = row
        End Sub

        ''' <summary>
        ''' The storage argument is ignored here: the row returned is simply the one this
        ''' appointment was read from or added as, while the library looks the row up in the given
        ''' storage.
        ''' </summary>
        Public Function GetRow(ByVal storage As SchedulerStorage) As Object
            Return Row
        End Function

        Friend Function GetField(ByVal key As String) As Object
            If Row Is Nothing Then Return If(mValues.ContainsKey(key), mValues(key), Nothing)
            Dim pd As PropertyDescriptor = mStorage.Appointments.Field(Row, key)
            If pd Is Nothing Then Return Nothing
            Dim v As Object = pd.GetValue(Row)
            Return If(v Is DBNull.Value, Nothing, v)
        End Function

        Friend Sub WriteField(ByVal key As String, ByVal value As Object)
            If Row Is Nothing Then
                mValues(key) = value
                Return
            End If
            Dim pd As PropertyDescriptor = mStorage.Appointments.Field(Row, key)
            If pd Is Nothing Then Return
            pd.SetValue(Row, If(value, DBNull.Value))
            Dim ed As IEditableObject = TryCast(Row, IEditableObject)
            If ed IsNot Nothing Then ed.EndEdit()
        End Sub

        Private Sub SetField(ByVal key As String, ByVal value As Object)
            WriteField(key, value)
            If Row IsNot Nothing Then mStorage.OnAppointmentsChanged()
        End Sub

        Public Property Subject As String
            Get
                Return Convert.ToString(GetField("Subject"))
            End Get
            Set(ByVal value As String)
                SetField("Subject", value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return Convert.ToString(GetField("Description"))
            End Get
            Set(ByVal value As String)
                SetField("Description", value)
            End Set
        End Property

        Public Property Location As String
            Get
                Return Convert.ToString(GetField("Location"))
            End Get
            Set(ByVal value As String)
                SetField("Location", value)
            End Set
        End Property

        Public Property Start As Date
            Get
                Return Convert.ToDateTime(GetField("Start"))
            End Get
            Set(ByVal value As Date)
                SetField("Start", value)
            End Set
        End Property

        Public Property [End] As Date
            Get
                Return Convert.ToDateTime(GetField("End"))
            End Get
            Set(ByVal value As Date)
                SetField("End", value)
            End Set
        End Property

        Public Property AllDay As Boolean
            Get
                Return Convert.ToBoolean(GetField("AllDay"))
            End Get
            Set(ByVal value As Boolean)
                SetField("AllDay", value)
            End Set
        End Property

        Public Property ResourceId As Object
            Get
                Return GetField("ResourceId")
            End Get
            Set(ByVal value As Object)
                SetField("ResourceId", value)
            End Set
        End Property

        ''' <summary>The TimeBeforeStart kept in ReminderInfo; Nothing when there is no reminder.</summary>
        Friend Function ReminderTime() As TimeSpan?
            Dim info As String = Convert.ToString(GetField("ReminderInfo"))
            If info = "" Then Return Nothing
            Try
                Dim doc As New Xml.XmlDocument
                doc.LoadXml(info)
                Dim a As Xml.XmlNode = doc.SelectSingleNode("//@TimeBeforeStart")
                If a Is Nothing Then Return Nothing
                Return TimeSpan.Parse(a.Value, CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Friend Sub SetReminder(ByVal value As TimeSpan?)
            SetField("ReminderInfo", If(value.HasValue, "<Reminder TimeBeforeStart=""" & value.Value.ToString("c") & """/>", Nothing))
        End Sub

        Public Property HasReminder As Boolean
            Get
                Return ReminderTime().HasValue
            End Get
            Set(ByVal value As Boolean)
                If value = HasReminder Then Return
                SetReminder(If(value, TimeSpan.FromMinutes(15), New TimeSpan?))
            End Set
        End Property

        Public ReadOnly Property Reminder As Reminder
            Get
                If Not HasReminder Then Return Nothing
                If mReminder Is Nothing Then mReminder = New Reminder(Me)
                Return mReminder
            End Get
        End Property
    End Class

    ''' <summary>The appointments of the rows of DataSource, in their order.</summary>
    Public Class AppointmentStorage
        Public ReadOnly Mappings As New AppointmentMappings
        Private ReadOnly mStorage As SchedulerStorage
        Private mDataSource As Object
        Private mList As List(Of Appointment)
        Private ReadOnly mKnown As New Dictionary(Of Object, Appointment)

        Friend Sub New(ByVal storage As SchedulerStorage)
            mStorage = storage
        End Sub

        Public Property DataSource As Object
            Get
                Return mDataSource
            End Get
            Set(ByVal value As Object)
                mStorage.Listen(mDataSource, value)
                mDataSource = value
                Reload()
            End Set
        End Property

        Friend Sub Reload()
            mList = Nothing
            mKnown.Clear()
        End Sub

        Friend Sub Invalidate()
            mList = Nothing
        End Sub

        Friend Function BoundList() As IList
            If mDataSource Is Nothing Then Return New ArrayList
            Return ListBindingHelper.GetList(mDataSource)
        End Function

        Friend Function Field(ByVal row As Object, ByVal key As String) As PropertyDescriptor
            Dim name As String = CallByName(Mappings, key, CallType.Get)
            If String.IsNullOrEmpty(name) Then Return Nothing
            Return TypeDescriptor.GetProperties(row).Find(name, True)
        End Function

        Private Shared Function KeyOf(ByVal row As Object) As Object
            Return If(TypeOf row Is DataRowView, CType(row, DataRowView).Row, row)
        End Function

        Private Function Items() As List(Of Appointment)
            If mList Is Nothing Then
                mList = New List(Of Appointment)
                For Each row As Object In BoundList()
                    Dim key As Object = KeyOf(row)
                    If Not mKnown.ContainsKey(key) Then mKnown(key) = New Appointment(mStorage, row)
                    mKnown(key).Row = row
                    mList.Add(mKnown(key))
                Next
            End If
            Return mList
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Items().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Appointment
            Get
                Return Items()(index)
            End Get
        End Property

        ''' <summary>Adds a row for apt to the bound list, writes apt's values into it and raises AppointmentsInserted.</summary>
        Public Sub Add(ByVal apt As Appointment)
            Dim values As New Dictionary(Of String, Object)
            For Each key As String In New String() {"Subject", "Description", "Location", "Start", "End", "AllDay", "ResourceId", "ReminderInfo"}
                values(key) = apt.GetField(key)
            Next
            Dim row As Object = CType(BoundList(), IBindingList).AddNew()
            apt.Row = row
            For Each kv As KeyValuePair(Of String, Object) In values
                If kv.Value IsNot Nothing Then apt.WriteField(kv.Key, kv.Value)
            Next
            Dim ed As IEditableObject = TryCast(row, IEditableObject)
            If ed IsNot Nothing Then ed.EndEdit()
            mKnown(KeyOf(row)) = apt
            Invalidate()
            mStorage.OnAppointmentsInserted()
        End Sub

        ''' <summary>Removes apt's row from the bound list and raises AppointmentsDeleted.</summary>
        Public Sub Remove(ByVal apt As Appointment)
            BoundList().Remove(apt.Row)
            Invalidate()
            mStorage.OnAppointmentsDeleted()
        End Sub
    End Class

    Public Class Resource
        Public ReadOnly Id As Object
        Public ReadOnly Caption As String

        Friend Sub New(ByVal id As Object, ByVal caption As String)
            Me.Id = id
            Me.Caption = caption
        End Sub

        Public Overrides Function ToString() As String
            Return Caption
        End Function
    End Class

    Public Class ResourceStorage
        Public ReadOnly Mappings As New ResourceMappings
        Private ReadOnly mStorage As SchedulerStorage
        Private mDataSource As Object

        Friend Sub New(ByVal storage As SchedulerStorage)
            mStorage = storage
        End Sub

        Public Property DataSource As Object
            Get
                Return mDataSource
            End Get
            Set(ByVal value As Object)
                mStorage.Listen(mDataSource, value)
                mDataSource = value
            End Set
        End Property

        ''' <summary>One resource for each bound row, read through the mappings; none while Id is not mapped.</summary>
        Friend Function Items() As List(Of Resource)
            Dim list As New List(Of Resource)
            If mDataSource Is Nothing OrElse String.IsNullOrEmpty(Mappings.Id) Then Return list
            For Each row As Object In ListBindingHelper.GetList(mDataSource)
                Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(row)
                Dim id As PropertyDescriptor = props.Find(Mappings.Id, True)
                If id Is Nothing Then Continue For
                Dim caption As PropertyDescriptor = If(String.IsNullOrEmpty(Mappings.Caption), Nothing, props.Find(Mappings.Caption, True))
                list.Add(New Resource(id.GetValue(row), If(caption Is Nothing, "", Convert.ToString(caption.GetValue(row)))))
            Next
            Return list
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Items().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Resource
            Get
                Return Items()(index)
            End Get
        End Property
    End Class

    Public Class SchedulerStorage
        Inherits Component
        Implements ISupportInitialize

        Public ReadOnly Appointments As AppointmentStorage
        Public ReadOnly Resources As ResourceStorage
        Public Event AppointmentsChanged(ByVal sender As Object, ByVal e As PersistentObjectsEventArgs)
        Public Event AppointmentsInserted(ByVal sender As Object, ByVal e As PersistentObjectsEventArgs)
        Public Event AppointmentsDeleted(ByVal sender As Object, ByVal e As PersistentObjectsEventArgs)
        Public Event ReminderAlert(ByVal sender As Object, ByVal e As ReminderEventArgs)
        ''' <summary>Raised when the rows, the appointments or the resources change.</summary>
        Friend Event DataChanged As EventHandler
        Private WithEvents mTimer As New Timer With {.Interval = 1000, .Enabled = True}

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
            Appointments = New AppointmentStorage(Me)
            Resources = New ResourceStorage(Me)
        End Sub

        Friend Sub Listen(ByVal oldSource As Object, ByVal newSource As Object)
            If TypeOf oldSource Is IBindingList Then RemoveHandler CType(oldSource, IBindingList).ListChanged, AddressOf List_ListChanged
            If TypeOf newSource Is IBindingList Then AddHandler CType(newSource, IBindingList).ListChanged, AddressOf List_ListChanged
            RaiseEvent DataChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub List_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            If e.ListChangedType = ListChangedType.Reset Then
                Appointments.Reload()
            Else
                Appointments.Invalidate()
            End If
            RaiseEvent DataChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Reads the bound rows again.</summary>
        Public Sub RefreshData()
            Appointments.Reload()
            RaiseEvent DataChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>A new appointment, not yet in the storage: set its values, then Appointments.Add it.</summary>
        Public Function CreateAppointment() As Appointment
            Return New Appointment(Me, Nothing)
        End Function

        Friend Sub OnAppointmentsChanged()
            RaiseEvent DataChanged(Me, EventArgs.Empty)
            RaiseEvent AppointmentsChanged(Me, New PersistentObjectsEventArgs)
        End Sub

        Friend Sub OnAppointmentsInserted()
            RaiseEvent DataChanged(Me, EventArgs.Empty)
            RaiseEvent AppointmentsInserted(Me, New PersistentObjectsEventArgs)
        End Sub

        Friend Sub OnAppointmentsDeleted()
            RaiseEvent DataChanged(Me, EventArgs.Empty)
            RaiseEvent AppointmentsDeleted(Me, New PersistentObjectsEventArgs)
        End Sub

        Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
            Dim args As New ReminderEventArgs
            For i As Integer = 0 To Appointments.Count - 1
                Dim r As Reminder = Appointments(i).Reminder
                If r Is Nothing OrElse r.Alerted OrElse r.AlertTime > Now Then Continue For
                r.Alerted = True
                args.AlertNotifications.Add(New ReminderAlertNotification(r))
            Next
            If args.AlertNotifications.Count > 0 Then RaiseEvent ReminderAlert(Me, args)
        End Sub

        ''' <summary>
        ''' Empty here, so properties set between BeginInit and EndInit take effect at once; the
        ''' library's components hold back such updates until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then mTimer.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>A view's settings; Scales are the time cells that zooming steps through (none for Week and Month).</summary>
    Public Class SchedulerViewBase
        ''' <summary>
        ''' Neither ResourcesPerPage nor TimeRulers is ever read in this stub, so they change
        ''' nothing in the list; in the library they limit how many resources a page shows and add
        ''' time rulers to the day views.
        ''' </summary>
        Public ResourcesPerPage As Integer
        Public ReadOnly TimeRulers As New List(Of TimeRuler)
        Friend ReadOnly Type As SchedulerViewType
        Friend ReadOnly Scales As TimeSpan()
        Friend ScaleIndex As Integer = 1

        Friend Sub New(ByVal type As SchedulerViewType, ByVal ParamArray scales As TimeSpan())
            Me.Type = type
            Me.Scales = scales
        End Sub

        ''' <summary>The interval shown around the day start: its first day (Monday for weeks) and the moment after it.</summary>
        Friend Function Interval(ByVal start As Date) As Date()
            If Type <> SchedulerViewType.Timeline Then start = start.Date
            Dim monday As Date = start.AddDays(-((start.DayOfWeek + 6) Mod 7))
            Select Case Type
                Case SchedulerViewType.Day : Return New Date() {start, start.AddDays(1)}
                Case SchedulerViewType.WorkWeek : Return New Date() {monday, monday.AddDays(5)}
                Case SchedulerViewType.Week : Return New Date() {monday, monday.AddDays(7)}
                Case SchedulerViewType.Month : Return New Date() {start.AddDays(1 - start.Day), start.AddDays(1 - start.Day).AddMonths(1)}
                Case Else : Return New Date() {start, start.Add(TimeSpan.FromTicks(Scales(ScaleIndex).Ticks * 10))}
            End Select
        End Function
    End Class

    Public Class SchedulerViewRepository
        Public ReadOnly DayView As New SchedulerViewBase(SchedulerViewType.Day, TimeSpan.FromMinutes(60), TimeSpan.FromMinutes(30), TimeSpan.FromMinutes(15), TimeSpan.FromMinutes(10), TimeSpan.FromMinutes(5))
        Public ReadOnly WorkWeekView As New SchedulerViewBase(SchedulerViewType.WorkWeek, TimeSpan.FromMinutes(60), TimeSpan.FromMinutes(30), TimeSpan.FromMinutes(15), TimeSpan.FromMinutes(10), TimeSpan.FromMinutes(5))
        Public ReadOnly WeekView As New SchedulerViewBase(SchedulerViewType.Week)
        Public ReadOnly MonthView As New SchedulerViewBase(SchedulerViewType.Month)
        Public ReadOnly TimelineView As New SchedulerViewBase(SchedulerViewType.Timeline, TimeSpan.FromDays(7), TimeSpan.FromDays(1), TimeSpan.FromHours(1))

        Friend Function Item(ByVal type As SchedulerViewType) As SchedulerViewBase
            Dim all As SchedulerViewBase() = {DayView, WorkWeekView, WeekView, MonthView, TimelineView}
            Return all(type)
        End Function
    End Class

    ''' <summary>
    ''' A header with the active view, its interval and time cell, over a list of the storage's
    ''' appointments in that interval: under each resource's caption when grouped by resource.
    ''' </summary>
    Public Class SchedulerControl
        Inherits Control
        Implements ISupportInitialize

        Public MenuManager As Object
        Public ReadOnly Views As New SchedulerViewRepository
        ''' <summary>Raised after the list is drawn again.</summary>
        Friend Event Changed As EventHandler
        Private mStorage As SchedulerStorage
        Private mStart As Date = Today
        Private mViewType As SchedulerViewType
        Private mGroupType As SchedulerGroupType
        Private mResourceId As Object
        Private mPending As Boolean
        Private ReadOnly lblHeader As New Label With {.Dock = DockStyle.Top, .Name = "lblHeader"}
        Private ReadOnly lstAppointments As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False, .Name = "lstAppointments"}
        ''' <summary>What each listed line is: a Resource or an Appointment.</summary>
        Private ReadOnly mShown As New List(Of Object)

        Public Sub New()
            Controls.Add(lstAppointments)
            Controls.Add(lblHeader)
            AddHandler lstAppointments.MouseDoubleClick, AddressOf List_MouseDoubleClick
            AddHandler lstAppointments.KeyDown, AddressOf List_KeyDown
        End Sub

        Public Property Storage As SchedulerStorage
            Get
                Return mStorage
            End Get
            Set(ByVal value As SchedulerStorage)
                If mStorage IsNot Nothing Then RemoveHandler mStorage.DataChanged, AddressOf Storage_DataChanged
                mStorage = value
                If mStorage IsNot Nothing Then AddHandler mStorage.DataChanged, AddressOf Storage_DataChanged
                ShowAgain()
            End Set
        End Property

        ''' <summary>The first day shown; in the Timeline, the first moment.</summary>
        Public Property Start As Date
            Get
                Return mStart
            End Get
            Set(ByVal value As Date)
                mStart = If(mViewType = SchedulerViewType.Timeline, value, value.Date)
                ShowAgain()
            End Set
        End Property

        Public Property ActiveViewType As SchedulerViewType
            Get
                Return mViewType
            End Get
            Set(ByVal value As SchedulerViewType)
                mViewType = value
                ShowAgain()
            End Set
        End Property

        Public Property GroupType As SchedulerGroupType
            Get
                Return mGroupType
            End Get
            Set(ByVal value As SchedulerGroupType)
                mGroupType = value
                ShowAgain()
            End Set
        End Property

        ''' <summary>The one resource shown, or Nothing for all (set by the resources combo).</summary>
        Friend Property ShownResourceId As Object
            Get
                Return mResourceId
            End Get
            Set(ByVal value As Object)
                mResourceId = value
                ShowAgain()
            End Set
        End Property

        Friend ReadOnly Property ActiveView As SchedulerViewBase
            Get
                Return Views.Item(mViewType)
            End Get
        End Property

        ''' <summary>Backward (-1) or forward (1) by one interval of the active view.</summary>
        Friend Sub Navigate(ByVal direction As Integer)
            Dim iv As Date() = ActiveView.Interval(mStart)
            If mViewType = SchedulerViewType.Month Then
                Start = mStart.AddMonths(direction)
            ElseIf mViewType = SchedulerViewType.WorkWeek Then
                Start = mStart.AddDays(7 * direction)
            Else
                Start = mStart.AddTicks((iv(1) - iv(0)).Ticks * direction)
            End If
        End Sub

        ''' <summary>In (1) to the next smaller time cell of the active view, or out (-1).</summary>
        Friend Sub Zoom(ByVal direction As Integer)
            Dim v As SchedulerViewBase = ActiveView
            v.ScaleIndex = Math.Max(0, Math.Min(v.Scales.Length - 1, v.ScaleIndex + direction))
            ShowAgain()
        End Sub

        Private Sub Storage_DataChanged(ByVal sender As Object, ByVal e As EventArgs)
            ShowAgain()
        End Sub

        ''' <summary>Draws the list again once the current message is done (the mappings may still be being set).</summary>
        Private Sub ShowAgain()
            If mPending OrElse Not IsHandleCreated Then Return
            mPending = True
            BeginInvoke(New MethodInvoker(AddressOf ShowList))
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            ShowAgain()
        End Sub

        ''' <summary>The header line.</summary>
        Friend Function Header() As String
            Dim v As SchedulerViewBase = ActiveView
            Dim iv As Date() = v.Interval(mStart)
            Return mViewType.ToString() & ": " & iv(0).ToString("g") & " - " & iv(1).ToString("g") & _
                If(v.Scales.Length > 0, " (" & v.Scales(v.ScaleIndex).ToString() & ")", "")
        End Function

        ''' <summary>The lines listed: the visible appointments by start, under their resource when grouped by resource. shown, when given, gets what each line is.</summary>
        Friend Function Lines(Optional ByVal shown As List(Of Object) = Nothing) As List(Of String)
            Dim result As New List(Of String)
            Dim Add = Sub(text As String, item As Object)
                          result.Add(text)
                          If shown IsNot Nothing Then shown.Add(item)
                      End Sub
            If mStorage Is Nothing Then Return result
            Dim iv As Date() = ActiveView.Interval(mStart)
            Dim apts As New List(Of Appointment)
            For i As Integer = 0 To mStorage.Appointments.Count - 1
                Dim a As Appointment = mStorage.Appointments(i)
                If a.Start < iv(1) AndAlso (a.End > iv(0) OrElse a.Start >= iv(0)) Then apts.Add(a)
            Next
            apts.Sort(Function(x, y) x.Start.CompareTo(y.Start))
            Dim resources As List(Of Resource) = mStorage.Resources.Items()
            If mResourceId IsNot Nothing Then resources = resources.FindAll(Function(r) Object.Equals(r.Id, mResourceId))
            If mGroupType = SchedulerGroupType.None OrElse resources.Count = 0 Then
                For Each a As Appointment In apts
                    If mResourceId Is Nothing OrElse a.ResourceId Is Nothing OrElse Object.Equals(a.ResourceId, mResourceId) Then Add(Line(a), a)
                Next
                Return result
            End If
            For Each r As Resource In resources
                Add(r.Caption, r)
                For Each a As Appointment In apts
                    If a.ResourceId Is Nothing OrElse Object.Equals(a.ResourceId, r.Id) Then Add("    " & Line(a), a)
                Next
            Next
            Return result
        End Function

        Private Function Line(ByVal a As Appointment) As String
            Return a.Start.ToString("g") & " - " & a.End.ToString("g") & "  " & a.Subject & If(a.HasReminder, "  [" & a.Reminder.AlertTime.ToString("g") & "]", "")
        End Function

        Private Sub ShowList()
            mPending = False
            lblHeader.Text = Header()
            lstAppointments.BeginUpdate()
            lstAppointments.Items.Clear()
            mShown.Clear()
            lstAppointments.Items.AddRange(Lines(mShown).ToArray())
            lstAppointments.EndUpdate()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Edits the appointment double-clicked, or adds one, starting at the view's start, for the user whose line it is.</summary>
        Private Sub List_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim i As Integer = lstAppointments.IndexFromPoint(e.Location)
            If i < 0 OrElse i >= mShown.Count Then Return
            Dim apt As Appointment = TryCast(mShown(i), Appointment)
            Dim bNew As Boolean = apt Is Nothing
            Dim start As Date = ActiveView.Interval(mStart)(0)
            Using f As New UI.AppointmentForm(If(bNew, "", apt.Subject), If(bNew, start, apt.Start), If(bNew, start.AddHours(1), apt.End))
                If f.ShowDialog(FindForm()) <> DialogResult.OK Then Return
                If bNew Then
                    apt = mStorage.CreateAppointment()
                    apt.ResourceId = CType(mShown(i), Resource).Id
                End If
                apt.Subject = f.Controls("txtSubject").Text
                apt.Start = CType(f.Controls("dtpStart"), DateTimePicker).Value
                apt.End = CType(f.Controls("dtpEnd"), DateTimePicker).Value
                If bNew Then mStorage.Appointments.Add(apt)
            End Using
        End Sub

        ''' <summary>The Delete key removes the selected appointment.</summary>
        Private Sub List_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            Dim i As Integer = lstAppointments.SelectedIndex
            If e.KeyCode = Keys.Delete AndAlso i >= 0 AndAlso i < mShown.Count AndAlso TypeOf mShown(i) Is Appointment Then mStorage.Appointments.Remove(CType(mShown(i), Appointment))
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A month calendar: picking a day shows it in the scheduler, and it follows the scheduler's start.</summary>
    Public Class DateNavigator
        Inherits MonthCalendar
        Implements ISupportInitialize

        Public HotDate As Date?
        Private mScheduler As SchedulerControl

        Public Property SchedulerControl As SchedulerControl
            Get
                Return mScheduler
            End Get
            Set(ByVal value As SchedulerControl)
                If mScheduler IsNot Nothing Then RemoveHandler mScheduler.Changed, AddressOf Scheduler_Changed
                mScheduler = value
                If mScheduler IsNot Nothing Then AddHandler mScheduler.Changed, AddressOf Scheduler_Changed
            End Set
        End Property

        Private Sub Scheduler_Changed(ByVal sender As Object, ByVal e As EventArgs)
            If SelectionStart <> mScheduler.Start.Date Then SetDate(mScheduler.Start.Date)
        End Sub

        Protected Overrides Sub OnDateChanged(ByVal drevent As DateRangeEventArgs)
            MyBase.OnDateChanged(drevent)
            If mScheduler IsNot Nothing AndAlso mScheduler.Start.Date <> drevent.Start.Date Then mScheduler.Start = drevent.Start
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraScheduler.UI

    ''' <summary>The form a double-click in the scheduler opens: subject, start and end, with OK and Annulla.</summary>
    Public Class AppointmentForm
        Inherits Form

        Friend Sub New(ByVal subject As String, ByVal start As Date, ByVal [end] As Date)
            Dim fmt As String = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
            Text = "Appuntamento"
            ClientSize = New Size(320, 140)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            Dim y As Integer = 12
            For Each c As Control In New Control() {New TextBox With {.Name = "txtSubject", .Text = subject},
                                                    New DateTimePicker With {.Name = "dtpStart", .Format = DateTimePickerFormat.Custom, .CustomFormat = fmt, .Value = start},
                                                    New DateTimePicker With {.Name = "dtpEnd", .Format = DateTimePickerFormat.Custom, .CustomFormat = fmt, .Value = [end]}}
                Controls.Add(New Label With {.Text = {"Oggetto", "Inizio", "Fine"}(Controls.Count \ 2), .Location = New Point(12, y + 3), .AutoSize = True})
                c.SetBounds(80, y, 228, 20)
                Controls.Add(c)
                y += 30
            Next
            AcceptButton = New Button With {.Name = "OK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(152, y)}
            CancelButton = New Button With {.Name = "Annulla", .Text = "Annulla", .DialogResult = DialogResult.Cancel, .Location = New Point(233, y)}
            Controls.AddRange(New Control() {CType(AcceptButton, Button), CType(CancelButton, Button)})
        End Sub
    End Class

    ''' <summary>A ribbon item that acts on the scheduler its ribbon's view selector or navigator connects.</summary>
    Public MustInherit Class SchedulerBarItem
        Inherits XtraBars.BarItem
        Friend SchedulerControl As SchedulerControl
    End Class

    Public Class ViewSelectorItem
        Inherits SchedulerBarItem
        Private mType As SchedulerViewType

        Public Property SchedulerViewType As SchedulerViewType
            Get
                Return mType
            End Get
            Set(ByVal value As SchedulerViewType)
                mType = value
                Caption = value.ToString()
            End Set
        End Property

        Protected Friend Overrides Sub OnClick()
            If SchedulerControl IsNot Nothing Then SchedulerControl.ActiveViewType = mType
        End Sub
    End Class

    Public Class ViewNavigatorBackwardItem
        Inherits SchedulerBarItem
        Public Sub New()
            Caption = "Backward"
        End Sub
        Protected Friend Overrides Sub OnClick()
            If SchedulerControl IsNot Nothing Then SchedulerControl.Navigate(-1)
        End Sub
    End Class

    Public Class ViewNavigatorForwardItem
        Inherits SchedulerBarItem
        Public Sub New()
            Caption = "Forward"
        End Sub
        Protected Friend Overrides Sub OnClick()
            If SchedulerControl IsNot Nothing Then SchedulerControl.Navigate(1)
        End Sub
    End Class

    Public Class ViewNavigatorTodayItem
        Inherits SchedulerBarItem
        Public Sub New()
            Caption = "Today"
        End Sub
        Protected Friend Overrides Sub OnClick()
            If SchedulerControl IsNot Nothing Then SchedulerControl.Start = Today
        End Sub
    End Class

    Public Class ViewNavigatorZoomInItem
        Inherits SchedulerBarItem
        Public Sub New()
            Caption = "Zoom In"
        End Sub
        Protected Friend Overrides Sub OnClick()
            If SchedulerControl IsNot Nothing Then SchedulerControl.Zoom(1)
        End Sub
    End Class

    Public Class ViewNavigatorZoomOutItem
        Inherits SchedulerBarItem
        Public Sub New()
            Caption = "Zoom Out"
        End Sub
        Protected Friend Overrides Sub OnClick()
            If SchedulerControl IsNot Nothing Then SchedulerControl.Zoom(-1)
        End Sub
    End Class

    Public Class ViewSelectorRibbonPage
        Inherits XtraBars.Ribbon.RibbonPage
        Public Sub New()
            Text = "View"
        End Sub
    End Class

    Public Class ViewNavigatorRibbonPage
        Inherits XtraBars.Ribbon.RibbonPage
        Public Sub New()
            Text = "Navigate"
        End Sub
    End Class

    Public Class ViewSelectorRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    Public Class ViewNavigatorRibbonPageGroup
        Inherits XtraBars.Ribbon.RibbonPageGroup
    End Class

    ''' <summary>Connects the scheduler to its kind of items among the ribbon's items.</summary>
    Public MustInherit Class SchedulerBarController
        Inherits Component
        Implements ISupportInitialize

        Private mRibbon As XtraBars.Ribbon.RibbonControl
        Private mScheduler As SchedulerControl

        Public Property RibbonControl As XtraBars.Ribbon.RibbonControl
            Get
                Return mRibbon
            End Get
            Set(ByVal value As XtraBars.Ribbon.RibbonControl)
                mRibbon = value
                Connect()
            End Set
        End Property

        Public Property SchedulerControl As SchedulerControl
            Get
                Return mScheduler
            End Get
            Set(ByVal value As SchedulerControl)
                mScheduler = value
                Connect()
            End Set
        End Property

        Friend MustOverride Function Connects(ByVal item As XtraBars.BarItem) As Boolean

        Private Sub Connect()
            If mRibbon Is Nothing Then Return
            For Each item As XtraBars.BarItem In mRibbon.Items
                If Connects(item) Then CType(item, SchedulerBarItem).SchedulerControl = mScheduler
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RibbonViewSelector
        Inherits SchedulerBarController

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Friend Overrides Function Connects(ByVal item As XtraBars.BarItem) As Boolean
            Return TypeOf item Is ViewSelectorItem
        End Function
    End Class

    Public Class RibbonViewNavigator
        Inherits SchedulerBarController

        Friend Overrides Function Connects(ByVal item As XtraBars.BarItem) As Boolean
            Return TypeOf item Is SchedulerBarItem AndAlso Not TypeOf item Is ViewSelectorItem
        End Function
    End Class

    Public Class RepositoryItemResourcesComboBox
        Implements ISupportInitialize

        Public ReadOnly Buttons As New XtraEditors.Controls.EditorButtonCollection

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>"(Show All)" and the storage's resources; picking one shows only that resource in the scheduler.</summary>
    Public Class ResourcesComboBoxControl
        Inherits ComboBox

        Public Const ShowAll As String = "(Show All)"
        Public ReadOnly Properties As New RepositoryItemResourcesComboBox
        Public MenuManager As Object
        Private mScheduler As SchedulerControl

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
        End Sub

        Public Property SchedulerControl As SchedulerControl
            Get
                Return mScheduler
            End Get
            Set(ByVal value As SchedulerControl)
                If mScheduler IsNot Nothing Then RemoveHandler mScheduler.Changed, AddressOf Scheduler_Changed
                mScheduler = value
                If mScheduler IsNot Nothing Then AddHandler mScheduler.Changed, AddressOf Scheduler_Changed
            End Set
        End Property

        ''' <summary>Lists the resources again when their captions changed, keeping the one picked.</summary>
        Private Sub Scheduler_Changed(ByVal sender As Object, ByVal e As EventArgs)
            Dim resources As New List(Of Object) From {ShowAll}
            If mScheduler.Storage IsNot Nothing Then resources.AddRange(mScheduler.Storage.Resources.Items())
            If String.Join(vbLf, resources) = String.Join(vbLf, Items.Cast(Of Object)()) Then Return
            Dim shown As Object = mScheduler.ShownResourceId
            Items.Clear()
            Items.AddRange(resources.ToArray())
            SelectedIndex = Math.Max(0, resources.FindIndex(Function(r) TypeOf r Is Resource AndAlso Object.Equals(CType(r, Resource).Id, shown)))
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            Dim r As Resource = TryCast(SelectedItem, Resource)
            Dim id As Object = If(r Is Nothing, Nothing, r.Id)
            If mScheduler IsNot Nothing AndAlso Not Object.Equals(id, mScheduler.ShownResourceId) Then mScheduler.ShownResourceId = id
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraScheduler.Reporting

    Public Class SchedulerControlPrintAdapter
        Inherits Component
        Friend SchedulerControl As SchedulerControl

        Public Sub SetSourceObject(ByVal source As Object)
            SchedulerControl = TryCast(source, SchedulerControl)
        End Sub
    End Class

    ''' <summary>The preview is a window with the scheduler's header and listed lines, as text.</summary>
    Public Class XtraSchedulerReport
        Inherits Component

        Public SchedulerAdapter As SchedulerControlPrintAdapter

        Public Sub ShowPreviewDialog()
            Dim text As New List(Of String)
            Dim sc As SchedulerControl = If(SchedulerAdapter Is Nothing, Nothing, SchedulerAdapter.SchedulerControl)
            If sc IsNot Nothing Then
                text.Add(sc.Header())
                text.AddRange(sc.Lines())
            End If
            Using f As New Form With {.Text = Me.GetType().Name, .Name = "frmPreview", .Size = New Size(640, 480), .StartPosition = FormStartPosition.CenterParent}
                f.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Name = "txtPreview", .Text = String.Join(vbCrLf, text)})
                f.ShowDialog()
            End Using
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
