' Archives the Outlook items selected in the active explorer through a COM archive client when the
' toolbar button is clicked. The handler reads options from the registry and the settings form,
' creates the client object, and fixes a target entry from a tree dialog or from the client's
' current view. It then loops over a selection of at most 200 items. Items are saved to one reused
' temp file, given a short name, memo, date and index fields, and filed to the postbox. Depending
' on OutlMode and ViewNo, they are then moved into the archive together with their attachments.
' Control runs through GoTo labels, and once the lock time has been lowered every way out passes
' EXIT_SUB, which restores it.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop.Outlook
Imports System.IO
Imports stdole
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Partial Public Class Outladdin

    ''' <summary>
    ''' The handler runs in one pass through a long body joined by GoTo labels. myObsalin,
    ''' ELOproduct, OutlMode, bDelItem, objExpl and ReciListSmtp are assigned here but declared
    ''' outside the method, so their values remain after the click ends. Everything else is local
    ''' and starts afresh on each click.
    ''' </summary>
    Sub objCBButton_Click(ByRef CancelDefault As Boolean)
        Dim MainObjId As Integer
        Dim ViewNo, x, DestId, ProductIs As Integer
        ' The fields start at zero and an empty service pack string, so the structure holds
        ' defined values even when the later GetVersionEx call fails under Resume Next.
        Dim osinfo As OSVERSIONINFO
        osinfo.dwBuildNumber = 0
        osinfo.dwMajorVersion = 0
        osinfo.dwMinorVersion = 0
        osinfo.dwPlatformID = 0
        osinfo.szCSDVersion = ""
        Dim ObjType As Integer
        Dim MailExt As String
        Dim m As Short
        Dim mi As Integer
        Dim i As Integer
        Dim DelayCount As Integer
        Dim TempPath As String
        Dim TempPath1 As String
        Dim DefaultPrinter As String
        Dim Attachs As Object
        Dim ReciList As String
        Dim GuidStr As String
        Dim MessageName As String
        Dim Mask As Integer
        Dim RegEmpty As String
        Dim PropName As String
        Dim NewText As String
        Dim PrintMode As String
        Dim PrintModeGrp As String
        Dim curBodyFormat As Integer
        Dim SelCount As Integer
        Dim myTypeName As String
        Dim objOutlSel As Object
        Dim sObjShort As String
        Dim p As Integer
        Dim MyItem As Object
        Dim MyAtt As Object
        Dim AttName As String
        Dim TimeDatum As String
        Dim FileObjId As Boolean
        Dim AttCount As Short
        Dim MyReci As Object
        Dim APIres As Integer
        Dim OutlType As Object
        Dim ActualDate As Object
        ' PostBoxDir and PrintFile start empty. PostBoxDir stays empty when no client is found.
        ' PrintFile is set only in the print modes 5 to 7, yet it appears in every postbox error
        ' message, where it then shows as empty.
        Dim PostBoxDir As String = ""
        Dim PrintFile As String = ""
        Dim QueryReg As Boolean
        Dim bStartEntryFound As Boolean
        Dim MinDocLevelParent As Integer
        Dim myPA As PropertyAccessor
        Dim PostBoxId As Integer
        Dim PostBoxId2 As Integer
        Dim TransferRes As Integer

        ' For an OutlMode with no case in the Select below, MailExt stays empty and the temp file
        ' becomes TempPath plus OutlookItem. with nothing after the dot.
        OutlType = ""
        MailExt = ""
        ' The explorer is fetched anew on every click. When Outlook has none, the TypeName check
        ' further down sends the whole transfer past its Else branch.
        objExpl = objOutlook.ActiveExplorer

        If bDebugMode Then dfile.WriteLine("objCBButton_Click")
        ' OutlMode defaults to 1 for this click and is overwritten from the registry only when a
        ' client was found.
        OutlMode = 1

        If bDebugMode Then dfile.WriteLine("bDelTempFile = True")
        ' bDelItem starts True and is set True again at the top of each loop pass. Failed postbox
        ' or archive steps clear it, and that is what keeps the item out of the delete step at the
        ' end of the pass.
        bDelItem = True

        ' From here a failing call no longer stops the handler; execution moves to the next
        ' statement and Err keeps the error. The code inspects Err only at chosen points, such as
        ' after the temp file delete and the SaveAs. Later On Error GoTo lines narrow this for the
        ' selection count, the recipients and the attachment loops.
        On Error Resume Next
        ' RegEmpty is cleared before each registry read, so a read that raises an error, skipped
        ' by Resume Next, leaves an empty string instead of the previous value.
        RegEmpty = ""
        ' The user value wins, and the machine value is read only when the user value is empty.
        RegEmpty = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ObsalinOutl", "QueryDest").ToString

        If RegEmpty <> "" Then
            ' Only 0, n or N turns the destination query off. Any other text, such as 1, y or Yes,
            ' turns it on.
            If (RegEmpty = "0") Or (RegEmpty = "n") Or (RegEmpty = "N") Then
                If bDebugMode Then dfile.WriteLine("CU QueryReg=FALSE")
                QueryReg = False
            Else
                QueryReg = True
            End If
        Else
            ' The machine value is tested without an empty check, so when both keys are empty
            ' QueryReg ends up True.
            RegEmpty = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ObsalinOutl", "QueryDest").ToString
            If (RegEmpty = "0") Or (RegEmpty = "n") Or (RegEmpty = "N") Then
                If bDebugMode Then dfile.WriteLine("LM QueryReg=FALSE")
                QueryReg = False
            Else
                QueryReg = True
            End If
        End If

        'Search for active OBSALIN
        If bDebugMode Then dfile.WriteLine("Call function GetActiveOBSALIN")
        ' ProductIs selects the client. 1 creates the ELOprofessional object and reads its Syslog path
        ' under Obsalin32.1. 2 does the same for ELOoffice under Obsalin32.2. 0 leaves myObsalin unset and
        ' PostBoxDir empty.
        ProductIs = GetActiveOBSALIN

        'Creating OBSALIN OLE object
        If bDebugMode Then dfile.WriteLine("Call function CreateObsalinObject")

        ' Each branch creates the client through its ProgId and stores the product text in
        ' ELOproduct, which all later version checks compare against. It also reads the Syslog
        ' path, which becomes PostBoxDir for the script lookup below.
        If ProductIs = 1 Then
            myObsalin = CreateObject(GetObsalinProgId("ELOprofessional"))
            ELOproduct = "ELOprofessional"
            PostBoxDir = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\Obsalin32.1\Options", "Syslog").ToString
        End If
        If ProductIs = 2 Then
            myObsalin = CreateObject(GetObsalinProgId("ELOoffice"))
            ELOproduct = "ELOoffice"
            PostBoxDir = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\Obsalin32.2\Options", "Syslog").ToString
        End If

        ' Only with CheckArchive checked is a missing client, or an archive name other than
        ' EmailArchive.Text, a reason to stop. Without it a missing client reaches the OL_StartOBSALIN
        ' message below.
        If ConfigFrm.CheckArchive.CheckState = 1 Then
            If myObsalin Is Nothing Then
                MsgBox(OL_ObsalinNotActivate, MsgBoxStyle.MsgBoxSetForeground, OL_TransferDlgTitle)
                GoTo EXIT_SUB
            End If

            ' GetArcName is compared as text with the archive name on the settings form. A
            ' mismatch stops the click before any item is touched.
            If myObsalin.GetArcName().ToString <> ConfigFrm.EmailArchive.Text Then
                MsgBox(OL_WrongArchive)
                GoTo EXIT_SUB
            End If
        End If

        'fix for "outlglob" bug
        If (InStrRev(PostBoxDir, "\") <> Len(PostBoxDir)) Then
            ' Ensures the trailing backslash that the OBSALINScripts path below relies on. An empty
            ' PostBoxDir stays empty, since InStrRev and Len both give 0.
            PostBoxDir = PostBoxDir & "\"
        End If

        If bDebugMode Then dfile.WriteLine("PostBoxDir = " & PostBoxDir)
        If bDebugMode Then dfile.WriteLine("ELOproduct = " & ELOproduct)

        ' Without a client only the start message is shown. Control then leaves the If and runs
        ' through EXIT_SUB.
        If ProductIs = 0 Then
            x = MsgBox(OL_StartOBSALIN, , OL_TransferDlgTitle)
        Else
            'If OBSALIN runs try to run script OBSALIN_MAILBTNCLICK
            ' NOTE: running that script is only necessary when addin is looking into a folder selected by OBSALIN
            ' e.g. in iniadmin, create a desktop button to let the username select a folder, and a script which
            ' writes the path to somewhere readable to OBSALIN
            myObsalin.RunObsalinScript("OBSALIN_MAILBTNCLICK")

            'Get OutlMode value from registry
            RegEmpty = ""
            ' OutlMode follows the same user-then-machine order as QueryDest. A stored 0 means
            ' mode 1, and any other text is assigned to OutlMode unchanged, so a stored 7 selects
            ' print mode 7.
            RegEmpty = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ObsalinOutl", "OutlMode").ToString

            If RegEmpty <> "" Then
                If RegEmpty = "0" Then
                    If bDebugMode Then dfile.WriteLine("OutlMode from Registry -> No entry -> OutlMode=1")
                    OutlMode = 1
                Else
                    OutlMode = RegEmpty
                    If bDebugMode Then dfile.WriteLine("OutlMode from Registry=" & OutlMode)
                End If
            Else
                ' As with QueryDest, the machine value is used without an empty check.
                RegEmpty = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\OBSALIN Digital\ObsalinOutl", "OutlMode").ToString
                If RegEmpty = "0" Then
                    If bDebugMode Then dfile.WriteLine("OutlMode from Registry -> No entry -> OutlMode=1")
                    OutlMode = 1
                Else
                    OutlMode = RegEmpty
                    If bDebugMode Then dfile.WriteLine("OutlMode from Registry=" & OutlMode)
                End If
            End If
            If bDebugMode Then dfile.WriteLine("ELOproduct = " & ELOproduct)

            ' Len of the structure gives its size, which GetVersionEx needs in dwOSVersionInfoSize
            ' before it fills the other fields.
            osinfo.dwOSVersionInfoSize = Len(osinfo)

            GetVersionEx(osinfo)

            ' Platform ids below 2 are the Win32 values for non-NT systems. On those, the print
            ' modes 5, 6 and 7 are refused before any view or item is touched.
            If (osinfo.dwPlatformID < 2) And ((OutlMode = 5) Or (OutlMode = 6) Or (OutlMode = 7)) Then
                MsgBox(OL_OnlyForWinNT)
                GoTo EXIT_SUB
            End If

            'Select OBSALIN view
            ViewNo = myObsalin.SelectView(0)

            'If selection failed -> exit sub
            If ViewNo < 0 Then
                ' ViewNo keeps the view number from SelectView(0) and steers the rest. With 1 the
                ' current client entry is the target and the postbox branch files the item. Above
                ' 1 without QueryReg, the script branch is used. With 3, ClickOn("ReloadPL") runs
                ' after the loop. A second SelectView call in the tree dialog path can overwrite
                ' ViewNo.
                x = MsgBox(OL_StartOBSALIN, , "OBSALIN")
                GoTo EXIT_SUB
            End If

            If bDebugMode Then dfile.WriteLine("OutlMode " & OutlMode)

            Select Case OutlMode
                ' Modes 1, 8 and 9 save the whole item as a msg file. They are the only modes that
                ' get the item type and recipient count checks before SaveAs, since those checks
                ' run only for msg output.
                Case 1, 8, 9
                    'norm call (Outlook <= 2000)
                    If sUseUniCodeMsgFormat = "1" Then
                        ' sUseUniCodeMsgFormat picks the Unicode one. Modes without a case here
                        ' keep OutlType and MailExt empty.
                        OutlType = OlSaveAsType.olMSGUnicode
                    Else
                        OutlType = OlSaveAsType.olMSG
                    End If
                    MailExt = "msg"
                    If bDebugMode Then dfile.WriteLine("Save as msg")
                ' Modes 2, 3 and 4 save identical text files and part ways later. In the postbox
                ' branch, mode 2 inserts attachments into the archived mail. Modes 3 and 4 file
                ' attachments as separate entries, and mode 4 files no main document.
                Case 2
                    OutlType = Microsoft.Office.Interop.Outlook.OlSaveAsType.olTXT
                    MailExt = "txt"
                    If bDebugMode Then dfile.WriteLine("Save as txt")
                Case 3
                    OutlType = Microsoft.Office.Interop.Outlook.OlSaveAsType.olTXT
                    MailExt = "txt"
                    If bDebugMode Then dfile.WriteLine("Save as txt")
                Case 4
                    OutlType = Microsoft.Office.Interop.Outlook.OlSaveAsType.olTXT
                    MailExt = "txt"
                    If bDebugMode Then dfile.WriteLine("Save as txt")
            End Select

            If sUseHtmlInsteadOfTxt = "1" Then
                If bDebugMode Then dfile.WriteLine("UseHtmlInsteadOfTxt")
                ' Only text output is switched. Outlook versions starting with 12.
                ' save as MHT, and all others save as HTML.
                If OutlType = OlSaveAsType.olTXT Then
                    If StrComp("12.", Left(OutlookApplication_definst.Version, 3)) = 0 Then
                        If bDebugMode Then dfile.WriteLine("Set to MHT")
                        MailExt = "mht"
                        OutlType = Microsoft.Office.Interop.Outlook.OlSaveAsType.olMHTML

                    Else
                        If bDebugMode Then dfile.WriteLine("Set to HTML")
                        MailExt = "html"
                        OutlType = Microsoft.Office.Interop.Outlook.OlSaveAsType.olHTML
                    End If
                End If
            End If


            ' Clients past these per-product version thresholds supply the mask name through
            ' QueryOption(3). An empty answer falls back to a mask named Email, and when that is
            ' missing Mask becomes 0, which later skips the whole index field block. A configured
            ' name is looked up without that fallback, so an unknown name leaves the -1 from
            ' LookupMaskName in Mask, which also fails the Mask > 0 test.
            If ((myObsalin.Version >= 300350) And (ELOproduct = "ELOprofessional")) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version > 500240)) Then
                MessageName = myObsalin.QueryOption(3)
                If MessageName = "" Then
                    If bDebugMode Then dfile.WriteLine("No mask entry -> Looking for Email mask")
                    MessageName = "Email"

                    If ((myObsalin.LookupMaskName(MessageName)) = -1) Then
                        Mask = 0
                        If bDebugMode Then dfile.WriteLine("No Mask Email found, OutlMask = 0")
                    Else
                        Mask = myObsalin.LookupMaskName(MessageName)
                        If bDebugMode Then dfile.WriteLine("Email Mask found")
                    End If
                Else
                    If bDebugMode Then dfile.WriteLine("OutlMask = " & MessageName)
                    Mask = myObsalin.LookupMaskName(MessageName)
                End If


            Else
                ' Older clients always look for the Email mask, with 0 when it is missing.
                MessageName = "Email"

                If myObsalin.LookupMaskName(MessageName) = -1 Then
                    Mask = 0
                Else
                    Mask = myObsalin.LookupMaskName(MessageName)
                End If
            End If

            If bDebugMode Then dfile.WriteLine("OutlMask " & Mask)

            If bDebugMode Then dfile.WriteLine("GetTempPathA")
            ' GetTempPathA fills a buffer of NUL characters, and the text is cut at the first NUL.
            ' That leaves the temp folder path, which the Windows API returns with a trailing
            ' backslash, so file names can be appended directly.
            TempPath1 = New String(Chr(0), 255)
            APIres = GetTempPathA(250, TempPath1)

            TempPath = Left(TempPath1, InStr(TempPath1, Chr(0)) - 1)

            ' One fixed file name is reused for every item, for example OutlookItem.msg in the
            ' temp folder. That is why any existing copy is removed before each save.
            TempPath1 = TempPath & "OutlookItem." & MailExt
            If bDebugMode Then dfile.WriteLine("Temp file name=" & TempPath1)

            If bDebugMode Then dfile.WriteLine("Get MyExplorer")

            ' TypeName yields the text Nothing when ActiveExplorer returned no object. In that
            ' case the whole transfer is skipped through the Else at the end of this block.
            If TypeName(objExpl) <> "Nothing" Then
                objOutlSel = objExpl.Selection

                If objOutlSel Is Nothing Then
                    If bDebugMode Then dfile.WriteLine("No selection object")
                    MsgBox(sTooMuchSelected, , "OBSALIN")
                    GoTo EXIT_SUB
                Else
                    ' Selecting more than 200 items stops the click with a message showing the
                    ' actual count, before anything is transferred.
                    If objOutlSel.Count > 200 Then
                        If bDebugMode Then dfile.WriteLine("Selection count > 200, actual = " & Str(objOutlSel.Count))
                        MsgBox((sTooMuchSelected & Chr(13) + Chr(10) + Chr(13) + Chr(10)) & sSelectedEntries & " " & Str(objOutlSel.Count), , "OBSALIN")
                        GoTo EXIT_SUB
                    Else
                        If bDebugMode Then dfile.WriteLine("TypeName(objExpl) <> Nothing")

                        ' The lock time is set to 0 here. From this point every way out of the
                        ' handler passes EXIT_SUB, which calls ChangeLockTime(LockTime, 1) to
                        ' restore it.
                        p = ChangeLockTime(0, 0)

                        ' The tree dialog is used when QueryReg is set and ProductIs is 1, or
                        ' ProductIs is 2 with client version 500000 or later. Otherwise the target
                        ' comes from the client's current view.
                        If QueryReg And ((ProductIs = 1) Or ((ProductIs = 2) And (myObsalin.Version >= 500000))) Then
                            If bDebugMode Then dfile.WriteLine("Start DoSelArcTree")

                            'Make OBSALIN always on top
                            myObsalin.BringToFront()
                            ' bStartEntryFound chooses between DoSelArcTreeEx, which receives
                            ' DestId as an extra argument, and DoSelArcTree, which takes no start
                            ' entry.
                            bStartEntryFound = False

                            If bDebugMode Then dfile.WriteLine("Check for DoSelArcTreeEx function")
                            If bDebugMode Then dfile.WriteLine("OBSALINVersion = " & myObsalin.Version)
                            ' Starting at the current entry needs ProductIs 1, client version
                            ' 400243 or later, and sTreeViewStart set to *.
                            If (ProductIs = 1) And (myObsalin.Version >= 400243) And (sTreeViewStart = "*") Then
                                If bDebugMode Then dfile.WriteLine("DoSelArcTreeEx ok")
                                ' This second SelectView result overwrites ViewNo, which later picks
                                ' the transfer branch. A start entry is taken only for views 1, 2
                                ' and 4 and a positive current id.
                                ViewNo = myObsalin.SelectView(0)
                                If (ViewNo = 1) Or (ViewNo = 2) Or (ViewNo = 4) Then
                                    If bDebugMode Then dfile.WriteLine("ObsalinView ok")
                                    ' GetEntryId(-1) gives the entry currently selected in the
                                    ' client. Only a positive id is used as the start point.
                                    DestId = myObsalin.GetEntryId(-1)
                                    If DestId > 0 Then
                                        If bDebugMode Then dfile.WriteLine("ObjId > 0")

                                        ' SaveObject(1) before and SaveObject(2) after bracket the
                                        ' PrepareObjectEx call. That call is made here only so
                                        ' that ObjTypeEx and ObjMainParent can be read for the
                                        ' start entry.
                                        myObsalin.SaveObject(1)

                                        If bDebugMode Then dfile.WriteLine("Call PrepareObjectEx with ObjId")

                                        ObjType = myObsalin.PrepareObjectEx(DestId, 0, 0)

                                        'Use ObjMainPartent if ObjId = Body
                                        ObjType = myObsalin.ObjTypeEx
                                        ' For a type of 254 or above, the start point moves to
                                        ' ObjMainParent, so DoSelArcTreeEx receives the parent
                                        ' entry rather than the entry itself.
                                        If ObjType >= 254 Then DestId = myObsalin.ObjMainParent

                                        myObsalin.SaveObject(2)

                                        If bDebugMode Then dfile.WriteLine("Enable possibility for DoSelArcTreeEx")
                                        bStartEntryFound = True
                                    End If
                                End If
                            End If

                            'Mark last OBSALIN object
                            If bStartEntryFound Then
                                If bDebugMode Then dfile.WriteLine("Call function DoSelArcTreeEx")
                                If bDebugMode Then dfile.WriteLine("ObjId = " & Str(DestId))
                                DestId = myObsalin.DoSelArcTreeEx(0, OL_MailSave, 1, 1, DestId)
                            Else
                                If bDebugMode Then dfile.WriteLine("Call function DoSelArcTree")
                                DestId = myObsalin.DoSelArcTree(0, OL_MailSave, 1, 1)
                            End If

                            ' A result of 0 from either dialog ends the click without transferring
                            ' anything.
                            If DestId = 0 Then
                                If bDebugMode Then dfile.WriteLine("Return from DoSelArcTree = 0, exit sub")
                                GoTo EXIT_SUB
                            End If

                            'Get selected archive ID
                        Else
                            ' Without the tree dialog, only view 1 supplies a target: its current
                            ' entry, or 1 when nothing is selected. Any other view jumps straight
                            ' to START_TRANSFER with DestId still 0, skipping the preparation and
                            ' the level check below.
                            If ViewNo = 1 Then
                                If bDebugMode Then dfile.WriteLine("ObsalinView = 1")

                                DestId = myObsalin.GetEntryId(-1)

                                If DestId = 0 Then
                                    If bDebugMode Then dfile.WriteLine("No selection -> ObjId = 1")
                                    DestId = 1
                                End If

                                ' As in the tree path, a type of 254 or above is replaced by the
                                ' parent id from ObjMainParent before the target is used.
                                ObjType = myObsalin.PrepareObjectEx(DestId, 0, 0)
                                'Use ObjMainPartent if ObjId = Body
                                ObjType = myObsalin.ObjTypeEx
                                If ObjType >= 254 Then
                                    If bDebugMode Then dfile.WriteLine("objType >= 254 -> get parent")
                                    DestId = myObsalin.ObjMainParent
                                End If
                            Else
                                If bDebugMode Then dfile.WriteLine("ArchiveNotSelected")
                                GoTo START_TRANSFER
                            End If
                        End If

                        If bDebugMode Then dfile.WriteLine("PrepareObject, ID = " & Str(DestId))
                        ' The final target is prepared once more so that ObjTypeEx reflects it.
                        ' The level check below compares that type with MinDocLevelParent.
                        ObjType = myObsalin.PrepareObjectEx(DestId, 0, 0)
                        ObjType = myObsalin.ObjTypeEx

                        'Have to use MinDocLevel-1, otherwise a category cannot be selected. Example: Have defined level 3 as mininmum, in this case level 2 is the first selectable level
                        If CInt(myObsalin.MinDocLevel) = 253 Then
                            ' Worked example: MinDocLevel 253 with ArchiveDepth 6 gives a parent
                            ' level of 4, while MinDocLevel 3 gives 2 through the other branch.
                            MinDocLevelParent = CInt(myObsalin.ArchiveDepth) - 2
                            If bDebugMode Then dfile.WriteLine("MinDocLevel = 254, MinDocLevelParent = " & MinDocLevelParent)
                        Else
                            MinDocLevelParent = myObsalin.MinDocLevel - 1
                            If bDebugMode Then dfile.WriteLine("MinDocLevelParent = " & MinDocLevelParent)
                        End If
                        ' The target level check applies only when PostBoxDir has no
                        ' OBSALINScripts\OBSALIN_MAILBTNDEST.vbs. A target whose type is below
                        ' MinDocLevelParent, or from 254 to 9998, is refused unless OnlyMailbox is
                        ' checked, since then nothing is moved into the archive. Example: with
                        ' MinDocLevelParent 2 a target of type 1 is refused.
                        If Dir(PostBoxDir & "OBSALINScripts\OBSALIN_MAILBTNDEST.vbs") = "" Then
                            If bDebugMode Then dfile.WriteLine("No Script OBSALIN_MAILBTNDEST.vbs")
                            If (ObjType < MinDocLevelParent) Or ((ObjType >= 254) And (ObjType < 9999)) Then

                                If ConfigFrm.OnlyMailbox.CheckState = 0 Then
                                    If bDebugMode Then dfile.WriteLine("Only Mailbox is not selected")
                                    ' The client window is minimized before the message box, and
                                    ' the click then ends at EXIT_SUB.
                                    myObsalin.ObsalinWindow("MINIMIZE")
                                    x = MsgBox(OL_SelectIndex2, , "OBSALIN")
                                    GoTo EXIT_SUB
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' END_SUB skips the lock time reset. This matches the state here, because
                ' ChangeLockTime(0, 0) has not run on this path.
                GoTo END_SUB
            End If

' Reached by falling through after the target checks, and by the jump for views other than 1 when
' the tree dialog is not used.
START_TRANSFER:
            If bDebugMode Then dfile.WriteLine("Outlook Sel.Count=" & Str(objOutlSel.Count))

            ' Only the read of the selection count is guarded by ERROR_NO_SEL. Resume Next is
            ' restored right after it.
            On Error GoTo ERROR_NO_SEL

            'Get selection count
            SelCount = objOutlSel.Count

            On Error Resume Next

            'Clean print output queue if toolbar mode = 5,6,7
            ' check for only archive = false was removed on 10.03.08
            If ((OutlMode = 5) Or (OutlMode = 6) Or (OutlMode = 7)) Then
                If bDebugMode Then dfile.WriteLine("OutlMode = 5, 6 or 7, -> Printing")
                ' In the print modes this block only logs QueryOption(2) for clients that pass the
                ' version test. The printer itself is not changed here.
                If (ELOproduct = "ELOprofessional") Or ((ELOproduct = "ELOoffice") And (CInt(myObsalin.Version) >= 600000)) Then
                    If bDebugMode Then dfile.WriteLine("StartSetDefaultPrinter: " & myObsalin.QueryOption(2).ToString)
                End If
            End If

            'Step through all selected items

            For mi = 1 To SelCount

                ' Reset per item, so a failure on an earlier item does not keep this one from
                ' being deleted.
                bDelItem = True

                If bDebugMode Then dfile.WriteLine("SelCount = " & SelCount)

                ' Selection items are numbered from 1, matching the loop bounds.
                MyItem = objOutlSel.Item(mi)

                'Don't transfer prefix
                If ConfigFrm.cbSavedPrefix.CheckState = 1 Then
                    If bDebugMode Then dfile.WriteLine("Check prefix for archive button")
                    If Not ConfigFrm.ArchivedPrefix.Text = "" Then
                        If bDebugMode Then dfile.WriteLine("Prefix text found")
                        ' InStr must return exactly 1, so only a subject that starts with the
                        ' prefix is skipped. With the prefix ARCH, the subject ARCH Offer is
                        ' skipped while Re: ARCH Offer is transferred. A skipped item also
                        ' bypasses the delete step.
                        If InStr(MyItem.Subject.ToString, ConfigFrm.ArchivedPrefix.Text) = 1 Then
                            If bDebugMode Then dfile.WriteLine("Show info message: Prefix found")
                            ShowInfoMsg1("OBSALIN", MyItem.Subject.ToString, AutoSendDlgNoTransfer, OL_PrefixCheckOn)
                            If bDebugMode Then dfile.WriteLine("Prefix text found, goto next selection")
                            GoTo NextMISEL
                        End If
                    End If
                End If

                'Save as file
                'If toolbar mode = 1,2,3 and main dialog, do copy first and then call fast entry dialog

                If OutlMode < 4 Or OutlMode = 8 Or OutlMode = 9 Or Not (ViewNo = 1) Then

                    ' The item is saved to TempPath1 for modes 1, 2, 3, 8 and 9 in any view, and
                    ' for every mode when ViewNo is not 1. In view 1, modes 4 to 7 skip this save;
                    ' for modes 5 to 7, TempPath1 is then handed to GetPPS in the print step.
                    If bDebugMode Then dfile.WriteLine("OutlMode <> 4 Or OutlMode= 8 or OBSALINView <> 1")
                    If bDebugMode Then dfile.WriteLine("Save as, file = " & TempPath1)


                    'Check if an old temp file exist
                    If Dir(TempPath1, vbReadOnly Or vbHidden) <> "" Then

                        ' Dir was given vbReadOnly Or vbHidden, so it also finds read-only or
                        ' hidden copies that a plain Dir call would not report.
                        If bDebugMode Then dfile.WriteLine("not vbReadOnly Or vbHidden")

                        On Error Resume Next
                        'Try to reset read-only attrib, otherwise kill will produce an error

                        If bDebugMode Then dfile.WriteLine("Try to set attrib")
                        SetAttr(TempPath1, vbNormal)

                        If bDebugMode Then dfile.WriteLine("Try to kill temp file")
                        Kill(TempPath1)

                        ' Under Resume Next a failed delete only shows a message, and the save
                        ' below is still attempted.
                        If Err.Number <> 0 Then
                            MsgBox(sErrDelete & ": " & TempPath1)
                        End If

                        Err.Clear()
                        On Error Resume Next
                    End If

                    ' Err is cleared so the check after SaveAs reports only errors from the steps
                    ' in between.
                    Err.Clear()


                    If OutlType = OlSaveAsType.olMSG Or OutlType = OlSaveAsType.olMSGUnicode Then

                        If bDebugMode Then dfile.WriteLine("TypeName = " & TypeName(MyItem))
                        ' A DocumentItem in the selection ends the whole click, not just this
                        ' item. Items earlier in the selection have already been transferred by
                        ' then.
                        If TypeName(MyItem) = "DocumentItem" Then
                            If bDebugMode Then dfile.WriteLine("DocumentItem -> exit function")
                            MsgBox(sOnlyMailItemDocuments)
                            GoTo EXIT_SUB
                        Else
                            If TypeName(MyItem) <> "PostItem" Then
                                ' The recipient count check runs only for items that are not
                                ' PostItem, not S/MIME messages by their upper-cased MessageClass,
                                ' not contacts and not report items.
                                If UCase(MyItem.MessageClass) <> "IPM.NOTE.SMIME" Then
                                    'CDO NTS technics get sender name (and address) from recipient, so we cannot accept to safe a signated mail
                                    If UCase(TypeName(MyItem)) <> "CONTACTITEM" Then

                                        If bDebugMode Then dfile.WriteLine("OutlType = 3 or 9, check recipients count")
                                        'Check recipients count (has to be done at the beginning)
                                        If bDebugMode Then dfile.WriteLine("Max Count from Inifile=" & Str(MaxRecipientsCount))

                                        If TypeName(MyItem) <> "ReportItem" Then
                                            If bDebugMode Then dfile.WriteLine("Actual recipient count=" & Str(MyItem.Recipients.Count))
                                            ' More recipients than MaxRecipientsCount also ends
                                            ' the whole click, before this item is saved.
                                            If MyItem.Recipients.Count > MaxRecipientsCount Then
                                                If bDebugMode Then dfile.WriteLine("Max recipients count > " & Str(MaxRecipientsCount))
                                                MsgBox(MyItem.Subject & vbCrLf & vbCrLf & sTooMuchRecipients & " " & sMaxRecipientsCount & ".", , "OBSALIN")
                                                GoTo EXIT_SUB
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If

                    If bDebugMode Then dfile.WriteLine("Try to save file")

                    ' Saving as HTML needs an HTML body, so any other body format is
                    ' switched for the save and restored right after.
                    If OutlType = OlSaveAsType.olHTML Then
                        curBodyFormat = MyItem.BodyFormat
                        If curBodyFormat <> Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatHTML Then
                            MyItem.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatHTML
                            MyItem.SaveAs(TempPath1, OutlType)
                            MyItem.BodyFormat = curBodyFormat
                        Else
                            MyItem.SaveAs(TempPath1, OutlType)
                        End If
                    Else
                        MyItem.SaveAs(TempPath1, OutlType)
                        ' The OfficeFileName cookie is set right after a non-HTML save. HTML saves
                        ' do not set it here.
                        myObsalin.SetCookie("OfficeFileName", TempPath1)

                    End If

                    ' A failed save is reported, but the item still continues through the transfer
                    ' steps below.
                    If Err.Number <> 0 Then
                        MsgBox(sErrSaveAs & " " & TempPath1 & ".")
                    End If
                End If

                'New version 1.0
                myObsalin.PrepareObjectEx(0, 254, Mask)

                ' For clients past these version thresholds, a document extension mask found for
                ' the temp file name replaces the mask number. GetDocExtMask is called once to
                ' test for -1 and again to fetch the value.
                If ((ELOproduct = "ELOprofessional") And (myObsalin.Version >= 600178)) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version >= 800026000)) Then

                    If bDebugMode Then dfile.WriteLine("Try to get DocExtMask")
                    'Get correct object type if doctype has defined an extension in mask card
                    ' fixed in 11.00.092 to GetDocExtMask
                    If myObsalin.GetDocExtMask(TempPath1) <> -1 Then
                        If bDebugMode Then dfile.WriteLine("DocExtMask found")
                        myObsalin.ObjMaskNo = myObsalin.GetDocExtMask(TempPath1)
                    End If

                End If

                ' An empty subject becomes the OL_WithoutName text as the short name.
                If MyItem.Subject = "" Then
                    If bDebugMode Then dfile.WriteLine("ObjShort = <Without Name>")
                    myObsalin.ObjShort = OL_WithoutName
                Else
                    myObsalin.ObjShort = MyItem.Subject
                End If

                ' CheckState is 0 when the box is clear, so the bitwise And with the Boolean is
                ' nonzero only when the box is set and the item has an attachment. For example,
                ' Checked gives 1 And -1, which is 1.
                If ConfigFrm.ObjShortWithA.CheckState And (MyItem.Attachments.Count >= 1) Then

                    myObsalin.ObjShort = "[A] " & myObsalin.ObjShort

                End If


                ' sObjShort keeps the final short name, including any [A], for the info messages
                ' and as the base of attachment names.
                sObjShort = myObsalin.ObjShort

                If bDebugMode Then dfile.WriteLine("MyItem.Body")

                ' Cleared so the check below sees only errors from building the memo.
                Err.Clear()

                ' objects transferred if size set in ini file -> "Sichern ohne Dialog" problem solved

                If iMaxBodyCharacters > 0 Then
                    ' The memo is the text from CollectAttachments followed by the first
                    ' iMaxBodyCharacters characters of the body. With a limit of 500, a
                    ' 2000-character body contributes only its first 500. A limit of 0 or less
                    ' leaves ObjMemo untouched.
                    myObsalin.ObjMemo = CollectAttachments(MyItem) + Left(MyItem.Body, iMaxBodyCharacters)
                End If

                If Err.Number <> 0 Then
                    If bDebugMode Then dfile.WriteLine("Error mail body object, maybe signated or crypted.")

                    If iMaxBodyCharacters > 0 Then
                        curBodyFormat = MyItem.BodyFormat
                        ' The retry reads Body with a plain body and restores
                        ' the original format afterwards.
                        MyItem.BodyFormat = OlBodyFormat.olFormatPlain
                        myObsalin.ObjMemo = CollectAttachments(MyItem) + Left(MyItem.Body, iMaxBodyCharacters)
                        MyItem.BodyFormat = curBodyFormat
                    End If
                End If

                ' Report items use CreationTime as the date, and all other items use ReceivedTime.
                If TypeName(MyItem) = "ReportItem" Then
                    If bDebugMode Then dfile.WriteLine("ReportItem -> CreationTime")
                    ActualDate = MyItem.CreationTime

                Else
                    If bDebugMode Then dfile.WriteLine("ReportItem -> ReceivedTime")
                    ActualDate = MyItem.ReceivedTime

                End If


                ' strange situation in outlook, solved in 10.03, bug #4680
                If Year(ActualDate) > 2100 Then
                    ActualDate = MyItem.CreationTime
                End If

                On Error Resume Next

                ' DateValue keeps only the date part, and CStr formats it with the current
                ' culture, so the stored date carries no time of day.
                TimeDatum = CStr(DateValue(ActualDate))
                myObsalin.ObjXDate = TimeDatum

                ' The index fields below are written only when Mask is above 0. With Mask 0 or -1
                ' the object keeps only its short name, memo and date.
                If Mask > 0 Then
                    ' If mask description is found, objects gets a mail mask
                    If bDebugMode Then dfile.WriteLine("OutlMask > 0")

                    'Check type of object
                    myTypeName = TypeName(MyItem)

                    ' Sender and recipient fields are filled for mail, meeting and post items.
                    ' Report items get fixed values further down, and other item types get no
                    ' index fields here.
                    If bDebugMode Then dfile.WriteLine("TypeName=" & myTypeName)

                    'For outlook allowed only type "MailItem" "PostItem" and MeetingItem
                    If myTypeName = "MailItem" Or myTypeName = "MeetingItem" Or myTypeName = "PostItem" Then

                        If ((myObsalin.Version >= 300350) And (ELOproduct = "ELOprofessional")) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version > 500240)) Then
                            ' QueryOption(4) holds a 1-based field number, with 0 meaning none,
                            ' while SetObjAttrib takes a 0-based index, hence the minus one. An
                            ' option value of 3 writes field index 2. Older clients always put the
                            ' sender into field 0.
                            If myObsalin.QueryOption(4) > 0 Then
                                myObsalin.SetObjAttrib(myObsalin.QueryOption(4) - 1, MyItem.SenderName)
                            End If
                        Else
                            myObsalin.SetObjAttrib(0, MyItem.SenderName)
                        End If

                        If bDebugMode Then dfile.WriteLine("MaskFileSmtpSender=" & MaskFieldSmtpSender)
                        If MaskFieldSmtpSender <> "" Then
                            If bDebugMode Then dfile.WriteLine("SetObjAttrib MaskFieldSmtpSender")
                            ' MaskFieldSmtpSender holds a field index as text. Val turns it into a
                            ' number, and an empty setting skips the SMTP sender.
                            myObsalin.SetObjAttrib(Val(MaskFieldSmtpSender), GetSmtpAddressForSender(MyItem))
                        End If

                        ' A PostItem skips this block and falls through into ERROR_NO_RECI, so its
                        ' recipient text becomes No Recipients.
                        If myTypeName <> "PostItem" Then

                            If bDebugMode Then dfile.WriteLine("MyReci = MyItem.Recipients")

                            ' Only the read of Recipients jumps to ERROR_NO_RECI on failure.
                            ' Resume Next is back in force for the loop.
                            On Error GoTo ERROR_NO_RECI

                            MyReci = MyItem.Recipients

                            If bDebugMode Then dfile.WriteLine("Recipients Object received")

                            On Error Resume Next

                            ReciList = ""

                            ' Names are joined with a semicolon and a space, as in A; B; C.
                            ' Apostrophes are removed afterwards, so a name written X'Y ends up as
                            ' XY.
                            For i = 1 To MyReci.Count

                                If bDebugMode Then dfile.WriteLine("Recipients.Count=" & MyReci.Count)

                                If (i > 1) Then
                                    ReciList = ReciList & "; "
                                End If
                                ReciList = ReciList & MyReci(i).Name
                            Next

                            ReciList = Replace(ReciList, "'", "")

                            If MaskFieldSmtpRecipient <> "" Then
                                If bDebugMode Then dfile.WriteLine("Get MaskFieldSmtpRecipient")
                                ReciListSmtp = ""
                                ReciListSmtp = GetSmtpAddressForRecipients(MyItem)
                                If bDebugMode Then dfile.WriteLine("ReciListSmtp=" & ReciListSmtp)
                                ' The SMTP recipient list is kept in ReciListSmtp, which is not
                                ' local to this method. It is cut to iMaskFieldLength characters
                                ' before it is written to the field that Val makes of
                                ' MaskFieldSmtpRecipient.
                                myObsalin.SetObjAttrib(Val(MaskFieldSmtpRecipient), Left(ReciListSmtp, iMaskFieldLength))

                            End If

                            ' Jumps over the error label, so a successful read keeps the collected
                            ' list.
                            GoTo RECI_DONE
                        End If


' Reached by a failing Recipients read and by PostItems falling through. Both leave No Recipients
' as the recipient text.
ERROR_NO_RECI:

                        If bDebugMode Then dfile.WriteLine("No Recipients received")
                        ReciList = "No Recipients"

                        On Error Resume Next

RECI_DONE:

                        ' Clients past the version test write the recipient list to the field
                        ' named by QueryOption(5) and the Outlook EntryID to the field named by
                        ' QueryOption(6), both with the same 1-based to 0-based shift. Older
                        ' clients put the list into field 1. The list is always cut to
                        ' iMaskFieldLength characters.
                        If ((myObsalin.Version >= 300350) And (ELOproduct = "ELOprofessional")) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version > 500240)) Then
                            If myObsalin.QueryOption(5) > 0 Then
                                myObsalin.SetObjAttrib(myObsalin.QueryOption(5) - 1, Left(ReciList, iMaskFieldLength))
                                If bDebugMode Then dfile.WriteLine("Index string 1 = " & ReciList)
                            End If
                            If myObsalin.QueryOption(6) > 0 Then
                                If bDebugMode Then dfile.WriteLine("Index string 2 = " & MyItem.EntryId)
                                myObsalin.SetObjAttrib(myObsalin.QueryOption(6) - 1, MyItem.EntryId)
                            End If
                        Else
                            If bDebugMode Then dfile.WriteLine("Old version, SetObjAttrib 1: " & ReciList)
                            myObsalin.SetObjAttrib(1, Left(ReciList, iMaskFieldLength))
                        End If

                    End If

                    If myTypeName = "ReportItem" Then
                        'Short special case for report item
                        If bDebugMode Then dfile.WriteLine("Sender=Outlook Report")
                        ' Report items get a fixed sender text in field 0. On clients past the
                        ' version test, they also get the current Outlook user as recipient and
                        ' their EntryID.
                        myObsalin.SetObjAttrib(0, "Outlook Report")


                        If ((myObsalin.Version >= 300350) And (ELOproduct = "ELOprofessional")) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version > 500240)) Then
                            If myObsalin.QueryOption(5) > 0 Then
                                If bDebugMode Then dfile.WriteLine("Recipient=" & objNS.CurrentUser.Name)
                                myObsalin.SetObjAttrib(myObsalin.QueryOption(5) - 1, objNS.CurrentUser.Name)
                            End If
                            If myObsalin.QueryOption(6) > 0 Then
                                If bDebugMode Then dfile.WriteLine("Set Outlook EntryID")
                                myObsalin.SetObjAttrib(myObsalin.QueryOption(6) - 1, MyItem.EntryId)
                            End If
                        End If
                    End If
                    If bDebugMode Then dfile.WriteLine("End set OBSALIN attribut")

                End If

                ' In the print modes, the TiffPrinter settings are switched for the wait:
                ' PrintToArchive is set to 0 and PrintGrpFile to 1. The earlier values, read
                ' first, decide what is put back afterwards.
                If (OutlMode = 5) Or (OutlMode = 6) Or (OutlMode = 7) Then
                    If bDebugMode Then dfile.WriteLine("Print main document")

                    DefaultPrinter = Space(400)
                    ' GetProfileString reads the device entry of the windows section, which holds
                    ' the default printer line, into a 400-character buffer.
                    APIres = GetProfileString("windows", "device", vbNullString, DefaultPrinter, Len(DefaultPrinter))
                    If bDebugMode Then dfile.WriteLine("Looking for grp file in " & sDruckTempPath)
                    PrintModeGrp = CStr(GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\TiffPrinter", "PrintGrpfile"))
                    If bDebugMode Then dfile.WriteLine("GetKeyValue PrintModeGrp=" & PrintModeGrp)

                    PrintMode = CStr(GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\TiffPrinter", "PrintToArchive"))

                    If bDebugMode Then dfile.WriteLine("GetKeyValue PrintMode=" & PrintMode)

                    If bDebugMode Then dfile.WriteLine("SetKeyValue PrintToArchive = 0")
                    SetKeyValue(HKEY_CURRENT_USER, "Software\OBSALIN Digital\TiffPrinter", "PrintToArchive", "0", REG_SZ)
                    If bDebugMode Then dfile.WriteLine("SetKeyValue PrintGrpFile = 1")
                    SetKeyValue(HKEY_CURRENT_USER, "Software\OBSALIN Digital\TiffPrinter", "PrintGrpFile", "1", REG_SZ)

                    'Warten bis grp-file von TiffPrinter erzeugt wurde
                    Do
                        ' Dir returns the first .grp file in sDruckTempPath. Its full path goes to
                        ' GetPPS together with TempPath1.
                        PrintFile = Dir(sDruckTempPath & "*.grp")
                        If PrintFile <> "" Then
                            PrintFile = sDruckTempPath & PrintFile
                            GetPPS(PrintFile, "Print Page Appended", "Image File Name", TempPath1)
                        End If
                        ' The loop ends only once a group file has been found and TempPath1 is
                        ' non-empty. Between tries, 10001 DoEvents calls keep Outlook responsive
                        ' instead of a timed wait.
                        If TempPath1 <> "" And PrintFile <> "" Then Exit Do
                        For DelayCount = 0 To 10000
                            System.Windows.Forms.Application.DoEvents()
                        Next
                    Loop

                    ' Restoring is selective: PrintToArchive returns to 1 only if it was 1, and
                    ' PrintGrpFile returns to 0 only if it was 0. For example, a previous
                    ' PrintGrpFile of empty text leaves the value at 1.
                    If PrintMode = "1" Then
                        If bDebugMode Then dfile.WriteLine("SetKeyValue PrintToArchive = 1")
                        SetKeyValue(HKEY_CURRENT_USER, "Software\OBSALIN Digital\TiffPrinter", "PrintToArchive", "1", REG_SZ)
                    End If

                    If PrintModeGrp = "0" Then
                        If bDebugMode Then dfile.WriteLine("SetKeyValue PrintGrpFile = 0")
                        SetKeyValue(HKEY_CURRENT_USER, "Software\OBSALIN Digital\TiffPrinter", "PrintGrpFile", "0", REG_SZ)
                    End If

                End If


                'If OBSALIN runs as windows application, we have to get any object and delete them to avoid
                'conflicts with transfer dialog
                If (ViewNo > 1) And Not QueryReg Then

                    ' Script branch, taken for views above 1 without QueryReg, where
                    ' OBSALIN_OfficeMacro_Dest decides the target. View 1 and QueryReg use the postbox
                    ' branch further down.
                    If bDebugMode Then dfile.WriteLine("OBSALINView > 3, QueryReg = false")
                    ' In this script branch, mode 4 files no main document and goes straight to
                    ' the attachment step.
                    If OutlMode <> 4 Then
                        'Start OBSALIN_OfficeMacro_Dest always if toolbar <> main dialog
                        If bDebugMode Then dfile.WriteLine("OutlMode <> 4, try to start OBSALIN_OfficeMacro_Dest")

                        If ConfigFrm.ObsalinObjTypeMail.CheckState = 1 Then
                            ' x.msg is only a name for LookupDocType, so ObsalinObjTypeMail gives the
                            ' msg document type even when the item was saved as txt or html.
                            myObsalin.ObjTypeEx = myObsalin.LookupDocType("x.msg", 254)
                        Else
                            myObsalin.ObjTypeEx = myObsalin.LookupDocType(TempPath1, 254)
                        End If
                        If ((ELOproduct = "ELOprofessional") And (myObsalin.Version >= 600178)) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version >= 800026000)) Then

                            If bDebugMode Then dfile.WriteLine("Try to get DocExtMask")
                            ' fix for Client 10.02 Version: Only for txt version (attachments) a new object type can be used
                            If myObsalin.GetDocExtMask(TempPath1) <> -1 Then
                                If bDebugMode Then dfile.WriteLine("DocExtMask found")
                                myObsalin.ObjMaskNo = myObsalin.GetDocExtMask(TempPath1)
                            End If

                        End If
                        ' These cookies pass the item date and the temp file name to the scripts
                        ' run next. ObjInfo is 20 for the main document here, 21 for attachments,
                        ' and 4 or 5 in the move steps of the postbox branch, where the code
                        ' checks that the script left it unchanged.
                        myObsalin.SetCookie("OutlookReceivedTime", ActualDate)

                        myObsalin.SetCookie("OfficeFileName", TempPath1)
                        myObsalin.ActionKey = 0
                        myObsalin.ObjInfo = 20

                        myObsalin.RunObsalinScript("OBSALIN_OfficeMacro_Dest")

                        If bDebugMode Then dfile.WriteLine("Eloview > 1, Return from Script, ActionKey is " & Str(myObsalin.ActionKey))

                        ' An ActionKey of -2 from the script skips this item without filing or
                        ' deleting it. A positive value is taken as the target id for
                        ' MoveToArchive after filing.
                        If myObsalin.ActionKey = -2 Then
                            If bDebugMode Then dfile.WriteLine("ActionKey -2 -> goto next selection")
                            GoTo NextMISEL
                        End If

                        FileObjId = False
                        If myObsalin.ActionKey > 0 Then
                            FileObjId = True
                            DestId = myObsalin.ActionKey
                        End If

                        If ConfigFrm.ShowIndexForm.CheckState Then
                            If bDebugMode Then dfile.WriteLine("ShowIndexForm")
                            ' With the index form option on, any result but 1 from DoEditObject
                            ' skips the item.
                            If myObsalin.DoEditObject <> 1 Then
                                If bDebugMode Then dfile.WriteLine("DoEditObject <> 1, goto next x")
                                GoTo NextMISEL
                            End If
                        End If

                        If bDebugMode Then dfile.WriteLine("AddPostboxFile " & TempPath1)
                        ' Only a result of 1 counts as filed. In that case the prefix, if enabled,
                        ' is put in front of the subject and the item is saved. Any other result
                        ' keeps the item and reports the file names.
                        If myObsalin.AddPostboxFile(TempPath1) = 1 Then
                            ShowInfoMsg("OBSALIN", sObjShort, "")
                            If ConfigFrm.cbSavedPrefix.CheckState Then

                                MyItem.Subject = ConfigFrm.ArchivedPrefix.Text & " " & MyItem.Subject.ToString

                                MyItem.Save()

                            End If
                        Else
                            bDelItem = False
                            MsgBox(OL_ErrorMoveToMailbox & ": " & TempPath1 & ", " & PrintFile, , "OBSALIN")
                        End If
                        ' The item is moved only when the script returned a positive target.
                        ' Otherwise it stays where AddPostboxFile put it.
                        If FileObjId Then
                            If DestId = 0 Then
                                DestId = 1      'If no selection, archive A = Postbox
                            End If
                            myObsalin.MoveToArchive("#" & DestId)
                        End If

                        ' In the print modes, the temp image and the group file are removed after
                        ' filing, so the next item's wait loop cannot pick up the old group file.
                        If (OutlMode = 5) Or (OutlMode = 6) Or (OutlMode = 7) Then
                            If bDebugMode Then dfile.WriteLine("Print mode -> kill temp files")
                            Kill(TempPath1)
                            Kill(PrintFile)
                        End If
                    End If

                    ' Modes 3, 4, 6 and 8 also file each attachment not of Type 6 as its own
                    ' entry. Each pass arms CONTINUE_ATT_LOOP, so a failing attachment skips to
                    ' the next one.
                    If OutlMode = 3 Or OutlMode = 4 Or OutlMode = 6 Or OutlMode = 8 Then

                        If bDebugMode Then dfile.WriteLine("OutlMode = 3,4,6,8 -> get attachments")

                        Attachs = MyItem.Attachments

                        For Each MyAtt In Attachs

                            On Error GoTo CONTINUE_ATT_LOOP

                            If bDebugMode Then dfile.WriteLine("Attachment type = " & MyAtt.Type)

                            ' Attachments of Type 6 are passed over without writing a file.
                            If MyAtt.Type = 6 Then 'new 1.0 ignore a dll

                            Else

                                If bDebugMode Then dfile.WriteLine("Looking for attachment extension " & MyAtt.FileName)

                                ' Names without a dot, or whose last dot lies more than 7
                                ' characters from the end, get .ukn appended. photo.jpeg keeps its
                                ' name, with 4 characters after the dot. report.final_version has
                                ' 13 and becomes report.final_version.ukn.
                                If InStrRev(MyAtt.FileName, ".") = 0 Then
                                    AttName = MyAtt.FileName & ".ukn"

                                Else
                                    'Extension file longer 7 characters from right -> has no extension
                                    If (Len(MyAtt.FileName) - InStrRev(MyAtt.FileName, ".")) > 7 Then
                                        AttName = MyAtt.FileName & ".ukn"

                                    Else
                                        AttName = MyAtt.FileName
                                    End If
                                End If

                                ' MakeFileName adjusts the name before TempPath and the OBSALIN_
                                ' prefix are put in front, giving the file the attachment is saved
                                ' to.
                                AttName = MakeFileName(AttName)

                                If bDebugMode Then dfile.WriteLine("SaveAsFile " & TempPath & "OBSALIN_" & AttName)

                                ' Attachments are saved as TempPath plus OBSALIN_ plus the cleaned
                                ' name. A file left under that name is removed first.
                                If Dir(TempPath & "OBSALIN_" & AttName, vbReadOnly Or vbHidden) <> "" Then
                                    If bDebugMode Then dfile.WriteLine("File: " & TempPath & "OBSALIN_" & AttName & " is readonly -> set to normal")

                                    On Error Resume Next

                                    'Try to reset read-only attrib, otherwise kill will produce an error
                                    If bDebugMode Then dfile.WriteLine("Try to reset attribut to normal")

                                    SetAttr(TempPath & "OBSALIN_" & AttName, vbNormal)

                                    If bDebugMode Then dfile.WriteLine("Try to kill the file")

                                    Kill(TempPath & "OBSALIN_" & AttName)

                                    If bDebugMode Then dfile.WriteLine("File killed")

                                    If Err.Number <> 0 Then
                                        MsgBox(sErrDelete & ": " & TempPath & "OBSALIN_" & AttName)
                                    End If

                                    If bDebugMode Then dfile.WriteLine("No Error on killing -> goto next Attachment")

                                    On Error GoTo CONTINUE_ATT_LOOP
                                End If

                                MyAtt.SaveAsFile(TempPath & "OBSALIN_" & AttName)
                                ' After saving, a read-only or hidden copy only has its attributes
                                ' reset, so the Kill after filing can remove it. A failure here is
                                ' reported with sErrSetAttrib.
                                If Dir(TempPath & "OBSALIN_" & AttName, vbReadOnly Or vbHidden) <> "" Then
                                    If bDebugMode Then dfile.WriteLine("File: " & TempPath & "OBSALIN_" & AttName & " is readonly -> set to normal")

                                    On Error Resume Next
                                    'Try to reset read-only attrib, otherwise kill will produce an error
                                    If bDebugMode Then dfile.WriteLine("Try to reset attribut to normal")

                                    SetAttr(TempPath & "OBSALIN_" & AttName, vbNormal)

                                    If bDebugMode Then dfile.WriteLine("Try to kill the file")

                                    If bDebugMode Then dfile.WriteLine("File killed")

                                    If Err.Number <> 0 Then
                                        MsgBox(sErrSetAttrib & ": " & TempPath & "OBSALIN_" & AttName)
                                    End If

                                    If bDebugMode Then dfile.WriteLine("No Error on killing -> goto next Attachment")

                                    On Error GoTo CONTINUE_ATT_LOOP
                                End If

                                ' The short name is rebuilt from the subject, not from sObjShort.
                                ' Subject Offer with attachment terms.pdf gives Offer ( terms.pdf
                                ' ), or [A] Offer ( terms.pdf ) with the option set.
                                myObsalin.ObjShort = MyItem.Subject.ToString & " ( " & MyAtt.DisplayName.ToString & " )"

                                If ConfigFrm.ObjShortWithA.CheckState Then

                                    myObsalin.ObjShort = "[A] " & myObsalin.ObjShort

                                End If

                                ' With the index form, the file is filed only when DoEditObject
                                ' returns 1. Without the form, the file is filed directly and a
                                ' success shows an info message.
                                If ConfigFrm.ShowIndexForm.CheckState Then

                                    myObsalin.ObjTypeEx = myObsalin.LookupDocType(AttName, 254)

                                    If ((ELOproduct = "ELOprofessional") And (myObsalin.Version >= 600178)) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version >= 800026000)) Then

                                        If bDebugMode Then dfile.WriteLine("Try to get DocExtMask")
                                        If myObsalin.GetDocExtMask(AttName) <> -1 Then
                                            If bDebugMode Then dfile.WriteLine("DocExtMask found")
                                            myObsalin.ObjMaskNo = myObsalin.GetDocExtMask(AttName)
                                        End If
                                    End If

                                    myObsalin.ActionKey = 0
                                    myObsalin.ObjInfo = 21
                                    myObsalin.RunObsalinScript("OBSALIN_OfficeMacro_Dest")

                                    If myObsalin.DoEditObject = 1 Then
                                        If myObsalin.AddPostboxFile(TempPath & "OBSALIN_" & AttName) <> 1 Then
                                            bDelItem = False
                                            MsgBox(OL_ErrorMoveToMailbox & ": " & TempPath1 & ", " & PrintFile, , "OBSALIN")
                                        End If
                                    End If
                                Else

                                    ' Without the index form, the document type is looked up only
                                    ' for clients past these thresholds.
                                    If ((ELOproduct = "ELOprofessional") And (myObsalin.Version >= 400034)) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version >= 600000)) Then
                                        myObsalin.ObjTypeEx = myObsalin.LookupDocType(AttName, 254)
                                    End If

                                    If ((ELOproduct = "ELOprofessional") And (myObsalin.Version >= 600178)) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version >= 800026000)) Then

                                        If bDebugMode Then dfile.WriteLine("Try to get DocExtMask")
                                        If myObsalin.GetDocExtMask(AttName) <> -1 Then
                                            If bDebugMode Then dfile.WriteLine("DocExtMask found")
                                            myObsalin.ObjMaskNo = myObsalin.GetDocExtMask(AttName)
                                        End If
                                    End If

                                    myObsalin.ActionKey = 0
                                    myObsalin.ObjInfo = 21
                                    myObsalin.RunObsalinScript("OBSALIN_OfficeMacro_Dest")

                                    If myObsalin.AddPostboxFile(TempPath & "OBSALIN_" & AttName) = 1 Then
                                        ShowInfoMsg("OBSALIN", MyItem.Subject, "Att: " & MyAtt.DisplayName)
                                    Else
                                        bDelItem = False
                                        MsgBox(OL_ErrorMoveToMailbox & ": " & TempPath1 & ", " & PrintFile, , "OBSALIN")
                                    End If

                                End If

                                ' The saved attachment file is removed after the filing attempt in
                                ' both branches.
                                Kill(TempPath & "OBSALIN_" & AttName)

                            End If
CONTINUE_ATT_LOOP:
                        ' On Error GoTo -1 clears the active error so the handler can catch a
                        ' failure on the next attachment. Resume Next is restored after the loop.
                        On Error GoTo -1
                        Next

                        On Error Resume Next

                    End If


                Else
                    'Addin runs as windows application and OBSALINView < 3

                    If bDebugMode Then dfile.WriteLine("OBSALINView = 1")
                    'If toolbar mode < 4 do Postboxtransfer
                    If OutlMode <> 4 Then
                        ' Postbox branch, taken for view 1 or with QueryReg set. Mode 4 files no
                        ' main document, and TransferRes is set to 1 so the attachment steps
                        ' still run.
                        If bDebugMode Then dfile.WriteLine("Mode <> 4, transfer main document")
                        If ConfigFrm.ObsalinObjTypeMail.CheckState = 1 Then
                            myObsalin.ObjTypeEx = myObsalin.LookupDocType("x.msg", 254)
                        Else
                            myObsalin.ObjTypeEx = myObsalin.LookupDocType(TempPath1, 254)
                        End If
                        myObsalin.ActionKey = 0
                        myObsalin.ObjInfo = 20

                        If bDebugMode Then dfile.WriteLine("Try to run OfficeMacroDest")
                        ' As in the script branch, ObjInfo 20 marks the main document, and an
                        ' ActionKey of -2 skips the item.
                        myObsalin.RunObsalinScript("OBSALIN_OfficeMacro_Dest")
                        If bDebugMode Then dfile.WriteLine("Return from Script, ActionKey is " & Str(myObsalin.ActionKey))

                        If myObsalin.ActionKey = -2 Then
                            If bDebugMode Then dfile.WriteLine("ActionKey -2 -> goto next selection")
                            GoTo NextMISEL
                        End If

                        If bDebugMode Then dfile.WriteLine("OutlMode <> 4 ")

                        If ConfigFrm.ShowIndexForm.CheckState Then
                            If bDebugMode Then dfile.WriteLine("ShowIndexForm")
                            If myObsalin.DoEditObject <> 1 Then
                                If bDebugMode Then dfile.WriteLine("DoEditObject <> 1, next x")
                                GoTo NextMISEL
                            End If
                        End If

                        If bDebugMode Then dfile.WriteLine("AddPostbox File = " & TempPath1)
                        ' A result of 1 means filed. The info message appears here only when
                        ' OnlyMailbox is set; otherwise it waits until the move to the archive
                        ' succeeds.
                        TransferRes = myObsalin.AddPostboxFile(TempPath1)
                        If TransferRes = 1 And ConfigFrm.OnlyMailbox.CheckState = 1 Then ShowInfoMsg("OBSALIN", sObjShort, "")
                        If TransferRes = 1 Then

                            ' Here the prefix is added only when its text is non-empty, and the
                            ' item is saved at once so Outlook keeps the new subject.
                            If ConfigFrm.cbSavedPrefix.CheckState Then
                                If ConfigFrm.ArchivedPrefix.Text <> "" Then

                                    MyItem.Subject = ConfigFrm.ArchivedPrefix.Text & " " & MyItem.Subject.ToString

                                    MyItem.Save()

                                End If
                            End If
                        End If
                    Else
                        If bDebugMode Then dfile.WriteLine("No transfer main document, res = 1")
                        TransferRes = 1
                    End If

                    ' Only a result of 1 from AddPostboxFile counts as success here, as in SaveItem.
                    If TransferRes <> 1 Then
                        bDelItem = False
                        x = MsgBox(OL_ErrorMoveToMailbox & ": " & TempPath1 & ", " & PrintFile, , "OBSALIN")
                    Else
                        If bDebugMode Then dfile.WriteLine("res > 0")

                        'If toolbar mode <> main dialog do Outlook Transfer
                        If OutlMode <> 4 Then

                            If bDebugMode Then dfile.WriteLine("Start transfer to archive")

                            'Check if only Inbox is selected
                            If ConfigFrm.OnlyMailbox.CheckState = 0 Then
                                ' With OnlyMailbox clear, the filed item is moved on into the
                                ' archive. With it set, TransferRes stays 1 from the postbox step.
                                If bDebugMode Then dfile.WriteLine("OnlyMailbox = false -> MoveToArchive")

                                myObsalin.SetCookie("OutlookReceivedTime", ActualDate)
                                myObsalin.SetCookie("OfficeFileName", TempPath1)
                                myObsalin.ActionKey = 0
                                ' m holds the ObjInfo value 4 handed to the script. A positive
                                ' ActionKey is accepted only if the script left ObjInfo at 4;
                                ' otherwise the click ends with an error message.
                                m = 4
                                myObsalin.ObjInfo = m
                                myObsalin.RunObsalinScript("OBSALIN_OfficeMacro_Dest")

                                ' An ActionKey of -1 removes the active post file and ends the
                                ' whole click, leaving later selected items untouched.
                                If myObsalin.ActionKey = -1 Then
                                    If bDebugMode Then dfile.WriteLine("Actionkey from script = -1 -> Kill Postfile, Exit sub")
                                    Kill(myObsalin.ActivePostFile)
                                    GoTo EXIT_SUB
                                End If

                                If myObsalin.ActionKey > 0 Then
                                    If bDebugMode Then dfile.WriteLine("Actionkey > 0")
                                    If myObsalin.ObjInfo <> m Then
                                        MsgBox("Error in script OBSALIN_OfficeMacro_Dest")
                                        GoTo EXIT_SUB
                                    Else
                                        DestId = myObsalin.ActionKey
                                    End If
                                End If

                                ' Runs only when the first script neither aborted nor set a
                                ' target. ScriptActionKey passes the current target DestId into
                                ' OBSALIN_MAILBTNDEST for this one run and is cleared again
                                ' afterwards. A positive ActionKey from it replaces DestId, and -1
                                ' discards the post file below.
                                If myObsalin.ActionKey = 0 Then
                                    myObsalin.ScriptActionKey = DestId
                                    myObsalin.RunObsalinScript("OBSALIN_MAILBTNDEST")
                                    myObsalin.ScriptActionKey = 0
                                    If myObsalin.ActionKey > 0 Then
                                        DestId = myObsalin.ActionKey
                                        If bDebugMode Then dfile.WriteLine("Script OBSALIN_MAILBTNDEST found, ObjId = " & Str(DestId))
                                    End If
                                End If

                                ' When OBSALIN_MAILBTNDEST answers -1, the post file is removed
                                ' and TransferRes becomes 0. That is neither success nor the
                                ' negative failure case below, so no message appears and the
                                ' attachment steps still run.
                                If myObsalin.ActionKey = -1 Then
                                    Kill(myObsalin.ActivePostFile)
                                    TransferRes = 0
                                Else

                                    If bDebugMode Then dfile.WriteLine("Add empty Postfile ")
                                    ' Here, as in the attachment move, AddPostboxFile with an
                                    ' empty name comes before MoveToArchive.
                                    myObsalin.AddPostboxFile("")

                                    If bDebugMode Then dfile.WriteLine("Move to archive, id = " & DestId)
                                    If DestId = 0 Then
                                        DestId = 1 'Obsalin Postbox
                                    End If
                                    ' Target 0 becomes 1, and MoveToArchive takes the id in the
                                    ' form #id, for example #1234. Its result becomes
                                    ' TransferRes, where a positive value counts as success.
                                    TransferRes = myObsalin.MoveToArchive("#" & DestId)

                                    If bDebugMode Then dfile.WriteLine("Result from MoveToArchive = " & TransferRes)
                                End If
                                ' A positive MoveToArchive result counts as success here. The
                                ' ObsalinArchived field, the archived script, GotoId and the info
                                ' message follow only then.
                                If TransferRes > 0 Then
                                    'Bug 11373 fixed in 10.03
                                    If ConfigFrm.cbSavedPrefix.CheckState Then
                                        If Not ConfigFrm.ArchivedPrefix.Text = "" Then
                                            ' ObsalinArchived is written only with the prefix option
                                            ' on, non-empty prefix text and WriteFieldObsalinArchived
                                            ' set to 1. Its value is 0~, then the GetTimeStr text,
                                            ' then ~, then the guid of the entry from
                                            ' GetEntryId(-2).
                                            If WriteFieldObsalinArchived = "1" Then
                                                If bDebugMode Then dfile.WriteLine("Try to write ELOarchived field for save button")
                                                On Error Resume Next
                                                If bDebugMode Then dfile.WriteLine("Write field ObsalinArchived")
                                                ID = myObsalin.GetEntryId(-2)
                                                GuidStr = myObsalin.GetGuidFromObj(ID)
                                                If bDebugMode Then dfile.WriteLine("Obsalin guid=" & GuidStr)
                                                ' The name refers to a named string property
                                                ' ObsalinArchived in the MAPI public strings
                                                ' property set. PropertyAccessor.SetProperty writes
                                                ' it, and MyItem.Save then stores it with the item.
                                                PropName = "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ObsalinArchived"
                                                NewText = "0~" & GetTimeStr() & "~" & GuidStr
                                                myPA = MyItem.PropertyAccessor
                                                myPA.SetProperty(PropName, NewText)
                                                If bDebugMode Then dfile.WriteLine("Written: " & NewText)
                                                MyItem.Save()
                                                If bDebugMode Then dfile.WriteLine("Data updated")
                                            End If
                                        End If
                                    End If
                                    ' OBSALIN_VBA_ARCHIVED runs after each successful move. With
                                    ' GotoId checked the client then jumps to the new entry.
                                    myObsalin.RunObsalinScript("OBSALIN_VBA_ARCHIVED")
                                    If ConfigFrm.GotoId.CheckState = 1 Then
                                        If bDebugMode Then dfile.WriteLine("Transfer ok, goto id")
                                        ' The entry from GetEntryId(-2) is read after the move and
                                        ' used as the entry to jump to.
                                        MainObjId = myObsalin.GetEntryId(-2)
                                        myObsalin.GotoId(MainObjId)
                                    End If
                                    ShowInfoMsg("OBSALIN", sObjShort, "")
                                End If
                            End If

                            If bDebugMode Then dfile.WriteLine("GetEntryId(-2)")
                            ' MainObjId is taken here, after the main document step, whether or
                            ' not a move took place.
                            MainObjId = myObsalin.GetEntryId(-2)

                            If (OutlMode = 5) Or (OutlMode = 6) Or (OutlMode = 7) Then
                                'Clean print output queue
                                If bDebugMode Then dfile.WriteLine("Try to kill the temporary files")

                                ' As in the script branch, the print modes remove the temp image
                                ' and the group file.
                                Kill(TempPath1)
                                Kill(PrintFile)

                                If bDebugMode Then dfile.WriteLine("Files killed")
                            End If
                        Else
                            If bDebugMode Then dfile.WriteLine("Set res to 1")
                            TransferRes = 1
                        End If

                        ' Only a negative TransferRes counts as failure here; it keeps the item
                        ' and shows OL_TransferToArchive. Zero and positive values go on to the
                        ' attachment steps.
                        If TransferRes < 0 Then
                            bDelItem = False
                            MsgBox(OL_TransferToArchive, , "OBSALIN")
                        Else
                            ' Modes 2, 7 and 9 with OnlyMailbox clear add attachments to the
                            ' archived entry from GetEntryId(-2) instead of filing them
                            ' separately. AttCount numbers only the attachments actually saved,
                            ' starting at 1. With a Type 6 attachment second of three, the other
                            ' two get 1 and 2.
                            If OutlMode = 2 Or OutlMode = 7 Or OutlMode = 9 Then
                                If bDebugMode Then dfile.WriteLine("OutlMode = 2 or 7 or 9")
                                If ConfigFrm.OnlyMailbox.CheckState = 0 Then
                                    If bDebugMode Then dfile.WriteLine("GetEntryId -2")
                                    PostBoxId = myObsalin.GetEntryId(-2)
                                    If bDebugMode Then dfile.WriteLine("Return from entry id")

                                    If bDebugMode Then dfile.WriteLine("Try to get attachment object")
                                    Attachs = MyItem.Attachments
                                    If bDebugMode Then dfile.WriteLine("Attachment object ok")

                                    AttCount = 1
                                    For Each MyAtt In Attachs

                                        On Error GoTo NEXT_INSERT_ATT

                                        If bDebugMode Then dfile.WriteLine("Attachment type = " & MyAtt.Type)

                                        If MyAtt.Type = 6 Then 'ignore a dll

                                        Else

                                            If bDebugMode Then dfile.WriteLine("Looking for attachment extension " & MyAtt.FileName)

                                            If InStrRev(MyAtt.FileName, ".") = 0 Then
                                                AttName = MyAtt.FileName & ".ukn"
                                            Else
                                                'Extension file longer 7 characters from right -> has no extension
                                                If (Len(MyAtt.FileName) - InStrRev(MyAtt.FileName, ".")) > 7 Then
                                                    AttName = MyAtt.FileName & ".ukn"
                                                Else
                                                    AttName = MyAtt.FileName
                                                End If
                                            End If

                                            AttName = MakeFileName(AttName)

                                            If bDebugMode Then dfile.WriteLine("SaveAsFile " & TempPath & "OBSALIN_" & AttName)

                                            If Dir(TempPath & "OBSALIN_" & AttName, vbReadOnly Or vbHidden) <> "" Then
                                                If bDebugMode Then dfile.WriteLine("File: " & TempPath & "OBSALIN_" & AttName & " is readonly -> set to normal")

                                                On Error Resume Next
                                                SetAttr(TempPath & "OBSALIN_" & AttName, vbNormal)
                                                Kill(TempPath & "OBSALIN_" & AttName)
                                                If Err.Number <> 0 Then
                                                    MsgBox(sErrDelete & ": " & TempPath & "OBSALIN_" & AttName)
                                                End If
                                                On Error GoTo NEXT_INSERT_ATT
                                            End If

                                            MyAtt.SaveAsFile(TempPath & "OBSALIN_" & AttName)

                                            If Dir(TempPath & "OBSALIN_" & AttName, vbReadOnly Or vbHidden) <> "" Then
                                                If bDebugMode Then dfile.WriteLine("File: " & TempPath & "OBSALIN_" & AttName & " is readonly -> set to normal")

                                                On Error Resume Next
                                                SetAttr(TempPath & "OBSALIN_" & AttName, vbNormal)
                                                If Err.Number <> 0 Then
                                                    MsgBox(sErrSetAttrib & ": " & TempPath & "OBSALIN_" & AttName)
                                                End If
                                                On Error GoTo NEXT_INSERT_ATT
                                            End If

                                            ' Clients below these thresholds get
                                            ' InsertDocAttachment without display name and
                                            ' position. Newer clients get InsertDocAttachmentEx
                                            ' with both.
                                            If ((myObsalin.Version < 300175) And (ELOproduct = "ELOprofessional")) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version < 500000)) Then
                                                If myObsalin.InsertDocAttachment(PostBoxId, TempPath & "OBSALIN_" & AttName) = 1 Then
                                                    ShowInfoMsg("OBSALIN", sObjShort, "Att: " & MyAtt.DisplayName)
                                                End If
                                            Else
                                                If myObsalin.InsertDocAttachmentEx(PostBoxId, TempPath & "OBSALIN_" & AttName, MyAtt.DisplayName, AttCount) = 1 Then
                                                    ShowInfoMsg("OBSALIN", sObjShort, "Att: " & MyAtt.DisplayName)
                                                End If
                                            End If

                                            AttCount = AttCount + 1
                                        End If
NEXT_INSERT_ATT:
                                    On Error GoTo -1
                                    Next

                                    On Error Resume Next
                                End If
                            End If

                            If OutlMode = 3 Or OutlMode = 4 Or OutlMode = 6 Or OutlMode = 8 Then
                                If bDebugMode Then dfile.WriteLine("OutlMode = 3,4,6,8 take attachment file")

                                Attachs = MyItem.Attachments
                                ' sObjShort is reread from the client before the loop, so
                                ' attachment names are built from the short name the client object
                                ' holds after the main document step.
                                sObjShort = myObsalin.ObjShort

                                For Each MyAtt In Attachs

                                    On Error GoTo NEXT_TAKE_ATT

                                    If bDebugMode Then dfile.WriteLine("Take attachments")
                                    If bDebugMode Then dfile.WriteLine("Attachment type = " & MyAtt.Type)

                                    If MyAtt.Type = 6 Then 'ignore a dll

                                    Else

                                        If bDebugMode Then dfile.WriteLine("Looking for attachment extension " & MyAtt.FileName)

                                        If InStrRev(MyAtt.FileName, ".") = 0 Then
                                            AttName = MyAtt.FileName & ".ukn"
                                            If bDebugMode Then dfile.WriteLine("No dot found -> AttFileName=" & AttName)
                                        Else
                                            'Extension file longer 7 characters from right -> has no extension
                                            If (Len(MyAtt.FileName) - InStrRev(MyAtt.FileName, ".")) > 7 Then
                                                AttName = MyAtt.FileName & ".ukn"
                                                If bDebugMode Then dfile.WriteLine("Dot found more than 7 characters from the right -> AttFileName=" & AttName)
                                            Else
                                                AttName = MyAtt.FileName
                                                If bDebugMode Then dfile.WriteLine("Extension found -> AttFileName=" & AttName)
                                            End If
                                        End If

                                        AttName = MakeFileName(AttName)

                                        If bDebugMode Then dfile.WriteLine("Looking for existing file in the directory")

                                        If Dir(TempPath & "OBSALIN_" & AttName, vbReadOnly Or vbHidden) <> "" Then
                                            If bDebugMode Then dfile.WriteLine("File: " & TempPath & "OBSALIN_" & AttName & " is readonly -> set to normal")

                                            On Error Resume Next
                                            SetAttr(TempPath & "OBSALIN_" & AttName, vbNormal)
                                            Kill(TempPath & "OBSALIN_" & AttName)
                                            If Err.Number <> 0 Then
                                                MsgBox(sErrDelete & ": " & TempPath & "OBSALIN_" & AttName)
                                            End If
                                            On Error GoTo NEXT_TAKE_ATT
                                        End If

                                        If bDebugMode Then dfile.WriteLine("SaveAsFile " & TempPath & "OBSALIN_" & AttName)
                                        MyAtt.SaveAsFile(TempPath & "OBSALIN_" & AttName)
                                        If bDebugMode Then dfile.WriteLine("Attachment saved")

                                        If Dir(TempPath & "OBSALIN_" & AttName, vbReadOnly Or vbHidden) <> "" Then
                                            If bDebugMode Then dfile.WriteLine("File: " & TempPath & "OBSALIN_" & AttName & " is readonly -> set to normal")

                                            On Error Resume Next
                                            SetAttr(TempPath & "OBSALIN_" & AttName, vbNormal)
                                            If Err.Number <> 0 Then
                                                MsgBox(sErrSetAttrib & ": " & TempPath & "OBSALIN_" & AttName)
                                            End If
                                            If bDebugMode Then dfile.WriteLine("Readonly flag set")
                                            On Error GoTo NEXT_TAKE_ATT
                                        End If

                                        If bDebugMode Then dfile.WriteLine("Prepare OBSALIN object")
                                        ' Each attachment gets its own object with the same mask,
                                        ' named short name ( display name ), where the short name
                                        ' is sObjShort as read just before the loop.
                                        myObsalin.PrepareObjectEx(-2, 254, Mask)
                                        myObsalin.ObjShort = sObjShort & " ( " & MyAtt.DisplayName.ToString & " )"

                                        If ConfigFrm.ShowIndexForm.CheckState Then
                                            If bDebugMode Then dfile.WriteLine("ShowIndexForm = true")

                                            myObsalin.ObjTypeEx = myObsalin.LookupDocType(AttName, 254)

                                            If ((ELOproduct = "ELOprofessional") And (myObsalin.Version >= 600178)) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version >= 800026000)) Then
                                                If bDebugMode Then dfile.WriteLine("Try to get DocExtMask")
                                                If myObsalin.GetDocExtMask(AttName) <> -1 Then
                                                    If bDebugMode Then dfile.WriteLine("DocExtMask found")
                                                    myObsalin.ObjMaskNo = myObsalin.GetDocExtMask(AttName)
                                                End If
                                            End If

                                            myObsalin.ActionKey = 0
                                            myObsalin.ObjInfo = 21
                                            myObsalin.RunObsalinScript("OBSALIN_OfficeMacro_Dest")

                                            ' Any result but 1 from DoEditObject skips this
                                            ' attachment. A failed AddPostboxFile is reported,
                                            ' keeps the item and also skips the attachment,
                                            ' without moving it.
                                            If myObsalin.DoEditObject = 1 Then
                                                If bDebugMode Then dfile.WriteLine("Return from DoEditObject, AddPostboxFile next")
                                                If myObsalin.AddPostboxFile(TempPath & "OBSALIN_" & AttName) <> 1 Then
                                                    MsgBox(OL_ErrorMoveToMailbox & ": " & TempPath1 & ", " & PrintFile, , "OBSALIN")
                                                    bDelItem = False
                                                    GoTo NEXT_TAKE_ATT
                                                End If
                                                If bDebugMode Then dfile.WriteLine("Add Postbox ok")
                                                On Error Resume Next
                                                If bDebugMode Then dfile.WriteLine("Set file attr normal")
                                                SetAttr(TempPath & "OBSALIN_" & AttName, vbNormal)
                                                If bDebugMode Then dfile.WriteLine("Kill file")
                                                Kill(TempPath & "OBSALIN_" & AttName)
                                                If Err.Number <> 0 Then
                                                    MsgBox(sErrDelete & ": " & TempPath & "OBSALIN_" & AttName)
                                                End If
                                                Err.Clear()
                                                If bDebugMode Then dfile.WriteLine("file killed")
                                                On Error GoTo NEXT_TAKE_ATT
                                            Else
                                                GoTo NEXT_TAKE_ATT
                                            End If
                                        Else
                                            If bDebugMode Then dfile.WriteLine("ShowIndexForm = false")

                                            If ((ELOproduct = "ELOprofessional") And (myObsalin.Version >= 400034)) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version >= 600000)) Then
                                                myObsalin.ObjTypeEx = myObsalin.LookupDocType(AttName, 254)
                                                If bDebugMode Then dfile.WriteLine("AttFileName = " & AttName)
                                                If bDebugMode Then dfile.WriteLine("Set ObjTypeEx = " & Str(myObsalin.ObjTypeEx))
                                            End If

                                            myObsalin.ActionKey = 0

                                            If ((ELOproduct = "ELOprofessional") And (myObsalin.Version >= 600178)) Or ((ELOproduct = "ELOoffice") And (myObsalin.Version >= 800026000)) Then
                                                If bDebugMode Then dfile.WriteLine("Try to get DocExtMask")
                                                If myObsalin.GetDocExtMask(AttName) <> -1 Then
                                                    If bDebugMode Then dfile.WriteLine("DocExtMask found")
                                                    myObsalin.ObjMaskNo = myObsalin.GetDocExtMask(AttName)
                                                End If
                                            End If

                                            myObsalin.ObjInfo = 21
                                            myObsalin.RunObsalinScript("OBSALIN_OfficeMacro_Dest")

                                            If bDebugMode Then dfile.WriteLine("Add Post file without form")
                                            If myObsalin.AddPostboxFile(TempPath & "OBSALIN_" & AttName) = 1 Then
                                                If bDebugMode Then dfile.WriteLine("Post file added")
                                                ' The info message appears at this point only with
                                                ' OnlyMailbox set. Otherwise it is shown after a
                                                ' successful move.
                                                If ConfigFrm.OnlyMailbox.CheckState = 1 Then
                                                    ShowInfoMsg("OBSALIN", sObjShort, "Att: " & MyAtt.DisplayName)
                                                End If
                                                If bDebugMode Then dfile.WriteLine("Kill temp file")
                                                Kill(TempPath & "OBSALIN_" & AttName)
                                                If bDebugMode Then dfile.WriteLine("Temp file killed")
                                            Else
                                                MsgBox(OL_ErrorMoveToMailbox & ": " & TempPath & "OBSALIN_" & AttName, , "OBSALIN")
                                                bDelItem = False
                                                GoTo NEXT_TAKE_ATT
                                            End If
                                        End If

                                        ' With OnlyMailbox clear, each filed attachment is moved
                                        ' too. ObjInfo 5 is checked the same way as 4 for the main
                                        ' document, and an ActionKey of -1 ends the whole click.
                                        If ConfigFrm.OnlyMailbox.CheckState = 0 Then
                                            If bDebugMode Then dfile.WriteLine("OnlyMailBox = 0")

                                            myObsalin.SetCookie("OutlookReceivedTime", ActualDate)
                                            If bDebugMode Then dfile.WriteLine("Set Cookie")

                                            myObsalin.SetCookie("OfficeFileName", TempPath & "OBSALIN_" & AttName)
                                            myObsalin.ActionKey = 0
                                            m = 5
                                            myObsalin.ObjInfo = m
                                            If bDebugMode Then dfile.WriteLine("Run script OBSALIN_OfficeMacro_Dest")
                                            myObsalin.RunObsalinScript("OBSALIN_OfficeMacro_Dest")
                                            If myObsalin.ActionKey = -1 Then
                                                If bDebugMode Then dfile.WriteLine("ActionKey = -1, kill Postfile")
                                                Kill(myObsalin.ActivePostFile)
                                                GoTo EXIT_SUB
                                            End If
                                            If myObsalin.ActionKey > 0 Then
                                                If myObsalin.ObjInfo <> m Then
                                                    MsgBox("Error in script OBSALIN_OfficeMacro_Dest")
                                                    GoTo EXIT_SUB
                                                Else
                                                    DestId = myObsalin.ActionKey
                                                End If
                                            End If

                                            If myObsalin.ActionKey = 0 Then
                                                ' DestId still holds the target of the main document
                                                ' here, so every attachment goes to the same folder
                                                ' unless one of the scripts returns a different id.
                                                myObsalin.ScriptActionKey = DestId
                                                myObsalin.RunObsalinScript("OBSALIN_MAILBTNDEST")
                                                myObsalin.ScriptActionKey = 0
                                                If myObsalin.ActionKey > 0 Then
                                                    DestId = myObsalin.ActionKey
                                                    If bDebugMode Then dfile.WriteLine("Script OBSALIN_MAILBTNDEST found, ObjId = " & Str(DestId))
                                                End If
                                            End If

                                            If myObsalin.ActionKey = -1 Then
                                                Kill(myObsalin.ActivePostFile)
                                            Else
                                                If bDebugMode Then dfile.WriteLine("Add empty postbox file ")
                                                myObsalin.AddPostboxFile("")

                                                If bDebugMode Then dfile.WriteLine("MoveToArchive")

                                                ' Here only a result of exactly 1 is treated as
                                                ' success. Any other value keeps the item and
                                                ' removes the active post file.
                                                If myObsalin.MoveToArchive("#" & DestId) = 1 Then
                                                    If bDebugMode Then dfile.WriteLine("Moved to archive ok")
                                                    ShowInfoMsg("OBSALIN", sObjShort, "Att: " & MyAtt.DisplayName)
                                                Else
                                                    bDelItem = False
                                                    Kill(myObsalin.ActivePostFile)

                                                End If
                                                If bDebugMode Then dfile.WriteLine("MoveToArchive finished")
                                                PostBoxId2 = myObsalin.GetEntryId(-2)
                                                If bDebugMode Then dfile.WriteLine("Add link")
                                                ' MainObjId was read right after the main document
                                                ' was moved, so this links each attachment entry to
                                                ' its mail entry; PostBoxId2 is the attachment entry
                                                ' just moved.
                                                TransferRes = myObsalin.AddLink(MainObjId, PostBoxId2)
                                            End If
                                        End If
                                    End If
NEXT_TAKE_ATT:
                                On Error GoTo -1
                                Next

                                On Error Resume Next
                            End If
                        End If
                    End If
                End If

                'Check if after transfer original mail has to be deleted
                '(only if poboxtransfer or SaveDlg -> Correction)

                If bDelItem = True Then

                    ' Deletion needs bDelItem still True and DeleteSavedDocuments set. Modes other
                    ' than 4 delete at once. Mode 4 asks first, and only a reply of 6, Yes in the
                    ' VB MsgBoxResult values, deletes the item. Items skipped with GoTo NextMISEL
                    ' never get here.
                    If (OutlMode <> 4) Then
                        If ConfigFrm.DeleteSavedDocuments.CheckState Then
                            MyItem.Delete()
                        End If
                    Else

                        If ConfigFrm.DeleteSavedDocuments.CheckState Then
                            If MsgBox((MyItem.Subject & vbCrLf & vbCrLf) & OL_AskToDelete, 262148, OL_ObsalinArchiveTransfer) = 6 Then
                                MyItem.Delete()
                            End If
                        End If

                    End If

                End If

' NextMISEL sits after the delete step, so every jump here moves on to the next selected item.
NextMISEL:

            Next


            'Print and end function StartSetDef...
            If (OutlMode = 5) Or (OutlMode = 6) Or (OutlMode = 7) Then
                ' As before the loop, this print-mode block only writes a debug line.
                If bDebugMode Then dfile.WriteLine("StartSetDefaultPrinter")
            End If

            If ViewNo = 3 Then
                If bDebugMode Then dfile.WriteLine("ClickOn ReloadPL")

                myObsalin.ClickOn("ReloadPL")
            End If


            '----------------------------------------------------------------------------------------------------

            GoTo EXIT_SUB

' Reached only when reading the selection count fails. The lock time is restored here, and again
' at EXIT_SUB, which this path falls into.
ERROR_NO_SEL:

            p = ChangeLockTime(LockTime, 1)
            x = MsgBox(OL_TransferToArchive, , "OBSALIN")
        End If

' EXIT_SUB restores the lock time that was set to 0 earlier. Paths that leave before that point
' also pass here and call ChangeLockTime with LockTime.
EXIT_SUB:

        If bDebugMode Then dfile.WriteLine("EXIT_SUB, reset LocktimeOut, value = " & Str(LockTime))


        p = ChangeLockTime(LockTime, 1)

' END_SUB is reached only when no explorer was available, and it ends the click with nothing but a
' debug line.
END_SUB:

        If bDebugMode Then dfile.WriteLine("End function ArchiveButtonClick")

    End Sub


End Class
