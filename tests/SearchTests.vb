Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class SearchTests
    Inherits HostTest

    <Fact>
    Public Sub StartSearch_SaysWhenNothingIsFound()
        ' The client is installed with no filed folders, so the search finds nothing and the OK
        ' answer dismisses the notice.
        InstallClient()
        Dim addin = Load()
        Dim messages = AnswerMessages(DialogResult.OK)
        addin.StartSearch(Control("ButtonSearch"))
        Assert.Equal({"Nothing was found."}, messages)
        ' The client ends on the same view as in the test where a mail is found.
        Assert.Equal(4, Client().SelectView(0))
    End Sub

    <Fact>
    Public Sub StartSearch_FindsAFiledMail()
        Dim app As New Outlook.Application("Test User")
        InstallClient("Email|Inbox")
        Dim addin = Load(app)
        ' Selecting the inbox folder in the client gives the transfer below a place to file the
        ' mail, so the search that follows finds it.
        Client().GotoId(Client().LookupIndex("|Email|Inbox"))
        app.ActiveExplorer().AddToSelection(Mail(app, Outlook.OlDefaultFolders.olFolderInbox, "Offer", "Anna Berg", {"Test User"}))
        addin.ArchivTransfer(Control("ButtonTransfer"))
        Dim messages = AnswerMessages(DialogResult.OK)
        addin.StartSearch(Control("ButtonSearch"))
        ' A successful search shows no message box at all.
        Assert.Empty(messages)
        Assert.Equal(4, Client().SelectView(0))
    End Sub

    <Fact>
    Public Sub StartSearch_AsksToStartTheClient()
        ' No client is installed, so the search stops at the not-running message.
        Dim addin = Load()
        Dim messages = AnswerMessages(DialogResult.OK)
        addin.StartSearch(Control("ButtonSearch"))
        Assert.Equal({"The OBSALIN archive client is not running or nobody is logged in."}, messages)
    End Sub
End Class
