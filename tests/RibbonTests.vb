Imports System.Xml.Linq

Public Class RibbonTests
    Inherits HostTest
    ''' <summary>
    ''' The add-in's ini file. Tests that edit it restore it afterwards, because every test loads
    ''' the add-in from this same folder.
    ''' </summary>
    Private Shared ReadOnly IniFile As String = Path.Combine(AddinFolder, "ObsalinMakro.ini")

    <Fact>
    Public Sub GetCustomUI_GivesTheTabToTheExplorerOnly()
        Dim addin = Load()
        Dim ui = XDocument.Parse(addin.GetCustomUI("Microsoft.Outlook.Explorer"))
        ' Collects the onAction value of every button in document order, so the assertion checks
        ' both which callbacks exist and their order.
        Dim buttons = ui.Descendants().Where(Function(e) e.Name.LocalName = "button").Select(Function(e) e.Attribute("onAction").Value)
        Assert.Equal({"ArchivTransfer", "AutoTransfer", "StartSearch", "ShowConfigDlg"}, buttons)
        ' Any other ribbon id, here the mail read inspector, gets an empty string rather than a
        ' ribbon.
        Assert.Equal("", addin.GetCustomUI("Microsoft.Outlook.Mail.Read"))
    End Sub

    <Fact>
    Public Sub GetLabel_ReadsTheChosenLanguageSection()
        Dim addin = Load()
        Assert.Equal("Configuration", addin.GetLabel(Control("ButtonCfg")))
        Assert.Equal("Transfer to OBSALIN", addin.GetLabel(Control("ButtonTransfer")))
        Assert.Equal("OBSALIN archive transfer", addin.GetLabel(Control("ObsalinGroup")))
        ' The separator has no entry in the language section and gets an empty label.
        Assert.Equal("", addin.GetLabel(Control("mySeparator1")))
    End Sub

    <Fact>
    Public Sub GetLabel_MissingKeyGivesConfig()
        Dim addin = Load()
        ' The original text is kept so the Finally block can write it back even when an assertion
        ' fails.
        Dim original As String = File.ReadAllText(IniFile)
        Try
            ' Deleting the ObsalinSearch line removes that key, so the search button falls back to
            ' "Config" while other keys still resolve normally.
            File.WriteAllText(IniFile, original.Replace("ObsalinSearch=Search", ""))
            Assert.Equal("Config", addin.GetLabel(Control("ButtonSearch")))
            Assert.Equal("Automatic transfer", addin.GetLabel(Control("ButtonAutoTransfer")))
        Finally
            File.WriteAllText(IniFile, original)
        End Try
    End Sub

    <Fact>
    Public Sub GetImage_GivesAPictureForEachButton()
        Dim addin = Load()
        For Each id As String In {"ButtonCfg", "ButtonSearch", "ButtonTransfer", "ButtonAutoTransfer"}
            Dim picture As stdole.IPictureDisp = addin.GetImage(Control(id))
            Assert.Equal(1S, picture.Type)
            Assert.True(picture.Width > 0 And picture.Height > 0)
        Next
    End Sub

    <Fact>
    Public Sub GetImage_MissingIconThrows()
        Dim addin = Load()
        Dim icon As String = Path.Combine(AddinFolder, "ObsalinSearch.png")
        ' Renaming the icon makes its lookup fail. Moving it back in Finally keeps the file
        ' present for the other image tests.
        File.Move(icon, icon & ".away")
        Try
            Assert.ThrowsAny(Of Exception)(Function() addin.GetImage(Control("ButtonSearch")))
        Finally
            File.Move(icon & ".away", icon)
        End Try
    End Sub
End Class
