' Archives an Outlook mail, meeting, post or report item into the archive reached through
' myObsalin, either on the send path or, when bAutoSaveBtnClicked is set, as a save of the item
' selected in the explorer. The handler checks a registry AutoSend switch, an active user, the
' configured archive name and a selected view. It may let the user pick an automatic or manual
' target through AutoSendDialog, then confirms the configured target path with LookupIndex. It
' derives sender and recipient names from the item type and folder, resolves a mask id, and passes
' everything with a temp folder to SaveItem, optionally deleting the item afterwards.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Partial Public Class Outladdin

    ''' <summary>
    ''' Item is late-bound, so members such as Subject, Recipients and SenderName are resolved at
    ''' run time. Cancel is ByRef; setting it True tells the caller to stop the send, and that
    ''' happens only where the user chooses to cancel.
    ''' </summary>
    Private Sub objOutlook_ItemSend(Item As Object, ByRef Cancel As Boolean)
        Exit Sub
        Dim AutoSendDlg As AutoSendDialog
        Dim tFolder, myObsalinDest As String
        Dim ret As Integer
        Dim OSinfo As OSVERSIONINFO
        Dim TypeOfItem As String
        Dim arcId As Integer
        Dim activeUser As String
        Dim myObsalinMaskId As Integer

        OSinfo.dwBuildNumber = 0
        OSinfo.dwMajorVersion = 0
        OSinfo.dwMinorVersion = 0
        OSinfo.dwPlatformID = 0
        OSinfo.szCSDVersion = ""

        ' Get the current objects Outlook and Namespace. (requires reference
        ' to the MS Outlook 9.0 Object Library).
        objExpl = objOutlook.ActiveExplorer
        objNS = objOutlook.GetNamespace("MAPI")

        If bDebugMode Then
            dfile.WriteLine("In function objOutlook_ItemSend")
        End If

        If bDebugMode Then
            dfile.WriteLine("Item.Subject=" & Item.Subject)
        End If

        ' bDelItem is a class field. It is reset to True here and checked again at the end, after
        ' SaveItem, before any deletion.
        bDelItem = True

        ' The registry switch applies only to real sends. A manual save skips it entirely.
        If Not bAutoSaveBtnClicked Then
            If bDebugMode Then
                dfile.WriteLine("bAutoSaveBtnClicked = False")
            End If
            ' A non-empty per-user AutoSend value overrides the machine-wide one. In either hive
            ' only the value "1" continues; anything else, including a missing machine value, ends
            ' the handler and lets the item send unarchived.
            If GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "AutoSend") <> "" Then
                If GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "AutoSend") <> "1" Then
                    If bDebugMode Then
                        dfile.WriteLine("Autosend not activated")
                    End If
                    Exit Sub
                End If
            Else
                If GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "AutoSend") <> "1" Then
                    If bDebugMode Then
                        dfile.WriteLine("Autosend not activated")
                    End If
                    Exit Sub
                End If
            End If
        End If
        activeUser = GetActiveUser()

        If bDebugMode Then
            dfile.WriteLine("Active User =" & activeUser)
        End If

        ' With no active user the user may send anyway (OK leaves Cancel untouched) or stop the
        ' send (Cancel = True).
        If activeUser = "" Then
            If bDebugMode Then
                dfile.WriteLine("No active user")
            End If
            Dim answer As Integer = MsgBox(OL_ObsalinNotActivate & vbCrLf & OL_QuestionMsg, vbOKCancel Or vbMsgBoxSetForeground, OL_TransferDlgTitle)
            If answer = vbOK Then
                Exit Sub
            Else
                Cancel = True
                Exit Sub
            End If
        End If

        ' A mismatched archive only shows a message; Cancel is not set, so the mail is still sent,
        ' just not archived.
        If ConfigFrm.CheckArchive.CheckState = CheckState.Checked Then
            If myObsalin.GetArcName <> ConfigFrm.EmailArchive.Text Then
                MsgBox(OL_WrongArchive)
                Exit Sub
            End If
        End If

        ' Get selected view
        If bDebugMode Then
            dfile.WriteLine("Try to get the selected OBSALIN view")
        End If
        ' A negative result from SelectView(0) means no view is available and gets the same
        ' send-anyway-or-cancel prompt as a missing user.
        ret = myObsalin.SelectView(0)
        If ret < 0 Then
            If bDebugMode Then
                dfile.WriteLine("No view select")
            End If
            Dim answer As Integer = MsgBox(OL_ObsalinNotActivate & vbCrLf & OL_QuestionMsg, vbOKCancel Or vbMsgBoxSetForeground, OL_TransferDlgTitle)
            If answer = vbOK Then
                Exit Sub
            Else
                Cancel = True
                Exit Sub
            End If
        End If

        If bDebugMode Then
            dfile.WriteLine("OBSALIN view selected")
        End If

        ' arcId stays 0 unless a manual target is picked below, and that value goes unchanged into
        ' SaveItem.
        arcId = 0
        bManTarget = False

        ' The dialog appears only on real sends with the option checked. If the automatic target
        ' is chosen, none of the branches below match, and the code falls through with arcId = 0.
        If ConfigFrm.AutoSendShowDialog.CheckState = CheckState.Checked And Not bAutoSaveBtnClicked Then
            Dim DestId As Integer
            Dim ObjTypeEx As Short

            If bDebugMode Then
                dfile.WriteLine("AutoSendShowDialog.CheckState = 1 And bAutoSaveBtnClicked = False -> Show AutoSendDlg")
            End If

            AutoSendDlg = New AutoSendDialog()
            AutoSendDlg.Text = AutoSendDlgTitle
            AutoSendDlg.AutoTarget.Text = AutoSendDlgAutoTarget
            AutoSendDlg.ManualTarget.Text = AutoSendDlgManualTarget
            AutoSendDlg.NoTransfer.Text = AutoSendDlgNoTransfer
            AutoSendDlg.CancelBtn.Text = AutoSendDlgCanceled
            AutoSendDlg.ShowDialog()

            ' With neither target chosen and no cancel, the send proceeds without archiving.
            ' Pressing cancel stops the send instead.
            If Not AutoSendDlg.bAutoTarget And Not AutoSendDlg.bManualTarget And Not AutoSendDlg.bCancelBtnPressed Then
                AutoSendDlg.Close()
                Cancel = False
                Exit Sub
            ElseIf Not AutoSendDlg.bAutoTarget And Not AutoSendDlg.bManualTarget And AutoSendDlg.bCancelBtnPressed Then
                AutoSendDlg.Close()
                Cancel = True
                Exit Sub
            ElseIf AutoSendDlg.bManualTarget Then

                bManTarget = True

                If bDebugMode Then
                    dfile.WriteLine("Start DoSelArcTree")
                End If

                myObsalin.BringToFront()

                Dim bStartEntryFound As Boolean

                bStartEntryFound = False

                ' The archive tree can open at the entry currently selected in the archive, but
                ' only when the product, version and sTreeViewStart = "*" checks all pass.
                ' Otherwise the plain tree selection without a start entry is used.
                If (ELOproduct = "ELOprofessional") And myObsalin.Version >= 400243 And sTreeViewStart = "*" Then
                    ret = myObsalin.SelectView(0)
                    If ret = 1 Or ret = 2 Or ret = 4 Then
                        DestId = myObsalin.GetEntryId(-1)
                        If DestId > 0 Then
                            ' SaveObject(1) and SaveObject(2) are called around PrepareObjectEx.
                            ' Keep the pair together when changing this block.
                            myObsalin.SaveObject(1)
                            ObjTypeEx = myObsalin.PrepareObjectEx(DestId, 0, 0)
                            ' The PrepareObjectEx return value is discarded in favour of the
                            ' ObjTypeEx property. When that type is 254 or more, the start entry
                            ' becomes the entry's ObjMainParent.
                            ObjTypeEx = myObsalin.ObjTypeEx
                            If ObjTypeEx >= 254 Then
                                DestId = myObsalin.ObjMainParent
                            End If
                            myObsalin.SaveObject(2)
                            bStartEntryFound = True
                        End If
                    End If
                End If
                If bStartEntryFound Then
                    arcId = myObsalin.DoSelArcTreeEx(0, OL_MailSave, 1, 1, DestId)
                Else
                    arcId = myObsalin.DoSelArcTree(0, OL_MailSave, 1, 1)
                End If
                ' A zero result from the tree means nothing was picked. The handler exits without
                ' setting Cancel, so the mail still goes out.
                If arcId = 0 Then
                    AutoSendDlg.Close()
                    If bDebugMode Then
                        dfile.WriteLine("Return from DoSelArcTree = 0")
                    End If
                    Exit Sub
                End If
            End If
        End If

        If (myObsalin.Version >= 400176) And (ELOproduct = "ELOprofessional") Then

            If bDebugMode Then
                dfile.WriteLine("Version >= 400176 And ELOproduct = ELOprofessional")
            End If

            ' On a manual save the target path depends on whether the selected item's parent
            ' folder has the same name as the default Sent Items folder. The comparison is by name
            ' only, and Selection(1) needs at least one selected item.
            If Not (bAutoSaveBtnClicked) Then
                tFolder = ConfigFrm.AutoSendTarget.Text
            Else
                If objNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Name = objExpl.Selection(1).Parent.Name Then
                    tFolder = ConfigFrm.AutoSaveBtnTargetSended.Text
                Else
                    tFolder = ConfigFrm.AutoSaveBtnTarget.Text
                End If
            End If

            If bDebugMode Then
                dfile.WriteLine("Check target and rights")
            End If
            ' Semicolons in the configured path become the archive's delimiter, and one more
            ' delimiter is prefixed. With delimiter D, "Mail;Inbox" becomes "DMailDInbox".
            tFolder = Replace(tFolder, ";", myObsalin.LookupDelimiter)
            tFolder = myObsalin.LookupDelimiter & tFolder

            If bDebugMode Then
                dfile.WriteLine("Check target: " & tFolder)
            End If

            Dim targetId As Integer
            targetId = myObsalin.LookupIndex(tFolder)
            ' LookupIndex below 1 means the path does not exist. The user is told, and the handler
            ' exits with Cancel untouched.
            If targetId < 1 Then
                If bDebugMode Then
                    dfile.WriteLine("Target index not found")
                End If
                MsgBox(tFolder & vbCrLf & vbCrLf & NoObsalinTarget, , "OBSALIN")
                Exit Sub
            End If
        End If

        If bDebugMode Then
            dfile.WriteLine("Lookup TypeName")
        End If

        ' TypeName gives the COM class name of the late-bound item. Only the four names below go
        ' on to archiving; any other item type exits here and sends normally.
        TypeOfItem = TypeName(Item)

        If bDebugMode Then
            dfile.WriteLine("TypeName=" & TypeOfItem)
        End If

        ' Mail
        If TypeOfItem = "MailItem" Or TypeOfItem = "MeetingItem" Or TypeOfItem = "PostItem" Or TypeOfItem = "ReportItem" Then

            If bDebugMode Then
                dfile.WriteLine("TypeName ok")
            End If

            Err.Clear()

            If TypeOfItem = "ReportItem" Then
                myObsalinDest = "Outlook Report"
                If bDebugMode Then
                    dfile.WriteLine("myObsalinDest=Outlook Report")
                End If

                ' Report items have no usable sender or recipient here. The destination is a fixed
                ' label and the name is the current profile user.
                myObsalinName = objNS.CurrentUser.Name

                If bDebugMode Then
                    dfile.WriteLine("myObsalinName=" & myObsalinName)
                End If
            Else

                If bDebugMode Then
                    dfile.WriteLine("TypeName not ReportItem")
                End If

                If bAutoSaveBtnClicked Then

                    If bDebugMode Then
                        dfile.WriteLine("AutoSaveBtnClicked = true")
                    End If

                    If objNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Name = objExpl.Selection(1).Parent.Name Then

                        If bDebugMode Then
                            dfile.WriteLine("GetDefaultFolder(5) = objExpl.Selection.Parent.CurrentFolder")
                        End If

                        ' Val reads the leading number of the colour field, so "12 red" sets
                        ' DocKind to 12. An empty field leaves DocKind as it was.
                        If ConfigFrm.ColorSended.Text <> "" Then

                            If bDebugMode Then
                                dfile.WriteLine("Set color for sended mails")
                            End If

                            myObsalin.DocKind = Val(ConfigFrm.ColorSended.Text)
                        End If

                        ' For sent items the first recipient becomes the destination, with
                        ' apostrophes removed. With no recipients the UnKnown text is used, and a
                        ' blank sender name falls back to the current user.
                        If Item.Recipients.Count > 0 Then
                            myObsalinDest = Item.Recipients(1).Name
                            myObsalinDest = Replace(myObsalinDest, "'", "")
                        Else
                            myObsalinDest = UnKnown
                        End If

                        myObsalinName = Item.SenderName
                        If myObsalinName = "" Then
                            myObsalinName = objNS.CurrentUser.Name
                        End If
                        If bDebugMode Then
                            dfile.WriteLine("myObsalinName=" & myObsalinName)
                        End If
                    Else

                        If bDebugMode Then
                            dfile.WriteLine("GetDefaultFolder(5) <> objExpl.Selection.Parent.CurrentFolder")
                        End If

                        If ConfigFrm.ColorReceived.Text <> "" Then

                            If bDebugMode Then
                                dfile.WriteLine("Set color for received mails")
                            End If

                            myObsalin.DocKind = Val(ConfigFrm.ColorReceived.Text)

                            If bDebugMode Then
                                dfile.WriteLine("Color = " & ConfigFrm.ColorReceived.Text)
                            End If

                        End If

                        If bDebugMode Then
                            dfile.WriteLine("Get SenderName")
                        End If

                        ' Errors are suppressed while reading the sender properties. myObsalinDest
                        ' is preset to "" so that a failed read still ends as UnKnown rather than
                        ' keeping an older value.
                        On Error Resume Next
                        myObsalinDest = ""
                        myObsalinDest = Item.SenderName
                        If myObsalinDest = "" Then
                            myObsalinDest = UnKnown
                        End If

                        If bDebugMode Then
                            dfile.WriteLine("MyObsalinDest = " & myObsalinDest)
                        End If

                        myObsalinName = Item.ReceivedByName
                        If myObsalinName = "" Then
                            myObsalinName = objNS.CurrentUser.Name
                        End If
                        If bDebugMode Then
                            dfile.WriteLine("myObsalinName=" & myObsalinName)
                        End If
                        ' Normal error handling is restored before leaving the received-item
                        ' branch.
                        On Error GoTo 0
                    End If
                Else
                    ' On a real send, the first recipient is the destination and the current user
                    ' is the name. objRec(1) assumes the mail has at least one recipient.
                    Dim objRec As Object
                    objRec = Item.Recipients

                    If bDebugMode Then
                        dfile.WriteLine("Access to Recipients allowed")
                    End If

                    On Error GoTo 0

                    myObsalinDest = objRec(1).Name
                    myObsalinDest = Replace(myObsalinDest, "'", "")

                    myObsalinName = objNS.CurrentUser.Name

                    If bDebugMode Then
                        dfile.WriteLine("myObsalinDest=" & myObsalinDest)
                    End If
                End If
            End If
        Else
            'nothing to transfer
            If bDebugMode Then
                dfile.WriteLine("Nothing to transfer -> Exit")
            End If
            Exit Sub
        End If

        If bDebugMode Then
            dfile.WriteLine("GetTempPathA")
        End If

        ' The buffer is 255 null characters, but the API is told 250, so at least five nulls
        ' always remain. Left then cuts at the first null. If "C:\Temp\" is written, the first
        ' null is at position 9 and 8 characters are kept.
        tFolder = New String(Chr(0), 255)
        ret = GetTempPathA(250, tFolder)
        tFolder = Left(tFolder, InStr(tFolder, vbNullChar) - 1)

        If bDebugMode Then
            dfile.WriteLine("tFolder=" & tFolder)
        End If

        Dim tMask As String

        ' QueryOption(3) supplies a mask name. An empty name gives mask id 0; otherwise
        ' LookupMaskName converts the name to an id.
        tMask = myObsalin.QueryOption(3)
        If tMask = "" Then
            myObsalinMaskId = 0
        Else
            myObsalinMaskId = myObsalin.LookupMaskName(tMask)
        End If

        If bDebugMode Then
            dfile.WriteLine("obsalinMaskId=" & Str(myObsalinMaskId))
        End If

        OSinfo.dwOSVersionInfoSize = Len(OSinfo)

        If bDebugMode Then
            dfile.WriteLine("Call function SaveItem")
        End If

        ' tFolder now holds the temp path, not the archive target checked earlier. arcId is
        ' non-zero only after a manual tree selection.
        Call SaveItem(OutlMode, myObsalinMaskId, tFolder, Item, arcId, myObsalinName, myObsalinDest)

        If bDebugMode Then
            dfile.WriteLine("Return from SaveItem")
        End If

        If bDebugMode Then
            dfile.WriteLine("Goto End")
        End If

        GoTo L2

        ret = MsgBox(OL_TransferToArchive, , "OBSALIN")

L2:

        ' CheckState is combined with a Boolean by bitwise And. Checked (1) And True (-1) gives 1,
        ' which counts as true, and Unchecked gives 0. So deletion applies only to manual saves
        ' with the option enabled.
        If ConfigFrm.DeleteSavedDocuments.CheckState And bAutoSaveBtnClicked Then

            If bDebugMode Then
                dfile.WriteLine("Delete Document")
            End If

            If bDelItem Then

                If bDebugMode Then
                    dfile.WriteLine("bDelItem = True")
                End If

                ' In OutlMode 4 the user confirms the deletion. In every other mode the item is
                ' deleted without asking.
                If OutlMode = 4 Then

                    If bDebugMode Then
                        dfile.WriteLine("Only attachment, ask for deleting")
                    End If

                    If MsgBox(Item.Subject & vbCrLf & vbCrLf & OL_AskToDelete, MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, OL_ObsalinArchiveTransfer) = vbYes Then
                        Item.Delete()
                    End If

                Else

                    If bDebugMode Then
                        dfile.WriteLine("Delete item")
                    End If

                    Item.Delete()
                End If
            End If
        End If

        If bDebugMode Then
            dfile.WriteLine("End function objOutlook_ItemSend")
        End If

    End Sub

End Class
