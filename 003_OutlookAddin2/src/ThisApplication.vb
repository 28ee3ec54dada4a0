' Runs an Outlook add-in that places a temporary "LegalSystem" toolbar in the explorer window and
' adds a send button to the Standard bar of each mail inspector that opens. Clicking a button
' opens frmMain or frmContatti as a modal dialog. Before frmMain opens, the handlers set strSender
' to "selection" or "inspector", and on the inspector path also strEntryId. These Friend fields
' are reachable through Globals.ThisApplication, which Initialize sets once. otl_Toolbar is
' shared: Startup points it at the explorer bar, and each NewInspector repoints it at that
' inspector's Standard bar, which AggiungiPulsanteInvio then adds to.
Imports System.Windows.Forms
Imports System.Drawing.Bitmap
Imports System.Drawing
Imports Microsoft.Office.Core
Imports Office = Microsoft.Office.Core

<Global.System.Runtime.InteropServices.ComVisible(False), _
 Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSet(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisApplication
    Inherits Microsoft.Office.Tools.Outlook.Application
    Implements Microsoft.VisualStudio.Tools.Applications.Runtime.IStartup

    ''' <summary>
    ''' Service provider passed in by the runtime; Initialize obtains HostItemHost and DataHost from
    ''' it.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private RuntimeCallback As Microsoft.VisualStudio.Tools.Applications.Runtime.IRuntimeServiceProvider
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private HostItemHost As Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private DataHost As Microsoft.VisualStudio.Tools.Applications.Runtime.ICachedDataProvider

    ''' <summary>
    ''' Separate Application instance created at construction; only btnInviaLegalSystem_Click uses
    ''' it, to reach ActiveInspector, while the other handlers use the host members inherited
    ''' through Me.
    ''' </summary>
    Friend otl_Application As New Microsoft.Office.Interop.Outlook.Application
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to these objects. Assigning a new object
    ''' moves the handlers to it, so Close is followed only for the inspector last stored by
    ''' NewInspector.
    ''' </summary>
    Friend WithEvents otl_Explorer As Microsoft.Office.Interop.Outlook.Explorer
    Friend WithEvents otl_AllInspectors As Microsoft.Office.Interop.Outlook.Inspectors
    Friend WithEvents otl_CurrentInspector As Microsoft.Office.Interop.Outlook.Inspector
    Friend WithEvents otl_MailItem As Microsoft.Office.Interop.Outlook.MailItem
    Friend otl_NameSpace As Microsoft.Office.Interop.Outlook.NameSpace
    ''' <summary>
    ''' Points at the explorer bar after startup and at an inspector's Standard bar after each
    ''' NewInspector; every AggiungiPulsante method adds to whichever bar it holds at that moment.
    ''' </summary>
    Private otl_Toolbar As CommandBar = Nothing

    ''' <summary>
    ''' Each button is kept in a WithEvents field so its Click handler stays attached for as long as
    ''' the field holds that button.
    ''' </summary>
    Friend WithEvents btnSalvaLegalSystem As CommandBarButton
    Friend WithEvents btnInviaLegalSystem As CommandBarButton
    Friend WithEvents btnSincronizzaContatti As CommandBarButton
    Friend WithEvents btnOpzioni As CommandBarButton
    ''' <summary>
    ''' Scratch image reused for every picture and mask conversion; it holds no lasting state.
    ''' </summary>
    Private imgAppo As Drawing.Image

    ''' <summary>
    ''' "selection" for the explorer save path, "inspector" for the send path; strEntryId changes
    ''' only on the inspector path.
    ''' </summary>
    Friend strSender As String
    Friend strRegLegalOutlook As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32"
    Friend strRegLegalSeattle As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Seattle"
    Friend strEntryId As String

#Region "VSTO generated code"
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal RuntimeCallback As Microsoft.VisualStudio.Tools.Applications.Runtime.IRuntimeServiceProvider)
        ' Gets the host item provider from the callback for the base class. Startup is wired by
        ' AddHandler rather than a Handles clause, so ThisApplication_Startup runs only because of
        ' this line.
        MyBase.New(CType(RuntimeCallback.GetService(GetType(Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider)), Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider), RuntimeCallback, "Application", Nothing, "ThisApplication")
        Me.RuntimeCallback = RuntimeCallback
        AddHandler Me.Startup, AddressOf ThisApplication_Startup
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub Initialize() Implements Microsoft.VisualStudio.Tools.Applications.Runtime.IStartup.Initialize
        Me.HostItemHost = CType(Me.RuntimeCallback.GetService(GetType(Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider)), Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider)
        Me.DataHost = CType(Me.RuntimeCallback.GetService(GetType(Microsoft.VisualStudio.Tools.Applications.Runtime.ICachedDataProvider)), Microsoft.VisualStudio.Tools.Applications.Runtime.ICachedDataProvider)
        ' The Globals setter throws NotSupportedException once a value is stored, so Initialize
        ' can succeed only once while Globals is shared.
        Globals.ThisApplication = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        ' Cached data is filled before controls, components and data are set up.
        ' BeginInitialization comes last and is paired with EndInitialization in
        ' InitializeDataBindings.
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
        Me.BeginInitialization()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub FinishInitialization() Implements Microsoft.VisualStudio.Tools.Applications.Runtime.IStartup.FinishInitialization
        ' OnStartup raises Startup, which runs ThisApplication_Startup through the handler added
        ' in the constructor.
        Me.OnStartup()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub InitializeDataBindings() Implements Microsoft.VisualStudio.Tools.Applications.Runtime.IStartup.InitializeDataBindings
        ' Data is bound before EndInit closes the initialization that BeginInitialization opened.
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Public Overrides Sub OnShutdown() Implements Microsoft.VisualStudio.Tools.Applications.Runtime.IStartup.OnShutdown
        MyBase.OnShutdown()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeCachedData()
        ' DataHost is Nothing when the runtime supplies no cache service; in that case nothing is
        ' filled.
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BindToData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' StartCaching, StopCaching, IsCached and NeedsFill call DataHost directly, so they rely
        ' on Initialize having set it.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        Me.BeginInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub EndInitialization()
        Me.EndInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeControls()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function
#End Region

#Region "Gestione eventi"
    ''' <summary>
    ''' Takes the Explorer, the Inspectors and the MAPI namespace that the rest of the add-in uses,
    ''' then adds the "LegalSystem" toolbar with its three buttons. The inspector button is added
    ''' by NewInspector.
    ''' </summary>
    Private Sub ThisApplication_Startup(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Explorer, Inspectors and namespace are stored first, because AggiungiToolbar enumerates
        ' otl_Explorer.CommandBars.
        Try
            Me.otl_Explorer = Me.ActiveExplorer
            Me.otl_AllInspectors = Me.Inspectors
            Me.otl_NameSpace = Me.GetNamespace("MAPI")

            ' The toolbar must exist before the buttons, since each button is added to
            ' otl_Toolbar. AggiungiPulsanteOpzioni has no Try of its own, so its errors reach this
            ' Catch, while the two buttons before it swallow theirs.
            AggiungiToolbar()
            AggiungiPulsanteSalvaLegalSystem()
            AggiungiPulsanteSincronizza()
            AggiungiPulsanteOpzioni()
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Routine : ThisApplication_Startup", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the stored explorer before ChiudiConnessione runs.
    ''' </summary>
    Private Sub ThisApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
        Me.otl_Explorer = Nothing
        ChiudiConnessione()
    End Sub
#End Region

#Region "Creazione e cancellazione toolbar"

    Private Sub AggiungiToolbar()

        Dim bar As CommandBar

        Try

            'Cerco se esiste la barra
            For Each bar In Me.otl_Explorer.CommandBars
                ' Removes a leftover bar with the same name so that the Add below does not create
                ' a second LegalSystem bar.
                If bar.Name = "LegalSystem" Then
                    'Cancello la barra precedente
                    bar.Delete()
                End If
            Next

            'Inserisco la barra
            ' Temporary:=True means Office discards the bar when Outlook closes, so it is
            ' rebuilt on each start.
            otl_Toolbar = Me.otl_Explorer.CommandBars.Add(Name:="LegalSystem", Position:=Office.MsoBarPosition.msoBarTop, MenuBar:=False, Temporary:=True)

            'Mostro la barra
            otl_Toolbar.Visible = True

        Catch ex As Exception
            ' Startup shows the error, and no button is added to a missing bar.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same name search as AggiungiToolbar; any error, such as a missing explorer, is
    ''' ignored silently.
    ''' </summary>
    Private Sub RimuoviToolbar()

        Dim bar As CommandBar

        Try
            'Cerco se esiste la barra
            For Each bar In Me.otl_Explorer.CommandBars
                If bar.Name = "LegalSystem" Then
                    'Cancello la barra
                    bar.Delete()
                End If
            Next

        Catch ex As Exception
        End Try

    End Sub

    'Pulsante Salva LegalSystem
    Private Sub AggiungiPulsanteSalvaLegalSystem()

        Try
            ' Runs during startup, so otl_Toolbar is still the explorer bar. A failure anywhere in
            ' this block is swallowed, leaving the button partly set up or Nothing with no
            ' message.
            btnSalvaLegalSystem = otl_Toolbar.Controls.Add(Office.MsoControlType.msoControlButton)
            With btnSalvaLegalSystem
                ' Picture and Mask each take an IPictureDisp; the mask selects which pixels of the
                ' picture are shown.
                imgAppo = My.Resources.png_SalvaLegalSystem_16
                .Picture = PictureDispConverter.ToIPictureDisp(imgAppo)
                imgAppo = My.Resources.png_mask_SalvaLegalSystem_16
                .Mask = PictureDispConverter.ToIPictureDisp(imgAppo)
                .Caption = "Salva email in LegalSystem"
                ' Tags identify the buttons. Only "LS_Invia" is searched for in the shown code.
                .Tag = "LS_Salva"
                .TooltipText = "Salva le email selezionate all'interno della cartella di pratica."
                .Style = MsoButtonStyle.msoButtonIconAndCaption
            End With
        Catch ex As Exception
        End Try

    End Sub

    'Pulsante Sincronizza Contatti
    Private Sub AggiungiPulsanteSincronizza()

        Try
            btnSincronizzaContatti = otl_Toolbar.Controls.Add(Office.MsoControlType.msoControlButton)
            With btnSincronizzaContatti
                imgAppo = My.Resources.png_SincronizzaContatti_16
                .Picture = PictureDispConverter.ToIPictureDisp(imgAppo)
                imgAppo = My.Resources.png_mask_SincronizzaContatti_16
                .Mask = PictureDispConverter.ToIPictureDisp(imgAppo)
                ' BeginGroup places a separator before the button on the bar.
                .BeginGroup = True
                .Caption = "Sincronizza contatti"
                .Tag = "LS_Sincronizza"
                .TooltipText = "Sincronizza i Contatti di Outlook con le Anagrafiche di LegalSystem."
                .Style = MsoButtonStyle.msoButtonIconAndCaption
            End With
        Catch ex As Exception
        End Try

    End Sub

    'Pulsante Opzioni
    Private Sub AggiungiPulsanteOpzioni()

        ' Unlike the other explorer buttons, an error here propagates to the Catch in
        ' ThisApplication_Startup, which shows it.
        btnOpzioni = otl_Toolbar.Controls.Add(Office.MsoControlType.msoControlButton)
        With btnOpzioni
            imgAppo = My.Resources.png_Opzioni_16
            .Picture = PictureDispConverter.ToIPictureDisp(imgAppo)
            imgAppo = My.Resources.png_mask_Opzioni_16
            .Mask = PictureDispConverter.ToIPictureDisp(imgAppo)
            .BeginGroup = True
            .Caption = "Opzioni Sincronizzazione"
            .Tag = "LS_Opzioni"
            .TooltipText = "Permette di impostare le opzioni di sincronizzazione dei Contatti."
            .Style = MsoButtonStyle.msoButtonIconAndCaption
        End With

    End Sub

    'Pulsante Invia LegalSystem
    Private Sub AggiungiPulsanteInvio()

        Try
            ' Before:=3 inserts the button at the third position of the inspector's Standard bar.
            ' Temporary:=False keeps it on that bar beyond this session, which is why NewInspector
            ' first searches for the tag and Close removes it again.
            btnInviaLegalSystem = otl_Toolbar.Controls.Add(Office.MsoControlType.msoControlButton, Before:=3, Temporary:=False)
            With btnInviaLegalSystem
                imgAppo = My.Resources.png_InviaLegalSystem_16
                .Picture = PictureDispConverter.ToIPictureDisp(imgAppo)
                imgAppo = My.Resources.png_mask_InviaLegalSystem_16
                .Mask = PictureDispConverter.ToIPictureDisp(imgAppo)
                .Caption = "Invia da LegalSystem"
                .BeginGroup = True
                .Tag = "LS_Invia"
                .Style = MsoButtonStyle.msoButtonIconAndCaption
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Si è verificato un errore durante l'inserimento del pulsante ""Invia da LegalSystem.""" & vbCrLf & vbCrLf & "Questo errore potrebbe essersi verificato perchè è impostato come editor delle email Microsoft Word." & vbCrLf & vbCrLf & "Per impostare correttamente l'editor delle email fare riferimento al manuale di Legal System oppure alle Note di Installazione dell'Outlook AddIn.", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub RimuoviPulsanteInvio()
        Dim b As CommandBarControl

        Try
            'Cerco se esiste la barra e il tuo pulsante di comando
            For Each b In Me.otl_CurrentInspector.CommandBars("Standard").Controls
                If b.Tag = "LS_Invia" Or b.Caption = "Invia da LegalSystem" Then
                    b.Delete()
                End If
            Next

        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "Gestione Inspector"
    ''' <summary>
    ''' Runs for every inspector Outlook opens and adds the send button only when it is not already
    ''' there.
    ''' </summary>
    Private Sub otl_AllInspectors_NewInspector(ByVal Inspector As Microsoft.Office.Interop.Outlook.Inspector) Handles otl_AllInspectors.NewInspector
        Dim pulsante As CommandBarControl
        Dim trovato As Boolean = False

        ' Storing the inspector here moves the Close handler to it.
        Me.otl_CurrentInspector = Inspector

        'Inserisco il pulsante personalizzato
        If TypeOf Me.otl_CurrentInspector.CurrentItem Is Microsoft.Office.Interop.Outlook.MailItem Then

            ' From here on otl_Toolbar refers to this inspector's bar, not the explorer bar.
            Me.otl_Toolbar = Me.otl_CurrentInspector.CommandBars.Item("Standard")
            If Me.otl_Toolbar IsNot Nothing Then
                ' If a Standard bar still carries an "LS_Invia" button from an earlier inspector,
                ' trovato becomes True and no duplicate is added.
                For Each pulsante In Me.otl_Toolbar.Controls
                    If pulsante.Tag = "LS_Invia" Then trovato = True
                Next

                If Not trovato Then
                    AggiungiPulsanteInvio()
                End If
            End If
        End If
    End Sub

#End Region

#Region "Gestione firmware e tipo di DB"
    ''' <summary>
    ''' Removes the button from the closing inspector's bar, then forces a collection and waits for
    ''' finalizers so that unreferenced COM wrappers are finalized now before the reference is
    ''' cleared.
    ''' </summary>
    Private Sub otl_Inspector_Close() Handles otl_CurrentInspector.Close
        RimuoviPulsanteInvio()
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        otl_CurrentInspector = Nothing
    End Sub

#End Region

#Region "Gestione eventi Click dei pulsanti"
    Private Sub btnSincronizzaContatti_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnSincronizzaContatti.Click
        Try
            ' Each click creates a new frmContatti and disposes it when the modal dialog closes.
            Dim frmForm As New frmContatti
            frmForm.ShowDialog()
            frmForm.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Routine : btnSincronizzaContatti_Click", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' The sync options (the LegalSystem category filter and Ripristina) are on frmContatti.
    ''' </summary>
    Private Sub btnOpzioni_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnOpzioni.Click
        Try
            Dim frmForm As New frmContatti
            frmForm.ShowDialog()
            frmForm.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Routine : btnOpzioni_Click", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub btnInviaLegalSystem_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnInviaLegalSystem.Click
        Try
            ' CurrentItem is assigned to a MailItem field, so an item that is not a mail fails
            ' here and reaches the outer Catch.
            otl_MailItem = Me.otl_Application.ActiveInspector.CurrentItem
            Dim myForm As frmMain

            Try
                ' An item gets its EntryID once it is saved in the store, so the save comes before
                ' EntryID is read. A save failure is shown, but the flow continues.
                otl_MailItem.Save()
            Catch ex As Exception
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Routine : btnInviaLegalSystem_Click - Salvataggio email in Outlook", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            ' These fields are set before frmMain is constructed, so they are ready when the form
            ' is created.
            strEntryId = otl_MailItem.EntryID
            strSender = "inspector"
            myForm = New frmMain

            ' The mail is sent only when frmMain was closed with Ok. Annulla or closing the
            ' window leaves it unsent in its inspector.
            If myForm.ShowDialog() = DialogResult.OK Then
                Try
                    otl_MailItem.Send()
                    MessageBox.Show("L'email è stata aggiunta alla pratica, è stata salvata nella cartella ed è stata inviata.", "Email inviata", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Catch ex As Exception
                    MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Routine : btnInviaLegalSystem_Click - Invio email", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End If

            ' The form is disposed whatever the dialog result was.
            myForm.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Routine : btnInviaLegalSystem_Click", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub btnSalvaLegalSystem_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnSalvaLegalSystem.Click
        Try
            Dim myForm As frmMain
            ' Only strSender changes on this path; strEntryId keeps whatever value the last
            ' inspector send left.
            strSender = "selection"
            myForm = New frmMain
            myForm.ShowDialog()
            myForm.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Routine : btnSalvaLegalSystem_Click", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#End Region

End Class

''' <summary>
''' Holds the single ThisApplication instance for code outside the class.
''' </summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class Globals

    Private Shared _ThisApplication As ThisApplication

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Shared Property ThisApplication() As ThisApplication
        Get
            Return _ThisApplication
        End Get
        Set(ByVal value As ThisApplication)
            ' The value can be set once. For example, the first Initialize stores Me, and a second
            ' assignment throws NotSupportedException. Assigning Nothing while it is unset leaves
            ' it unset.
            If (_ThisApplication Is Nothing) Then
                _ThisApplication = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property
End Class
