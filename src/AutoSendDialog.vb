Option Strict Off
Option Explicit On

''' <summary>
''' Asks how a sent mail is filed. Each button sets its flag, NoTransfer none, and closes the dialog.
''' </summary>
Friend Class AutoSendDialog
    ''' <summary>
    ''' Shared, so one setting turns the dfile trace lines on or off for every instance of the
    ''' dialog.
    ''' </summary>
    Public Shared bDebugMode As Boolean
    ''' <summary>
    ''' The three flags start False and this class never resets them, so a caller reads them after
    ''' the dialog closes, and a reused instance keeps earlier choices.
    ''' </summary>
    Public bAutoTarget As Boolean
    Public bManualTarget As Boolean
    Public bCancelBtnPressed As Boolean

    Private Sub AutoTarget_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AutoTarget.Click
        If bDebugMode Then dfile.WriteLine("AutoSendDialog: automatic target")
        bAutoTarget = True
        Me.Close()
    End Sub

    Private Sub ManualTarget_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ManualTarget.Click
        If bDebugMode Then dfile.WriteLine("AutoSendDialog: manual target")
        bManualTarget = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Leaves all three flags False, so a caller sees this choice only as the absence of the
    ''' others.
    ''' </summary>
    Private Sub NoTransfer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NoTransfer.Click
        If bDebugMode Then dfile.WriteLine("AutoSendDialog: no transfer")
        Me.Close()
    End Sub

    Private Sub CancelBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelBtn.Click
        If bDebugMode Then dfile.WriteLine("AutoSendDialog: cancel")
        bCancelBtnPressed = True
        Me.Close()
    End Sub
End Class
