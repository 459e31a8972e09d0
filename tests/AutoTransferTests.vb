Imports EllaNo
Imports EllaNo.My
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Tests of automatic filing, where each mail goes below a register named after its correspondent,
''' and missing registers are created on the way.
''' </summary>
Public Class AutoTransferTests
    Inherits HostTest
    Private Const Inbox As Outlook.OlDefaultFolders = Outlook.OlDefaultFolders.olFolderInbox
    Private ReadOnly app As New Outlook.Application("Test User")
    Private folder As String

    ' The client installed with the registers named, the add-in loaded, the mails selected.
    Private Function Start(ByVal registers As String(), ParamArray mails As Outlook.MailItem()) As Connect
        ' Start always uses mode 1, in which each mail becomes one .msg document, as every
        ' expected path in this class shows.
        SetUser(OutlKey, "OutlMode", "1")
        ' Each register path becomes a folder below Archive, so a test can set up registers that
        ' already exist.
        folder = InstallClient(registers)
        Dim addin = Load(app)
        For Each m In mails
            app.ActiveExplorer().AddToSelection(m)
        Next
        Return addin
    End Function

    <Fact>
    Public Sub AutoTransfer_FilesEachMailUnderItsCorrespondentsRegister()
        Dim addin = Start({"Email|Inbox"}, Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"}), Mail(app, Inbox, "Invoice", "Bob Cole", {"Test User"}))
        addin.AutoTransfer(Control("ButtonAutoTransfer"))
        ' Mails from two different senders give two correspondent registers below the same target.
        Assert.Equal({"Email/Inbox/Anna Berg/Offer.msg", "Email/Inbox/Bob Cole/Invoice.msg"}, Filed(folder))
        Assert.Contains("Field 0 From: Anna Berg", Info(folder, "Email/Inbox/Anna Berg/Offer.msg"))
        ' After the run the progress form is hidden, but MailNo keeps the count of mails handled.
        Assert.False(MyProject.Forms.OBSALINMailFrm.Visible)
        Assert.Equal("2", MyProject.Forms.OBSALINMailFrm.MailNo.Text)
    End Sub

    <Fact>
    Public Sub AutoTransfer_AbortStopsBeforeTheNextMail()
        Dim addin = Start({"Email|Inbox"}, Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"}), Mail(app, Inbox, "Invoice", "Bob Cole", {"Test User"}))
        Dim progress = MyProject.Forms.OBSALINMailFrm
        ' The user presses abort while the first mail is being filed.
        AddHandler progress.MailShort.TextChanged, Sub() If progress.MailShort.Text = "Offer" Then progress.MailAbort.PerformClick()
        addin.AutoTransfer(Control("ButtonAutoTransfer"))
        Assert.Equal({"Email/Inbox/Anna Berg/Offer.msg"}, Filed(folder))
        Assert.False(progress.Visible)
    End Sub

    <Fact>
    Public Sub AutoTransfer_MarksTheFiledMailAndSkipsAMarkedOne()
        ' The automatic transfer has its own prefix settings, separate from ArchivedPrefix and
        ' SetPrefixForArchivedDocuments of the manual one.
        SetUser(ConfigKey, "SetPrefixForAutosavedDocuments", "1")
        SetUser(ConfigKey, "AutoSavePrefix", "[Auto]")
        Dim offer = Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"})
        ' The marked mail is selected first and is skipped, and the unmarked mail after it is
        ' still filed and marked.
        Dim addin = Start({"Email|Inbox"}, Mail(app, Inbox, "[Auto] Old", "Bob Cole", {"Test User"}), offer)
        addin.AutoTransfer(Control("ButtonAutoTransfer"))
        Assert.Equal({"Email/Inbox/Anna Berg/Offer.msg"}, Filed(folder))
        Assert.Equal("[Auto] Offer", offer.Subject)
    End Sub

    <Fact>
    Public Sub AutoTransfer_CreatesTheMissingLevels()
        ' MyNameIndex adds a level with the user's own name, and RegAndOwnIndex adds a level with
        ' the correspondent's first letter. None of these levels exists beforehand, so each one is
        ' created.
        SetUser(ConfigKey, "MyNameIndex", "1")
        SetUser(ConfigKey, "RegAndOwnIndex", "1")
        Dim addin = Start({"Email|Inbox"}, Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"}))
        addin.AutoTransfer(Control("ButtonAutoTransfer"))
        Assert.Equal({"Email/Inbox/Test User/A/Anna Berg/Offer.msg"}, Filed(folder))
    End Sub

    <Fact>
    Public Sub AutoTransfer_UsesAnExistingRegister()
        ' The correspondent's register already exists, and the single expected path shows it is
        ' reused rather than duplicated.
        Dim addin = Start({"Email|Inbox|Anna Berg"}, Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"}))
        addin.AutoTransfer(Control("ButtonAutoTransfer"))
        Assert.Equal({"Email/Inbox/Anna Berg/Offer.msg"}, Filed(folder))
    End Sub

    <Fact>
    Public Sub AutoTransfer_FilesAPostFromSentItemsUnderUnknown()
        ' Only the Outbox register exists, because items from Sent Items are filed below
        ' Email|Outbox.
        Dim addin = Start({"Email|Outbox"})
        Dim post As New Outlook.PostItem() With {.Subject = "Minutes", .Body = "Body of Minutes", .SenderName = "Test User"}
        app.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Add(post)
        app.ActiveExplorer().AddToSelection(post)
        addin.AutoTransfer(Control("ButtonAutoTransfer"))
        ' The post has no recipients, so its correspondent level is named Unknown.
        Assert.Equal({"Email/Outbox/Unknown/Minutes.msg"}, Filed(folder))
    End Sub

    ' The document stands at the end of the register path, or within it (named like Email|Inbox).
    <Theory>
    <InlineData("Email|Inbox", "Anna Berg", False, "|Email|Inbox|Anna Berg. A document stands at this place.")>
    <InlineData("Email", "Inbox", True, "Test User")>
    Public Sub AutoTransfer_RefusesADocumentOnTheRegisterPath(ByVal register As String, ByVal subject As String, ByVal nameIndex As Boolean, ByVal refused As String)
        ' With MyNameIndex, the target path gets a level with the user's name. In the second case,
        ' "Inbox" is then a document standing in the path Email|Inbox|user.
        If nameIndex Then SetUser(ConfigKey, "MyNameIndex", "1")
        ' A mail named like a register on the path is filed first.
        Dim addin = Start({register}, Mail(app, Inbox, subject, "Carl Dorn", {"Test User"}))
        ' The client is moved to the test's register first, so that the manual transfer files the
        ' blocking document there.
        Client().GotoId(Client().LookupIndex("|" & register))
        addin.ArchivTransfer(Control("ButtonTransfer"))
        app.ActiveExplorer().ClearSelection()
        app.ActiveExplorer().AddToSelection(Mail(app, Inbox, "Offer", "Anna Berg", {"Test User"}))
        Dim messages = AnswerMessages(DialogResult.OK, 2)
        addin.AutoTransfer(Control("ButtonAutoTransfer"))
        ' First comes a message naming the level that could not be created, then a general one.
        ' The second mail is not filed at all.
        Assert.Equal({"The register could not be created: " & refused, "The target register could not be found or created."}, messages)
        ' Only the blocking document exists. For example, register Email|Inbox with subject "Anna
        ' Berg" gives Email/Inbox/Anna Berg.msg.
        Assert.Equal({register.Replace("|", "/") & "/" & subject & ".msg"}, Filed(folder))
    End Sub

    <Fact>
    Public Sub GetLevels_CountsTheDelimiters()
        ' GetLevels gives one more than the number of delimiters: "|Email|Inbox" has two bars and
        ' gives 3, and an empty string gives 1.
        Assert.Equal(3S, New Outladdin().GetLevels("|Email|Inbox", "|"))
        Assert.Equal(1S, New Outladdin().GetLevels("", "|"))
    End Sub
End Class
