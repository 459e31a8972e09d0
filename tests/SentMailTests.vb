Imports EllaNo
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class SentMailTests
    Inherits HostTest
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own Outlook application.
    ''' </summary>
    Private ReadOnly app As New Outlook.Application("Test User")
    ''' <summary>
    ''' Set by Start to the client's storage folder, which Filed and Info then read.
    ''' </summary>
    Private folder As String

    ' The client installed with the send target Email|Outbox, automatic archiving of sent mail on, the
    ' add-in loaded; gives a mail waiting in the Outbox.
    Private Function Start(ParamArray recipients As String()) As Outlook.MailItem
        SetUser(OutlKey, "OutlMode", "1")
        SetUser(OutlKey, "Autosend", "1")
        SetUser(ConfigKey, "AutoSend", "1")
        ' Email|Chosen exists only as the folder that the dialog test picks by hand.
        folder = InstallClient("Email|Outbox", "Email|Chosen")
        Load(app)
        Return Mail(app, Outlook.OlDefaultFolders.olFolderOutbox, "Offer", "Test User", recipients)
    End Function

    <Fact>
    Public Sub SentMail_IsFiledUnderItsFirstRecipient()
        ' Only the first recipient decides the folder. The second one appears as a reference line
        ' in the index info.
        Dim offer = Start("Anna Berg", "Bob Cole")
        offer.Send()
        Assert.Equal({"Email/Outbox/Anna Berg/Offer.msg"}, Filed(folder))
        Assert.Contains("Reference: ", Info(folder, "Email/Outbox/Anna Berg/Offer.msg"))
        Assert.Contains("|Email|Outbox|Bob Cole" & vbLf, Info(folder, "Email/Outbox/Anna Berg/Offer.msg"))
    End Sub

    <Fact>
    Public Sub SentItems_WithoutRecipientsAreFiledUnderUnknown()
        ' With no recipients the mail is filed under Unknown. The post below is filed just by
        ' being added to Sent Items, without any Send.
        Start().Send()
        Dim post As New Outlook.PostItem() With {.Subject = "Minutes", .Body = "Body of Minutes"}
        app.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Add(post)
        Assert.Equal({"Email/Outbox/Unknown/Minutes.msg", "Email/Outbox/Unknown/Offer.msg"}, Filed(folder))
        ' A post goes to the current user, and has no further recipients to refer to.
        Dim index = Info(folder, "Email/Outbox/Unknown/Minutes.msg")
        Assert.Contains("Field 1 To: Test User" & vbLf, index)
        Assert.DoesNotContain("Reference:", index)
    End Sub

    <Fact>
    Public Sub SentMail_IsNotFiledWhenAutoSendIsOff()
        Dim offer = Start("Anna Berg")
        ' The user value 0 takes precedence over the machine value 1, so sending files nothing.
        SetUser(ConfigKey, "AutoSend", "0")
        SetMachine(ConfigKey, "AutoSend", "1")
        offer.Send()
        Assert.Empty(Filed(folder))
        ' On here, off where the client is asked for its user: the add-in asks to start the client.
        Registry.CurrentUser.OpenSubKey(ConfigKey, True).DeleteValue("AutoSend")
        SetUser(OutlKey, "Autosend", "n")
        ' Cancel makes the add-in give up instead of retrying, so nothing is filed.
        Dim messages = AnswerMessages(DialogResult.Cancel)
        Mail(app, Outlook.OlDefaultFolders.olFolderOutbox, "Invoice", "Test User", {"Anna Berg"}).Send()
        Assert.Equal({"The OBSALIN archive client is not running or nobody is logged in." & vbNewLine & "Start the archive client and press OK to try again."}, messages)
        Assert.Empty(Filed(folder))
    End Sub

    <Theory>
    <InlineData("AutoTarget", "Email/Outbox/Anna Berg/Offer.msg")>
    <InlineData("ManualTarget", "Email/Chosen/Offer.msg")>
    <InlineData("NoTransfer", Nothing)>
    <InlineData("CancelBtn", Nothing)>
    Public Sub SentMail_IsFiledAsTheDialogSays(ByVal button As String, ByVal filedAs As String)
        SetUser(ConfigKey, "AutoSendShowDialog", "1")
        Dim offer = Start("Anna Berg")
        ' The client's current folder is where ManualTarget files the mail. AutoTarget ignores it
        ' and uses the recipient path.
        Client().GotoId(Client().LookupIndex("|Email|Chosen"))
        ' Answer clicks the button named by the theory row on the dialog form.
        Answer(Sub(f) DirectCast(f.Controls(button), Button).PerformClick())
        offer.Send()
        ' A Nothing row expects an empty result. NoTransfer and CancelBtn both leave nothing
        ' filed.
        Assert.Equal(If(filedAs Is Nothing, {}, {filedAs}), Filed(folder))
    End Sub

    <Fact>
    Public Sub SentMail_WaitsForTheUserToStartTheClient()
        Dim offer = Start("Anna Berg")
        ' Removing the client key leaves no active user. The handler logs one in before pressing
        ' OK, so the add-in's retry succeeds and the mail is filed.
        Registry.CurrentUser.DeleteSubKeyTree(RootKey & "\Obsalin32.1", False)
        Answer(Sub(f)
                   SetUser(RootKey & "\Obsalin32.1\Options", "ActiveUser", "Test User")
                   f.DialogResult = DialogResult.OK
               End Sub)
        offer.Send()
        Assert.Equal({"Email/Outbox/Anna Berg/Offer.msg"}, Filed(folder))
    End Sub
End Class
