Option Strict Off
Option Explicit On

Friend Class ConfigFrm

    Private Const OutlKey As String = "Software\OBSALIN Digital\ObsalinOutl"
    Private Const ConfigKey As String = "Software\OBSALIN Digital\ELOoutl"

    ''' <summary>
    ''' The save-mode option buttons in OutlMode order, 1 to 9.
    ''' </summary>
    Private Function SaveModes() As RadioButton()
        Return New RadioButton() {MsgFormat, TxtFormat, AttAsSingle, OnlyAtt, UsePrinter, PrinterAndAtt, PrinterAndFileAtt, MsgFormatAttAsDocs, DlgMsgAttasAtt}
    End Function

    ''' <summary>
    ''' Settings that the add-in reads only from these controls are stored under the control's name.
    ''' </summary>
    Private Function NamedBoxes() As CheckBox()
        Return New CheckBox() {AutoSendShowDialog, DeleteSavedDocuments, ShowEditObject, RegAndOwnIndex, MyNameIndex, NotDocLevel, ShowIndexForm, ShowSuccessMsg, ObjShortWithA, OnlyMailbox, GotoId}
    End Function

    Private Function NamedTexts() As TextBox()
        Return New TextBox() {AutoSendTarget, AutoSaveBtnTarget, AutoSaveBtnTargetSended, ColorSended, ColorReceived}
    End Function

    ''' <summary>
    ''' The user's value wins; the machine's value, under sMachineKey when given, is the fallback.
    ''' </summary>
    Private Function Setting(ByVal sKey As String, ByVal sName As String, Optional ByVal sMachineKey As String = Nothing) As String
        Dim s As String = GetKeyValueEx(HKEY_CURRENT_USER, sKey, sName)
        If s = "" Then s = GetKeyValueEx(HKEY_LOCAL_MACHINE, If(sMachineKey, sKey), sName)
        Return If(s, "")
    End Function

    ' Ownreg and QueryDest count as off only for "0", "n" or "N", as the add-in reads them.
    Private Function IsOff(ByVal s As String) As Boolean
        Return s = "0" Or s = "n" Or s = "N"
    End Function

    Private Sub Store(ByVal sKey As String, ByVal sName As String, ByVal box As CheckBox)
        SetKeyValue(HKEY_CURRENT_USER, sKey, sName, If(box.Checked, "1", "0"), REG_SZ)
    End Sub

    ''' <summary>
    ''' Loads the settings that ReadIni leaves out. A target box keeps ReadIni's default while neither
    ''' key holds a target.
    ''' </summary>
    Public Sub ConfigFrm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim iMode As Integer = Val(Setting(OutlKey, "OutlMode"))
        If iMode < 1 Or iMode > 9 Then iMode = 1
        SaveModes()(iMode - 1).Checked = True
        OwnIndex.Checked = Not IsOff(Setting(OutlKey, "Ownreg", "Software\WoW6432Node\OBSALIN Digital\ObsalinOutl"))
        ManualTarget.Checked = Not IsOff(Setting(OutlKey, "QueryDest"))
        AutoTransfer.Checked = Setting(ConfigKey, "AutoSend") = "1"
        DebugMode.Checked = Setting(ConfigKey, "Debug") = "1"
        For Each box As CheckBox In NamedBoxes()
            box.Checked = Setting(ConfigKey, box.Name) = "1"
        Next
        For Each box As TextBox In NamedTexts()
            Dim s As String = Setting(ConfigKey, box.Name)
            If s <> "" Then box.Text = s
        Next
    End Sub

    ''' <summary>
    ''' Stores every setting under HKEY_CURRENT_USER, where ReadIni, ConfigFrm_Load and the transfers
    ''' read it back.
    ''' </summary>
    Private Sub OKButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OKButton.Click
        Dim modes As RadioButton() = SaveModes()
        For i As Integer = 0 To modes.Length - 1
            If modes(i).Checked Then SetKeyValue(HKEY_CURRENT_USER, OutlKey, "OutlMode", CStr(i + 1), REG_SZ)
        Next
        Store(OutlKey, "Ownreg", OwnIndex)
        Store(OutlKey, "QueryDest", ManualTarget)
        ' Sent mail is filed only when both values the add-in reads for it are on.
        Store(OutlKey, "Autosend", AutoTransfer)
        Store(ConfigKey, "AutoSend", AutoTransfer)
        Store(ConfigKey, "Debug", DebugMode)
        Store(ConfigKey, "CheckArchive", CheckArchive)
        Store(ConfigKey, "ObsalinObjTypeMail", ObsalinObjTypeMail)
        Store(ConfigKey, "SetPrefixForAutosavedDocuments", cbAutoSavePrefix)
        Store(ConfigKey, "SetPrefixForArchivedDocuments", cbSavedPrefix)
        Store(ConfigKey, "IgnoreAdditionalRecipients", IgnoreAdditionalRecipients)
        For Each box As CheckBox In NamedBoxes()
            Store(ConfigKey, box.Name, box)
        Next
        For Each box As TextBox In NamedTexts()
            SetKeyValue(HKEY_CURRENT_USER, ConfigKey, box.Name, box.Text, REG_SZ)
        Next
        SetKeyValue(HKEY_CURRENT_USER, ConfigKey, "EmailArchive", EmailArchive.Text, REG_SZ)
        SetKeyValue(HKEY_CURRENT_USER, ConfigKey, "AutoSavePrefix", AutoSavePrefix.Text, REG_SZ)
        SetKeyValue(HKEY_CURRENT_USER, ConfigKey, "ArchivedPrefix", ArchivedPrefix.Text, REG_SZ)
        Me.Close()
    End Sub

    Private Sub cbAutoSavePrefix_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbAutoSavePrefix.CheckedChanged
        AutoSavePrefix.Enabled = cbAutoSavePrefix.Checked
    End Sub

    Private Sub cbSavedPrefix_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbSavedPrefix.CheckedChanged
        ArchivedPrefix.Enabled = cbSavedPrefix.Checked
    End Sub

    ''' <summary>
    ''' Fills EmailArchive with the name of the archive the running client has open.
    ''' </summary>
    Private Sub GetArchiveName_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GetArchiveName.Click
        Select Case GetActiveOBSALIN()
            Case 1
                myObsalin = CreateObject(GetObsalinProgId("ELOprofessional"), "")
            Case 2
                myObsalin = CreateObject(GetObsalinProgId("ELOoffice"), "")
            Case Else
                MsgBox(OL_StartOBSALIN, , "OBSALIN")
                Exit Sub
        End Select
        EmailArchive.Text = myObsalin.GetArcName
    End Sub
End Class
