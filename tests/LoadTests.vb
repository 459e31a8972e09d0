Imports EllaNo
Imports EllaNo.My

''' <summary>
''' Tests of what loading reads: captions from the ini file's language section, settings from the
''' user and machine keys, and what the settings dialog shows and stores.
''' </summary>
Public Class LoadTests
    Inherits HostTest

    <Fact>
    Public Sub Load_ReadsCaptionsAndSettingsAndRecordsVersion()
        SetUser(ConfigKey, "EmailArchive", "Mail archive")
        ' Mode 3 shows in the dialog as the AttAsSingle option checked.
        SetUser(OutlKey, "OutlMode", "3")
        Load()
        Dim frm = MyProject.Forms.ConfigFrm
        Assert.Equal("OBSALIN Outlook configuration", frm.Text)
        Assert.Equal("Save mode", frm.TabStrip1.TabPages(0).Text)
        Assert.Equal("Mail archive", frm.EmailArchive.Text)
        Assert.True(frm.AttAsSingle.Checked)
        ' Loading records a version entry under the user's Versions key, ending in " @ " and the
        ' path of the loaded assembly.
        Dim version As String = UserValue("SOFTWARE\OBSALIN Digital\Versions", "Microsoft Outlook Add-In (OBSALINAddinX64.dll)")
        Assert.EndsWith(" @ " & GetType(Connect).Assembly.Location, version)
    End Sub

    <Fact>
    Public Sub ReadIni_UserValueWinsOverMachineValue()
        SetUser(ConfigKey, "CheckArchive", "0")
        ' The user's "0" beats the machine's "1", while settings present only on the machine still
        ' apply.
        SetMachine(ConfigKey, "CheckArchive", "1")
        SetMachine(ConfigKey, "SetPrefixForAutosavedDocuments", "1")
        SetMachine(ConfigKey, "MaxRecipientsCount", "5")
        SetUser(ConfigKey, "ArchivedPrefix", "[Filed]")
        SetMachine(ConfigKey, "ArchivedPrefix", "[Machine]")
        Load()
        Dim frm = MyProject.Forms.ConfigFrm
        Assert.Equal(CheckState.Unchecked, frm.CheckArchive.CheckState)
        Assert.Equal(CheckState.Checked, frm.cbAutoSavePrefix.CheckState)
        ' A checked prefix box enables its text box.
        Assert.True(frm.AutoSavePrefix.Enabled)
        Assert.Equal(5, MaxRecipientsCount)
        Assert.Equal("[Filed]", frm.ArchivedPrefix.Text)
    End Sub

    <Fact>
    Public Sub ReadIni_DefaultsWhenNeitherKeyHoldsAValue()
        Load()
        Dim frm = MyProject.Forms.ConfigFrm
        ' With no values anywhere, the defaults apply, and the prefix text box stays disabled
        ' because its checkbox is off.
        Assert.Equal("[OBSALIN]", frm.ArchivedPrefix.Text)
        Assert.False(frm.ArchivedPrefix.Enabled)
        Assert.Equal("Email;Inbox", frm.AutoSaveBtnTarget.Text)
        Assert.Equal("Email;Outbox", frm.AutoSendTarget.Text)
        Assert.Equal("Email;Outbox", frm.AutoSaveBtnTargetSended.Text)
        Assert.Equal(1000, MaxRecipientsCount)
        Assert.Equal("0", sUseUniCodeMsgFormat)
        Assert.True(frm.MsgFormat.Checked)
    End Sub

    <Fact>
    Public Sub ReadIni_UserLanguagePicksTheSection()
        ' A user Language value of GERMAN selects that section, which leaves this caption empty.
        SetUser(RootKey & "\Macros", "Language", "GERMAN")
        Load()
        Assert.Equal("", MyProject.Forms.ConfigFrm.Text)
    End Sub

    <Fact>
    Public Sub ReadIni_InstallLanguageWhenNeitherNamesOne()
        Dim ini = Path.Combine(AddinFolder, "ObsalinMakro.ini")
        Dim text = File.ReadAllText(ini)
        ' The ini file is shared by every test, so its text is always written back in Finally.
        Try
            File.WriteAllText(ini, text.Replace("Language=ENGLISH", ""))
            Load()
            Assert.Equal("OBSALIN Outlook configuration", MyProject.Forms.ConfigFrm.Text)
        Finally
            File.WriteAllText(ini, text)
        End Try
    End Sub

    <Fact>
    Public Sub ShowConfigDlg_ShowsTheSettingsAndOKStoresThem()
        SetUser(ConfigKey, "AutoSendTarget", "Mail;Sent")
        SetUser(OutlKey, "OutlMode", "9")
        Dim addin = Load()
        ' The values are copied out inside the dialog's loop, while the form is still open.
        Dim shownTarget As String = Nothing, shownMode As Boolean, prefixEnabled As Boolean
        Answer(Sub(f)
                   Dim frm = DirectCast(f, ConfigFrm)
                   shownTarget = frm.AutoSendTarget.Text
                   shownMode = frm.DlgMsgAttasAtt.Checked
                   frm.cbSavedPrefix.Checked = True
                   ' Checking the prefix box enables the prefix text box at once.
                   prefixEnabled = frm.ArchivedPrefix.Enabled
                   frm.ArchivedPrefix.Text = "[Filed]"
                   frm.TxtFormat.Checked = True
                   frm.ShowSuccessMsg.Checked = True
                   frm.OKButton.PerformClick()
               End Sub)
        addin.ShowConfigDlg(Control("ButtonCfg"))
        Assert.Equal("Mail;Sent", shownTarget)
        Assert.True(shownMode)
        Assert.True(prefixEnabled)
        ' After OK, OutlMode is stored as "2", although the form was opened with mode 9.
        Assert.Equal("2", UserValue(OutlKey, "OutlMode"))

        ' A new form shows what OK stored.
        MyProject.Forms.ConfigFrm = Nothing
        Dim shown As String = Nothing
        Answer(Sub(f)
                   Dim frm = DirectCast(f, ConfigFrm)
                   ' CheckState.Checked appears as 1 in the joined text, and each Boolean as True.
                   shown = frm.cbSavedPrefix.CheckState & frm.ArchivedPrefix.Text & frm.TxtFormat.Checked & frm.ShowSuccessMsg.Checked & frm.AutoSendTarget.Text
                   f.Close()
               End Sub)
        addin.ShowConfigDlg(Control("ButtonCfg"))
        Assert.Equal("1[Filed]TrueTrueMail;Sent", shown)
    End Sub

    <Fact>
    Public Sub DebugMode_LogsLoadAndUnload()
        ' Debug must be on before Load, which then shows a message naming the log file.
        SetUser(ConfigKey, "Debug", "1")
        Dim logFile As String = Path.Combine(Path.GetTempPath(), "ObsalinAddin.log")
        File.Delete(logFile)
        Dim messages = AnswerMessages(DialogResult.OK)
        Dim addin = Load()
        Try
            Assert.Contains(logFile, messages.Single())
            ' A host-shutdown disconnect writes the unload entry that is checked below.
            addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Finally
            ' The add-in keeps its log open for the life of the process.
            dfile.Close()
            ' bDebugMode is module state, so it is reset to keep later tests out of debug mode.
            bDebugMode = False
        End Try
        Dim log As String = File.ReadAllText(logFile)
        Assert.Contains("Exit Init function", log)
        Assert.Contains("Uninit application", log)
    End Sub
End Class
