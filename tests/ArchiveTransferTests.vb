Imports EllaNo
Imports EllaNo.My
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Tests of the manual transfer button. Each test installs a new client folder, loads the add-in
''' against a test Outlook, selects mails, and checks the documents and .info.txt notes that land
''' below the client's Archive folder.
''' </summary>
Public Class ArchiveTransferTests
    Inherits HostTest
    Private Const Inbox As Outlook.OlDefaultFolders = Outlook.OlDefaultFolders.olFolderInbox
    ''' <summary>
    ''' The application signs in as the same user name that InstallClient registers as the client's
    ''' logged-in user.
    ''' </summary>
    Private ReadOnly app As New Outlook.Application("Test User")
    ''' <summary>
    ''' Start sets this field, and Filed and Info read from it, so every test calls Start before
    ''' asserting on the archive.
    ''' </summary>
    Private folder As String

    ' The client installed with the register Email|Inbox on view, the add-in loaded, the mails selected.
    Private Function Start(ParamArray mails As Outlook.MailItem()) As Connect
        ' The client's registry keys must exist before Load. This call also creates the
        ' Email/Inbox register folder that every manual transfer here targets.
        folder = InstallClient("Email|Inbox")
        Dim addin = Load(app)
        ' A manual transfer files into the client's current register, so the client is moved to
        ' |Email|Inbox before any button is pressed.
        Client().GotoId(Client().LookupIndex("|Email|Inbox"))
        For Each m In mails
            app.ActiveExplorer().AddToSelection(m)
        Next
        Return addin
    End Function

    <Fact>
    Public Sub ArchivTransfer_FilesEachSelectedMailWithItsIndex()
        Dim offer = Mail(app, Inbox, "Offer", "Anna Berg", {"Test User", "Carl Dorn"}, "price.pdf")
        Dim addin = Start(offer, Mail(app, Inbox, "Invoice", "Bob Cole", {"Test User"}))
        addin.ArchivTransfer(Control("ButtonTransfer"))
        ' Filed sorts its paths ordinally, so Invoice comes before Offer whatever the selection
        ' order. Each mail becomes its subject plus .msg in the current register.
        Assert.Equal({"Email/Inbox/Invoice.msg", "Email/Inbox/Offer.msg"}, Filed(folder))
        Dim index = Info(folder, "Email/Inbox/Offer.msg")
        ' The index numbers its fields from 0: the sender, then the recipients joined by "; ",
        ' then the Outlook EntryID. Each line ends in a bare line feed.
        Assert.Contains("Field 0 From: Anna Berg" & vbLf, index)
        Assert.Contains("Field 1 To: Test User; Carl Dorn" & vbLf, index)
        Assert.Contains("Field 2 EntryID: " & offer.EntryID & vbLf, index)
        ' The .msg document holds the mail text itself, including its Subject header, and not only
        ' the index.
        Assert.Contains("Subject: Offer", File.ReadAllText(Path.Combine(folder, "Archive", "Email", "Inbox", "Offer.msg")))
    End Sub

    <Fact>
    Public Sub ArchivTransfer_Mode3FilesAttachmentsAsLinkedDocuments()
        ' Mode 3 saves the mail as a .txt document and each attachment as its own document named
        ' "Subject ( attachment )". The attachment keeps its extension, and one without an
        ' extension gets .ukn.
        SetUser(OutlKey, "OutlMode", "3")
        Dim addin = Start(Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"}, "price.pdf", "readme"))
        addin.ArchivTransfer(Control("ButtonTransfer"))
        ' In ordinal order, "Offer ( " sorts before "Offer.txt" because a space (0x20) is lower
        ' than a dot (0x2E). That is why both attachment documents come first.
        Assert.Equal({"Email/Inbox/Offer ( price.pdf ).pdf", "Email/Inbox/Offer ( readme ).ukn", "Email/Inbox/Offer.txt"}, Filed(folder))
        Dim index = Info(folder, "Email/Inbox/Offer.txt")
        ' The mail's index names each linked attachment document on its own line.
        Assert.Contains(" Offer ( price.pdf )" & vbLf, index)
        Assert.Contains(" Offer ( readme )" & vbLf, index)
    End Sub

    <Fact>
    Public Sub ArchivTransfer_Mode9InsertsAttachmentsIntoTheMail()
        ' Mode 9 keeps a single .msg document and stores each attachment beside it as
        ' Subject.msg.attN plus the attachment's extension. The numbering starts at 1.
        SetUser(OutlKey, "OutlMode", "9")
        Dim addin = Start(Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"}, "price.pdf"))
        addin.ArchivTransfer(Control("ButtonTransfer"))
        Assert.Equal({"Email/Inbox/Offer.msg"}, Filed(folder))
        Assert.Contains("Attachment: 1 price.pdf = Offer.msg.att1.pdf", Info(folder, "Email/Inbox/Offer.msg"))
        Assert.Equal("Content of price.pdf", File.ReadAllText(Path.Combine(folder, "Archive", "Email", "Inbox", "Offer.msg.att1.pdf")))
    End Sub

    <Fact>
    Public Sub ArchivTransfer_MarksAndDeletesTheFiledMailAndSkipsAMarkedOne()
        ' The prefix marking and the deletion after filing are both switched on in the user's
        ' config key.
        SetUser(ConfigKey, "SetPrefixForArchivedDocuments", "1")
        SetUser(ConfigKey, "ArchivedPrefix", "[Filed]")
        SetUser(ConfigKey, "DeleteSavedDocuments", "1")
        Dim offer = Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"})
        ' A subject that already starts with the prefix marks a mail that was filed before.
        Dim old = Mail(app, Inbox, "[Filed] Old", "Bob Cole", {"Test User"})
        ' The marked mail is selected first, which shows that skipping it does not end the loop
        ' before the next mail.
        Dim addin = Start(old, offer)
        addin.ArchivTransfer(Control("ButtonTransfer"))
        Assert.Equal({"Email/Inbox/Offer.msg"}, Filed(folder))
        ' The prefix is joined to the old subject with one space.
        Assert.Equal("[Filed] Offer", offer.Subject)
        ' The filed mail is deleted from the Inbox, so only the skipped one is left there.
        Assert.Same(old, app.GetNamespace("MAPI").GetDefaultFolder(Inbox).Items.Cast(Of Object)().Single())
        ' The skip is reported on the ShowMsg form, with the skipped subject as the item and "No
        ' transfer" as the attachment text.
        Assert.Equal("[Filed] Old", MyProject.Forms.ShowMsg.OlItem.Text)
        Assert.Equal("No transfer", MyProject.Forms.ShowMsg.OlAtt.Text)
    End Sub

    ' Names too long for the temporary folder: saving either attachment fails.
    <Theory>
    <InlineData("9", "Email/Inbox/Offer.msg", "Email/Inbox/Anna Berg/Invoice.msg")>
    <InlineData("3", "Email/Inbox/Offer ( price.pdf ).pdf", "Email/Inbox/Anna Berg/Invoice ( price.pdf ).pdf")>
    Public Sub Transfers_GoOnAfterAttachmentsThatCannotBeSaved(ByVal mode As String, ByVal transferred As String, ByVal autoTransferred As String)
        ' 246 letters plus ".pdf" gives 250-character names, which are too long once joined to the
        ' temporary folder. The third, short name shows that the loop goes on past the two
        ' failures.
        Dim names = {New String("a"c, 246) & ".pdf", New String("b"c, 246) & ".pdf", "price.pdf"}
        SetUser(OutlKey, "OutlMode", mode)
        Dim addin = Start(Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"}, names))
        addin.ArchivTransfer(Control("ButtonTransfer"))
        ' Clearing the selection makes the second button act on the Invoice mail alone.
        app.ActiveExplorer().ClearSelection()
        app.ActiveExplorer().AddToSelection(Mail(app, Inbox, "Invoice", "Anna Berg", {"Test User"}, names))
        ' The automatic transfer files below a register named after the sender, which is why its
        ' expected path has one more level.
        addin.AutoTransfer(Control("ButtonAutoTransfer"))
        Assert.Contains(transferred, Filed(folder))
        Assert.Contains(autoTransferred, Filed(folder))
        ' The third attachment still appears in both indexes, so a failed save does not stop
        ' either transfer.
        Assert.Contains("price.pdf", Info(folder, transferred))
        Assert.Contains("price.pdf", Info(folder, autoTransferred))
    End Sub

    <Fact>
    Public Sub Transfers_RefuseAnotherArchive()
        ' With CheckArchive on and EmailArchive naming an archive that the client does not have
        ' open, both buttons refuse before filing anything.
        SetUser(ConfigKey, "CheckArchive", "1")
        SetUser(ConfigKey, "EmailArchive", "Old archive")
        Dim addin = Start(Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"}))
        ' Both answers are queued before the calls, because each message box is modal and blocks
        ' the calling thread until it is closed.
        Dim messages = AnswerMessages(DialogResult.OK, 2)
        addin.ArchivTransfer(Control("ButtonTransfer"))
        addin.AutoTransfer(Control("ButtonAutoTransfer"))
        Assert.Equal({"The archive client has another archive open.", "The archive client has another archive open."}, messages)
        Assert.Empty(Filed(folder))
    End Sub

    <Fact>
    Public Sub Transfers_RefuseMoreThan200Mails()
        ' 201 mails, one more than the 200 that a transfer accepts.
        Dim mails = Enumerable.Range(1, 201).Select(Function(i) Mail(app, Inbox, "Mail " & i, "Anna Berg", {"Test User"})).ToArray()
        Dim addin = Start(mails)
        Dim messages = AnswerMessages(DialogResult.OK, 2)
        addin.ArchivTransfer(Control("ButtonTransfer"))
        addin.AutoTransfer(Control("ButtonAutoTransfer"))
        Assert.Equal(2, messages.Count)
        ' Only the start of the text is checked: the limit, a blank line, then the selected count
        ' after two spaces.
        Assert.All(messages, Sub(m) Assert.StartsWith("Please select at most 200 entries." & vbCrLf & vbCrLf & "Selected entries:  201", m))
        Assert.Empty(Filed(folder))
    End Sub

    <Fact>
    Public Sub ArchivTransfer_AsksToStartTheClientWhenNoUserIsLoggedIn()
        Dim addin = Start(Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"}))
        ' The client key is deleted after Load, so the check for a logged-in user happens when the
        ' button is clicked, not at load time.
        Registry.CurrentUser.DeleteSubKeyTree(RootKey & "\Obsalin32.1", False)
        Dim messages = AnswerMessages(DialogResult.OK)
        addin.ArchivTransfer(Control("ButtonTransfer"))
        Assert.Equal({"The OBSALIN archive client is not running or nobody is logged in."}, messages)
        Assert.Empty(Filed(folder))
    End Sub
End Class
