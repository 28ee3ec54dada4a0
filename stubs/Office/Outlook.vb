' Stand-in for Microsoft.Office.Interop.Outlook, Outlook's object model: the members that the add-in
' (003) and the stand-in host call. The store is a folder on disk with one subfolder per Outlook
' folder and one file per item, named by its EntryID, so EntryIDs last from one run to the next.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderInbox
        olFolderSentMail
        olFolderDrafts
        olFolderContacts
    End Enum

    Public Enum OlGender
        olUnspecified
        olFemale
        olMale
    End Enum

    Public Enum OlUserPropertyType
        olText
    End Enum

    ''' <summary>
    ''' Outlook runs once per machine: every New Application reaches the running one. The host opens
    ''' the store first; otherwise the first New opens the "Outlook" folder beside the program.
    ''' </summary>
    Public Class Application
        Private Shared _Session As [NameSpace]
        Private Shared _Explorer As Explorer
        Private Shared _Inspectors As Inspectors

        Public Sub New()
            If _Session Is Nothing Then Open(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Outlook"))
        End Sub

        Friend Shared Sub Open(ByVal folder As String)
            _Session = New [NameSpace](folder)
            _Inspectors = New Inspectors
            _Explorer = New Explorer(_Session, _Inspectors)
        End Sub

        Public ReadOnly Property ActiveExplorer() As Explorer
            Get
                Return _Explorer
            End Get
        End Property

        Public ReadOnly Property ActiveInspector() As Inspector
            Get
                Return _Inspectors.Active
            End Get
        End Property

        Public ReadOnly Property Inspectors() As Inspectors
            Get
                Return _Inspectors
            End Get
        End Property

        ''' <summary>"MAPI" is the only namespace Outlook has.</summary>
        Public Function GetNamespace(ByVal Type As String) As [NameSpace]
            Return _Session
        End Function
    End Class

    ''' <summary>
    ''' The main window's object. Its own "Standard" bar holds "Nuovo messaggio", which opens a new
    ''' mail in an inspector. The host sets SelectedItems from the items the user selects.
    ''' </summary>
    Public Class Explorer
        Private ReadOnly _Session As [NameSpace]
        Private ReadOnly _Inspectors As Inspectors
        Private ReadOnly _CommandBars As New CommandBars
        Friend ReadOnly SelectedItems As New List(Of Object)

        Friend Sub New(ByVal session As [NameSpace], ByVal inspectors As Inspectors)
            _Session = session
            _Inspectors = inspectors
            Dim bar As CommandBar = _CommandBars.Add("Standard")
            bar.Visible = True
            Dim nuovo As CommandBarButton = bar.Controls.Add()
            nuovo.Caption = "Nuovo messaggio"
            AddHandler nuovo.Click, AddressOf Nuovo_Click
        End Sub

        Private Sub Nuovo_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
            _Inspectors.Add(_Session.GetDefaultFolder(OlDefaultFolders.olFolderDrafts).Items.Add())
        End Sub

        Public ReadOnly Property CommandBars() As CommandBars
            Get
                Return _CommandBars
            End Get
        End Property

        Public ReadOnly Property Selection() As Selection
            Get
                Return New Selection(SelectedItems.ToArray())
            End Get
        End Property

        Public ReadOnly Property Session() As [NameSpace]
            Get
                Return _Session
            End Get
        End Property
    End Class

    Public Class Selection
        Implements IEnumerable
        Private ReadOnly _Items As Object()

        Friend Sub New(ByVal items As Object())
            _Items = items
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _Items.GetEnumerator()
        End Function
    End Class

    ''' <summary>The open item windows. The last one opened or activated is the active one.</summary>
    Public Class Inspectors
        Public Event NewInspector(ByVal Inspector As Inspector)
        Private ReadOnly _Open As New List(Of Inspector)
        Friend Active As Inspector

        ''' <summary>Opens a window on Item: it has its own Standard bar when NewInspector is raised.</summary>
        Public Function Add(ByVal Item As Object) As Inspector
            Dim window As New Inspector(Me, Item)
            _Open.Add(window)
            Active = window
            RaiseEvent NewInspector(window)
            Return window
        End Function

        Friend Sub Remove(ByVal window As Inspector)
            _Open.Remove(window)
            If Active Is window Then Active = _Open.LastOrDefault()
        End Sub
    End Class

    ''' <summary>
    ''' An item window. Its "Standard" bar holds "Invia" and "Salva" for a mail. The host calls
    ''' OnClose when the window closes: Close is raised while it is still the active inspector.
    ''' </summary>
    Public Class Inspector
        Public Event Close()
        Private ReadOnly _Owner As Inspectors
        Private ReadOnly _CurrentItem As Object
        Private ReadOnly _CommandBars As New CommandBars

        Friend Sub New(ByVal owner As Inspectors, ByVal item As Object)
            _Owner = owner
            _CurrentItem = item
            Dim bar As CommandBar = _CommandBars.Add("Standard")
            bar.Visible = True
            If TypeOf item Is MailItem Then
                Dim invia As CommandBarButton = bar.Controls.Add()
                invia.Caption = "Invia"
                AddHandler invia.Click, AddressOf Invia_Click
                Dim salva As CommandBarButton = bar.Controls.Add()
                salva.Caption = "Salva"
                AddHandler salva.Click, AddressOf Salva_Click
            End If
        End Sub

        Private Sub Invia_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
            CType(_CurrentItem, MailItem).Send()
        End Sub

        Private Sub Salva_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
            CType(_CurrentItem, MailItem).Save()
        End Sub

        Public ReadOnly Property CurrentItem() As Object
            Get
                Return _CurrentItem
            End Get
        End Property

        Public ReadOnly Property CommandBars() As CommandBars
            Get
                Return _CommandBars
            End Get
        End Property

        Friend Sub OnClose()
            RaiseEvent Close()
            _Owner.Remove(Me)
        End Sub
    End Class

    ''' <summary>The store: the four default folders under one root folder.</summary>
    Public Class [NameSpace]
        Private ReadOnly _Folders As New Dictionary(Of OlDefaultFolders, MAPIFolder)

        Friend Sub New(ByVal root As String)
            _Folders(OlDefaultFolders.olFolderInbox) = New MAPIFolder(Me, OlDefaultFolders.olFolderInbox, Path.Combine(root, "Posta in arrivo"))
            _Folders(OlDefaultFolders.olFolderSentMail) = New MAPIFolder(Me, OlDefaultFolders.olFolderSentMail, Path.Combine(root, "Posta inviata"))
            _Folders(OlDefaultFolders.olFolderDrafts) = New MAPIFolder(Me, OlDefaultFolders.olFolderDrafts, Path.Combine(root, "Bozze"))
            _Folders(OlDefaultFolders.olFolderContacts) = New MAPIFolder(Me, OlDefaultFolders.olFolderContacts, Path.Combine(root, "Contatti"))
        End Sub

        Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As MAPIFolder
            Return _Folders(FolderType)
        End Function

        ''' <summary>Opens the saved item with this EntryID, in whatever folder it is.</summary>
        Public Function GetItemFromID(ByVal EntryIDItem As String) As Object
            For Each folder As MAPIFolder In _Folders.Values
                If File.Exists(folder.FileOf(EntryIDItem)) Then Return folder.Open(folder.FileOf(EntryIDItem))
            Next
            Throw New System.Runtime.InteropServices.COMException("Impossibile trovare l'elemento " & EntryIDItem & ".")
        End Function
    End Class

    ''' <summary>A folder: a directory holding one file per saved item. Contatti holds contacts, the others mails.</summary>
    Public Class MAPIFolder
        Friend ReadOnly Session As [NameSpace]
        Friend ReadOnly Kind As OlDefaultFolders
        Friend ReadOnly Folder As String

        Friend Sub New(ByVal session As [NameSpace], ByVal kind As OlDefaultFolders, ByVal folder As String)
            Me.Session = session
            Me.Kind = kind
            Me.Folder = folder
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return Path.GetFileName(Folder)
            End Get
        End Property

        Public ReadOnly Property Items() As Items
            Get
                Return New Items(Me)
            End Get
        End Property

        Friend Function FileOf(ByVal entryID As String) As String
            Return Path.Combine(Folder, entryID & ".item")
        End Function

        Friend Function NewItem() As Object
            If Kind = OlDefaultFolders.olFolderContacts Then Return New ContactItem(Me)
            Return New MailItem(Me)
        End Function

        Friend Function Open(ByVal file As String) As Object
            Dim item As Object = NewItem()
            ItemFile.Read(item, file)
            Return item
        End Function

        ''' <summary>The saved items, oldest file first.</summary>
        Friend Function Load() As List(Of Object)
            If Not Directory.Exists(Folder) Then Return New List(Of Object)
            Return (From f In New DirectoryInfo(Folder).GetFiles("*.item") Order By f.CreationTimeUtc, f.Name Select Open(f.FullName)).ToList()
        End Function
    End Class

    ''' <summary>A folder's items as they are on disk when asked for.</summary>
    Public Class Items
        Implements IEnumerable
        Private ReadOnly _Folder As MAPIFolder

        Friend Sub New(ByVal folder As MAPIFolder)
            _Folder = folder
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _Folder.Load().Count
            End Get
        End Property

        ''' <summary>A new item of the folder's kind. It has its EntryID once saved.</summary>
        Public Function Add() As Object
            Return _Folder.NewItem()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _Folder.Load().GetEnumerator()
        End Function
    End Class

    Public Class MailItem
        Friend Folder As MAPIFolder
        Private _EntryID As String
        Private _ReceivedTime As Date
        Private _SenderName As String
        Public Property [To] As String
        Public Property Subject As String
        Public Property Body As String
        ''' <summary>Raised once Send has handed the mail to Posta inviata: the host closes its window.</summary>
        Friend Event Sent()

        Friend Sub New(ByVal folder As MAPIFolder)
            Me.Folder = folder
            ItemFile.Blank(Me)
        End Sub

        Public ReadOnly Property EntryID() As String
            Get
                Return _EntryID
            End Get
        End Property

        Public ReadOnly Property ReceivedTime() As Date
            Get
                Return _ReceivedTime
            End Get
        End Property

        Public ReadOnly Property SenderName() As String
            Get
                Return _SenderName
            End Get
        End Property

        ''' <summary>Keeps the mail in its folder (a new mail in Bozze), which gives it its EntryID.</summary>
        Public Sub Save()
            If _EntryID = "" Then _EntryID = ItemFile.NewEntryID()
            ItemFile.Write(Me, Folder.FileOf(_EntryID))
        End Sub

        ''' <summary>Writes the mail to Path, in the store's item format.</summary>
        Public Sub SaveAs(ByVal Path As String)
            ItemFile.Write(Me, Path)
        End Sub

        ''' <summary>Moves the mail to Posta inviata with the user as sender and now as its time. A mail with no recipient is not sent.</summary>
        Public Sub Send()
            If [To] = "" Then Throw New System.Runtime.InteropServices.COMException("Outlook non riconosce uno o più nomi.")
            If _EntryID <> "" Then File.Delete(Folder.FileOf(_EntryID))
            _SenderName = Environment.UserName
            _ReceivedTime = Now
            Folder = Folder.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail)
            Save()
            RaiseEvent Sent()
        End Sub
    End Class

    ''' <summary>Outlook's "none" for a date is 01/01/4501; text fields that were never set are Nothing.</summary>
    Public Class ContactItem
        Friend Folder As MAPIFolder
        Private _EntryID As String
        Private _LastModificationTime As Date
        Public Property Categories As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property Gender As OlGender
        Public Property Birthday As Date = #1/1/4501#
        Public Property Title As String
        Public Property Profession As String
        Public Property GovernmentIDNumber As String
        Public Property Language As String
        Public Property Email1Address As String
        Public Property Body As String
        Public Property HomeAddressStreet As String
        Public Property HomeAddressPostalCode As String
        Public Property HomeAddressCity As String
        Public Property HomeAddressState As String
        Public Property HomeAddressCountry As String
        Public Property HomeTelephoneNumber As String
        Public Property Home2TelephoneNumber As String
        Public Property HomeFaxNumber As String
        Public Property BusinessAddressStreet As String
        Public Property BusinessAddressPostalCode As String
        Public Property BusinessAddressCity As String
        Public Property BusinessAddressState As String
        Public Property BusinessAddressCountry As String
        Public Property BusinessTelephoneNumber As String
        Public Property Business2TelephoneNumber As String
        Public Property BusinessFaxNumber As String
        Public Property OtherTelephoneNumber As String
        Public ReadOnly Property UserProperties As New UserProperties

        Friend Sub New(ByVal folder As MAPIFolder)
            Me.Folder = folder
        End Sub

        Public ReadOnly Property EntryID() As String
            Get
                Return _EntryID
            End Get
        End Property

        Public ReadOnly Property LastModificationTime() As Date
            Get
                Return _LastModificationTime
            End Get
        End Property

        Public Sub Save()
            If _EntryID = "" Then _EntryID = ItemFile.NewEntryID()
            _LastModificationTime = Now
            ItemFile.Write(Me, Folder.FileOf(_EntryID))
        End Sub

        Public Sub Delete()
            File.Delete(Folder.FileOf(_EntryID))
        End Sub
    End Class

    ''' <summary>A contact's own fields. They live as long as the item object.</summary>
    Public Class UserProperties
        Private ReadOnly _Properties As New List(Of UserProperty)

        Public Function Add(ByVal Name As String, ByVal Type As OlUserPropertyType) As UserProperty
            Dim p As New UserProperty(Name)
            _Properties.Add(p)
            Return p
        End Function
    End Class

    Public Class UserProperty
        Public ReadOnly Property Name As String
        Public Property Value As Object

        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>A distribution list in the Contatti folder; the store keeps none.</summary>
    Public Class DistListItem
    End Class

    ''' <summary>
    ''' An item file: one "Name=Value" line for each text, date or choice field of the item, the
    ''' text with "\" escapes for backslashes and line ends.
    ''' </summary>
    Friend Module ItemFile
        Private Function Fields(ByVal item As Object) As IEnumerable(Of FieldInfo)
            Return From f In item.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                   Where f.FieldType Is GetType(String) OrElse f.FieldType Is GetType(Date) OrElse f.FieldType.IsEnum
        End Function

        Friend Function NewEntryID() As String
            Return Guid.NewGuid().ToString("N").ToUpperInvariant()
        End Function

        Friend Sub Blank(ByVal item As Object)
            For Each f As FieldInfo In Fields(item)
                If f.FieldType Is GetType(String) Then f.SetValue(item, "")
            Next
        End Sub

        Friend Sub Write(ByVal item As Object, ByVal file As String)
            Dim lines As New List(Of String)
            For Each f As FieldInfo In Fields(item)
                Dim value As Object = f.GetValue(item)
                If value Is Nothing Then Continue For
                If TypeOf value Is Date Then value = CDate(value).ToString("o", Globalization.CultureInfo.InvariantCulture)
                lines.Add(f.Name.TrimStart("_"c) & "=" & value.ToString().Replace("\", "\\").Replace(vbCr, "\r").Replace(vbLf, "\n"))
            Next
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file)))
            IO.File.WriteAllLines(file, lines)
        End Sub

        Friend Sub Read(ByVal item As Object, ByVal file As String)
            Dim byName As Dictionary(Of String, FieldInfo) = Fields(item).ToDictionary(Function(f) f.Name.TrimStart("_"c))
            For Each line As String In IO.File.ReadAllLines(file)
                Dim i As Integer = line.IndexOf("="c)
                Dim f As FieldInfo = Nothing
                If i < 0 OrElse Not byName.TryGetValue(line.Substring(0, i), f) Then Continue For
                Dim value As String = Text.RegularExpressions.Regex.Unescape(line.Substring(i + 1))
                If f.FieldType Is GetType(Date) Then
                    f.SetValue(item, Date.Parse(value, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind))
                ElseIf f.FieldType.IsEnum Then
                    f.SetValue(item, [Enum].Parse(f.FieldType, value))
                Else
                    f.SetValue(item, value)
                End If
            Next
        End Sub
    End Module

End Namespace
