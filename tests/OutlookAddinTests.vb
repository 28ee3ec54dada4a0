Imports System.Globalization
Imports System.Threading
Imports Microsoft.Win32
Imports OutlookAddin2
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Host = OutlookHost.OutlookHost

''' <summary>
''' The add-in in the Outlook stand-in: loaded once per process by the host's own loading code, as
''' Outlook loads it once (its Globals take one instance only), over a store folder that each test
''' empties. The user works in the host's windows under the Italian culture Outlook runs with.
''' </summary>
Public Class OutlookAddinTests
    Implements IDisposable
    ''' <summary>
    ''' Shared, so one temp folder named by a fresh GUID serves the whole run. It must stay declared
    ''' above AddIn, because VB runs shared initializers in textual order and Load passes Store to
    ''' Outlook.Application.Open.
    ''' </summary>
    Private Shared ReadOnly Store As String = Path.Combine(Path.GetTempPath(), "otl_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Built once per process by the shared initializer, so every test works against this same
    ''' add-in instance and whatever state it keeps between tests, including the test that calls
    ''' OnShutdown.
    ''' </summary>
    Private Shared ReadOnly AddIn As ThisApplication = Load()
    ''' <summary>
    ''' The application object the tests read and drive, kept apart from the instance handed to the
    ''' add-in in Load. Because it is declared after AddIn, it is created only once Open has been
    ''' called on Store.
    ''' </summary>
    Private Shared ReadOnly Otl As New Outlook.Application

    Private Shared Function Load() As ThisApplication
        Outlook.Application.Open(Store)
        ' The add-in assembly is taken from the test runner's startup folder and gets a new
        ' Outlook.Application of its own, not Otl.
        Return Host.LoadAddIn(Path.Combine(Application.StartupPath, "OutlookAddin2.dll"), New Outlook.Application)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit makes and disposes a new instance for each test, so this runs after every test and
        ' wipes the whole store folder. The Exists check keeps a later wipe of an already missing
        ' folder from throwing, and Received recreates the subfolder it needs.
        If Directory.Exists(Store) Then Directory.Delete(Store, True)
    End Sub

    Private Shared Sub Run(ByVal body As Action(Of Host.ExplorerWindow))
        Ui.Run(Sub()
                   ' Set inside the delegate so the window and body start under it-IT. A test that
                   ' needs another culture sets it again at the start of body, after the window
                   ' has already been shown.
                   Thread.CurrentThread.CurrentCulture = New CultureInfo("it-IT")
                   Dim w As New Host.ExplorerWindow(Otl)
                   w.Show()
                   ' body runs with the explorer already visible, so its toolbar buttons can be
                   ' clicked at once.
                   body(w)
               End Sub)
    End Sub

    ''' <summary>The button of a window's bar shown by the host, named by the control's Tag.</summary>
    Private Shared Function Button(ByVal w As Form, ByVal bar As String, ByVal name As String) As ToolStripItem
        ' w.Controls(bar) looks the bar up by its control name and gives Nothing when there is
        ' none, and First throws when no item matches. An item matches on Name, such as LS_Salva,
        ' or on its visible Text, such as Nuovo messaggio.
        Return CType(w.Controls(bar), ToolStrip).Items.Cast(Of ToolStripItem).First(Function(b) b.Name = name OrElse b.Text = name)
    End Function

    Private Shared Function Captions(ByVal w As Form, ByVal bar As String) As String()
        ' Only ToolStripButton items count, in bar order, so separators and other item kinds never
        ' show up in the compared arrays.
        Return CType(w.Controls(bar), ToolStrip).Items.OfType(Of ToolStripButton).Select(Function(b) b.Text).ToArray()
    End Function

    <Fact>
    Public Sub StartAddsTheToolbarAndNewMailsGetInviaUntilTheyClose()
        ' Kept outside the lambda so the inspector can still be examined after its window has been
        ' closed.
        Dim inspector As Outlook.Inspector = Nothing
        ' Outlook starts again while the bar of the first start is still there.
        Ui.Run(AddressOf AddIn.FinishInitialization)
        Assert.Empty(Ui.Messages)
        Run(Sub(w)
                ' An exact sequence of three buttons, so the repeated FinishInitialization above
                ' must not have added a second set.
                Assert.Equal({"Salva email in LegalSystem", "Sincronizza contatti", "Opzioni Sincronizzazione"}, Captions(w, "LegalSystem"))
                Button(w, "Standard", "Nuovo messaggio").PerformClick()
                inspector = Otl.ActiveInspector
                ' Single throws unless exactly one mail window is open, which is why every test
                ' that opens a mail closes it before its body ends.
                Dim mail As Form = Application.OpenForms.OfType(Of Host.InspectorWindow).Single()
                ' The add-in's own button is expected after the two built-in ones.
                Assert.Equal({"Invia", "Salva", "Invia da LegalSystem"}, Captions(mail, "Standard"))
                mail.Close()
            End Sub)
        Assert.Empty(Ui.Messages)
        ' Checked on the inspector captured before closing: once the mail closes, the LS_Invia
        ' control must be gone from its Standard bar and the add-in must have let go of its
        ' current inspector.
        Assert.DoesNotContain(inspector.CommandBars("Standard").Controls.Cast(Of Microsoft.Office.Core.CommandBarControl), Function(c) c.Tag = "LS_Invia")
        Assert.Null(AddIn.otl_CurrentInspector)
    End Sub

    ''' <summary>Case 2: Alfa Mario against Beta, position 12/A.</summary>
    Private Shared Sub Seed(ByVal db As Forum32)
        ' Anagrafica already holds a row with id 1: the tests filter on ID_Ana <> 1, and the
        ' options test counts exactly one row. These two inserts therefore land on ids 2 and 3,
        ' which the Pratica row below names as client and opponent.
        db.Sql("INSERT INTO Anagrafica (Cognome, Nome) VALUES ('Alfa', 'Mario')")
        db.Sql("INSERT INTO Anagrafica (Cognome) VALUES ('Beta')")
        ' This case gets id 2, the value that Documenti rows carry in Codice_Pra and the PID_2
        ' part of CaseFolder.
        db.Sql("INSERT INTO Pratica (Posizione, Oggetto, ID_Cliente, ID_Controparte) VALUES ('12/A', 'Sfratto', 2, 3)")
    End Sub

    ''' <summary>A mail received in Posta in arrivo, as the store keeps it.</summary>
    Private Shared Sub Received(ByVal id As String, ByVal subject As String)
        Directory.CreateDirectory(Path.Combine(Store, "Posta in arrivo"))
        ' One key=value line per property. The received time has no zone and is later expected in
        ' the grid in day-first form, even under en-US.
        File.WriteAllLines(Path.Combine(Store, "Posta in arrivo", id & ".item"), {"EntryID=" & id, "Subject=" & subject, "SenderName=Studio Beta", "ReceivedTime=2024-03-01T09:30:00"})
    End Sub

    ''' <summary>
    ''' The next frmMain is handed to act once its Load has ended: in selection mode it shows itself
    ''' before loading the cases, and a message box in Load lets the loop run meanwhile.
    ''' </summary>
    Private Shared Sub OnMain(ByVal act As Action(Of frmMain))
        ' Once frmMain is shown, a 50 ms timer polls until btnAnnulla is enabled, taken as the end
        ' of Load. If the button never becomes enabled, act never runs.
        Ui.OnShown(Of frmMain)(Sub(f)
                                   Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
                                   AddHandler t.Tick, Sub()
                                                          If Not f.btnAnnulla.Enabled Then Return
                                                          ' Disposed before act, because act clicks buttons
                                                          ' that may show message boxes. Their message loop
                                                          ' would otherwise deliver further ticks and run act
                                                          ' again.
                                                          t.Dispose()
                                                          act(f)
                                                      End Sub
                                   t.Start()
                               End Sub)
    End Sub

    ''' <summary>The user picks the case in frmMain and clicks Ok.</summary>
    Private Shared Sub FileInto(ByVal f As frmMain, ByVal posizione As String)
        f.cmbPosizione.DroppedDown = True
        ' FindStringExact matches item text ignoring case and gives -1 when nothing matches, which
        ' clears the selection instead of throwing.
        f.cmbPosizione.SelectedIndex = f.cmbPosizione.FindStringExact(posizione)
        f.cmbPosizione.DroppedDown = False
        f.btnOk.PerformClick()
    End Sub

    ''' <summary>
    ''' The expected folder name of case 12/A: the client and opponent surnames, the position with
    ''' its slash turned into an underscore, and the case id 2.
    ''' </summary>
    Private Const CaseFolder As String = "Alfa_Beta_Pos_12_A_PID_2_P"

    Private Shared Function CasePath() As String
        ' Registry.GetValue gives Nothing when the Startup key is missing, and CStr turns that
        ' into "", so ToLower never meets Nothing. The value is lowercased because the case
        ' folders are created under the lowercased PathRicerche.
        Return Path.Combine(CStr(Registry.GetValue(Forum32.Key & "\Startup", "PathRicerche", "")).ToLower, "Documenti Pratiche", CaseFolder)
    End Function

    ''' <summary>Documenti rows as Codice_Pra|Titolo|file name|IsCartella|IsCartellaFascicolo.</summary>
    Private Shared Function Filed(ByVal db As Forum32) As String()
        ' Backslashes become slashes before GetFileName, so a path stored with Windows separators
        ' still reduces to its last name on a runtime that splits only on "/". ORDER BY Id keeps
        ' insertion order, which puts the case folder row first.
        Return db.Rows("SELECT Codice_Pra, Titolo, Posizione, IsCartella, IsCartellaFascicolo FROM Documenti ORDER BY Id").Cast(Of DataRow) _
            .Select(Function(r) String.Join("|", r(0), r(1), Path.GetFileName(r(2).Replace("\", "/")), r(3), r(4))).ToArray()
    End Function

    ''' <summary>Mails filed in one minute clash on their names, so the minute must not turn meanwhile.</summary>
    Private Shared Function Stamp() As String
        ' When fewer than ten seconds of the minute remain, it sleeps past the next minute
        ' boundary. At second 55 it waits (61 - 55) = 6 seconds and wakes at about second 1,
        ' leaving the test most of a minute before the stamp could change.
        If Now.Second > 50 Then Thread.Sleep((61 - Now.Second) * 1000)
        ' The same pattern as the expected file names, where the second mail filed in a minute
        ' gets _1 before the extension.
        Return Format(Now, "yyyyMMdd_HHmm")
    End Function

    <Fact>
    Public Sub SalvaEmailFilesTheCheckedMailsIntoTheCaseFolder()
        Using db As New Forum32
            Seed(db)
            Received("A1", "Diffida")
            Received("A2", "Risposta")
            Received("A3", "Altro")
            Dim szStamp As String = Stamp(), listed As String() = Nothing
            Run(Sub(w)
                    ' An office whose Windows writes dates month first.
                    Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
                    For Each row As ListViewItem In w.Items.Items
                        ' All three received mails are selected, so frmMain lists all of them in
                        ' the store's order.
                        row.Selected = True
                    Next
                    OnMain(Sub(f)
                               listed = f.dgMails.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells("colData").Value, r.Cells("ColOggetto").Value, r.Cells("ColMittente").Value)).ToArray()
                               ' Unticks the third row, the Altro mail, so only the first two are
                               ' filed.
                               f.dgMails.Rows(2).Cells("ColCheck").Value = False
                               FileInto(f, "12/A")
                           End Sub)
                    Button(w, "LegalSystem", "LS_Salva").PerformClick()
                End Sub)
            Assert.Equal({"01/03/2024 09:30|Diffida|Studio Beta", "01/03/2024 09:30|Risposta|Studio Beta", "01/03/2024 09:30|Altro|Studio Beta"}, listed)
            Assert.Equal({"I messaggi di posta selezionati sono stati salvati."}, Ui.Messages)
            ' Two files in the same minute: the first keeps the bare stamp and the second gets _1.
            Assert.Equal({szStamp & ".msg", szStamp & "_1.msg"}, Directory.GetFiles(CasePath()).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n))
            ' The _1 file holds the Risposta item, so the suffixes follow the grid order.
            Assert.Contains("Subject=Risposta", File.ReadAllLines(Path.Combine(CasePath(), szStamp & "_1.msg")))
            ' The first row is the case folder itself, marked both as folder and as case folder.
            ' It is followed by one row per filed mail, titled by the mail's subject.
            Assert.Equal({"2|" & CaseFolder & "|" & CaseFolder & "|True|True", "2|Diffida|" & szStamp & ".msg|False|False", "2|Risposta|" & szStamp & "_1.msg|False|False"}, Filed(db))
            ' Id 2 is the first filed mail. Its DataCreazione is today, written day first,
            ' although the thread ran under en-US.
            Assert.Equal(Format(Now, "dd/MM/yyyy"), db.Sql("SELECT DataCreazione FROM Documenti WHERE Id = 2"))
        End Using
    End Sub

    <Fact>
    Public Sub SalvaEmailThatCannotSaveShowsItsErrorAndFilesNothing()
        Using db As New Forum32
            Seed(db)
            Received("A1", "Diffida")
            ' A file stands where the case folder goes.
            Directory.CreateDirectory(Path.GetDirectoryName(CasePath()))
            File.WriteAllText(CasePath(), "")
            Run(Sub(w)
                    w.Items.Items(0).Selected = True
                    OnMain(Sub(f) FileInto(f, "12/A"))
                    Button(w, "LegalSystem", "LS_Salva").PerformClick()
                End Sub)
            ' The error is expected first and the usual closing message after it. No Documenti row
            ' at all may be written, not even the case folder row.
            Assert.Equal(2, Ui.Messages.Count)
            Assert.StartsWith("Si è verificato un errore durante il salvataggio dell'email.", Ui.Messages(0))
            Assert.Equal("I messaggi di posta selezionati sono stati salvati.", Ui.Messages(1))
            Assert.Empty(Filed(db))
        End Using
    End Sub

    <Fact>
    Public Sub SalvaEmailWithoutTheDatabaseSaysSoAndAnnullaCloses()
        Registry.SetValue(Forum32.Key & "\Startup", "Edition", "1")
        ' Loopback port 1 in SqlClient's host,port form, which the test expects to refuse the
        ' connection. The Connect Timeout=2 in the Security value limits each attempt to two
        ' seconds.
        Registry.SetValue(Forum32.Key & "\Startup", "Server", "Data Source=127.0.0.1,1")
        Registry.SetValue(Forum32.Key & "\Startup", "Security", ";User ID=sa;Password=x;Connect Timeout=2")
        ' No Forum32 is created here, so no database is seeded for this test.
        Received("A1", "Diffida")
        Dim items As Integer = -1
        Run(Sub(w)
                w.Items.Items(0).Selected = True
                OnMain(Sub(f)
                           items = f.cmbPosizione.Items.Count
                           f.btnAnnulla.PerformClick()
                       End Sub)
                Button(w, "LegalSystem", "LS_Salva").PerformClick()
            End Sub)
        ' The position combo must stay empty after the failed load, and the second message names
        ' CaricaComboPosizione as the routine that failed.
        Assert.Equal(0, items)
        Assert.StartsWith("Errore durante l'apertura della connessione al database", Ui.Messages(0))
        Assert.EndsWith("Routine : CaricaComboPosizione", Ui.Messages(1))
        Assert.Equal(2, Ui.Messages.Count)
    End Sub

    ''' <summary>The user writes a new mail to szTo and clicks "Invia da LegalSystem", filing it into case 12/A (or clicking Annulla); returns the mail's window.</summary>
    Private Shared Function Invia(ByVal w As Form, ByVal szTo As String, ByRef grid As Boolean, Optional ByVal annulla As Boolean = False) As Form
        Button(w, "Standard", "Nuovo messaggio").PerformClick()
        Dim mail As Form = Application.OpenForms.OfType(Of Host.InspectorWindow).Single()
        mail.Controls.Find("To", True)(0).Text = szTo
        mail.Controls.Find("Subject", True)(0).Text = "Proposta"
        Dim shown As Boolean
        ' shown is a local because VB does not allow a ByRef parameter such as grid inside a
        ' lambda. It is copied to grid once the click has returned.
        OnMain(Sub(f)
                   ' pnGrid is expected to be hidden when frmMain opens for one new outgoing mail.
                   shown = f.pnGrid.Visible
                   If annulla Then f.btnAnnulla.PerformClick() Else FileInto(f, "12/A")
               End Sub)
        ' LS_Invia is matched by Name on the mail window's Standard bar. The click opens frmMain,
        ' which OnMain's timer then drives.
        Button(mail, "Standard", "LS_Invia").PerformClick()
        Ui.Pump()
        grid = shown
        Return mail
    End Function

    Private Shared Function Folder(ByVal kind As Outlook.OlDefaultFolders) As Outlook.Items
        Return Otl.GetNamespace("MAPI").GetDefaultFolder(kind).Items
    End Function

    <Fact>
    Public Sub InviaDaLegalSystemFilesTheNewMailThenSendsIt()
        Using db As New Forum32
            Seed(db)
            Dim szStamp As String = Stamp(), grid As Boolean = True, closed As Boolean
            ' IsDisposed tells whether the mail window closed itself after sending.
            Run(Sub(w) closed = Invia(w, "beta@example.com", grid).IsDisposed)
            ' The filing message comes first, then the one for filing, saving and sending
            ' together.
            Assert.Equal({"I messaggi di posta selezionati sono stati salvati.", "L'email è stata aggiunta alla pratica, è stata salvata nella cartella ed è stata inviata."}, Ui.Messages)
            Assert.False(grid)
            Assert.True(closed)
            ' Drafts is empty and Sent Items holds exactly one item, so the mail left the draft
            ' folder once it was sent.
            Assert.Equal(0, Folder(Outlook.OlDefaultFolders.olFolderDrafts).Count)
            Assert.Equal("Proposta", Folder(Outlook.OlDefaultFolders.olFolderSentMail).Cast(Of Outlook.MailItem).Single().Subject)
            Assert.Contains("Subject=Proposta", File.ReadAllLines(Path.Combine(CasePath(), szStamp & ".msg")))
            Assert.Equal({"2|" & CaseFolder & "|" & CaseFolder & "|True|True", "2|Proposta|" & szStamp & ".msg|False|False"}, Filed(db))
        End Using
    End Sub

    <Fact>
    Public Sub InviaThatOutlookCannotSendShowsItsErrorAndKeepsTheDraft()
        Using db As New Forum32
            Seed(db)
            Dim grid As Boolean, closed As Boolean = True
            Run(Sub(w)
                    ' An empty To makes the send fail with the error text expected below.
                    Dim mail As Form = Invia(w, "", grid)
                    closed = mail.IsDisposed
                    ' Closed here because the window stays open after the failed send, and a mail
                    ' window left open would make Single throw in later tests.
                    mail.Close()
                End Sub)
            Assert.Equal({"I messaggi di posta selezionati sono stati salvati.", "Outlook non riconosce uno o più nomi." & vbCrLf & vbCrLf & "Routine : btnInviaLegalSystem_Click - Invio email"}, Ui.Messages)
            Assert.False(closed)
            Assert.Equal("Proposta", Folder(Outlook.OlDefaultFolders.olFolderDrafts).Cast(Of Outlook.MailItem).Single().Subject)
            Assert.Equal(0, Folder(Outlook.OlDefaultFolders.olFolderSentMail).Count)
            ' Filing happens before the send, so the case folder row and the mail row remain even
            ' though the send failed.
            Assert.Equal(2, Filed(db).Length)
        End Using
    End Sub

    <Fact>
    Public Sub InviaThenAnnullaNeitherFilesNorSendsTheMail()
        Using db As New Forum32
            Seed(db)
            Dim grid As Boolean, closed As Boolean = True
            Run(Sub(w)
                    Dim mail As Form = Invia(w, "beta@example.com", grid, True)
                    closed = mail.IsDisposed
                    mail.Close()
                End Sub)
            ' After Annulla there is no message at all.
            Assert.Empty(Ui.Messages)
            Assert.False(closed)
            ' The mail still reaches Drafts, although nothing is filed or sent.
            Assert.Equal("Proposta", Folder(Outlook.OlDefaultFolders.olFolderDrafts).Cast(Of Outlook.MailItem).Single().Subject)
            Assert.Equal(0, Folder(Outlook.OlDefaultFolders.olFolderSentMail).Count)
            Assert.Empty(Filed(db))
        End Using
    End Sub

    Private Shared Function Contacts() As Outlook.ContactItem()
        ' Sorted by LastName, so indexes 0, 1 and 2 in the theory below follow the surnames
        ' alphabetically.
        Return Folder(Outlook.OlDefaultFolders.olFolderContacts).Cast(Of Outlook.ContactItem).OrderBy(Function(c) c.LastName).ToArray()
    End Function

    ''' <summary>A contact the user saves in Outlook.</summary>
    Private Shared Function Contact(ByVal cognome As String, Optional ByVal categories As String = Nothing, Optional ByVal email As String = Nothing) As Outlook.ContactItem
        Dim c As Outlook.ContactItem = Folder(Outlook.OlDefaultFolders.olFolderContacts).Add()
        c.LastName = cognome
        ' Left Nothing when not given. The options test relies on this when it expects a contact
        ' that was never synced to still have no category.
        c.Categories = categories
        c.Email1Address = email
        c.Save()
        Return c
    End Function

    ''' <summary>"Sincronizza contatti", then Sincronizza on frmContatti with Ripristina as given, in the given culture.</summary>
    Private Shared Sub Sincronizza(Optional ByVal ripristina As Boolean = False, Optional ByVal culture As String = "it-IT")
        Run(Sub(w)
                ' Overrides Run's it-IT before the button is clicked, so the sync runs in the
                ' given culture.
                Thread.CurrentThread.CurrentCulture = New CultureInfo(culture)
                Ui.OnShown(Of frmContatti)(Sub(f)
                                               ' Set before the click, so only the argument decides
                                               ' whether this run restores deleted contacts.
                                               f.chkRipristina.Checked = ripristina
                                               f.btnSincronizza.PerformClick()
                                           End Sub)
                Button(w, "LegalSystem", "LS_Sincronizza").PerformClick()
            End Sub)
    End Sub

    ''' <summary>Outlook gives "" for an address field left blank: Anna has no business address, Zeta Snc no home one.</summary>
    <Theory>
    <InlineData(1)>
    <InlineData(0)>
    Public Sub SincronizzaContattiCopiesEachSideToTheOther(ByVal edition As Integer)
        Using db As New Forum32
            If edition = 0 Then
                ' The Access edition, over the catalog's own file.
                Registry.SetValue(Forum32.Key & "\Startup", "Edition", "0")
                Registry.SetValue(Forum32.Key & "\Startup", "PathMDB", Path.Combine(db.Folder, "db", "Forum32.db"))
            End If
            ' A database-only company row (IsFisicaGiuridica 0), changed yesterday and with no
            ' EntryIdOutlook, which the sync must create in Outlook.
            db.Sql("INSERT INTO Anagrafica (Cognome, IsFisicaGiuridica, Sesso, PartitaIva, IndirizzoRes, NumCivicoRes, CapRes, CittaRes, Email, DataUpdate) VALUES ('Verdi Srl', 0, '', '0123', 'Via Roma', '5', '00100', 'Roma', 'verdi@example.com', @p0)", Now.AddDays(-1))
            ' A contact only in Outlook: a person with a first name, a gender and a home street
            ' with its number after a comma.
            Dim anna As Outlook.ContactItem = Folder(Outlook.OlDefaultFolders.olFolderContacts).Add()
            anna.FirstName = "Anna"
            anna.LastName = "Bianchi"
            anna.Gender = Outlook.OlGender.olFemale
            anna.GovernmentIDNumber = "BNCNNA80A41L219X"
            anna.HomeAddressStreet = "Via Po, 12"
            anna.HomeAddressCity = "Torino"
            anna.BusinessAddressStreet = ""
            anna.BusinessAddressCity = ""
            anna.Body = "Cliente dell'anno" & vbCrLf & "scorso"
            anna.Save()
            ' A contact with no first name and only business fields filled.
            Dim zeta As Outlook.ContactItem = Folder(Outlook.OlDefaultFolders.olFolderContacts).Add()
            zeta.LastName = "Zeta Snc"
            zeta.BusinessAddressStreet = "Corso Francia, 3"
            zeta.BusinessAddressCity = "Torino"
            zeta.BusinessTelephoneNumber = "011 555"
            zeta.HomeAddressStreet = ""
            zeta.HomeAddressCity = ""
            zeta.HomeTelephoneNumber = ""
            zeta.BusinessAddressCountry = "Italia"
            zeta.HomeAddressCountry = ""
            zeta.Save()
            ' An office whose Windows writes dates month first.
            Sincronizza(culture:="en-US")
            Assert.Empty(Ui.Messages)
            Dim c As Outlook.ContactItem() = Contacts()
            ' Every contact, whether old or newly made, ends up with the add-in's category.
            Assert.Equal({"Bianchi|LegalSystem", "Verdi Srl|LegalSystem", "Zeta Snc|LegalSystem"}, c.Select(Function(x) x.LastName & "|" & x.Categories))
            ' For the company row, PartitaIva goes to GovernmentIDNumber. The street and
            ' NumCivicoRes are joined as "street, number", and the other Res fields fill the
            ' business address.
            Assert.Equal({"0123", "Via Roma, 5", "00100", "Roma", "verdi@example.com"}, {c(1).GovernmentIDNumber, c(1).BusinessAddressStreet, c(1).BusinessAddressPostalCode, c(1).BusinessAddressCity, c(1).Email1Address})
            Dim rows = db.Rows("SELECT Cognome, Nome, IsFisicaGiuridica, Sesso, CodiceFiscale, IndirizzoRes, NumCivicoRes, CittaRes, Note, DataNascita, EntryIdOutlook, OutlookUpdate, NumeroTel, Stato FROM Anagrafica WHERE ID_Ana <> 1 ORDER BY Cognome").Cast(Of DataRow).ToArray()
            ' The person comes back split: the street before the comma becomes IndirizzoRes and
            ' the part after it NumCivicoRes, and olFemale becomes "F". In the note the apostrophe
            ' is dropped and CR and LF each become a space, giving two spaces. DataNascita holds
            ' 1/1/1900 when no birthday was set, and EntryIdOutlook links back to the contact.
            Assert.Equal({"Bianchi", "Anna", True, "F", "BNCNNA80A41L219X", "Via Po", "12", "Torino", "Cliente dellanno  scorso", #1/1/1900#, c(0).EntryID}, rows(0).ItemArray.Take(11))
            Assert.Equal(c(1).EntryID, rows(1)("EntryIdOutlook"))
            ' The second contact's business address, phone and country land in the Res fields,
            ' NumeroTel and Stato, with IsFisicaGiuridica false.
            Assert.Equal({"Zeta Snc", False, "Corso Francia", "3", "Torino", "011 555", "Italia"}, {rows(2)("Cognome"), rows(2)("IsFisicaGiuridica"), rows(2)("IndirizzoRes"), rows(2)("NumCivicoRes"), rows(2)("CittaRes"), rows(2)("NumeroTel"), rows(2)("Stato")})
            ' OutlookUpdate is stamped during this sync on every row other than id 1.
            Assert.True(rows.All(Function(r) CDate(r("OutlookUpdate")) > Now.AddMinutes(-1)))
            Assert.Equal("0", Registry.GetValue(Forum32.Key & "\Startup", "FiltraOutlook", ""))
        End Using
    End Sub

    <Fact>
    Public Sub SincronizzaContattiUpdatesWhicheverSideChangedLast()
        Using db As New Forum32
            ' Both contacts already carry the category and are linked by EntryIdOutlook to the
            ' rows inserted below.
            Dim neri As Outlook.ContactItem = Contact("Neri", "LegalSystem", "neri@outlook.example")
            Dim gialli As Outlook.ContactItem = Contact("Gialli", "LegalSystem", "old@example.com")
            Dim sql As String = "INSERT INTO Anagrafica (Cognome, IsFisicaGiuridica, Email, EntryIdOutlook, DataUpdate, OutlookUpdate) VALUES (@p0, 1, @p1, @p2, @p3, @p4)"
            db.Sql(sql, "Neri", "neri@legal.example", neri.EntryID, Now.AddDays(-2), Now.AddDays(-1))
            ' The two rows show the rule. The database wins when DataUpdate is later than
            ' OutlookUpdate (one hour ago against yesterday). Outlook wins otherwise (two days ago
            ' against yesterday), even though both Outlook contacts were saved just now.
            db.Sql(sql, "Gialli", "new@example.com", gialli.EntryID, Now.AddHours(-1), Now.AddDays(-1))
            Sincronizza()
            Assert.Empty(Ui.Messages)
            ' Each winning email ends up on both sides.
            Assert.Equal({"Gialli|new@example.com", "Neri|neri@outlook.example"}, Contacts().Select(Function(c) c.LastName & "|" & c.Email1Address))
            Assert.Equal({"Gialli|new@example.com", "Neri|neri@outlook.example"}, db.Rows("SELECT Cognome, Email FROM Anagrafica WHERE ID_Ana <> 1 ORDER BY Cognome").Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)))
        End Using
    End Sub

    ''' <summary>
    ''' Rossi's contact was deleted in Outlook since the last sync; Verdi's was deleted before it and
    ''' lost its link then. Without Ripristina, Rossi loses the link too; with it, both come back.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub RipristinaBringsBackTheContactsDeletedInOutlook(ByVal ripristina As Boolean)
        Using db As New Forum32
            ' DataUpdate and OutlookUpdate get the same value, so neither row counts as changed in
            ' the database since the last sync.
            Dim sql As String = "INSERT INTO Anagrafica (Cognome, IsFisicaGiuridica, EntryIdOutlook, DataUpdate, OutlookUpdate) VALUES (@p0, 1, @p1, @p2, @p2)"
            ' An EntryIdOutlook that no contact in the emptied store has.
            db.Sql(sql, "Rossi", "0123456789ABCDEF", Now.AddDays(-1))
            db.Sql(sql, "Verdi", DBNull.Value, Now.AddDays(-1))
            Sincronizza(ripristina)
            Assert.Empty(Ui.Messages)
            Dim c As Outlook.ContactItem() = Contacts()
            Dim links = db.Rows("SELECT EntryIdOutlook FROM Anagrafica WHERE ID_Ana <> 1 ORDER BY Cognome").Cast(Of DataRow).Select(Function(r) r(0))
            If ripristina Then
                Assert.Equal({"Rossi", "Verdi"}, c.Select(Function(x) x.LastName))
                ' Each recreated contact's EntryID is written back to its row, compared in surname
                ' order on both sides.
                Assert.Equal(c.Select(Function(x) CObj(x.EntryID)), links)
            Else
                Assert.Empty(c)
                ' Without Ripristina no contact is created, and the link that points at nothing
                ' becomes NULL.
                Assert.Equal({DBNull.Value, DBNull.Value}, links)
            End If
        End Using
    End Sub

    <Fact>
    Public Sub TheCategoryFilterTakesOnlyLegalSystemContacts()
        Using db As New Forum32
            ' With the filter on, only contacts whose category list holds the add-in's category
            ' are read.
            Registry.SetValue(Forum32.Key & "\Startup", "FiltraOutlook", "1")
            Contact("Bianchi")
            ' The category sits second in a semicolon-separated list and still matches.
            Contact("Neri", "Clienti;LegalSystem")
            Sincronizza()
            Assert.Empty(Ui.Messages)
            Assert.Equal({"Neri"}, db.Rows("SELECT Cognome FROM Anagrafica WHERE ID_Ana <> 1").Cast(Of DataRow).Select(Function(r) r(0)))
            ' Outlook categories stay as they were: the filtered-out contact gets none and the
            ' other keeps its list.
            Assert.Equal({"Bianchi|", "Neri|Clienti;LegalSystem"}, Contacts().Select(Function(c) c.LastName & "|" & c.Categories))
        End Using
    End Sub

    <Fact>
    Public Sub OpzioniShowsTheSyncOptionsAndAnnullaSyncsNothing()
        Using db As New Forum32
            Registry.SetValue(Forum32.Key & "\Startup", "FiltraOutlook", "1")
            Contact("Bianchi")
            Dim options As Boolean() = Nothing
            Run(Sub(w)
                    Ui.OnShown(Of frmContatti)(Sub(f)
                                                   ' chkFiltra starts from the FiltraOutlook registry
                                                   ' value, while chkRipristina starts unticked.
                                                   options = {f.chkFiltra.Checked, f.chkRipristina.Checked}
                                                   f.btnAnnulla.PerformClick()
                                               End Sub)
                    Button(w, "LegalSystem", "LS_Opzioni").PerformClick()
                End Sub)
            Assert.Equal({True, False}, options)
            Assert.Empty(Ui.Messages)
            ' Only the pre-existing row with id 1 remains, so Annulla imported nothing.
            Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM Anagrafica"))
            ' The contact was not touched, so it still has no category.
            Assert.Null(Contacts().Single().Categories)
        End Using
    End Sub

    <Fact>
    Public Sub ShutdownClosesTheConnection()
        Using db As New Forum32
            ' Opened through mMain directly so OnShutdown has an open connection to close. The
            ' Open assertion is what gives the later Closed check its meaning.
            mMain.ApriConnessione()
            Assert.Equal(ConnectionState.Open, mMain.myMelmelorAccess.mySqlConnection.State)
            Try
                AddIn.OnShutdown()
                Assert.Equal(ConnectionState.Closed, mMain.myMelmelorAccess.mySqlConnection.State)
                ' OnShutdown also drops the add-in's explorer reference.
                Assert.Null(AddIn.otl_Explorer)
            Finally
                ' Outlook would end here; the other tests go on with the same add-in.
                AddIn.otl_Explorer = AddIn.ActiveExplorer
            End Try
        End Using
    End Sub
End Class
