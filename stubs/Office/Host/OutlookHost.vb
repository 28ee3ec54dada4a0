' Stand-in for Outlook as the host of a VSTO add-in (003). It loads the add-in as the VSTO loader
' does: New(RuntimeCallback), Initialize, InitializeDataBindings, FinishInitialization, and
' OnShutdown when the main window closes. The main window shows the explorer's command bars as
' buttons, the store's folders and the items of the one chosen; "Nuovo messaggio" opens a new mail
' in an inspector window with that inspector's own bars.
' Command line: OutlookHost.exe ADD-IN.dll [STORE-FOLDER]. Without a folder the store is the
' "Outlook" folder beside this program.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports Outlook = Microsoft.Office.Interop.Outlook

Friend Module OutlookHost

    <STAThread>
    Friend Sub Main(ByVal args As String())
        If args.Length = 0 Then
            Console.Error.WriteLine("OutlookHost.exe ADD-IN.dll [STORE-FOLDER]")
            Return
        End If
        Application.EnableVisualStyles()
        If args.Length > 1 Then Outlook.Application.Open(args(1))
        Dim outlookApp As New Outlook.Application
        Dim addIn As IStartup = LoadAddIn(args(0), outlookApp)
        Application.Run(New ExplorerWindow(outlookApp))
        addIn.OnShutdown()
    End Sub

    ''' <summary>
    ''' Creates the add-in's class marked StartupObject and makes the loader's first three calls. The
    ''' assemblies the add-in asks for by name are looked for in its own folder too.
    ''' </summary>
    Friend Function LoadAddIn(ByVal file As String, ByVal outlookApp As Outlook.Application) As IStartup
        Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(file))
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender, e)
                Dim candidate As String = Path.Combine(folder, New AssemblyName(e.Name).Name & ".dll")
                Return If(IO.File.Exists(candidate), Assembly.LoadFrom(candidate), Nothing)
            End Function
        Dim startClass As Type = Assembly.LoadFrom(file).GetTypes().First(Function(t) t.IsDefined(GetType(StartupObjectAttribute), False))
        Dim addIn As IStartup = CType(Activator.CreateInstance(startClass, New RuntimeCallback(outlookApp)), IStartup)
        addIn.Initialize()
        addIn.InitializeDataBindings()
        addIn.FinishInitialization()
        Return addIn
    End Function

    ''' <summary>Shows each visible bar as a ToolStrip named after it, each control as a button named by its Tag.</summary>
    Friend Sub ShowBars(ByVal window As Form, ByVal bars As CommandBars)
        For Each bar As CommandBar In bars.Cast(Of CommandBar)().Reverse()
            If Not bar.Visible Then Continue For
            Dim strip As New ToolStrip With {.Name = bar.Name, .Text = bar.Name}
            For Each control As CommandBarControl In bar.Controls
                If control.BeginGroup AndAlso strip.Items.Count > 0 Then strip.Items.Add(New ToolStripSeparator)
                Dim button As New ToolStripButton(control.Caption) With {.Name = control.Tag, .ToolTipText = control.TooltipText}
                Dim picture As ImagePicture = TryCast(TryCast(control, CommandBarButton)?.Picture, ImagePicture)
                If picture IsNot Nothing Then button.Image = picture.Image
                AddHandler button.Click, Sub()
                                             control.Execute()
                                             ' Mono leaves the other windows disabled when a modal form disposes itself instead of closing.
                                             For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                 f.Enabled = True
                                             Next
                                         End Sub
                strip.Items.Add(button)
            Next
            window.Controls.Add(strip)
        Next
    End Sub

    ''' <summary>The loader's services: the host item provider, which gives Outlook's Application. No cached data.</summary>
    Friend Class RuntimeCallback
        Implements IRuntimeServiceProvider, IHostItemProvider
        Private ReadOnly _Application As Outlook.Application

        Friend Sub New(ByVal outlookApp As Outlook.Application)
            _Application = outlookApp
        End Sub

        Public Function GetService(ByVal serviceType As Type) As Object Implements IRuntimeServiceProvider.GetService
            If serviceType Is GetType(IHostItemProvider) Then Return Me
            Return Nothing
        End Function

        Public Function GetHostObject(ByVal primaryType As Type, ByVal primaryCookie As String) As Object Implements IHostItemProvider.GetHostObject
            Return _Application
        End Function
    End Class

    ''' <summary>The main window. The items selected in the list are the explorer's Selection.</summary>
    Friend Class ExplorerWindow
        Inherits Form
        Friend ReadOnly OutlookApp As Outlook.Application
        Friend ReadOnly Folders As New ListBox With {.Dock = DockStyle.Left, .Width = 160, .DisplayMember = "Name"}
        Friend ReadOnly Items As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False}

        Friend Sub New(ByVal outlookApp As Outlook.Application)
            Me.OutlookApp = outlookApp
            Text = "Outlook"
            Size = New Size(900, 600)
            For i As Integer = 1 To 4
                Items.Columns.Add("", 180)
            Next
            Controls.Add(Items)
            Controls.Add(Folders)
            ShowBars(Me, outlookApp.ActiveExplorer.CommandBars)
            For Each kind As Outlook.OlDefaultFolders In [Enum].GetValues(GetType(Outlook.OlDefaultFolders))
                Folders.Items.Add(outlookApp.ActiveExplorer.Session.GetDefaultFolder(kind))
            Next
            AddHandler Folders.SelectedIndexChanged, Sub() ShowFolder()
            AddHandler Folders.Click, Sub() ShowFolder()
            AddHandler Items.SelectedIndexChanged, AddressOf Items_SelectedIndexChanged
            AddHandler outlookApp.Inspectors.NewInspector, AddressOf Inspectors_NewInspector
            AddHandler Disposed, Sub() RemoveHandler outlookApp.Inspectors.NewInspector, AddressOf Inspectors_NewInspector
            Folders.SelectedIndex = 0
        End Sub

        Private Sub Inspectors_NewInspector(ByVal inspector As Outlook.Inspector)
            Call New InspectorWindow(inspector, Me).Show()
        End Sub

        ''' <summary>Lists the chosen folder's items as they are on disk now.</summary>
        Friend Sub ShowFolder()
            Dim folder As Outlook.MAPIFolder = Folders.SelectedItem
            Dim contacts As Boolean = folder.Kind = Outlook.OlDefaultFolders.olFolderContacts
            Dim headers As String() = If(contacts, {"Cognome", "Nome", "Posta elettronica", "Categorie"}, {"Data", "Da", "A", "Oggetto"})
            For i As Integer = 0 To 3
                Items.Columns(i).Text = headers(i)
            Next
            Items.Items.Clear()
            For Each item As Object In folder.Items
                Dim row As ListViewItem
                If contacts Then
                    row = New ListViewItem(New String() {item.LastName, item.FirstName, item.Email1Address, item.Categories})
                Else
                    row = New ListViewItem(New String() {Format(item.ReceivedTime, "dd/MM/yyyy HH:mm"), item.SenderName, item.To, item.Subject})
                End If
                row.Tag = item
                Items.Items.Add(row)
            Next
            Items_SelectedIndexChanged(Nothing, Nothing)
        End Sub

        Private Sub Items_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            OutlookApp.ActiveExplorer.SelectedItems.Clear()
            OutlookApp.ActiveExplorer.SelectedItems.AddRange(From row As ListViewItem In Items.SelectedItems Select row.Tag)
        End Sub
    End Class

    ''' <summary>
    ''' A mail window: the inspector's bars over the mail's fields. Closing it closes the inspector;
    ''' the mail's Send closes it.
    ''' </summary>
    Friend Class InspectorWindow
        Inherits Form

        Friend Sub New(ByVal inspector As Outlook.Inspector, ByVal explorer As ExplorerWindow)
            Dim mail As Outlook.MailItem = inspector.CurrentItem
            Dim body As New TextBox With {.Name = "Body", .Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Both, .Text = mail.Body}
            Dim subject As New TextBox With {.Name = "Subject", .Dock = DockStyle.Fill, .Text = mail.Subject}
            Dim recipients As New TextBox With {.Name = "To", .Dock = DockStyle.Fill, .Text = mail.To}
            Text = "Messaggio"
            Size = New Size(700, 500)
            AddHandler body.TextChanged, Sub() mail.Body = body.Text
            AddHandler subject.TextChanged, Sub() mail.Subject = subject.Text
            AddHandler recipients.TextChanged, Sub() mail.To = recipients.Text
            Controls.Add(body)
            Controls.Add(Row("Oggetto", subject))
            Controls.Add(Row("A", recipients))
            ShowBars(Me, inspector.CommandBars)
            ' A window does not close while a modal dialog is up, so the closing is retried until it does.
            Dim closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub() Close()
            AddHandler mail.Sent, Sub() closer.Start()
            AddHandler Activated, Sub() explorer.OutlookApp.Inspectors.Active = inspector
            AddHandler FormClosed, Sub()
                                       closer.Dispose()
                                       inspector.OnClose()
                                       explorer.ShowFolder()
                                   End Sub
        End Sub

        Private Shared Function Row(ByVal caption As String, ByVal box As TextBox) As Panel
            Dim line As New Panel With {.Dock = DockStyle.Top, .Height = box.PreferredHeight}
            line.Controls.Add(box)
            line.Controls.Add(New Label With {.Text = caption, .Dock = DockStyle.Left, .Width = 70, .TextAlign = ContentAlignment.MiddleLeft})
            Return line
        End Function
    End Class

End Module
