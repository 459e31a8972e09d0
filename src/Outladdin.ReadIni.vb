' Loads the add-in's settings and its localized user-interface text in one pass. It first picks a
' language section from the Outlook install language, then lets a per-user registry entry or the
' [System] entry of the ini file override it. Most settings are looked up per user first and fall
' back to the machine-wide key, and the results go straight into ConfigFrm controls or
' module-level variables. Captions and messages are then read one by one from the chosen ini
' section into ConfigFrm, ColorDlg, ShowMsg, AutoSendDialog and a long list of message strings.
' The method dereferences objOutlook and these forms directly, so they must exist before it runs,
' and dfile must be open whenever bDebugMode is True.
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Core

Partial Public Class Outladdin
    ''' <summary>
    ''' Reads the add-in settings from the registry and the localized captions and messages from
    ''' ObsalinMakro.ini. It writes them into ConfigFrm, ColorDlg, ShowMsg and AutoSendDialog and
    ''' into module-level message strings. The function always returns Nothing, so callers get no
    ''' result from it.
    ''' </summary>
    Private Function ReadIni()
        ' With one As clause, every name in this Dim is a String. buf is reused twice: first for
        ' the client path read from the registry, later for the language override.
        Dim buf, KeyProf, KeyOffice, KeyProfWow, KeyOfficeWow, sLanguage As String
        Dim inifile As String
        ' sObjTitle is a shared buffer: each caption is read into it and copied to its control
        ' before the next read reuses it.
        Dim sObjTitle As String
        ' Holds the primary-language part of the install language id, which decides the default
        ' ini section.
        Dim iPrimLang As Integer

        sObjTitle = ""
        ReadIni = Nothing
        ' Every log line in this method is guarded by bDebugMode, so dfile is only written to when
        ' debugging is on.
        If bDebugMode = True Then dfile.WriteLine("In function ReadIni")
        ' Registry key paths are derived from two program ids, each in a plain and a WoW lookup.
        ' KeyProf and KeyOffice are the ones passed to the ClientPath reads below; the WoW pair
        ' appears here only in the log.
        KeyProf = GetKeyFromProgId(GetObsalinProgId("ELOprofessional"))
        If bDebugMode = True Then dfile.WriteLine("KeyProf=" & KeyProf)
        KeyOffice = GetKeyFromProgId(GetObsalinProgId("ELOoffice"))
        If bDebugMode = True Then dfile.WriteLine("KeyOffice=" & KeyOffice)
        KeyProfWow = GetKeyFromProgIdWoW(GetObsalinProgId("ELOprofessional"))
        If bDebugMode = True Then dfile.WriteLine("KeyProfWow=" & KeyProfWow)
        KeyOfficeWow = GetKeyFromProgIdWoW(GetObsalinProgId("ELOoffice"))
        If bDebugMode = True Then dfile.WriteLine("KeyOfficeWow=" & KeyOfficeWow)
        If bDebugMode = True Then dfile.WriteLine("GetLanguageId")
        ' Default section name. Any install language not matched by the Select Case below keeps
        ' ENGLISH.
        sLanguage = "ENGLISH"
        ' A Windows language id keeps its primary language in the low ten bits, so the mask &H3FF
        ' drops the sublanguage. For example, German (Germany) is 1031 = &H407, and 1031 And &H3FF
        ' = 7, which the first Case maps to GERMAN; English (UK) is 2057 = &H809, which gives 9.
        iPrimLang = objOutlook.LanguageSettings(MsoAppLanguageID.msoLanguageIDInstall) And &H3FF  '  1023
        ' Only seven primary languages get a name here. The resulting name is later passed as the
        ' section argument of every caption read.
        Select Case iPrimLang
            Case &H7 'German
                If bDebugMode = True Then dfile.WriteLine("Language = German")
                sLanguage = "GERMAN"
            Case &H9 'English
                If bDebugMode = True Then dfile.WriteLine("Language = English")
                sLanguage = "ENGLISH"
            Case &HC 'French
                If bDebugMode = True Then dfile.WriteLine("Language = French")
                sLanguage = "FRENCH"
            Case &H15 'Polish
                If bDebugMode = True Then dfile.WriteLine("Language = Polish")
                sLanguage = "POLISH"
            Case &H5 'Czech
                If bDebugMode = True Then dfile.WriteLine("Language = Czech")
                sLanguage = "CZECH"
            Case &H1B 'Slovak
                If bDebugMode = True Then dfile.WriteLine("Language = Slovak")
                sLanguage = "SLOVAK"
            Case &H10 'Italian
                If bDebugMode = True Then dfile.WriteLine("Language = Italian")
                sLanguage = "ITALIAN"
        End Select
        If bDebugMode = True Then dfile.WriteLine("GetKeyValueEx " & KeyProf)
        ' These three values are read machine-wide only, with no per-user override.
        WriteFieldObsalinArchived = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "WriteFieldObsalinArchived")
        MaskFieldSmtpSender = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "MaskFieldSmtpSender")
        MaskFieldSmtpRecipient = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "MaskFieldSmtpRecipient")
        Dim sMaskFieldLength As String = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "MaskFieldLenght")
        ' An empty value gives 250. Otherwise Val parses the leading number, so "300" gives 300,
        ' "80 chars" gives 80, and text with no leading digits gives 0.
        If sMaskFieldLength = "" Then iMaskFieldLength = 250 Else iMaskFieldLength = Val(sMaskFieldLength)
        sUseHtmlInsteadOfTxt = "0"
        ' The per-user value is read first; only an empty result falls through to the machine-wide
        ' key on the next lines. This per-user-then-machine order repeats for most settings below.
        sUseHtmlInsteadOfTxt = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "UseHtmlInsteadOfTxt")
        If sUseHtmlInsteadOfTxt = "" Then
            sUseHtmlInsteadOfTxt = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "UseHtmlInsteadOfTxt")
        End If
        If bDebugMode = True Then dfile.WriteLine("UseHtmlInsteadOfTxt=" & sUseHtmlInsteadOfTxt)

        Dim sMaxBodyCharacters As String = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "MaxBodyCharacters")
        ' Same rule as the mask length: an empty value gives 2000, otherwise Val's leading number,
        ' so "5000" gives 5000.
        If sMaxBodyCharacters = "" Then iMaxBodyCharacters = 2000 Else iMaxBodyCharacters = Val(sMaxBodyCharacters)
        If bDebugMode = True Then dfile.WriteLine("Try to get ClientPath from " & KeyProf)
        ' The client path is looked up under KeyProf first. Only if that gives an empty string is
        ' it looked up under KeyOffice. Both reads use HKEY_LOCAL_MACHINE.
        buf = GetKeyValueEx(HKEY_LOCAL_MACHINE, KeyProf, "ClientPath")
        If buf = "" Then
            If bDebugMode = True Then dfile.WriteLine("No entry found for ELOprofessional")
            If bDebugMode = True Then dfile.WriteLine("Try to get ClientPath from " & KeyOfficeWow)
            buf = GetKeyValueEx(HKEY_LOCAL_MACHINE, KeyOffice, "ClientPath")
        End If
        If bDebugMode = True Then dfile.WriteLine("ClientPath=" & buf)
        If bDebugMode = True Then dfile.WriteLine("sTmp = " & buf)
        inifile = buf & "ObsalinMakro.ini"
        ' The ini file is always taken from the folder of the running add-in assembly. An assembly
        ' in folder X gives X\ObsalinMakro.ini.
        inifile = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location) & "\ObsalinMakro.ini"
        If bDebugMode = True Then dfile.WriteLine("IniFile: " + inifile)
        ' Now.ToOADate is the date as a day count with the time of day as a fraction. Subtracting
        ' this logged number from the one logged after the reads, and multiplying by 86400, gives
        ' the read time in seconds.
        If bDebugMode = True Then dfile.WriteLine(Str(Now.ToOADate) + " Start read Bigini")
        ' This value picks the ini section for every caption below. The per-user Macros Language
        ' entry is used first, and the [System] Language entry of the ini file is read only when
        ' it is empty. When neither names one, the install language found above stays.
        buf = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\Macros", "Language")
        If buf = "" Then
            OBSALINReadBigIni(inifile, "System", "Language", buf)
        End If
        ' Any nonempty text is taken as the section name as it stands, with no check against the
        ' seven names above. For example, a per-user value of FRENCH selects the [FRENCH] section
        ' even on a German install.
        If buf <> "" Then sLanguage = buf
        If bDebugMode = True Then dfile.WriteLine("Language = " & sLanguage)
        ' The [System] entries do not depend on the language, so they are read before the language
        ' section is used. Prefer fills ObsalinTitle and TreeViewStart fills sTreeViewStart
        ' directly.
        OBSALINReadBigIni(inifile, "System", "Prefer", ObsalinTitle)
        If bDebugMode = True Then dfile.WriteLine("Prefer = " & ObsalinTitle)
        OBSALINReadBigIni(inifile, "System", "TreeViewStart", sTreeViewStart)
        If bDebugMode = True Then dfile.WriteLine("TreeViewStart " & sTreeViewStart)
        ' From here on, every caption key is looked up in the section named by sLanguage.
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgConfigTitle", sObjTitle)
        ConfigFrm.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgConfigCheckBoxTxt", sObjTitle)
        ConfigFrm.AutoTransfer.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgNote", sObjTitle)
        ConfigFrm.Note.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_CheckArchive", sObjTitle)
        ConfigFrm.CheckArchive.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_GetArchiveName", sObjTitle)
        ConfigFrm.GetArchiveName.Text = sObjTitle
        ' This message goes straight into its module-level string instead of through sObjTitle.
        OBSALINReadBigIni(inifile, sLanguage, "OL_WrongArchive", OL_WrongArchive)
        Dim sRegValue = ""

        ' A nonempty per-user value decides: "1" checks the box and any other text clears it. Only
        ' an empty per-user value leads to the machine key, where again only "1" checks it. If
        ' neither key holds a value, the box ends unchecked.
        sRegValue = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "CheckArchive")
        If sRegValue <> "" Then
            If sRegValue = "1" Then
                ConfigFrm.CheckArchive.CheckState = CheckState.Checked
            Else
                ConfigFrm.CheckArchive.CheckState = CheckState.Unchecked
            End If
        Else
            sRegValue = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "CheckArchive")
            If sRegValue = "1" Then
                ConfigFrm.CheckArchive.CheckState = CheckState.Checked
            Else
                ConfigFrm.CheckArchive.CheckState = CheckState.Unchecked
            End If
        End If
        ' The archive name comes from the per-user key, or from the machine key when the per-user
        ' one is empty. It stays empty if neither key holds one.
        ConfigFrm.EmailArchive.Text = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "EmailArchive")
        If ConfigFrm.EmailArchive.Text = "" Then
            ConfigFrm.EmailArchive.Text = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "EmailArchive")
        End If

        ' The box text is set only when both keys are empty, and then it gets the localized
        ' default caption from OL_InboxDefault. When either key holds a value, the text is not
        ' changed here and sRegValue is not copied to the control.
        sRegValue = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "AutoSaveBtnTarget")
        If sRegValue = "" Then
            sRegValue = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "AutoSaveBtnTarget")
            If sRegValue = "" Then
                OBSALINReadBigIni(inifile, sLanguage, "OL_InboxDefault", sObjTitle)
                ConfigFrm.AutoSaveBtnTarget.Text = sObjTitle
            End If
        End If
        ' The send target follows the same scheme, with OL_OutboxDefault as its fallback caption.
        sRegValue = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "AutoSendTarget")
        If sRegValue = "" Then
            sRegValue = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "AutoSendTarget")
            If sRegValue = "" Then
                OBSALINReadBigIni(inifile, sLanguage, "OL_OutboxDefault", sObjTitle)

                ConfigFrm.AutoSendTarget.Text = sObjTitle
            End If
        End If
        ' This if statement is intensional written again, there can we set's which control save and sended target
        sRegValue = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "AutoSaveBtnTarget")
        If sRegValue = "" Then
            sRegValue = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "AutoSaveBtnTarget")
            If sRegValue = "" Then
                OBSALINReadBigIni(inifile, sLanguage, "OL_OutboxDefault", sObjTitle)

                ConfigFrm.AutoSaveBtnTargetSended.Text = sObjTitle
            End If
        End If

        ' Unlike UseHtmlInsteadOfTxt, this flag ends as "0" when neither key holds a value, so it
        ' is never left as an empty string.
        sUseUniCodeMsgFormat = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "UseUniCodeMsgFormat")
        If sUseUniCodeMsgFormat = "" Then
            sUseUniCodeMsgFormat = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "UseUniCodeMsgFormat")
            If sUseUniCodeMsgFormat = "" Then sUseUniCodeMsgFormat = "0"
        End If
        sRegValue = ""
        ' This uses the same pattern as CheckArchive: a nonempty per-user value decides, otherwise
        ' the machine key does, and only "1" means checked.
        sRegValue = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "ObsalinObjTypeMail")
        If sRegValue <> "" Then
            If sRegValue = "1" Then
                ConfigFrm.ObsalinObjTypeMail.CheckState = CheckState.Checked
            Else
                ConfigFrm.ObsalinObjTypeMail.CheckState = CheckState.Unchecked
            End If
        Else
            sRegValue = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "ObsalinObjTypeMail")
            If sRegValue = "1" Then
                ConfigFrm.ObsalinObjTypeMail.CheckState = CheckState.Checked
            Else
                ConfigFrm.ObsalinObjTypeMail.CheckState = CheckState.Unchecked

            End If
        End If
        ' The branches below always overwrite this preset. The result is the per-user value, else
        ' the machine value, else 1000. Both the number and its text are kept, and in the default
        ' case the text is set to "1000" so the two agree.
        MaxRecipientsCount = 1000
        sMaxRecipientsCount = ""
        sMaxRecipientsCount = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "MaxRecipientsCount")
        If sMaxRecipientsCount = "" Then
            sMaxRecipientsCount = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "MaxRecipientsCount")
            If sMaxRecipientsCount = "" Then
                MaxRecipientsCount = 1000
                sMaxRecipientsCount = "1000"
            Else
                ' Val yields the leading number, so "250" gives 250. A value with no leading
                ' digits gives 0.
                MaxRecipientsCount = Val(sMaxRecipientsCount)
            End If
        Else
            MaxRecipientsCount = Val(sMaxRecipientsCount)
        End If
        sRegValue = ""
        ' The prefix checkbox and the prefix text box are kept in step: in each of the four
        ' branches, the text box is enabled exactly when the box is checked.
        sRegValue = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "SetPrefixForAutosavedDocuments")
        If sRegValue <> "" Then
            If sRegValue = "1" Then
                ConfigFrm.cbAutoSavePrefix.CheckState = CheckState.Checked
                ConfigFrm.AutoSavePrefix.Enabled = True
            Else
                ConfigFrm.cbAutoSavePrefix.CheckState = CheckState.Unchecked
                ConfigFrm.AutoSavePrefix.Enabled = False
            End If
        Else
            sRegValue = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "SetPrefixForAutosavedDocuments")
            If sRegValue = "1" Then
                ConfigFrm.cbAutoSavePrefix.CheckState = CheckState.Checked
                ConfigFrm.AutoSavePrefix.Enabled = True
            Else
                ConfigFrm.cbAutoSavePrefix.CheckState = CheckState.Unchecked
                ConfigFrm.AutoSavePrefix.Enabled = False
            End If
        End If
        sRegValue = ""
        sRegValue = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "AutoSavePrefix")
        If sRegValue = "" Then
            sRegValue = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "AutoSavePrefix")
        End If
        ' The autosave prefix has no default text, so the box is empty when neither key holds one.
        ConfigFrm.AutoSavePrefix.Text = sRegValue
        sRegValue = ""
        ' This is the same checkbox-and-textbox pairing as the autosave prefix, here for
        ' cbSavedPrefix and ArchivedPrefix.
        sRegValue = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "SetPrefixForArchivedDocuments")
        If sRegValue <> "" Then
            If sRegValue = "1" Then
                ConfigFrm.cbSavedPrefix.CheckState = CheckState.Checked
                ConfigFrm.ArchivedPrefix.Enabled = True
            Else
                ConfigFrm.cbSavedPrefix.CheckState = CheckState.Unchecked
                ConfigFrm.ArchivedPrefix.Enabled = False
            End If
        Else
            sRegValue = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "SetPrefixForArchivedDocuments")
            If sRegValue = "1" Then
                ConfigFrm.cbSavedPrefix.CheckState = CheckState.Checked
                ConfigFrm.ArchivedPrefix.Enabled = True
            Else
                ConfigFrm.cbSavedPrefix.CheckState = CheckState.Unchecked
                ConfigFrm.ArchivedPrefix.Enabled = False
            End If

        End If
        sRegValue = ""
        sRegValue = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "ArchivedPrefix")
        If sRegValue = "" Then
            sRegValue = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "ArchivedPrefix")
        End If
        ' Unlike the autosave prefix, the archived prefix falls back to "[OBSALIN]" when neither
        ' key holds one.
        If sRegValue = "" Then sRegValue = "[OBSALIN]"
        ConfigFrm.ArchivedPrefix.Text = sRegValue
        sRegValue = ""
        ' This is a flattened form of the checkbox pattern: an empty per-user value falls through
        ' to the machine key, then one test sets the box. Since only "1" checks it, the outcome
        ' matches the nested form used above.
        sRegValue = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "IgnoreAdditionalRecipients")
        If sRegValue = "" Then
            sRegValue = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "IgnoreAdditionalRecipients")
        End If
        If sRegValue = "1" Then
            ConfigFrm.IgnoreAdditionalRecipients.CheckState = CheckState.Checked
        Else
            ConfigFrm.IgnoreAdditionalRecipients.CheckState = CheckState.Unchecked
        End If
        ' The captions of the remaining ConfigFrm controls are read from here on. Control names do
        ' not always match the ini keys; for example, OL_NoDocLevel goes to NotDocLevel and
        ' OL_DlgQueryDest goes to ManualTarget.
        OBSALINReadBigIni(inifile, sLanguage, "OL_ObsalinObjTypeMail", sObjTitle)
        ConfigFrm.ObsalinObjTypeMail.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_AutoSaveBtnTargetTxt", sObjTitle)
        ConfigFrm.AutoSaveBtnTargetTxt.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_AutoSavePrefixTxt", sObjTitle)
        ConfigFrm.cbAutoSavePrefix.Text = sObjTitle

        OBSALINReadBigIni(inifile, sLanguage, "OL_SavedPrefixTxt", sObjTitle)
        ConfigFrm.cbSavedPrefix.Text = sObjTitle

        OBSALINReadBigIni(inifile, sLanguage, "OL_IgnoreAdditionalRecipients", sObjTitle)
        ConfigFrm.IgnoreAdditionalRecipients.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_AutoSendTargetTxt", sObjTitle)
        ConfigFrm.AutoSendTargetTxt.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgConfigMsg", sObjTitle)
        ConfigFrm.Label1.Text = sObjTitle
        ' One ini entry serves two buttons: the OK button of ConfigFrm and Command1 of ColorDlg
        ' get the same text.
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgConfigBtnTxt", sObjTitle)
        ConfigFrm.OKButton.Text = sObjTitle
        ColorDlg.Command1.Text = sObjTitle


        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgOwnIndex", sObjTitle)
        ConfigFrm.OwnIndex.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgAutoSendShowDialog", sObjTitle)
        ConfigFrm.AutoSendShowDialog.Text = sObjTitle
        ' This key, and a few below such as DebugMode, ObjShortWithA and GotoId, has no OL_ prefix
        ' and is looked up under exactly that name.
        OBSALINReadBigIni(inifile, sLanguage, "DlgShowEditObject", sObjTitle)
        ConfigFrm.ShowEditObject.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_RegAndOwnIndex", sObjTitle)
        ConfigFrm.RegAndOwnIndex.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_MyNameIndex", sObjTitle)
        ConfigFrm.MyNameIndex.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_NoDocLevel", sObjTitle)
        ConfigFrm.NotDocLevel.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgQueryDest", sObjTitle)
        ConfigFrm.ManualTarget.Text = sObjTitle

        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgDeleteSavedDocuments", sObjTitle)
        ConfigFrm.DeleteSavedDocuments.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgSavDocMode", sObjTitle)
        ' The four tab pages are addressed by index 0 to 3, so TabStrip1 must hold at least four
        ' pages. A missing index makes the TabPages indexer throw.
        ConfigFrm.TabStrip1.TabPages(0).Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_Options", sObjTitle)
        ConfigFrm.TabStrip1.TabPages(1).Text = sObjTitle
        ' OL_AutoTransfer is read again below for AutoSendDialog.AutoTarget, so this tab and that
        ' option share one caption.
        OBSALINReadBigIni(inifile, sLanguage, "OL_AutoTransfer", sObjTitle)
        ConfigFrm.TabStrip1.TabPages(2).Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_Extra", sObjTitle)
        ConfigFrm.TabStrip1.TabPages(3).Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_GrafikAttAsAtt", sObjTitle)
        ConfigFrm.PrinterAndFileAtt.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_PrinterAndAtt", sObjTitle)
        ConfigFrm.PrinterAndAtt.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_UsePrinter", sObjTitle)
        ConfigFrm.UsePrinter.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgMsgFormat", sObjTitle)
        ConfigFrm.MsgFormat.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgTxtFormat", sObjTitle)
        ConfigFrm.TxtFormat.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgAttAsSingle", sObjTitle)
        ConfigFrm.AttAsSingle.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgOnlyAtt", sObjTitle)
        ConfigFrm.OnlyAtt.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_ShowIndexForm", sObjTitle)
        ConfigFrm.ShowIndexForm.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_ShowSuccessMsg", sObjTitle)
        ConfigFrm.ShowSuccessMsg.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "DebugMode", sObjTitle)
        ConfigFrm.DebugMode.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "ObjShortWithA", sObjTitle)
        ConfigFrm.ObjShortWithA.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_OnlyMailbox", sObjTitle)
        ConfigFrm.OnlyMailbox.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "GotoId", sObjTitle)
        ConfigFrm.GotoId.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgMsgAttasDocs", sObjTitle)
        ConfigFrm.MsgFormatAttAsDocs.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_DlgMsgAttasAtt", sObjTitle)
        ConfigFrm.DlgMsgAttasAtt.Text = sObjTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_AutoSaveBtnTargetTxtSended", sObjTitle)
        ConfigFrm.AutoSaveBtnTargetTxtSended.Text = sObjTitle

        ' TxtColor supplies both the color label in ConfigFrm and the title bar of ColorDlg.
        OBSALINReadBigIni(inifile, sLanguage, "TxtColor", sObjTitle)
        ConfigFrm.ColorTxt.Text = sObjTitle
        ColorDlg.Text = sObjTitle


        OBSALINReadBigIni(inifile, sLanguage, "TransferSucceeded", sObjTitle)
        ShowMsg.msg.Text = sObjTitle

        ' The AutoSendDialog captions are kept in module-level strings as well as set on the
        ' dialog's controls, so the texts remain available apart from the dialog.
        OBSALINReadBigIni(inifile, sLanguage, "TransferOptions", AutoSendDlgTitle)
        AutoSendDialog.Text = AutoSendDlgTitle
        OBSALINReadBigIni(inifile, sLanguage, "OL_AutoTransfer", AutoSendDlgAutoTarget)
        AutoSendDialog.AutoTarget.Text = AutoSendDlgAutoTarget
        OBSALINReadBigIni(inifile, sLanguage, "TransferManually", AutoSendDlgManualTarget)
        AutoSendDialog.ManualTarget.Text = AutoSendDlgManualTarget
        OBSALINReadBigIni(inifile, sLanguage, "TxtCancel", AutoSendDlgCanceled)
        AutoSendDialog.CancelBtn.Text = AutoSendDlgCanceled
        OBSALINReadBigIni(inifile, sLanguage, "OL_NoTransfer", AutoSendDlgNoTransfer)
        AutoSendDialog.NoTransfer.Text = AutoSendDlgNoTransfer
        ' From here on, the entries fill module-level strings only; the ObsalinNotActive caption
        ' is the one control set. Target names do not always follow the keys; for example,
        ' ErrNotAllowed fills OL_SelectIndex2 and OL_ErrTransferToMailbox fills
        ' OL_ErrorMoveToMailbox.
        OBSALINReadBigIni(inifile, sLanguage, "OL_ErrTransferToMailbox", OL_ErrorMoveToMailbox)
        OBSALINReadBigIni(inifile, sLanguage, "OL_PostAusgangNotExists", OL_PostAusgangNotExists)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ErrorCreateIndex", OL_ErrorCreateIndex)
        OBSALINReadBigIni(inifile, sLanguage, "OL_PrefixCheckOn", OL_PrefixCheckOn)
        OBSALINReadBigIni(inifile, sLanguage, "OL_SelectIndex1", OL_SelectIndex1)
        OBSALINReadBigIni(inifile, sLanguage, "ErrNotAllowed", OL_SelectIndex2)
        OBSALINReadBigIni(inifile, sLanguage, "OL_SelectIndex3", OL_SelectIndex3)
        OBSALINReadBigIni(inifile, sLanguage, "OL_TransferDlgTitle", OL_TransferDlgTitle)
        ' The ObsalinActive entry fills both OL_StartOBSALIN and OL_ObsalinNotActivate, so both
        ' hold the same text.
        OBSALINReadBigIni(inifile, sLanguage, "ObsalinActive", OL_StartOBSALIN)
        ' The caption is copied right after its string is read, so these two lines must stay in
        ' this order.
        ConfigFrm.ObsalinNotActive.Text = OL_StartOBSALIN
        OBSALINReadBigIni(inifile, sLanguage, "Error", OL_Error)
        OBSALINReadBigIni(inifile, sLanguage, "ErrTransferToArchive", OL_TransferToArchive)
        OBSALINReadBigIni(inifile, sLanguage, "ObsalinActive", OL_ObsalinNotActivate)
        OBSALINReadBigIni(inifile, sLanguage, "OL_QuestionMsg", OL_QuestionMsg)
        OBSALINReadBigIni(inifile, sLanguage, "OL_QuestionMsg1", OL_QuestionMsg1)
        OBSALINReadBigIni(inifile, sLanguage, "OL_From", OL_From)
        OBSALINReadBigIni(inifile, sLanguage, "OL_Send", OL_Send)
        OBSALINReadBigIni(inifile, sLanguage, "OL_To", OL_To)
        OBSALINReadBigIni(inifile, sLanguage, "ErrSetAttrib", sErrSetAttrib)
        OBSALINReadBigIni(inifile, sLanguage, "OL_CC", OL_CC)
        OBSALINReadBigIni(inifile, sLanguage, "TooMuchSelected", sTooMuchSelected)
        OBSALINReadBigIni(inifile, sLanguage, "OL_Subject", OL_Subject)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ObsalinConfig", OL_ObsalinConfig)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ObsalinConfigSettings", OL_ObsalinConfigSettings)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ObsalinArchive", OL_ObsalinArchive)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ObsalinTransfer", OL_ObsalinTransfer)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ObsalinArchiveTransfer", OL_ObsalinArchiveTransfer)
        OBSALINReadBigIni(inifile, sLanguage, "OL_MailboxOut", OL_MailboxOut)
        OBSALINReadBigIni(inifile, sLanguage, "SelectedEntries", sSelectedEntries)
        OBSALINReadBigIni(inifile, sLanguage, "ErrDelete", sErrDelete)
        OBSALINReadBigIni(inifile, sLanguage, "OL_MailboxAdministration", OL_MailboxAdministration)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ErrorCreateEmailFolder", OL_ErrorCreateEmailFolder)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ErrorCreateUserFolder", OL_ErrorCreateUserFolder)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ErrorCreateIndexX", OL_ErrorCreateIndexX)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ERRORDocumentExists", OL_ErrorDocumentExists)
        OBSALINReadBigIni(inifile, sLanguage, "OL_MailSave", OL_MailSave)
        OBSALINReadBigIni(inifile, sLanguage, "OL_WithoutName", OL_WithoutName)
        OBSALINReadBigIni(inifile, sLanguage, "OL_PrtTimeOut", OL_PrtTimeOut)
        OBSALINReadBigIni(inifile, sLanguage, "OL_OnlyForWinNT", OL_OnlyForWinNT)
        OBSALINReadBigIni(inifile, sLanguage, "OL_PrintDirNotEmpty", OL_PrintDirNotEmpty)
        OBSALINReadBigIni(inifile, sLanguage, "ObsalinSearch", OL_ObsalinSearch)
        OBSALINReadBigIni(inifile, sLanguage, "NothingFound", sNothingFound)
        OBSALINReadBigIni(inifile, sLanguage, "DlgActive", sDlgActive)
        OBSALINReadBigIni(inifile, sLanguage, "OL_AskToDelete", OL_AskToDelete)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ErrWrongConditions", ErrWrongConditions)
        OBSALINReadBigIni(inifile, sLanguage, "ErrNoSystemAccess", ErrNoSystemAccess)
        OBSALINReadBigIni(inifile, sLanguage, "CollectSelectedEntries", CollectSelectedEntries)
        OBSALINReadBigIni(inifile, sLanguage, "OL_ReadMail", OL_ReadMail)
        OBSALINReadBigIni(inifile, sLanguage, "UnKnown", UnKnown)
        OBSALINReadBigIni(inifile, sLanguage, "OL_SaveEmail", OL_SaveEmail)
        OBSALINReadBigIni(inifile, sLanguage, "OL_TransferMsg", OL_TransferMsg)
        OBSALINReadBigIni(inifile, sLanguage, "ContactMask", ContactMask)
        OBSALINReadBigIni(inifile, sLanguage, "NoSubject", NoSubject)
        OBSALINReadBigIni(inifile, sLanguage, "MoreText", MoreText)
        OBSALINReadBigIni(inifile, sLanguage, "AutomaticTransfer", AutomaticTransfer)

        OBSALINReadBigIni(inifile, sLanguage, "NoRightToWrite1", NoRightToWrite1)
        OBSALINReadBigIni(inifile, sLanguage, "NoRightToWrite2", NoRightToWrite2)
        OBSALINReadBigIni(inifile, sLanguage, "NoObsalinTarget", NoObsalinTarget)
        OBSALINReadBigIni(inifile, sLanguage, "ErrorSaveAs", sErrSaveAs)
        OBSALINReadBigIni(inifile, sLanguage, "OL_NoCdoInstalled", sOL_NoCdoInstalled)
        OBSALINReadBigIni(inifile, sLanguage, "OL_TooMuchRecipients", sTooMuchRecipients)
        OBSALINReadBigIni(inifile, sLanguage, "OL_OnlyMailItemDocuments", sOnlyMailItemDocuments)

        ' This timestamp pairs with the start timestamp logged before the reads; see that line for
        ' turning the two numbers into a duration.
        If bDebugMode = True Then dfile.WriteLine(Str(Now.ToOADate) + " End read Bigini")

        ' This logs a summary of the key results. At this point sObjTitle holds the text last read
        ' into it, from the TransferSucceeded key, because every read after that one targets its
        ' own variable.
        If bDebugMode = True Then
            dfile.WriteLine("IniFile: " + inifile)
            dfile.WriteLine("Language: " & sLanguage)
            dfile.WriteLine("Title: " + ObsalinTitle)
            dfile.WriteLine("OL_DlgConfigTitle: " + sObjTitle)
        End If
    End Function
End Class
