Imports EllaNo

''' <summary>
''' Tests of the shared registry, client-detection and text helpers, called directly rather than
''' through the ribbon.
''' </summary>
Public Class FunctionsTests
    Inherits HostTest

    <Fact>
    Public Sub GetKeyValueEx_MissingValueOrKeyGivesNothing()
        SetUser(ConfigKey, "Present", "1")
        ' Both a missing value and a missing subkey give Nothing rather than raising an error.
        Assert.Null(GetKeyValueEx(HKEY_CURRENT_USER, ConfigKey, "Absent"))
        Assert.Null(GetKeyValueEx(HKEY_CURRENT_USER, ConfigKey & "\Absent", "Present"))
    End Sub

    <Fact>
    Public Sub SetKeyValue_StoresStringsAndNumbersThatGetKeyValueExReads()
        ' A leading backslash in the key path is accepted, and both strings and DWORD numbers read
        ' back unchanged.
        Assert.True(SetKeyValue(HKEY_CURRENT_USER, "\" & ConfigKey, "Text", "abc", REG_SZ))
        Assert.True(SetKeyValue(HKEY_CURRENT_USER, ConfigKey, "Number", 42, REG_DWORD))
        Assert.Equal("abc", GetKeyValueEx(HKEY_CURRENT_USER, ConfigKey, "Text"))
        Assert.Equal(42, GetKeyValueEx(HKEY_CURRENT_USER, ConfigKey, "Number"))
        ' An empty key path makes SetKeyValue return False.
        Assert.False(SetKeyValue(HKEY_CURRENT_USER, "", "Text", "abc", REG_SZ))
    End Sub

    <Fact>
    Public Sub GetKeyValueEx_CutsOneTrailingTerminator()
        SetUser(ConfigKey, "Text", "ab" & Chr(0))
        ' A string written with one trailing NUL reads back as the same three characters.
        Assert.Equal("ab" & Chr(0), GetKeyValueEx(HKEY_CURRENT_USER, ConfigKey, "Text"))
    End Sub

    <Fact>
    Public Sub QueryValueEx_RefusesMissingValuesAndOtherTypes()
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(ConfigKey)
            ' A binary value is a registry type that QueryValueEx does not read.
            k.SetValue("Binary", New Byte() {1, 2}, RegistryValueKind.Binary)
        End Using
        Dim hKey As Integer
        ' The preset text shows whether a failed query writes to the output argument.
        Dim value As Object = "unchanged"
        OSRegOpenKey(HKEY_CURRENT_USER, ConfigKey, hKey)
        ' A missing value gives a nonzero result and leaves the output argument untouched.
        Assert.NotEqual(0, QueryValueEx(hKey, "Absent", value))
        Assert.Equal("unchanged", value)
        ' A value of an unsupported type gives -1.
        Assert.Equal(-1, QueryValueEx(hKey, "Binary", value))
        ' The handle from OSRegOpenKey must be closed here by hand.
        RegCloseKey(hKey)
    End Sub

    <Fact>
    Public Sub GetObsalinProgId_TakesTheUsersOverride()
        Assert.Equal("OBSALIN.Professional", GetObsalinProgId("ELOprofessional"))
        Assert.Equal("OBSALIN.Office", GetObsalinProgId("ELOoffice"))
        ' Only the exact spelling of the office edition name gives the office ProgId. The
        ' lower-cased spelling falls back to the professional one.
        Assert.Equal("OBSALIN.Professional", GetObsalinProgId("elooffice"))
        ' A ProgId stored under the root user key overrides the default for the professional
        ' edition.
        SetUser(RootKey, "ObsalinProfProgId", "OBSALIN.Professional3")
        Assert.Equal("OBSALIN.Professional3", GetObsalinProgId("ELOprofessional"))
    End Sub

    <Fact>
    Public Sub GetKeyFromProgId_MapsTheBareNames()
        ' The mapping ignores case, and a ProgId with any other suffix gives an empty string.
        Assert.Equal("Software\OBSALIN Digital\Obsalin32d.1\Options", GetKeyFromProgId("obsalin.professional2"))
        Assert.Equal("Software\OBSALIN Digital\Obsalin32.2\Options", GetKeyFromProgId("OBSALIN.Office"))
        Assert.Equal("", GetKeyFromProgId("OBSALIN.Professional.6"))
        ' The WoW variant inserts Wow6432Node after Software.
        Assert.Equal("Software\Wow6432Node\OBSALIN Digital\Obsalin32.1\Options", GetKeyFromProgIdWoW("OBSALIN.Professional"))
        Assert.Equal("", GetKeyFromProgIdWoW("OBSALIN.Enterprise"))
    End Sub

    <Fact>
    Public Sub GetActiveOBSALIN_PrefersProfessionalAndNeedsALoggedInUser()
        ' With no logged-in user in any client key, the result is 0.
        Assert.Equal(0S, GetActiveOBSALIN())
        SetUser(RootKey & "\Obsalin32.2\Options", "ActiveUser", "Office User")
        ' A user logged in only to the second client's key gives 2 and sets ELOproduct to match.
        Assert.Equal(2S, GetActiveOBSALIN())
        Assert.Equal("ELOoffice", ELOproduct)
        InstallClient()
        ' Once the first client also has a logged-in user, it wins with 1, although the second
        ' still has one.
        Assert.Equal(1S, GetActiveOBSALIN())
        Assert.Equal("ELOprofessional", ELOproduct)
    End Sub

    <Fact>
    Public Sub GetActiveUser_NeedsAutosendUnlessTheButtonWasClicked()
        InstallClient()
        bAutoSaveBtnClicked = False
        Assert.Equal("", GetActiveUser())
        ' A user value of 0 blocks the result even though the machine value is 1, so the user
        ' value is read first.
        SetUser(OutlKey, "Autosend", "0")
        SetMachine("Software\WoW6432Node\OBSALIN Digital\ObsalinOutl", "Autosend", "1")
        Assert.Equal("", GetActiveUser())
        Registry.CurrentUser.OpenSubKey(OutlKey, True).DeleteValue("Autosend")
        ' With the user value deleted, the machine's 1 applies and the logged-in user is returned.
        Assert.Equal("Test User", GetActiveUser())
        bAutoSaveBtnClicked = True
        ' After the button was clicked, Autosend 0 no longer blocks the result.
        SetUser(OutlKey, "Autosend", "0")
        Assert.Equal("Test User", GetActiveUser())
        ' bAutoSaveBtnClicked is module state that outlives the test, so it is put back to False.
        bAutoSaveBtnClicked = False
    End Sub

    <Fact>
    Public Sub GetActiveUser_ReadsOwnregAndOutlModeUserFirst()
        InstallClient()
        bAutoSaveBtnClicked = True
        SetMachine("Software\WoW6432Node\OBSALIN Digital\ObsalinOutl", "Ownreg", "n")
        SetMachine("Software\WoW6432Node\OBSALIN Digital\ObsalinOutl", "OutlMode", "7")
        ' Only the machine values exist here: "n" reads as 0 for OwnReg, and 7 is taken as it
        ' stands.
        GetActiveUser()
        Assert.Equal(0S, OwnReg)
        Assert.Equal(7S, OutlMode)
        ' GetActiveUser also creates the client automation object, and TypeName shows its class.
        Assert.Equal("Professional", TypeName(myObsalin))
        SetUser(OutlKey, "Ownreg", "j")
        SetUser(OutlKey, "OutlMode", "0")
        ' The user values win over the machine ones: "j" reads as 1, and OutlMode 0 is turned into
        ' 1.
        GetActiveUser()
        Assert.Equal(1S, OwnReg)
        Assert.Equal(1S, OutlMode)
        bAutoSaveBtnClicked = False
    End Sub

    <Fact>
    Public Sub GetActiveUser_NoUserGivesNoClient()
        bAutoSaveBtnClicked = True
        myObsalin = Nothing
        ' With no logged-in user, no client object is created, so myObsalin stays Nothing.
        Assert.True(GetActiveUser() = "")
        Assert.Null(myObsalin)
        bAutoSaveBtnClicked = False
    End Sub

    <Fact>
    Public Sub MakeFileName_ReplacesWhatFileNamesCannotHold()
        ' Characters outside the ANSI code page become "?", and so "X".
        Assert.Equal("ZaXóXX_ a_b_c_d_e_fX_g_h.txt", New Outladdin().MakeFileName("Zażółć: a/b\c<d>e*f?""g|h.txt"))
    End Sub

    <Fact>
    Public Sub CollectAttachments_ListsTheAttachmentsAboveALine()
        Dim app As New Microsoft.Office.Interop.Outlook.Application("Test User")
        ' The closing rule is 60 dashes followed by a blank line.
        Dim rule As String = "------------------------------------------------------------" & vbCrLf & vbCrLf
        Dim two = Mail(app, Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox, "Offer", "Anna Berg", {}, "a.pdf", "b.txt")
        Dim none = Mail(app, Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox, "Note", "Anna Berg", {})
        ' The label is padded to 22 columns, and each further name starts on its own line after 22
        ' spaces.
        Assert.Equal("Attachments:          a.pdf" & vbCrLf & "                      b.txt" & vbCrLf & rule, New Outladdin().CollectAttachments(two))
        ' A mail without attachments still gets the label and the rule.
        Assert.Equal("Attachments:          " & vbCrLf & rule, New Outladdin().CollectAttachments(none))
    End Sub
End Class
