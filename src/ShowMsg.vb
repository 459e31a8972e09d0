' A form whose timer, on its first tick, disables the form and stops itself; its other handlers
' are empty.
Option Strict Off
Option Explicit On

Friend Class ShowMsg
	Inherits System.Windows.Forms.Form
	
	
    Private Sub Timer1_Timer()
    End Sub



    Private Sub OlItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OlItem.Click
    End Sub

    Private Sub msg_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles msg.Paint

    End Sub

    Private Sub ShowMsg_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

    End Sub

    Public Sub test()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabling keeps the form visible but blocks input to it and its controls; stopping the
        ' timer stops further ticks.
        Me.Enabled = False
        Me.Timer1.Stop()
    End Sub
End Class
