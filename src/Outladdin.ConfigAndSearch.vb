' Handles two Outlook context-menu actions. The config action reloads settings with ReadIni and
' then shows ConfigFrm modally. The search action asks GetActiveOBSALIN which client is running
' and creates that client's automation object in the shared myObsalin field, recording the product
' name in ELOproduct. It then picks a search form, lets the user fill it in, and either minimizes
' the client or runs the search and reports an empty result or a timeout. When bDebugMode is on,
' each step is logged to dfile.
Partial Public Class Outladdin


    'This function calls Config-Dialog fron Outlook Context menu
    Public Sub objConfigButton_Click(ByRef CancelDefault As Boolean)
        If bDebugMode Then dfile.WriteLine("Show Dialog")
        ' Settings are reread on every click, before ShowDialog blocks until the form closes.
        ReadIni()
        ConfigFrm.ShowDialog()
    End Sub


    'This function searches for Mail in OBSALIN DMS
    Public Sub objSearchButton_Click(ByRef CancelDefault As Boolean)
        If bDebugMode Then dfile.WriteLine("Start Search")
        Dim myresult As Short
        Dim myEditResult As Short
        Dim sTargetWindow As Short
        Dim sMaskName As String
        Dim iShortHelp As Short
        If bDebugMode Then dfile.WriteLine("Call function GetActiveOBSALIN")
        sTargetWindow = GetActiveOBSALIN()
        If bDebugMode Then dfile.WriteLine("Call function CreateObsalinObject")
        ' Result 1 or 2 each select a product, and 0 aborts; any other value keeps whatever object
        ' myObsalin held from an earlier call.
        If sTargetWindow = 1 Then
            myObsalin = CreateObject(GetObsalinProgId("ELOprofessional"), "")
            ELOproduct = "ELOprofessional"
        End If
        If sTargetWindow = 2 Then
            myObsalin = CreateObject(GetObsalinProgId("ELOoffice"), "")
            ELOproduct = "ELOoffice"
        End If
        If sTargetWindow = 0 Then
            myresult = MsgBox(OL_StartOBSALIN, , OL_ObsalinSearch)
            Exit Sub
        End If
        ' The search is refused while the client reports an edit dialog already open
        ' (EditDlgActive = 1).
        If myObsalin.EditDlgActive = 1 Then
            MsgBox(sDlgActive, , "OBSALIN")
            Exit Sub
        End If
        ' An empty option 3 means no search form is configured, so the client's "Email" form is
        ' used. A form name that is not found (negative lookup) gives form 0.
        sMaskName = myObsalin.QueryOption(3)
        If sMaskName = "" Then
            If bDebugMode Then dfile.WriteLine("ObsalinMaskId=Search for Email mask")
            If myObsalin.LookupMaskName("Email") >= 0 Then
                iShortHelp = myObsalin.LookupMaskName("Email")
            Else
                iShortHelp = 0
            End If
        Else
            If bDebugMode Then dfile.WriteLine("OutlMask SearchMask= " + sMaskName)
            iShortHelp = myObsalin.LookupMaskName(sMaskName)
            If iShortHelp < 0 Then iShortHelp = 0
        End If
        myObsalin.PrepareObject(0, 0, iShortHelp)
        myEditResult = myObsalin.DoEditObjectEx(2, 0, 1)
        ' Result 2 only minimizes the client and 1 runs the search; any other result just returns
        ' focus to the Outlook explorer.
        If myEditResult = 2 Then
            myObsalin.ObsalinWindow("MINIMIZE")
        ElseIf myEditResult = 1 Then
            myObsalin.ObsalinWindow("NORMAL")
            myObsalin.BringToFront()
            myObsalin.SelectView(4)
            myresult = myObsalin.DoSearch()
            ' DoSearch returning 0 means no hits, and -2 is handled as a timeout, where answering
            ' Yes brings the client window back to the front.
            If myresult = 0 Then
                objOutlook.ActiveExplorer().Activate()
                MsgBox(sNothingFound, , "OBSALIN")
            End If
            If myresult = -2 Then
                objOutlook.ActiveExplorer().Activate()
                If MsgBox("TimeOut", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    myObsalin.ObsalinWindow("NORMAL")
                    myObsalin.BringToFront()
                End If
            End If
        Else
            objOutlook.ActiveExplorer().Activate()
        End If
    End Sub

End Class
