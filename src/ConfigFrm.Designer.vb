<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigFrm
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents TabStrip1 As System.Windows.Forms.TabControl
	Public WithEvents SaveModePage As System.Windows.Forms.TabPage
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents MsgFormat As System.Windows.Forms.RadioButton
	Public WithEvents TxtFormat As System.Windows.Forms.RadioButton
	Public WithEvents AttAsSingle As System.Windows.Forms.RadioButton
	Public WithEvents OnlyAtt As System.Windows.Forms.RadioButton
	Public WithEvents UsePrinter As System.Windows.Forms.RadioButton
	Public WithEvents PrinterAndAtt As System.Windows.Forms.RadioButton
	Public WithEvents PrinterAndFileAtt As System.Windows.Forms.RadioButton
	Public WithEvents MsgFormatAttAsDocs As System.Windows.Forms.RadioButton
	Public WithEvents DlgMsgAttasAtt As System.Windows.Forms.RadioButton
	Public WithEvents OptionsPage As System.Windows.Forms.TabPage
	Public WithEvents CheckArchive As System.Windows.Forms.CheckBox
	Public WithEvents EmailArchive As System.Windows.Forms.TextBox
	Public WithEvents GetArchiveName As System.Windows.Forms.Button
	Public WithEvents ObsalinObjTypeMail As System.Windows.Forms.CheckBox
	Public WithEvents ShowIndexForm As System.Windows.Forms.CheckBox
	Public WithEvents ShowSuccessMsg As System.Windows.Forms.CheckBox
	Public WithEvents ObjShortWithA As System.Windows.Forms.CheckBox
	Public WithEvents OnlyMailbox As System.Windows.Forms.CheckBox
	Public WithEvents GotoId As System.Windows.Forms.CheckBox
	Public WithEvents DeleteSavedDocuments As System.Windows.Forms.CheckBox
	Public WithEvents ManualTarget As System.Windows.Forms.CheckBox
	Public WithEvents cbSavedPrefix As System.Windows.Forms.CheckBox
	Public WithEvents ArchivedPrefix As System.Windows.Forms.TextBox
	Public WithEvents IgnoreAdditionalRecipients As System.Windows.Forms.CheckBox
	Public WithEvents AutoTransferPage As System.Windows.Forms.TabPage
	Public WithEvents AutoTransfer As System.Windows.Forms.CheckBox
	Public WithEvents AutoSendShowDialog As System.Windows.Forms.CheckBox
	Public WithEvents AutoSendTargetTxt As System.Windows.Forms.Label
	Public WithEvents AutoSendTarget As System.Windows.Forms.TextBox
	Public WithEvents AutoSaveBtnTargetTxt As System.Windows.Forms.Label
	Public WithEvents AutoSaveBtnTarget As System.Windows.Forms.TextBox
	Public WithEvents AutoSaveBtnTargetTxtSended As System.Windows.Forms.Label
	Public WithEvents AutoSaveBtnTargetSended As System.Windows.Forms.TextBox
	Public WithEvents cbAutoSavePrefix As System.Windows.Forms.CheckBox
	Public WithEvents AutoSavePrefix As System.Windows.Forms.TextBox
	Public WithEvents OwnIndex As System.Windows.Forms.CheckBox
	Public WithEvents RegAndOwnIndex As System.Windows.Forms.CheckBox
	Public WithEvents MyNameIndex As System.Windows.Forms.CheckBox
	Public WithEvents NotDocLevel As System.Windows.Forms.CheckBox
	Public WithEvents ShowEditObject As System.Windows.Forms.CheckBox
	Public WithEvents ExtraPage As System.Windows.Forms.TabPage
	Public WithEvents ColorTxt As System.Windows.Forms.Label
	Public WithEvents ColorSended As System.Windows.Forms.TextBox
	Public WithEvents ColorReceived As System.Windows.Forms.TextBox
	Public WithEvents DebugMode As System.Windows.Forms.CheckBox
	Public WithEvents Note As System.Windows.Forms.Label
	Public WithEvents ObsalinNotActive As System.Windows.Forms.Label
	Public WithEvents OKButton As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabStrip1 = New System.Windows.Forms.TabControl()
        Me.SaveModePage = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MsgFormat = New System.Windows.Forms.RadioButton()
        Me.TxtFormat = New System.Windows.Forms.RadioButton()
        Me.AttAsSingle = New System.Windows.Forms.RadioButton()
        Me.OnlyAtt = New System.Windows.Forms.RadioButton()
        Me.UsePrinter = New System.Windows.Forms.RadioButton()
        Me.PrinterAndAtt = New System.Windows.Forms.RadioButton()
        Me.PrinterAndFileAtt = New System.Windows.Forms.RadioButton()
        Me.MsgFormatAttAsDocs = New System.Windows.Forms.RadioButton()
        Me.DlgMsgAttasAtt = New System.Windows.Forms.RadioButton()
        Me.OptionsPage = New System.Windows.Forms.TabPage()
        Me.CheckArchive = New System.Windows.Forms.CheckBox()
        Me.EmailArchive = New System.Windows.Forms.TextBox()
        Me.GetArchiveName = New System.Windows.Forms.Button()
        Me.ObsalinObjTypeMail = New System.Windows.Forms.CheckBox()
        Me.ShowIndexForm = New System.Windows.Forms.CheckBox()
        Me.ShowSuccessMsg = New System.Windows.Forms.CheckBox()
        Me.ObjShortWithA = New System.Windows.Forms.CheckBox()
        Me.OnlyMailbox = New System.Windows.Forms.CheckBox()
        Me.GotoId = New System.Windows.Forms.CheckBox()
        Me.DeleteSavedDocuments = New System.Windows.Forms.CheckBox()
        Me.ManualTarget = New System.Windows.Forms.CheckBox()
        Me.cbSavedPrefix = New System.Windows.Forms.CheckBox()
        Me.ArchivedPrefix = New System.Windows.Forms.TextBox()
        Me.IgnoreAdditionalRecipients = New System.Windows.Forms.CheckBox()
        Me.AutoTransferPage = New System.Windows.Forms.TabPage()
        Me.AutoTransfer = New System.Windows.Forms.CheckBox()
        Me.AutoSendShowDialog = New System.Windows.Forms.CheckBox()
        Me.AutoSendTargetTxt = New System.Windows.Forms.Label()
        Me.AutoSendTarget = New System.Windows.Forms.TextBox()
        Me.AutoSaveBtnTargetTxt = New System.Windows.Forms.Label()
        Me.AutoSaveBtnTarget = New System.Windows.Forms.TextBox()
        Me.AutoSaveBtnTargetTxtSended = New System.Windows.Forms.Label()
        Me.AutoSaveBtnTargetSended = New System.Windows.Forms.TextBox()
        Me.cbAutoSavePrefix = New System.Windows.Forms.CheckBox()
        Me.AutoSavePrefix = New System.Windows.Forms.TextBox()
        Me.OwnIndex = New System.Windows.Forms.CheckBox()
        Me.RegAndOwnIndex = New System.Windows.Forms.CheckBox()
        Me.MyNameIndex = New System.Windows.Forms.CheckBox()
        Me.NotDocLevel = New System.Windows.Forms.CheckBox()
        Me.ShowEditObject = New System.Windows.Forms.CheckBox()
        Me.ExtraPage = New System.Windows.Forms.TabPage()
        Me.ColorTxt = New System.Windows.Forms.Label()
        Me.ColorSended = New System.Windows.Forms.TextBox()
        Me.ColorReceived = New System.Windows.Forms.TextBox()
        Me.DebugMode = New System.Windows.Forms.CheckBox()
        Me.Note = New System.Windows.Forms.Label()
        Me.ObsalinNotActive = New System.Windows.Forms.Label()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.TabStrip1.SuspendLayout()
        Me.SaveModePage.SuspendLayout()
        Me.OptionsPage.SuspendLayout()
        Me.AutoTransferPage.SuspendLayout()
        Me.ExtraPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabStrip1
        '
        Me.TabStrip1.Location = New System.Drawing.Point(8, 8)
        Me.TabStrip1.Name = "TabStrip1"
        Me.TabStrip1.Size = New System.Drawing.Size(448, 296)
        Me.TabStrip1.TabIndex = 0
        Me.TabStrip1.Controls.Add(Me.SaveModePage)
        Me.TabStrip1.Controls.Add(Me.OptionsPage)
        Me.TabStrip1.Controls.Add(Me.AutoTransferPage)
        Me.TabStrip1.Controls.Add(Me.ExtraPage)
        '
        'SaveModePage
        '
        Me.SaveModePage.Controls.Add(Me.Label1)
        Me.SaveModePage.Controls.Add(Me.MsgFormat)
        Me.SaveModePage.Controls.Add(Me.TxtFormat)
        Me.SaveModePage.Controls.Add(Me.AttAsSingle)
        Me.SaveModePage.Controls.Add(Me.OnlyAtt)
        Me.SaveModePage.Controls.Add(Me.UsePrinter)
        Me.SaveModePage.Controls.Add(Me.PrinterAndAtt)
        Me.SaveModePage.Controls.Add(Me.PrinterAndFileAtt)
        Me.SaveModePage.Controls.Add(Me.MsgFormatAttAsDocs)
        Me.SaveModePage.Controls.Add(Me.DlgMsgAttasAtt)
        Me.SaveModePage.Name = "SaveModePage"
        Me.SaveModePage.TabIndex = 0
        Me.SaveModePage.Text = "SaveModePage"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(420, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        '
        'MsgFormat
        '
        Me.MsgFormat.Location = New System.Drawing.Point(8, 40)
        Me.MsgFormat.Name = "MsgFormat"
        Me.MsgFormat.Size = New System.Drawing.Size(420, 20)
        Me.MsgFormat.TabIndex = 1
        Me.MsgFormat.Text = "MsgFormat"
        '
        'TxtFormat
        '
        Me.TxtFormat.Location = New System.Drawing.Point(8, 62)
        Me.TxtFormat.Name = "TxtFormat"
        Me.TxtFormat.Size = New System.Drawing.Size(420, 20)
        Me.TxtFormat.TabIndex = 2
        Me.TxtFormat.Text = "TxtFormat"
        '
        'AttAsSingle
        '
        Me.AttAsSingle.Location = New System.Drawing.Point(8, 84)
        Me.AttAsSingle.Name = "AttAsSingle"
        Me.AttAsSingle.Size = New System.Drawing.Size(420, 20)
        Me.AttAsSingle.TabIndex = 3
        Me.AttAsSingle.Text = "AttAsSingle"
        '
        'OnlyAtt
        '
        Me.OnlyAtt.Location = New System.Drawing.Point(8, 106)
        Me.OnlyAtt.Name = "OnlyAtt"
        Me.OnlyAtt.Size = New System.Drawing.Size(420, 20)
        Me.OnlyAtt.TabIndex = 4
        Me.OnlyAtt.Text = "OnlyAtt"
        '
        'UsePrinter
        '
        Me.UsePrinter.Location = New System.Drawing.Point(8, 128)
        Me.UsePrinter.Name = "UsePrinter"
        Me.UsePrinter.Size = New System.Drawing.Size(420, 20)
        Me.UsePrinter.TabIndex = 5
        Me.UsePrinter.Text = "UsePrinter"
        '
        'PrinterAndAtt
        '
        Me.PrinterAndAtt.Location = New System.Drawing.Point(8, 150)
        Me.PrinterAndAtt.Name = "PrinterAndAtt"
        Me.PrinterAndAtt.Size = New System.Drawing.Size(420, 20)
        Me.PrinterAndAtt.TabIndex = 6
        Me.PrinterAndAtt.Text = "PrinterAndAtt"
        '
        'PrinterAndFileAtt
        '
        Me.PrinterAndFileAtt.Location = New System.Drawing.Point(8, 172)
        Me.PrinterAndFileAtt.Name = "PrinterAndFileAtt"
        Me.PrinterAndFileAtt.Size = New System.Drawing.Size(420, 20)
        Me.PrinterAndFileAtt.TabIndex = 7
        Me.PrinterAndFileAtt.Text = "PrinterAndFileAtt"
        '
        'MsgFormatAttAsDocs
        '
        Me.MsgFormatAttAsDocs.Location = New System.Drawing.Point(8, 194)
        Me.MsgFormatAttAsDocs.Name = "MsgFormatAttAsDocs"
        Me.MsgFormatAttAsDocs.Size = New System.Drawing.Size(420, 20)
        Me.MsgFormatAttAsDocs.TabIndex = 8
        Me.MsgFormatAttAsDocs.Text = "MsgFormatAttAsDocs"
        '
        'DlgMsgAttasAtt
        '
        Me.DlgMsgAttasAtt.Location = New System.Drawing.Point(8, 216)
        Me.DlgMsgAttasAtt.Name = "DlgMsgAttasAtt"
        Me.DlgMsgAttasAtt.Size = New System.Drawing.Size(420, 20)
        Me.DlgMsgAttasAtt.TabIndex = 9
        Me.DlgMsgAttasAtt.Text = "DlgMsgAttasAtt"
        '
        'OptionsPage
        '
        Me.OptionsPage.Controls.Add(Me.CheckArchive)
        Me.OptionsPage.Controls.Add(Me.EmailArchive)
        Me.OptionsPage.Controls.Add(Me.GetArchiveName)
        Me.OptionsPage.Controls.Add(Me.ObsalinObjTypeMail)
        Me.OptionsPage.Controls.Add(Me.ShowIndexForm)
        Me.OptionsPage.Controls.Add(Me.ShowSuccessMsg)
        Me.OptionsPage.Controls.Add(Me.ObjShortWithA)
        Me.OptionsPage.Controls.Add(Me.OnlyMailbox)
        Me.OptionsPage.Controls.Add(Me.GotoId)
        Me.OptionsPage.Controls.Add(Me.DeleteSavedDocuments)
        Me.OptionsPage.Controls.Add(Me.ManualTarget)
        Me.OptionsPage.Controls.Add(Me.cbSavedPrefix)
        Me.OptionsPage.Controls.Add(Me.ArchivedPrefix)
        Me.OptionsPage.Controls.Add(Me.IgnoreAdditionalRecipients)
        Me.OptionsPage.Name = "OptionsPage"
        Me.OptionsPage.TabIndex = 1
        Me.OptionsPage.Text = "OptionsPage"
        '
        'CheckArchive
        '
        Me.CheckArchive.Location = New System.Drawing.Point(8, 8)
        Me.CheckArchive.Name = "CheckArchive"
        Me.CheckArchive.Size = New System.Drawing.Size(200, 20)
        Me.CheckArchive.TabIndex = 0
        Me.CheckArchive.Text = "CheckArchive"
        '
        'EmailArchive
        '
        Me.EmailArchive.Location = New System.Drawing.Point(210, 8)
        Me.EmailArchive.Name = "EmailArchive"
        Me.EmailArchive.Size = New System.Drawing.Size(130, 20)
        Me.EmailArchive.TabIndex = 1
        '
        'GetArchiveName
        '
        Me.GetArchiveName.Location = New System.Drawing.Point(346, 6)
        Me.GetArchiveName.Name = "GetArchiveName"
        Me.GetArchiveName.Size = New System.Drawing.Size(82, 23)
        Me.GetArchiveName.TabIndex = 2
        Me.GetArchiveName.Text = "GetArchiveName"
        '
        'ObsalinObjTypeMail
        '
        Me.ObsalinObjTypeMail.Location = New System.Drawing.Point(8, 32)
        Me.ObsalinObjTypeMail.Name = "ObsalinObjTypeMail"
        Me.ObsalinObjTypeMail.Size = New System.Drawing.Size(420, 20)
        Me.ObsalinObjTypeMail.TabIndex = 3
        Me.ObsalinObjTypeMail.Text = "ObsalinObjTypeMail"
        '
        'ShowIndexForm
        '
        Me.ShowIndexForm.Location = New System.Drawing.Point(8, 54)
        Me.ShowIndexForm.Name = "ShowIndexForm"
        Me.ShowIndexForm.Size = New System.Drawing.Size(420, 20)
        Me.ShowIndexForm.TabIndex = 4
        Me.ShowIndexForm.Text = "ShowIndexForm"
        '
        'ShowSuccessMsg
        '
        Me.ShowSuccessMsg.Location = New System.Drawing.Point(8, 76)
        Me.ShowSuccessMsg.Name = "ShowSuccessMsg"
        Me.ShowSuccessMsg.Size = New System.Drawing.Size(420, 20)
        Me.ShowSuccessMsg.TabIndex = 5
        Me.ShowSuccessMsg.Text = "ShowSuccessMsg"
        '
        'ObjShortWithA
        '
        Me.ObjShortWithA.Location = New System.Drawing.Point(8, 98)
        Me.ObjShortWithA.Name = "ObjShortWithA"
        Me.ObjShortWithA.Size = New System.Drawing.Size(420, 20)
        Me.ObjShortWithA.TabIndex = 6
        Me.ObjShortWithA.Text = "ObjShortWithA"
        '
        'OnlyMailbox
        '
        Me.OnlyMailbox.Location = New System.Drawing.Point(8, 120)
        Me.OnlyMailbox.Name = "OnlyMailbox"
        Me.OnlyMailbox.Size = New System.Drawing.Size(420, 20)
        Me.OnlyMailbox.TabIndex = 7
        Me.OnlyMailbox.Text = "OnlyMailbox"
        '
        'GotoId
        '
        Me.GotoId.Location = New System.Drawing.Point(8, 142)
        Me.GotoId.Name = "GotoId"
        Me.GotoId.Size = New System.Drawing.Size(420, 20)
        Me.GotoId.TabIndex = 8
        Me.GotoId.Text = "GotoId"
        '
        'DeleteSavedDocuments
        '
        Me.DeleteSavedDocuments.Location = New System.Drawing.Point(8, 164)
        Me.DeleteSavedDocuments.Name = "DeleteSavedDocuments"
        Me.DeleteSavedDocuments.Size = New System.Drawing.Size(420, 20)
        Me.DeleteSavedDocuments.TabIndex = 9
        Me.DeleteSavedDocuments.Text = "DeleteSavedDocuments"
        '
        'ManualTarget
        '
        Me.ManualTarget.Location = New System.Drawing.Point(8, 186)
        Me.ManualTarget.Name = "ManualTarget"
        Me.ManualTarget.Size = New System.Drawing.Size(420, 20)
        Me.ManualTarget.TabIndex = 10
        Me.ManualTarget.Text = "ManualTarget"
        '
        'cbSavedPrefix
        '
        Me.cbSavedPrefix.Location = New System.Drawing.Point(8, 208)
        Me.cbSavedPrefix.Name = "cbSavedPrefix"
        Me.cbSavedPrefix.Size = New System.Drawing.Size(280, 20)
        Me.cbSavedPrefix.TabIndex = 11
        Me.cbSavedPrefix.Text = "cbSavedPrefix"
        '
        'ArchivedPrefix
        '
        Me.ArchivedPrefix.Location = New System.Drawing.Point(290, 208)
        Me.ArchivedPrefix.Name = "ArchivedPrefix"
        Me.ArchivedPrefix.Size = New System.Drawing.Size(138, 20)
        Me.ArchivedPrefix.TabIndex = 12
        '
        'IgnoreAdditionalRecipients
        '
        Me.IgnoreAdditionalRecipients.Location = New System.Drawing.Point(8, 230)
        Me.IgnoreAdditionalRecipients.Name = "IgnoreAdditionalRecipients"
        Me.IgnoreAdditionalRecipients.Size = New System.Drawing.Size(420, 20)
        Me.IgnoreAdditionalRecipients.TabIndex = 13
        Me.IgnoreAdditionalRecipients.Text = "IgnoreAdditionalRecipients"
        '
        'AutoTransferPage
        '
        Me.AutoTransferPage.Controls.Add(Me.AutoTransfer)
        Me.AutoTransferPage.Controls.Add(Me.AutoSendShowDialog)
        Me.AutoTransferPage.Controls.Add(Me.AutoSendTargetTxt)
        Me.AutoTransferPage.Controls.Add(Me.AutoSendTarget)
        Me.AutoTransferPage.Controls.Add(Me.AutoSaveBtnTargetTxt)
        Me.AutoTransferPage.Controls.Add(Me.AutoSaveBtnTarget)
        Me.AutoTransferPage.Controls.Add(Me.AutoSaveBtnTargetTxtSended)
        Me.AutoTransferPage.Controls.Add(Me.AutoSaveBtnTargetSended)
        Me.AutoTransferPage.Controls.Add(Me.cbAutoSavePrefix)
        Me.AutoTransferPage.Controls.Add(Me.AutoSavePrefix)
        Me.AutoTransferPage.Controls.Add(Me.OwnIndex)
        Me.AutoTransferPage.Controls.Add(Me.RegAndOwnIndex)
        Me.AutoTransferPage.Controls.Add(Me.MyNameIndex)
        Me.AutoTransferPage.Controls.Add(Me.NotDocLevel)
        Me.AutoTransferPage.Controls.Add(Me.ShowEditObject)
        Me.AutoTransferPage.Name = "AutoTransferPage"
        Me.AutoTransferPage.TabIndex = 2
        Me.AutoTransferPage.Text = "AutoTransferPage"
        '
        'AutoTransfer
        '
        Me.AutoTransfer.Location = New System.Drawing.Point(8, 8)
        Me.AutoTransfer.Name = "AutoTransfer"
        Me.AutoTransfer.Size = New System.Drawing.Size(420, 20)
        Me.AutoTransfer.TabIndex = 0
        Me.AutoTransfer.Text = "AutoTransfer"
        '
        'AutoSendShowDialog
        '
        Me.AutoSendShowDialog.Location = New System.Drawing.Point(8, 30)
        Me.AutoSendShowDialog.Name = "AutoSendShowDialog"
        Me.AutoSendShowDialog.Size = New System.Drawing.Size(420, 20)
        Me.AutoSendShowDialog.TabIndex = 1
        Me.AutoSendShowDialog.Text = "AutoSendShowDialog"
        '
        'AutoSendTargetTxt
        '
        Me.AutoSendTargetTxt.Location = New System.Drawing.Point(8, 54)
        Me.AutoSendTargetTxt.Name = "AutoSendTargetTxt"
        Me.AutoSendTargetTxt.Size = New System.Drawing.Size(200, 20)
        Me.AutoSendTargetTxt.TabIndex = 2
        Me.AutoSendTargetTxt.Text = "AutoSendTargetTxt"
        '
        'AutoSendTarget
        '
        Me.AutoSendTarget.Location = New System.Drawing.Point(210, 52)
        Me.AutoSendTarget.Name = "AutoSendTarget"
        Me.AutoSendTarget.Size = New System.Drawing.Size(218, 20)
        Me.AutoSendTarget.TabIndex = 3
        '
        'AutoSaveBtnTargetTxt
        '
        Me.AutoSaveBtnTargetTxt.Location = New System.Drawing.Point(8, 78)
        Me.AutoSaveBtnTargetTxt.Name = "AutoSaveBtnTargetTxt"
        Me.AutoSaveBtnTargetTxt.Size = New System.Drawing.Size(200, 20)
        Me.AutoSaveBtnTargetTxt.TabIndex = 4
        Me.AutoSaveBtnTargetTxt.Text = "AutoSaveBtnTargetTxt"
        '
        'AutoSaveBtnTarget
        '
        Me.AutoSaveBtnTarget.Location = New System.Drawing.Point(210, 76)
        Me.AutoSaveBtnTarget.Name = "AutoSaveBtnTarget"
        Me.AutoSaveBtnTarget.Size = New System.Drawing.Size(218, 20)
        Me.AutoSaveBtnTarget.TabIndex = 5
        '
        'AutoSaveBtnTargetTxtSended
        '
        Me.AutoSaveBtnTargetTxtSended.Location = New System.Drawing.Point(8, 102)
        Me.AutoSaveBtnTargetTxtSended.Name = "AutoSaveBtnTargetTxtSended"
        Me.AutoSaveBtnTargetTxtSended.Size = New System.Drawing.Size(200, 20)
        Me.AutoSaveBtnTargetTxtSended.TabIndex = 6
        Me.AutoSaveBtnTargetTxtSended.Text = "AutoSaveBtnTargetTxtSended"
        '
        'AutoSaveBtnTargetSended
        '
        Me.AutoSaveBtnTargetSended.Location = New System.Drawing.Point(210, 100)
        Me.AutoSaveBtnTargetSended.Name = "AutoSaveBtnTargetSended"
        Me.AutoSaveBtnTargetSended.Size = New System.Drawing.Size(218, 20)
        Me.AutoSaveBtnTargetSended.TabIndex = 7
        '
        'cbAutoSavePrefix
        '
        Me.cbAutoSavePrefix.Location = New System.Drawing.Point(8, 126)
        Me.cbAutoSavePrefix.Name = "cbAutoSavePrefix"
        Me.cbAutoSavePrefix.Size = New System.Drawing.Size(280, 20)
        Me.cbAutoSavePrefix.TabIndex = 8
        Me.cbAutoSavePrefix.Text = "cbAutoSavePrefix"
        '
        'AutoSavePrefix
        '
        Me.AutoSavePrefix.Location = New System.Drawing.Point(290, 126)
        Me.AutoSavePrefix.Name = "AutoSavePrefix"
        Me.AutoSavePrefix.Size = New System.Drawing.Size(138, 20)
        Me.AutoSavePrefix.TabIndex = 9
        '
        'OwnIndex
        '
        Me.OwnIndex.Location = New System.Drawing.Point(8, 150)
        Me.OwnIndex.Name = "OwnIndex"
        Me.OwnIndex.Size = New System.Drawing.Size(420, 20)
        Me.OwnIndex.TabIndex = 10
        Me.OwnIndex.Text = "OwnIndex"
        '
        'RegAndOwnIndex
        '
        Me.RegAndOwnIndex.Location = New System.Drawing.Point(8, 172)
        Me.RegAndOwnIndex.Name = "RegAndOwnIndex"
        Me.RegAndOwnIndex.Size = New System.Drawing.Size(420, 20)
        Me.RegAndOwnIndex.TabIndex = 11
        Me.RegAndOwnIndex.Text = "RegAndOwnIndex"
        '
        'MyNameIndex
        '
        Me.MyNameIndex.Location = New System.Drawing.Point(8, 194)
        Me.MyNameIndex.Name = "MyNameIndex"
        Me.MyNameIndex.Size = New System.Drawing.Size(420, 20)
        Me.MyNameIndex.TabIndex = 12
        Me.MyNameIndex.Text = "MyNameIndex"
        '
        'NotDocLevel
        '
        Me.NotDocLevel.Location = New System.Drawing.Point(8, 216)
        Me.NotDocLevel.Name = "NotDocLevel"
        Me.NotDocLevel.Size = New System.Drawing.Size(420, 20)
        Me.NotDocLevel.TabIndex = 13
        Me.NotDocLevel.Text = "NotDocLevel"
        '
        'ShowEditObject
        '
        Me.ShowEditObject.Location = New System.Drawing.Point(8, 238)
        Me.ShowEditObject.Name = "ShowEditObject"
        Me.ShowEditObject.Size = New System.Drawing.Size(420, 20)
        Me.ShowEditObject.TabIndex = 14
        Me.ShowEditObject.Text = "ShowEditObject"
        '
        'ExtraPage
        '
        Me.ExtraPage.Controls.Add(Me.ColorTxt)
        Me.ExtraPage.Controls.Add(Me.ColorSended)
        Me.ExtraPage.Controls.Add(Me.ColorReceived)
        Me.ExtraPage.Controls.Add(Me.DebugMode)
        Me.ExtraPage.Controls.Add(Me.Note)
        Me.ExtraPage.Controls.Add(Me.ObsalinNotActive)
        Me.ExtraPage.Name = "ExtraPage"
        Me.ExtraPage.TabIndex = 3
        Me.ExtraPage.Text = "ExtraPage"
        '
        'ColorTxt
        '
        Me.ColorTxt.Location = New System.Drawing.Point(8, 8)
        Me.ColorTxt.Name = "ColorTxt"
        Me.ColorTxt.Size = New System.Drawing.Size(200, 20)
        Me.ColorTxt.TabIndex = 0
        Me.ColorTxt.Text = "ColorTxt"
        '
        'ColorSended
        '
        Me.ColorSended.Location = New System.Drawing.Point(210, 6)
        Me.ColorSended.Name = "ColorSended"
        Me.ColorSended.Size = New System.Drawing.Size(60, 20)
        Me.ColorSended.TabIndex = 1
        '
        'ColorReceived
        '
        Me.ColorReceived.Location = New System.Drawing.Point(280, 6)
        Me.ColorReceived.Name = "ColorReceived"
        Me.ColorReceived.Size = New System.Drawing.Size(60, 20)
        Me.ColorReceived.TabIndex = 2
        '
        'DebugMode
        '
        Me.DebugMode.Location = New System.Drawing.Point(8, 34)
        Me.DebugMode.Name = "DebugMode"
        Me.DebugMode.Size = New System.Drawing.Size(420, 20)
        Me.DebugMode.TabIndex = 3
        Me.DebugMode.Text = "DebugMode"
        '
        'Note
        '
        Me.Note.Location = New System.Drawing.Point(8, 60)
        Me.Note.Name = "Note"
        Me.Note.Size = New System.Drawing.Size(420, 60)
        Me.Note.TabIndex = 4
        Me.Note.Text = "Note"
        '
        'ObsalinNotActive
        '
        Me.ObsalinNotActive.Location = New System.Drawing.Point(8, 124)
        Me.ObsalinNotActive.Name = "ObsalinNotActive"
        Me.ObsalinNotActive.Size = New System.Drawing.Size(420, 40)
        Me.ObsalinNotActive.TabIndex = 5
        Me.ObsalinNotActive.Text = "ObsalinNotActive"
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(376, 312)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(80, 25)
        Me.OKButton.TabIndex = 1
        Me.OKButton.Text = "OKButton"
        '
        'ConfigFrm
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 345)
        Me.Controls.Add(Me.TabStrip1)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConfigFrm"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "OBSALIN Configuration"
        Me.TabStrip1.ResumeLayout(False)
        Me.SaveModePage.ResumeLayout(False)
        Me.SaveModePage.PerformLayout()
        Me.OptionsPage.ResumeLayout(False)
        Me.OptionsPage.PerformLayout()
        Me.AutoTransferPage.ResumeLayout(False)
        Me.AutoTransferPage.PerformLayout()
        Me.ExtraPage.ResumeLayout(False)
        Me.ExtraPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
