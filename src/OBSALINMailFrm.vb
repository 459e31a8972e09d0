''' <summary>
''' Disables the form's MailAbort button once it is clicked.
''' </summary>
Friend Class OBSALINMailFrm
	Private Sub MailAbort_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MailAbort.Click
		MailAbort.Enabled = False
	End Sub
End Class
