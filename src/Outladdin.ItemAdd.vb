' Handles the ItemAdd event of the watched Outlook item collection and archives the added item
' through myObsalin; the same routine also runs when bAutoSaveBtnClicked is set. Before saving, it
' passes a series of gates in order: the registry AutoSend value, an active user, the configured
' archive name, a selected view, an optional target dialog and a lookup of the configured target
' path. Each failed gate exits, silently or after a message box. It then classifies the item by
' TypeName, derives the destination and name strings, gets the temp path and mask id, and hands
' everything to SaveItem. Afterwards it may delete the item. State is shared through class-level
' fields such as bAutoSaveBtnClicked, bDelItem, bManTarget, myObsalinName, OutlMode, ConfigFrm and
' the dfile debug log.
Option Strict Off
Option Explicit On

Imports stdole
Imports System
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Microsoft.Office.Interop

Partial Public Class Outladdin

#Region "Definition items"
    ''' <summary>
    ''' Every Exit Sub before the delete step at the end leaves the Outlook item where it is, so a
    ''' failed gate never loses mail.
    ''' </summary>
    Private Sub objMailItems_ItemAdd(ByVal Item As Object) Handles objMailItems.ItemAdd
        Dim osinfo As OSVERSIONINFO
        Dim bStartEntryFound As Boolean
        Dim nResult As Integer
        Dim obsalinEntry As Integer
        Dim MyObsalinDest As String
        Dim obsalinMaskId As Integer
        Dim myTypeName As String
        Dim dlg As AutoSendDialog
        Dim rec As Object
        Dim sTargetA As String
        Dim objType As Short
        Dim tFolder As String

        ' The structure is cleared here, and its size field is only filled in just before SaveItem
        ' is called.
        osinfo.dwBuildNumber = 0
        osinfo.dwMajorVersion = 0
        osinfo.dwMinorVersion = 0
        osinfo.dwPlatformID = 0
        osinfo.szCSDVersion = ""

        ' Both are refreshed on every event. The button path later reads
        ' objExpl.Selection.Item(1), so at least one item must be selected in the active explorer
        ' at that point.
        objExpl = objOutlook.ActiveExplorer
        objNS = objOutlook.GetNamespace("MAPI")
        If bDebugMode Then dfile.WriteLine("In function objMailItems_ItemAdd")

        If bDebugMode Then dfile.WriteLine("Item.Subject=" & Item.Subject)

        ' Reset for each item so a value left over from an earlier run does not carry over; the
        ' delete step reads it only after SaveItem returns.
        bDelItem = True
        If bAutoSaveBtnClicked = False Then
            If bDebugMode Then dfile.WriteLine("bAutoSaveBtnClicked = False")
            ' The per-user AutoSend value wins whenever it is non-empty, and the machine-wide
            ' value is read only when it is empty. Either way
            ' only "1" lets an item added to the watched folder through, while the button path
            ' skips this check entirely.
            If GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "AutoSend") <> "" Then
                If GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "AutoSend") <> "1" Then
                    If bDebugMode Then dfile.WriteLine("Autosend not activated")
                    Exit Sub
                End If
            Else
                If GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ELOoutl", "AutoSend") <> "1" Then

                    If bDebugMode Then dfile.WriteLine("Autosend not activated")
                    Exit Sub
                End If
            End If
        End If
        '' Activate OBSALIN
        Do
            ' Retries until GetActiveUser returns a non-empty name. OK in the message box tries
            ' again, and any other answer abandons the item.
            sTargetA = GetActiveUser()
            If bDebugMode Then dfile.WriteLine("Active User =" & sTargetA)
            If sTargetA = "" Then
                If bDebugMode Then dfile.WriteLine("No active user")
                nResult = MsgBox(OL_ObsalinNotActivate & vbNewLine & OL_QuestionMsg1, MsgBoxStyle.MsgBoxSetForeground + MsgBoxStyle.OkCancel, OL_TransferDlgTitle)
                If nResult <> vbOK Then
                    Exit Sub
                End If
            Else
                Exit Do
            End If
        Loop
        ' Runs only when CheckArchive is ticked, and compares the archive name as an exact string
        ' against the EmailArchive text.
        If ConfigFrm.CheckArchive.CheckState = CheckState.Checked Then
            If myObsalin.GetArcName <> ConfigFrm.EmailArchive.Text Then
                MsgBox(OL_WrongArchive)
                Exit Sub
            End If
        End If

        Do
            If bDebugMode Then dfile.WriteLine("Try to get the selected OBSALIN view")
            ' Same retry pattern as the user check: a negative SelectView result counts as no
            ' view, and only OK repeats the attempt.
            nResult = myObsalin.SelectView(0)
            If nResult < 0 Then
                If bDebugMode Then dfile.WriteLine("No view select")
                nResult = MsgBox(OL_ObsalinNotActivate & vbNewLine & OL_QuestionMsg1, MsgBoxStyle.MsgBoxSetForeground + MsgBoxStyle.OkCancel, OL_TransferDlgTitle)
                If nResult <> vbOK Then
                    Exit Sub
                End If
            Else
                Exit Do
            End If
        Loop

        If bDebugMode Then dfile.WriteLine("OBSALIN view selected")
        ' obsalinEntry stays 0 unless a manual target is picked below. It is passed to SaveItem as
        ' is, so the automatic-target and no-dialog paths always hand over 0.
        obsalinEntry = 0
        bManTarget = False
        ' The dialog appears only on the folder-event path when AutoSendShowDialog is ticked
        ' (CheckState 1). The button path never shows it.
        If ConfigFrm.AutoSendShowDialog.CheckState = 1 And bAutoSaveBtnClicked = False Then
            If bDebugMode Then dfile.WriteLine("AutoSendShowDialog.CheckState = 1 And bAutoSaveBtnClicked = False -> ShowAutoSendDialog in function objMailItems_ItemAdd")
            dlg = New AutoSendDialog
            If bDebugMode Then dfile.WriteLine("Set dlg.Text")
            dlg.Text = AutoSendDlgTitle
            If bDebugMode Then dfile.WriteLine("Set del.AutoTarget.Text")
            dlg.AutoTarget.Text = AutoSendDlgAutoTarget
            If bDebugMode Then dfile.WriteLine("Set dlg.ManualTarget.Text")
            dlg.ManualTarget.Text = AutoSendDlgManualTarget
            If bDebugMode Then dfile.WriteLine("Set dlg.NoTransfer.Text")
            dlg.NoTransfer.Text = AutoSendDlgNoTransfer
            If bDebugMode Then dfile.WriteLine("Set dlg.CancelBtn.Text")
            dlg.CancelBtn.Text = AutoSendDlgCanceled
            If bDebugMode Then dfile.WriteLine("Show dialog now")
            dlg.ShowDialog()
            If bDebugMode Then dfile.WriteLine("Leave the dialog")
            ' Together with the next check, this aborts on both cancel states whenever neither
            ' target option was chosen. Choosing the automatic target falls through with
            ' obsalinEntry still 0.
            If dlg.bAutoTarget = False And dlg.bManualTarget = False And dlg.bCancelBtnPressed = False Then
                If bDebugMode Then dfile.WriteLine("dlg.bAutoTarget = False And dlg.bManualTarget = False And dlg.bCancelBtnPressed = False -> Exit function")
                dlg.Close()
                Exit Sub
            End If
            If dlg.bAutoTarget = False And dlg.bManualTarget = False And dlg.bCancelBtnPressed = True Then
                If bDebugMode Then dfile.WriteLine("dlg.bAutoTarget = False And dlg.bManualTarget = False And dlg.bCancelBtnPressed = True -> Exit function")
                dlg.Close()
                Exit Sub
            End If
            If dlg.bManualTarget = True Then
                If bDebugMode Then dfile.WriteLine("bManTarget = True")
                bManTarget = True
                If bDebugMode Then dfile.WriteLine("Start DoSelArcTree")

                ' The archive window is brought forward so the tree selection shown next is
                ' visible to the user.
                myObsalin.BringToFront()

                bStartEntryFound = False
                ' A preselected start entry is tried only when all three conditions hold: the
                ' ELOproduct string, the version threshold and sTreeViewStart equal to "*". The
                ' view must report 1, 2 or 4, and the current entry id must be positive.
                If ELOproduct = "ELOprofessional" And myObsalin.Version >= 400243 And sTreeViewStart = "*" Then

                    nResult = myObsalin.SelectView(0)
                    If nResult = 1 Or nResult = 2 Or nResult = 4 Then
                        obsalinEntry = myObsalin.GetEntryId(-1)
                        If obsalinEntry > 0 Then
                            ' SaveObject(1) and SaveObject(2) bracket the PrepareObjectEx call;
                            ' keep that pairing if steps are added between them.
                            myObsalin.SaveObject(1)
                            objType = myObsalin.PrepareObjectEx(obsalinEntry, 0, 0)
                            ' The type is read back from ObjTypeEx, so the value returned by
                            ' PrepareObjectEx is overwritten and plays no part in the test that
                            ' follows.
                            objType = myObsalin.ObjTypeEx
                            If objType >= 254 Then
                                ' Das Objekt ist kein Ordner; es wird in den Hauptordner gewechselt
                                obsalinEntry = myObsalin.ObjMainParent
                            End If
                            myObsalin.SaveObject(2)
                            bStartEntryFound = True
                        End If
                    End If
                End If
                ' With a start entry found, the tree opens on that entry; otherwise the plain
                ' selection call is used.
                If bStartEntryFound Then
                    obsalinEntry = myObsalin.DoSelArcTreeEx(0, OL_MailSave, 1, 1, obsalinEntry)
                Else
                    obsalinEntry = myObsalin.DoSelArcTree(0, OL_MailSave, 1, 1)
                End If
                ' A return of 0 is treated as a cancelled selection and stops the transfer.
                If obsalinEntry = 0 Then
                    dlg.Close()
                    If bDebugMode Then dfile.WriteLine("Return from DoSelArcTree = 0")
                    Exit Sub
                End If
            End If

            dlg = Nothing
        End If

        ' The target check applies only for this product string at or above the version threshold.
        ' Other setups skip straight to the item type test.
        If myObsalin.Version >= 400176 And ELOproduct = "ELOprofessional" Then
            If bDebugMode Then dfile.WriteLine("Version >= 400176 And ELOproduct = ELOprofessional")
            If bAutoSaveBtnClicked = False Then
                sTargetA = ConfigFrm.AutoSendTarget.Text
            Else
                ' Sent versus received is decided by comparing folder names only: the selected
                ' item's parent folder name against the default Sent Items folder name.
                If objNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Name = objExpl.Selection.Item(1).Parent.Name Then
                    sTargetA = ConfigFrm.AutoSaveBtnTargetSended.Text
                Else
                    sTargetA = ConfigFrm.AutoSaveBtnTarget.Text
                End If
            End If
            ' Check if target exists
            If bDebugMode Then dfile.WriteLine("Check target and rights")
            ' Semicolons in the configured path become the archive's delimiter, and one delimiter
            ' is prefixed. With delimiter D, "Mail;Customers" becomes "DMailDCustomers".
            sTargetA = Replace(sTargetA, ";", myObsalin.LookupDelimiter)
            sTargetA = myObsalin.LookupDelimiter & sTargetA
            If bDebugMode Then dfile.WriteLine("Check target: " & sTargetA)
            nResult = myObsalin.LookupIndex(sTargetA)
            ' Any index below 1 counts as not found. The message shows the converted path, and the
            ' item is not archived.
            If nResult < 1 Then
                If bDebugMode Then dfile.WriteLine("Target index not found")
                MsgBox(sTargetA & vbCrLf & vbCrLf & NoObsalinTarget, MsgBoxStyle.OkOnly, "OBSALIN")
                Exit Sub
            End If
        End If

        If bDebugMode Then dfile.WriteLine("Lookup TypeName")

        ' TypeName returns the COM type name. Only the four names below go on; any other item type
        ' exits at the Else branch.
        myTypeName = TypeName(Item)
        If bDebugMode Then dfile.WriteLine("TypeName=" & myTypeName)

        If myTypeName = "MailItem" Or myTypeName = "MeetingItem" Or myTypeName = "PostItem" Or myTypeName = "ReportItem" Then
            If bDebugMode Then dfile.WriteLine("TypeName ok")
            Err.Clear()

            ' Reports get a fixed destination text, and the current profile user as name.
            If myTypeName = "ReportItem" Then
                MyObsalinDest = "Outlook Report"
                If bDebugMode Then dfile.WriteLine("myObsalinDest=Outlook Report")
                myObsalinName = objNS.CurrentUser.Name
                If bDebugMode Then dfile.WriteLine("myObsalinName=" & myObsalinName)
            Else
                ' Mail send or receive
                If bDebugMode Then dfile.WriteLine("TypeName not ReportItem")
                If bAutoSaveBtnClicked = True Then
                    ' If an user clicked the button to automatically save a document, it could only be an sended mail
                    If bDebugMode Then dfile.WriteLine("AutoSaveBtnClicked = true")
                    If objNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Name = objExpl.Selection.Item(1).Parent.Name Then
                        ' Folder = Sended items
                        If bDebugMode Then dfile.WriteLine("GetDefaultFolder(5) = objExpl.Selection.Parent.CurrentFolder")

                        ' Val reads the leading number of the text, so "12abc" sets 12 and text
                        ' with no leading digits sets 0. An empty field leaves DocKind unchanged.
                        If ConfigFrm.ColorSended.Text <> "" Then
                            If bDebugMode Then dfile.WriteLine("Set color for sended mails")
                            myObsalin.DocKind = Val(ConfigFrm.ColorSended.Text)
                        End If


                        ' A post item has no recipients.
                        If TypeName(Item) <> "PostItem" AndAlso Item.Recipients.Count > 0 Then
                            MyObsalinDest = Item.Recipients(1).Name
                            ' Apostrophes are removed, e.g. "Smith's Office" becomes "Smiths
                            ' Office".
                            MyObsalinDest = Replace(MyObsalinDest, "'", "")
                        Else
                            MyObsalinDest = UnKnown
                        End If

                        ' For sent mail the sender is the name, falling back to the profile user
                        ' when empty.
                        myObsalinName = Item.SenderName
                        If myObsalinName = "" Then
                            myObsalinName = objNS.CurrentUser.Name
                        End If
                        If bDebugMode Then dfile.WriteLine("myObsalinName=" & myObsalinName)
                    Else
                        ' Folder <> Sended items
                        If bDebugMode Then dfile.WriteLine("GetDefaultFolder(5) <> objExpl.Selection.Parent.CurrentFolder")

                        If ConfigFrm.ColorReceived.Text <> "" Then
                            If bDebugMode Then dfile.WriteLine("Set color for received mails")
                            myObsalin.DocKind = Val(ConfigFrm.ColorReceived.Text)
                            If bDebugMode Then dfile.WriteLine("Color = " & ConfigFrm.ColorReceived.Text)
                        End If

                        If bDebugMode Then dfile.WriteLine("Get SenderName")
                        ' Errors while reading sender fields are ignored here; MyObsalinDest and
                        ' myObsalinName are preset to "" so a failed read falls back to UnKnown or to
                        ' the current user.
                        On Error Resume Next
                        MyObsalinDest = ""
                        ' In this received branch the roles are swapped compared with the sent
                        ' branch: the sender becomes the destination and ReceivedByName becomes
                        ' the name.
                        MyObsalinDest = Item.SenderName
                        If MyObsalinDest = "" Then
                            MyObsalinDest = UnKnown
                        End If
                        If bDebugMode Then dfile.WriteLine("MyObsalinDest = " & MyObsalinDest)
                        myObsalinName = ""
                        myObsalinName = Item.ReceivedByName
                        If myObsalinName = "" Then
                            myObsalinName = objNS.CurrentUser.Name
                        End If
                        If bDebugMode Then dfile.WriteLine("myObsalinName=" & myObsalinName)
                        On Error GoTo 0
                    End If
                Else
                    ' No click on the autosave button
                    ' It can be an sended or received mail
                    ' A post item has no Recipients, so rec stays Nothing.
                    On Error Resume Next
                    rec = Item.Recipients
                    If bDebugMode Then dfile.WriteLine("Access to Recipients allowed")
                    ' Normal error handling is restored right away, so failures after the
                    ' Recipients read are raised again.
                    On Error GoTo 0

                    ' On the folder-event path the first recipient is used as destination and the
                    ' profile user as name, for sent and received mail alike. Without a recipient
                    ' the destination is UnKnown.
                    If rec Is Nothing OrElse rec.Count = 0 Then
                        MyObsalinDest = UnKnown
                    Else
                        MyObsalinDest = rec(1).Name
                    End If
                    ' The removal also runs on UnKnown, so that text must not rely on apostrophes.
                    MyObsalinDest = Replace(MyObsalinDest, "'", "")

                    myObsalinName = objNS.CurrentUser.Name
                    If bDebugMode Then dfile.WriteLine("myObsalinDest=" & MyObsalinDest)
                End If
            End If
        Else
            ' No item for transfer
            If bDebugMode Then dfile.WriteLine("Nothing to transfer -> Exit")
            Exit Sub
        End If

        If bDebugMode Then dfile.WriteLine("GetTempPathA")
        ' A buffer of 255 null characters is passed with a stated length of 250. The result is cut
        ' at the first null: a path "C:\Temp\" of 8 characters puts the null at position 9, and
        ' Left keeps 8 characters.
        tFolder = New String(Chr(0), 255)
        nResult = GetTempPathA(250, tFolder)
        tFolder = Left(tFolder, InStr(tFolder, Chr(0)) - 1)
        If bDebugMode Then dfile.WriteLine("tFolder=" & tFolder)

        ' The option text is used as a mask name. An empty option selects mask id 0 without a
        ' lookup.
        sTargetA = myObsalin.QueryOption(3)
        If sTargetA = "" Then
            obsalinMaskId = 0
        Else
            obsalinMaskId = myObsalin.LookupMaskName(sTargetA)
        End If
        If bDebugMode Then dfile.WriteLine("obsalinMaskId=" & Str(obsalinMaskId))
        osinfo.dwOSVersionInfoSize = Len(osinfo)

        If bDebugMode Then dfile.WriteLine("Call function SaveItem")
        ' All values derived above are passed in this order. OutlMode is class-level state that
        ' SaveItem receives and that the delete step below tests again.
        SaveItem(OutlMode, obsalinMaskId, tFolder, Item, obsalinEntry, myObsalinName, MyObsalinDest)
        If bDebugMode Then dfile.WriteLine("Return from SaveItem")

        If bDebugMode Then dfile.WriteLine("Goto End")

        ' CheckState is combined bitwise with the Boolean. Checked (1) And True (-1) gives 1 and
        ' Indeterminate (2) gives 2, both non-zero, while any value And False gives 0. Deletion
        ' therefore happens only on the button path.
        If ConfigFrm.DeleteSavedDocuments.CheckState And bAutoSaveBtnClicked = True Then
            If bDebugMode Then dfile.WriteLine("Delete Document")
            If bDelItem = True Then
                If bDebugMode Then dfile.WriteLine("bDelItem = True")

                ' In OutlMode 4 the user confirms each deletion; answering No keeps the item in
                ' Outlook.
                If OutlMode = 4 Then
                    If bDebugMode Then dfile.WriteLine("Only attachment, ask for deleting")
                    If MsgBox(Item.Subject & vbCrLf & vbCrLf & OL_AskToDelete, MsgBoxStyle.MsgBoxSetForeground + MsgBoxStyle.YesNo, OL_ObsalinArchiveTransfer) = MsgBoxResult.Yes Then
                        Item.Delete()
                    End If
                Else
                    If bDebugMode Then dfile.WriteLine("Delete item")
                    Item.Delete()
                End If
            End If
        End If
        If bDebugMode Then dfile.WriteLine("End function objMailItems_ItemAdd")


    End Sub
#End Region


End Class
