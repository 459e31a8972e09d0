<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoSendDialog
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
	Public WithEvents AutoTarget As System.Windows.Forms.Button
	Public WithEvents ManualTarget As System.Windows.Forms.Button
	Public WithEvents NoTransfer As System.Windows.Forms.Button
	Public WithEvents CancelBtn As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoTarget = New System.Windows.Forms.Button()
        Me.ManualTarget = New System.Windows.Forms.Button()
        Me.NoTransfer = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'AutoTarget
        '
        Me.AutoTarget.Location = New System.Drawing.Point(12, 12)
        Me.AutoTarget.Name = "AutoTarget"
        Me.AutoTarget.Size = New System.Drawing.Size(260, 25)
        Me.AutoTarget.TabIndex = 0
        Me.AutoTarget.Text = "Automatic target"
        '
        'ManualTarget
        '
        Me.ManualTarget.Location = New System.Drawing.Point(12, 43)
        Me.ManualTarget.Name = "ManualTarget"
        Me.ManualTarget.Size = New System.Drawing.Size(260, 25)
        Me.ManualTarget.TabIndex = 1
        Me.ManualTarget.Text = "Choose target"
        '
        'NoTransfer
        '
        Me.NoTransfer.Location = New System.Drawing.Point(12, 74)
        Me.NoTransfer.Name = "NoTransfer"
        Me.NoTransfer.Size = New System.Drawing.Size(260, 25)
        Me.NoTransfer.TabIndex = 2
        Me.NoTransfer.Text = "No transfer"
        '
        'CancelBtn
        '
        Me.CancelBtn.Location = New System.Drawing.Point(12, 105)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(260, 25)
        Me.CancelBtn.TabIndex = 3
        Me.CancelBtn.Text = "Cancel"
        '
        'AutoSendDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 142)
        Me.Controls.Add(Me.AutoTarget)
        Me.Controls.Add(Me.ManualTarget)
        Me.Controls.Add(Me.NoTransfer)
        Me.Controls.Add(Me.CancelBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AutoSendDialog"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Transfer options"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
