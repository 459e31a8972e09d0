' Files one Outlook item into the archive through the myObsalin object, with the numeric OutlMode
' deciding what gets stored. The item is first saved to a fixed temp file named OutlookItem plus
' an extension chosen from the mode and the Unicode and HTML settings. Short name, memo, date,
' sender and recipient index fields are then filled on the prepared object. Depending on the mode,
' the main file is posted and moved under a parent taken from a script cookie, an index lookup or
' CreateDestParent, and further recipients get references. Attachments are either added to the
' main document or filed as separate documents linked to it, while ParentId and bDelItem report
' the outcome to the caller.
Imports Outlook = Microsoft.Office.Interop.Outlook


Partial Public Class Outladdin
    ''' <summary>
    ''' Files one Outlook item. Depending on OutlMode it posts the item and/or its attachments,
    ''' fills the index fields and moves the result to a destination. TempFolder, ParentId, ObsalinName
    ''' and myObsalinDest are ByRef and may be changed for the caller. The early exits return Nothing.
    ''' </summary>
    Function SaveItem(ByRef OutlMode, ByRef OutlMask, ByRef TempFolder, ByRef OutlItem, ByRef ParentId, ByRef ObsalinName, ByRef myObsalinDest)
        Dim myTyName, myFil, myFilExt As String
        Dim ti As Object
        Dim myDateStr As String
        Dim myReciStr As String
        ' Index field number for SetObjAttrib, taken as QueryOption(n) - 1 when that option is
        ' positive, otherwise a fixed default of 0, 1 or 3 depending on the field.
        Dim myObsalinField As Integer
        Dim myReci As Object
        Dim myOutlType As Integer
        Dim myObsalinId As Integer
        Dim myTempName As String
        Dim myResult As Integer
        Dim myObjShort As String
        Dim myObsalinName As String
        Dim myChooser As Integer
        Dim FnlUrl As String
        Dim myMainObjId, myUpl As Integer
        Dim i, x As Integer
        Dim PropertyUrl As String
        Dim NewText As String
        Dim MyAccessor As Outlook.PropertyAccessor
        Dim curBodyFormat As Integer
        Dim nrAtt As Object
        Dim myAttachment As Object
        Dim ndxAttach As Integer
        Dim SndFilFull As String
        Dim GuidStr As String

        ' FnlUrl is set to empty here and not assigned again in this function. myFilExt stays
        ' empty unless a mode case or the HTML setting below sets it, which makes the temp name
        ' end in "OutlookItem.".
        FnlUrl = ""
        myFilExt = ""

        ' dfile is written only while bDebugMode is set, and these log lines do not change what
        ' gets filed.
        If bDebugMode Then dfile.WriteLine("In function SaveItem")
        If bDebugMode Then dfile.WriteLine("OutlMode = " & Str(OutlMode))
        If bDebugMode Then dfile.WriteLine("OutlItem = " & OutlItem.Subject)

        ' Modes 5 to 7 match no case, so myOutlType stays olTXT and myFilExt stays empty.
        Select Case OutlMode
            Case 1, 8, 9
                ' Modes 1, 8 and 9 save the main item as .msg. The Unicode variant is used only
                ' when sUseUniCodeMsgFormat is the string "1".
                If sUseUniCodeMsgFormat = "1" Then myOutlType = Outlook.OlSaveAsType.olMSGUnicode Else myOutlType = Outlook.OlSaveAsType.olMSG
                myFilExt = "msg"
            ' Modes 2, 3 and 4 start as plain text. The HTML setting below can still switch them
            ' to HTML or MHTML.
            Case 2
                myOutlType = Outlook.OlSaveAsType.olTXT
                myFilExt = "txt"
            Case 3
                myOutlType = Outlook.OlSaveAsType.olTXT
                myFilExt = "txt"
            Case 4
                myOutlType = Outlook.OlSaveAsType.olTXT
                myFilExt = "txt"
        End Select
        ' Later paths are built by plain concatenation, so a trailing backslash is needed. Because
        ' TempFolder is ByRef, the caller also receives the normalized value, for example
        ' "C:\Temp" becomes "C:\Temp\".
        If Microsoft.VisualBasic.Right(TempFolder, 1) <> "\" Then
            TempFolder = TempFolder + "\"
        End If

        ' Only text output is switched. The .msg modes keep their format even when this setting is
        ' "1", because myOutlType is no longer olTXT for them.
        If sUseHtmlInsteadOfTxt = "1" Then
            If bDebugMode Then dfile.WriteLine("UseHtmlInsteadOfTxt")
            If myOutlType = Outlook.OlSaveAsType.olTXT Then
                ' When the Outlook version string starts with "12.", text modes save MHTML
                ' instead of HTML.
                If StrComp("12.", Microsoft.VisualBasic.Left(OutlookApplication_definst.Version, 3)) = 0 Then
                    If bDebugMode Then dfile.WriteLine("Set to MHT")
                    myFilExt = "mht"
                    myOutlType = Outlook.OlSaveAsType.olMHTML
                Else
                    If bDebugMode Then dfile.WriteLine("Set to HTML")
                    myFilExt = "html"
                    myOutlType = Outlook.OlSaveAsType.olHTML
                End If
            End If
        End If

        If bDebugMode Then dfile.WriteLine("Get Attachments.Count")
        If OutlItem.Attachments.Count > 0 Then
            If bDebugMode Then dfile.WriteLine("Attachment.Count=" & Str(OutlItem.Attachments.Count))

            ' With at least one attachment and a mode from 2 to 9, a full .msg copy is written to
            ' OutlookItem.msg, whatever main format was chosen above. Its path is then published
            ' in the OfficeFileName cookie.
            If OutlMode >= 2 And OutlMode <= 9 Then
                If bDebugMode Then dfile.WriteLine("TempFileName to get attachments=" + TempFolder + "OutlookItem.msg")
                SndFilFull = TempFolder + "OutlookItem.msg"
                ' Dir with the Hidden and ReadOnly flags also finds such files. Their attributes
                ' are reset so Kill can remove them, and a failed delete only shows a message
                ' before processing continues.
                If Dir(SndFilFull, FileAttribute.Hidden Or FileAttribute.ReadOnly) <> "" Then
                    On Error Resume Next
                    SetAttr(SndFilFull, vbNormal)
                    Kill(SndFilFull)
                    If Err.Number Then MsgBox(sErrDelete & ": " & SndFilFull)
                    Err.Clear()
                    On Error GoTo 0
                End If
                ' Post items and S/MIME notes skip the recipient limit. For any other item, more
                ' than MaxRecipientsCount recipients ends the function with Nothing before any
                ' view is selected or any object is prepared.
                If TypeName(OutlItem) <> "PostItem" Then
                    If UCase(OutlItem.MessageClass) <> "IPM.NOTE.SMIME" Then
                        If OutlItem.Recipients.Count > MaxRecipientsCount Then
                            MsgBox(OutlItem.Subject & vbCrLf & vbCrLf & sTooMuchRecipients & " " & sMaxRecipientsCount & ".", MsgBoxStyle.OkOnly, "OBSALIN")
                            SaveItem = Nothing
                            Exit Function
                        End If
                    End If
                End If

                ' Both branches write .msg, so this copy is a message file even when the main item
                ' is later saved as text or HTML.
                If sUseUniCodeMsgFormat = "1" Then
                    OutlItem.SaveAs(SndFilFull, Outlook.OlSaveAsType.olMSGUnicode)
                Else
                    OutlItem.SaveAs(SndFilFull, Outlook.OlSaveAsType.olMSG)
                End If

                myObsalin.SetCookie("OfficeFileName", SndFilFull)
            End If
        End If

        If bDebugMode Then dfile.WriteLine("OutlMode= " & Str(OutlMode))

        ' Main temp path. For example, TempFolder "C:\Temp\" in mode 2 with HTML off gives
        ' "C:\Temp\OutlookItem.txt". In modes 8 and 9 this is the same path as SndFilFull, so the
        ' main save below deletes and rewrites the attachment copy.
        myTempName = TempFolder + "OutlookItem." + myFilExt
        If bDebugMode Then dfile.WriteLine("TempFileName = " & myTempName)

        If bDebugMode Then dfile.WriteLine("SelectView")

        myResult = myObsalin.SelectView(0)

        If bDebugMode Then dfile.WriteLine("PrepareObjectEx 0, 254, OutlMask")
        If bDebugMode Then dfile.WriteLine("OutlMask= " & Str(OutlMask))

        ' Starts the new object with mask OutlMask. The ObjShort, ObjMemo, ObjXDate and
        ' SetObjAttrib assignments that follow all act on this object until AddPostboxFile posts
        ' it.
        myObsalin.PrepareObjectEx(0, 254, OutlMask)

        ' An empty subject is stored as the literal "<no subject>". The attachment short names
        ' built later from myObjShort then start with this text as well.
        If OutlItem.Subject = "" Then
            If bDebugMode Then dfile.WriteLine("ObjShort = <no subject>")
            myObsalin.ObjShort = "<no subject>"
        Else
            If bDebugMode Then dfile.WriteLine("ObjShort = " & OutlItem.Subject.ToString)
            myObsalin.ObjShort = OutlItem.Subject
        End If

        ' CheckState is used as a number here, so checked and indeterminate both count as set.
        ' Together with at least one attachment they add the prefix, for example "Offer" becomes
        ' "[A] Offer".
        If ConfigFrm.ObjShortWithA.CheckState And OutlItem.Attachments.Count >= 1 Then
            myObsalin.ObjShort = "[A] " & myObsalin.ObjShort.ToString
        End If

        ' myObjShort keeps the subject, with its optional "[A] " prefix, for info messages and as
        ' the base for attachment short names.
        myObjShort = myObsalin.ObjShort

        ' Only modes below 4, plus modes 8 and 9, write and later post a main file. Modes 4 to 7
        ' go on to indexing without saving the item itself.
        If OutlMode < 4 Or OutlMode = 8 Or OutlMode = 9 Then
            If bDebugMode Then dfile.WriteLine("Try to kill: " & myTempName)
            If Dir(myTempName, FileAttribute.Hidden Or FileAttribute.ReadOnly) <> "" Then
                On Error Resume Next
                SetAttr(myTempName, vbNormal)
                Kill(myTempName)
                If Err.Number Then MsgBox(sErrDelete & ": " & myTempName)
                Err.Clear()
                On Error GoTo 0
            End If
            ' The recipient limit is checked again for .msg output. Unlike the first check, this
            ' one also exempts report items, and exceeding the limit still returns Nothing.
            If myOutlType = Outlook.OlSaveAsType.olMSG Or myOutlType = Outlook.OlSaveAsType.olMSGUnicode Then
                If TypeName(OutlItem) <> "PostItem" Then
                    If TypeName(OutlItem) <> "ReportItem" Then
                        If UCase(OutlItem.MessageClass) <> "IPM.NOTE.SMIME" Then
                            If OutlItem.Recipients.Count > MaxRecipientsCount Then
                                MsgBox(OutlItem.Subject & vbCrLf & vbCrLf & sTooMuchRecipients & " " & sMaxRecipientsCount & ".", MsgBoxStyle.OkOnly, "OBSALIN")
                                SaveItem = Nothing
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If
            ' Saving as HTML needs an HTML body. The format is switched only for the SaveAs
            ' call and then set back.
            If myOutlType = Outlook.OlSaveAsType.olHTML Then
                curBodyFormat = OutlItem.BodyFormat
                If curBodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                    OutlItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                    OutlItem.SaveAs(myTempName, myOutlType)
                    OutlItem.BodyFormat = curBodyFormat
                Else
                    OutlItem.SaveAs(myTempName, myOutlType)
                End If
            Else
                OutlItem.SaveAs(myTempName, myOutlType)
            End If
        End If

        If bDebugMode Then dfile.WriteLine("ObjMemo=OutlItem.Body")


        ' Resume-next keeps a failing Body read from stopping the function. If iMaxBodyCharacters
        ' is zero or negative, ObjMemo is never set. Otherwise it holds the CollectAttachments
        ' text followed by at most that many body characters, so a limit of 500 on a
        ' 2000-character body keeps the first 500.
        On Error Resume Next
        Err.Clear()
        If iMaxBodyCharacters > 0 Then
            myObsalin.ObjMemo = CollectAttachments(OutlItem) & Microsoft.VisualBasic.Left(OutlItem.Body, iMaxBodyCharacters)
        End If
        ' The log marks a failed body read as a signed or encrypted item. The read is retried once
        ' with a plain text body, and the original format is restored afterwards.
        If Err.Number Then
            If bDebugMode Then dfile.WriteLine("Error mail body object, maybe signated or crypted.")
            If iMaxBodyCharacters > 0 Then
                curBodyFormat = OutlItem.BodyFormat
                OutlItem.BodyFormat = Outlook.OlBodyFormat.olFormatPlain
                myObsalin.ObjMemo = CollectAttachments(OutlItem) & Microsoft.VisualBasic.Left(OutlItem.Body, iMaxBodyCharacters)
                OutlItem.BodyFormat = curBodyFormat
            End If
        End If
        On Error GoTo 0

        ' Report items are dated by CreationTime, and every other type by ReceivedTime.
        If TypeName(OutlItem) = "ReportItem" Then
            If bDebugMode Then dfile.WriteLine("ReportItem -> CreationTime")
            ti = OutlItem.CreationTime
        Else
            If bDebugMode Then dfile.WriteLine("ReportItem -> ReceivedTime")
            ti = OutlItem.ReceivedTime
        End If

        ' A year above 2100 is not used as a date, and CreationTime replaces it.
        If Year(ti) > 2100 Then
            ti = OutlItem.CreationTime
        End If

        ' Resume-next stays active from here through the archive and recipient steps. A failing
        ' call leaves its target unset, and the next line still runs.
        On Error Resume Next

        ' DateValue drops the time part. Assigning the Date to a String formats it in the current
        ' culture's short date form before it goes into ObjXDate.
        myDateStr = DateValue(ti)
        If bDebugMode Then dfile.WriteLine("ObjXDate=OutlItem.CreationTime " & myDateStr)
        myObsalin.ObjXDate = myDateStr

        myTyName = TypeName(OutlItem)
        If bDebugMode Then dfile.WriteLine("myTyName=" & myTyName)
        ' Sender, recipient and EntryId fields are filled only for mail, meeting and post items.
        ' Any other type, such as a report item, gets only short name, memo and date.
        If myTyName = "MailItem" Or myTyName = "MeetingItem" Or myTyName = "PostItem" Then
            If bDebugMode Then dfile.WriteLine("Type ok")
            ' The product and version check decides whether QueryOption(4) may choose the sender
            ' field. For example, option value 3 selects field 2, and a value of 0 or less falls
            ' back to field 0.
            If (myObsalin.Version >= 300350 And ELOproduct = "ELOprofessional") Or (ELOproduct = "ELOoffice" And myObsalin.Version > 500240) Then
                If myObsalin.QueryOption(4) > 0 Then myObsalinField = myObsalin.QueryOption(4) - 1 Else myObsalinField = 0
            Else
                myObsalinField = 0
            End If

            ' Without a sender name, the ByRef ObsalinName is written to the sender field instead,
            ' and the SMTP sender field is left untouched.
            If OutlItem.SenderName = "" Then
                If bDebugMode Then dfile.WriteLine("SetObjAttrib 1=ObsalinName=" + ObsalinName)
                myObsalin.SetObjAttrib(myObsalinField, ObsalinName)
            Else
                If bDebugMode Then dfile.WriteLine("SetObjAttrib 1=Sendername=" & OutlItem.SenderName.ToString)
                myObsalin.SetObjAttrib(Microsoft.VisualBasic.Val(myObsalinField), OutlItem.SenderName.ToString)

                ' MaskFieldSmtpSender holds a field number as text, and Val turns it into a
                ' number. An empty string disables the extra SMTP sender field.
                If MaskFieldSmtpSender <> "" Then
                    myObsalin.SetObjAttrib(Microsoft.VisualBasic.Val(MaskFieldSmtpSender), GetSmtpAddressForSender(OutlItem))
                End If
            End If

            ' Post items are not given a recipient list here. The current user's name is stored as
            ' recipient, and myReci stays unset, which is why the reference step further down
            ' excludes post items.
            If TypeName(OutlItem) = "PostItem" Then
                If bDebugMode Then dfile.WriteLine("TypeName = PostItem -> Recipient = " & objNS.CurrentUser.Name.ToString)
                myReciStr = objNS.CurrentUser.Name.ToString
            Else
                myReci = OutlItem.Recipients
                myReciStr = ""
                ' ReciListSmtp is not a local variable. Clearing it per item means a list left
                ' from an earlier item never remains when no SMTP recipient field is configured.
                ReciListSmtp = ""
                If bDebugMode Then dfile.WriteLine("MyReci.Count=" & Str(myReci.Count))
                ' Names are joined with "; " and single quotes are then removed, so recipients
                ' "Sales 'EU'" and "Team" give "Sales EU; Team". myReci stays set for the
                ' additional-recipient step further down.
                For x = 1 To myReci.Count
                    If x > 1 Then myReciStr = myReciStr & "; "
                    myReciStr = myReciStr & myReci(x).Name
                Next
                myReciStr = Replace(myReciStr, "'", "")
                If MaskFieldSmtpRecipient <> "" Then
                    ReciListSmtp = GetSmtpAddressForRecipients(OutlItem)
                    ' Only the written field value is cut to iMaskFieldLength characters.
                    ' ReciListSmtp keeps the full list.
                    myObsalin.SetObjAttrib(Microsoft.VisualBasic.Val(MaskFieldSmtpRecipient), Microsoft.VisualBasic.Left(ReciListSmtp, iMaskFieldLength))
                End If
            End If

            ' With the newer versions, QueryOption(5) picks the recipient field (default 1) and
            ' QueryOption(6) picks the field that receives the Outlook EntryId (default 3). Older
            ' versions write only the recipient list, always to field 1.
            If (myObsalin.Version >= 300350 And ELOproduct = "ELOprofessional") Or (ELOproduct = "ELOoffice" And myObsalin.Version > 500240) Then

                If bDebugMode Then dfile.WriteLine("Get index field for sender")
                If myObsalin.QueryOption(5) > 0 Then
                    myObsalinField = myObsalin.QueryOption(5) - 1
                Else
                    If bDebugMode Then dfile.WriteLine("Index field = 1")
                    myObsalinField = 1
                End If
                If bDebugMode Then dfile.WriteLine("Get index field for recipients")
                myObsalin.SetObjAttrib(myObsalinField, Microsoft.VisualBasic.Left(myReciStr, iMaskFieldLength))
                If myObsalin.QueryOption(6) > 0 Then
                    myObsalinField = myObsalin.QueryOption(6) - 1
                Else
                    If bDebugMode Then dfile.WriteLine("Index field = 3")
                    myObsalinField = 3
                End If

                ' EntryId is written without truncation. The recipient list above is cut, so a
                ' 300-character list with a limit of 255 keeps its first 255 characters.
                myObsalin.SetObjAttrib(myObsalinField, OutlItem.EntryId.ToString)
            Else
                myObsalin.SetObjAttrib(1, Microsoft.VisualBasic.Left(myReciStr, iMaskFieldLength).ToString)
            End If
        End If

        If OutlMode < 4 Or OutlMode = 8 Or OutlMode = 9 Then
            ' Older versions than these thresholds leave ObjTypeEx as prepared.
            If (ELOproduct = "ELOprofessional" And myObsalin.Version >= 400034) Or (ELOproduct = "ELOoffice" And myObsalin.Version >= 600000) Then

                ' When ObsalinObjTypeMail is checked, the document type is looked up as if the file
                ' were a .msg, whatever extension was actually saved.
                If ConfigFrm.ObsalinObjTypeMail.CheckState = CheckState.Checked Then
                    myObsalin.ObjTypeEx = myObsalin.LookupDocType("x.msg", 254)
                Else
                    myObsalin.ObjTypeEx = myObsalin.LookupDocType(myTempName, 254)
                End If
            End If
            ' During auto-save the document kind comes from ColorSended or ColorReceived, chosen
            ' by the folder of the first selected explorer item. Only folder names are compared
            ' with the default Sent Items folder, and an empty colour text leaves DocKind
            ' unchanged.
            If bAutoSaveBtnClicked = True Then
                If objNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Name = objExpl.Selection.Item(1).Parent.Name Then
                    'OBSALIN colour sended item
                    If ConfigFrm.ColorSended.Text <> "" Then
                        myObsalin.DocKind = Microsoft.VisualBasic.Val(ConfigFrm.ColorSended.Text)
                    End If
                Else
                    'OBSALIN colour received item
                    If ConfigFrm.ColorReceived.Text <> "" Then
                        myObsalin.DocKind = Microsoft.VisualBasic.Val(ConfigFrm.ColorReceived.Text)
                    End If
                End If
            Else
                ' Outside auto-save no colour is applied. The edit dialog opens instead when
                ' ShowEditObject is checked.
                If ConfigFrm.ShowEditObject.CheckState = CheckState.Checked Then
                    myObsalin.DoEditObject()
                End If
            End If

            ' AddPostboxFile signals success with 1. Any other value clears bDelItem and shows a
            ' message, and a negative value also skips all destination and attachment handling
            ' below.
            myChooser = myObsalin.AddPostboxFile(myTempName)
            If myChooser <> 1 Then
                bDelItem = False
                MsgBox(OL_ErrorMoveToMailbox & ": " & myTempName & ", " & FnlUrl, MsgBoxStyle.OkOnly, "OBSALIN")
            End If
        Else
            If bDebugMode Then dfile.WriteLine("No main document")
            ' Modes without a main file record success so the destination and attachment steps
            ' still run.
            myChooser = 1
        End If

        ' A negative result skips the whole Else block, including the endfunc and endloc labels.
        ' No destination is resolved and no attachment is processed.
        If myChooser < 0 Then
            MsgBox(OL_ErrorMoveToMailbox)
            bDelItem = False
        Else

            ' Mode 4 chooses no destination for the main item. Its attachments get a parent from
            ' CreateDestParent further down.
            If OutlMode <> 4 Then
                If bAutoSaveBtnClicked = True Then
                    ' The cookie is cleared before the script runs, so an empty value afterwards
                    ' means no target. A set value is joined with LookupDelimiter and
                    ' Functions.myObsalinName and resolved through LookupIndex.
                    myObsalin.SetCookie("MailAutoSaveDest", "")
                    If bDebugMode Then dfile.WriteLine("RunObsalinSript MailAutoSaveDest")
                    myObsalin.RunObsalinScript("MailAutoSaveDest")
                    If myObsalin.GetCookie("MailAutoSaveDest") = "" Then
                        If bDebugMode Then dfile.WriteLine("Cookie not changed")
                        myObsalin.ActionKey = 0
                    Else
                        myObsalin.ActionKey = myObsalin.LookupIndex(myObsalin.GetCookie("MailAutoSaveDest") & myObsalin.LookupDelimiter & EllaNo.Functions.myObsalinName)
                    End If
                Else
                    If bManTarget Then
                        ' The Mode cookie tells OBSALIN_MAILDEST the context. 1 and 2 are for the main
                        ' item and 3 and 4 for additional recipients, each pair split by
                        ' bManTarget. ActionKey is reset so that a positive value afterwards comes
                        ' only from the script.
                        myObsalin.SetCookie("Mode", "1")
                    Else
                        myObsalin.SetCookie("Mode", "2")
                    End If
                    myObsalin.ActionKey = 0
                    If bDebugMode Then dfile.WriteLine("Run OBSALIN Script OBSALIN_MAILDEST")
                    myObsalin.RunObsalinScript("OBSALIN_MAILDEST")
                End If

                ' A positive ActionKey names an existing target, and the posted file is moved
                ' straight under it. Targets are passed as "#" followed by the id, for example
                ' "#1234", and the id is handed back through the ByRef ParentId.
                If myObsalin.ActionKey > 0 Then
                    If bDebugMode Then dfile.WriteLine("ActionKey changed, move to archive, id=" & Str(myObsalin.ActionKey))
                    myChooser = myObsalin.MoveToArchive("#" & myObsalin.ActionKey)
                    If myChooser = 1 Then
                        ShowInfoMsg("OBSALIN", myObjShort, "")
                        myObsalin.RunObsalinScript("OBSALIN_VBA_ARCHIVED")
                    Else
                        bDelItem = False
                    End If
                    ParentId = myObsalin.ActionKey
                Else
                    If myObsalin.ActionKey <= 0 Then
                        ' Without a script target, ParentId decides the path. Zero resolves a
                        ' destination from myObsalinDest now, and any other value files the item
                        ' under that existing parent.
                        If ParentId = 0 Then
                            If bDebugMode Then dfile.WriteLine("ActionKey = 0, Save OBSALIN object")
                            ' SaveObject(1) here and SaveObject(2) below bracket the index lookup
                            ' and any CreateDestParent call. MoveToArchive runs only after the
                            ' second of the pair.
                            myObsalin.SaveObject(1)
                            myObsalinName = myObsalinDest

                            ' The lookup key differs by path. Manual saves use "OUTLELO=" with the
                            ' destination, "!!" and Functions.myObsalinName, for example
                            ' "OUTLELO=Sales!!Archive". Auto-save uses "ELOOUTL9=" with the
                            ' current user's name in place of Functions.myObsalinName.
                            If Not bAutoSaveBtnClicked Then
                                If bDebugMode Then dfile.WriteLine("Lookup Index=OUTLELO=" & myObsalinName & "!!" & EllaNo.Functions.myObsalinName)
                                myObsalinId = myObsalin.LookupIndex("OUTLELO=" & myObsalinName & "!!" & EllaNo.Functions.myObsalinName)
                            Else
                                If bDebugMode Then dfile.WriteLine("Lookup Index=ELOOUTL9=" & myObsalinName & "!!" & objNS.CurrentUser.Name)
                                myObsalinId = myObsalin.LookupIndex("ELOOUTL9=" & myObsalinName & "!!" & objNS.CurrentUser.Name)
                            End If

                            ' A missing index entry is created through CreateDestParent. If that
                            ' also yields less than 1, an error is shown and the function returns
                            ' Nothing without moving the posted file.
                            If myObsalinId < 1 Then
                                If bDebugMode Then dfile.WriteLine("Index not found -> call function CreateDestParent")
                                myObsalinId = CreateDestParent(myObsalin, myObsalinName, EllaNo.Functions.myObsalinName)
                            End If
                            If myObsalinId < 1 Then
                                i = MsgBox(OL_ErrorCreateIndex, MsgBoxStyle.OkOnly, "OBSALIN")
                                SaveItem = Nothing
                                Exit Function
                            End If

                            If bDebugMode Then dfile.WriteLine("ReLoad OBSALIN Object")
                            myObsalin.SaveObject(2)
                            If bDebugMode Then dfile.WriteLine("MoveToArchive, Id=" & Str(myObsalinId))
                            ' A result of 1 counts as success. Any other value only clears
                            ' bDelItem, and ParentId below is still set to the resolved id.
                            myChooser = myObsalin.MoveToArchive("#" & myObsalinId)

                            If myChooser = 1 Then
                                If bDebugMode Then dfile.WriteLine("Transfer ok, try to run script OBSALIN_VBA_ARCHIVED")
                                myObsalin.RunObsalinScript("OBSALIN_VBA_ARCHIVED")
                                ' If the subject already starts with the prefix (InStr returns 1),
                                ' the function exits at once. That skips ShowInfoMsg, the ParentId
                                ' update, recipient references and all attachment handling for
                                ' this item. Example: prefix "[OBSALIN]" with subject "[OBSALIN] Offer"
                                ' exits; with subject "Offer" it becomes "[OBSALIN] Offer".
                                If bAutoSaveBtnClicked = True Then
                                    If bDebugMode Then dfile.WriteLine("Transfer ok, try to run script OBSALIN_VBA_ARCHIVED")
                                    If ConfigFrm.cbAutoSavePrefix.CheckState Then
                                        If bDebugMode Then dfile.WriteLine("Check Prefix")
                                        If ConfigFrm.AutoSavePrefix.Text <> "" Then
                                            If bDebugMode Then dfile.WriteLine("Prefix text exists")
                                            If InStr(OutlItem.Subject, ConfigFrm.AutoSavePrefix.Text) = 1 Then
                                                If bDebugMode Then dfile.WriteLine("Prefix is the same -> exit function")
                                                SaveItem = Nothing
                                                Exit Function
                                            End If
                                            OutlItem.Subject = ConfigFrm.AutoSavePrefix.Text & " " & OutlItem.Subject
                                            OutlItem.Save()
                                            ' When WriteFieldObsalinArchived is "1", a named
                                            ' string property is written with the value "0~" &
                                            ' GetTimeStr() & "~" & guid. The guid is taken from
                                            ' the entry GetEntryId(-2) returns, and the item is
                                            ' saved a second time to keep the value.
                                            If WriteFieldObsalinArchived = "1" Then
                                                If bDebugMode Then dfile.WriteLine("Try to write ELOarchived field for save button")
                                                ' Errors here are ignored, so a failed property
                                                ' write leaves the prefixed subject saved without
                                                ' the extra field.
                                                On Error Resume Next
                                                If bDebugMode Then dfile.WriteLine("Write field ObsalinArchived")

                                                Functions.ID = myObsalin.GetEntryId(-2)
                                                GuidStr = myObsalin.GetGuidFromObj(Functions.ID)

                                                If bDebugMode Then dfile.WriteLine("Obsalin guid=" & GuidStr)

                                                'write eloarchived field
                                                PropertyUrl = "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ObsalinArchived"
                                                NewText = "0" & "~" & GetTimeStr() & "~" & GuidStr
                                                MyAccessor = OutlItem.PropertyAccessor
                                                MyAccessor.SetProperty(PropertyUrl, NewText)

                                                If bDebugMode Then dfile.WriteLine("Written: " & NewText)
                                                OutlItem.Save()
                                                If bDebugMode Then dfile.WriteLine("Data updated")
                                            End If
                                        End If
                                    End If
                                End If
                                ShowInfoMsg("OBSALIN", myObjShort, "")
                            Else
                                bDelItem = False
                            End If
                            ' Set whether or not the move succeeded, so the caller receives the
                            ' folder id that was resolved or created.
                            ParentId = myObsalinId
                        Else
                            ' The ParentId passed in is reused without any lookup or folder
                            ' creation.
                            myObsalinId = ParentId
                            myChooser = myObsalin.MoveToArchive("#" & myObsalinId)
                            If myChooser = 1 Then
                                myObsalin.RunObsalinScript("OBSALIN_VBA_ARCHIVED")
                                ' These are the same prefix and property steps as the branch
                                ' above, with the checkbox tested before the auto-save flag. Both
                                ' must hold, so the result is the same.
                                If ConfigFrm.cbAutoSavePrefix.CheckState Then
                                    If bAutoSaveBtnClicked = True Then
                                        If ConfigFrm.AutoSavePrefix.Text <> "" Then
                                            If InStr(OutlItem.Subject, ConfigFrm.AutoSavePrefix.Text) = 1 Then
                                                SaveItem = Nothing
                                                Exit Function
                                            End If
                                            OutlItem.Subject = ConfigFrm.AutoSavePrefix.Text & " " & OutlItem.Subject.ToString
                                            OutlItem.Save()
                                            If WriteFieldObsalinArchived = "1" Then
                                                If bDebugMode Then dfile.WriteLine("Try to write ELOarchived field for save button")
                                                On Error Resume Next
                                                If bDebugMode Then dfile.WriteLine("Write field ObsalinArchived")

                                                Functions.ID = myObsalin.GetEntryId(-2)
                                                GuidStr = myObsalin.GetGuidFromObj(Functions.ID)

                                                If bDebugMode Then dfile.WriteLine("Obsalin guid=" & GuidStr)

                                                'write eloarchived field
                                                PropertyUrl = "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ObsalinArchived"
                                                NewText = "0" & "~" & GetTimeStr() & "~" & GuidStr
                                                MyAccessor = OutlItem.PropertyAccessor
                                                MyAccessor.SetProperty(PropertyUrl, NewText)

                                                If bDebugMode Then dfile.WriteLine("Written: " & NewText)
                                                OutlItem.Save()
                                                If bDebugMode Then dfile.WriteLine("Data updated")
                                            End If
                                        End If
                                    End If
                                End If
                                ShowInfoMsg("OBSALIN", myObjShort, "")
                            Else
                                bDelItem = False
                            End If
                            ' Clearing the ByRef ObsalinName makes the additional-recipient filing
                            ' below skip this item, and the caller sees the empty value on the
                            ' next call.
                            ObsalinName = ""
                        End If
                    End If
                End If

                ' myMainObjId keeps the id of the main document. Attachment documents in modes 3, 4, 6
                ' and 8 are linked to it.
                myMainObjId = myObsalin.GetEntryId(-2)

                ' Resume-next is still active here, so a Kill on a file that was never created
                ' does not stop the function.
                If OutlMode = 5 Or OutlMode = 6 Or OutlMode = 7 Then
                    If bDebugMode Then dfile.WriteLine("Kill temporary print files")
                    Kill(myTempName)
                    Kill(FnlUrl)
                End If

                ' When the first selected item is in a folder named like the default Inbox,
                ' auto-save skips the recipient references and jumps to the attachment steps.
                If bAutoSaveBtnClicked = True Then
                    If objNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Name = objExpl.Selection.Item(1).Parent.Name Then
                        GoTo endfunc
                    End If
                End If

                If Not TypeName(OutlItem) = "ReportItem" And Not TypeName(OutlItem) = "PostItem" Then
                    ' References are added only when there is more than one recipient and ObsalinName
                    ' is still set; report and post items have none. The loop starts at 2, so the
                    ' first recipient never gets a reference here.
                    If myReci.Count > 1 And ObsalinName <> "" Then
                        If bDebugMode Then dfile.WriteLine("Get IgnoreAdditionalRecipients")
                        ' With IgnoreAdditionalRecipients checked, the loop in the Else branch
                        ' only walks the names to set myObsalinDest and creates no references.
                        If Not (ConfigFrm.IgnoreAdditionalRecipients.CheckState = CheckState.Checked) Then
                            If bDebugMode Then dfile.WriteLine("IgnoreAdditionalRecipients <> 1")
                            If bDebugMode Then dfile.WriteLine("myReci.Count > 1, save OBSALIN object")
                            ' SaveObject(1) before and SaveObject(2) after the loop bracket all
                            ' reference work. Every reference is inserted for the document id
                            ' myUpl read in between.
                            myObsalin.SaveObject(1)

                            If bDebugMode Then dfile.WriteLine("GetEntryId(-2)")
                            myUpl = myObsalin.GetEntryId(-2)
                            If bDebugMode Then dfile.WriteLine("DocID=" & Str(myUpl))
                            For x = 2 To myReci.Count
                                ' myObsalinDest is ByRef, so after either loop the caller holds the
                                ' cleaned name of the last recipient.
                                myObsalinDest = myReci(x).Name
                                myObsalinDest = Replace(myObsalinDest, "'", "")
                                If bDebugMode Then dfile.WriteLine("OBSALIN Destination=" + myObsalinDest)
                                ' Each further recipient uses the same cookie and script protocol
                                ' as the main item. Auto-save asks MailAutoSaveDest, and manual
                                ' mode runs OBSALIN_MAILDEST.
                                If bAutoSaveBtnClicked = True Then
                                    myObsalin.SetCookie("MailAutoSaveDest", "")
                                    If bDebugMode Then dfile.WriteLine("RunObsalinSript MailAutoSaveDest")
                                    myObsalin.RunObsalinScript("MailAutoSaveDest")
                                    If myObsalin.GetCookie("MailAutoSaveDest") = "" Then
                                        If bDebugMode Then dfile.WriteLine("Cookie not changed")
                                        myObsalin.ActionKey = 0
                                    Else
                                        myObsalin.ActionKey = myObsalin.LookupIndex(myObsalin.GetCookie("MailAutoSaveDest") & myObsalin.LookupDelimiter & EllaNo.Functions.myObsalinName)
                                    End If
                                Else
                                    If bManTarget Then
                                        myObsalin.SetCookie("Mode", "3")
                                    Else
                                        myObsalin.SetCookie("Mode", "4")
                                    End If
                                    myObsalin.ActionKey = 0
                                    If bDebugMode Then dfile.WriteLine("Run Script OBSALIN_MAILDEST")
                                    myObsalin.RunObsalinScript("OBSALIN_MAILDEST")
                                End If

                                ' A script target gets a reference directly. Otherwise
                                ' CreateDestParent builds a parent from the cleaned recipient
                                ' name, and a result of 0 or less adds no reference for that
                                ' recipient.
                                If myObsalin.ActionKey > 0 Then
                                    If bDebugMode Then dfile.WriteLine("ActionKey > 0")
                                    If bDebugMode Then dfile.WriteLine("InsertRef, ID=" & Str(myUpl) & ", Parent=" & Str(myObsalin.ActionKey))
                                    myObsalin.InsertRef(myUpl, -1, myObsalin.ActionKey, 0)
                                Else
                                    If myObsalin.ActionKey <= 0 Then
                                        If bDebugMode Then dfile.WriteLine("ActionKey=0")
                                        myObsalinName = myObsalinDest
                                        If bDebugMode Then dfile.WriteLine("CreateRegister")
                                        myObsalinId = CreateDestParent(myObsalin, myObsalinName, EllaNo.Functions.myObsalinName)
                                        If myObsalinId > 0 Then
                                            If bDebugMode Then dfile.WriteLine("InsertRef, ID=" & Str(myUpl) & ", Parent=" & Str(myObsalinId))
                                            myObsalin.InsertRef(myUpl, -1, myObsalinId, 0)
                                        End If
                                    End If
                                End If
                            Next
                            If bDebugMode Then dfile.WriteLine("Reload OBSALIN object")
                            myObsalin.SaveObject(2)
                        Else
                            For x = 2 To myReci.Count
                                myObsalinDest = myReci(x).Name
                                myObsalinDest = Replace(myObsalinDest, "'", "")
                            Next
                        End If
                    End If
                End If

            End If

            ' A negative result from the last MoveToArchive call above shows a message and jumps
            ' past both attachment blocks to endloc.
            If myChooser < 0 Then MsgBox(OL_TransferToArchive) : GoTo endloc
endfunc:

            ' Modes 2, 7 and 9 add attachments as parts of the document whose id GetEntryId(-2)
            ' returns now. ndxAttach numbers them from 1 and counts only attachments that reach
            ' the insert call.
            If OutlMode = 2 Or OutlMode = 7 Or OutlMode = 9 Then
                If bDebugMode Then dfile.WriteLine("Insert Doc Attachments, Outlook Mode = 2 or 7 or 9")
                If bDebugMode Then dfile.WriteLine("GetEntryId (-2)")
                myUpl = myObsalin.GetEntryId(-2)

                nrAtt = OutlItem.Attachments
                ndxAttach = 1
                For Each myAttachment In nrAtt
                    ' Each pass arms its own handler. On any failure, attend runs On Error GoTo
                    ' -1, which clears the active error so the next attachment can arm the handler
                    ' again.
                    On Error GoTo attend
                    If bDebugMode Then dfile.WriteLine("Attachment type = " & myAttachment.Type)
                    ' Attachments whose Type is 6 are skipped and do not advance ndxAttach.
                    If myAttachment.Type = 6 Then GoTo attend
                    If bDebugMode Then dfile.WriteLine("Looking for attachment extension " & myAttachment.filename)
                    ' A name without a dot, or with more than 7 characters after its last dot,
                    ' gets ".ukn" appended. For example, "report" becomes "report.ukn",
                    ' "a.verylongext" (11 after the dot) becomes "a.verylongext.ukn", and "a.pdf"
                    ' stays as it is.
                    If (InStrRev(myAttachment.filename, ".") = 0) Then
                        myFil = myAttachment.filename & ".ukn"
                    Else
                        If (Len(myAttachment.filename) - InStrRev(myAttachment.filename, ".")) > 7 Then
                            myFil = myAttachment.filename & ".ukn"
                        Else
                            myFil = myAttachment.filename
                        End If
                    End If

                    ' The temp copy is TempFolder & "OBSALIN_" & the name MakeFileName returns,
                    ' for example "C:\Temp\OBSALIN_a.pdf".
                    myFil = MakeFileName(myFil)
                    If bDebugMode Then dfile.WriteLine("SaveAsFile " & TempFolder + "OBSALIN_" & myFil)
                    If Dir(TempFolder + "OBSALIN_" & myFil, FileAttribute.Hidden Or FileAttribute.ReadOnly) <> "" Then
                        If bDebugMode Then dfile.WriteLine("File: " & TempFolder & "OBSALIN_" & myFil & " is readonly -> set to normal")

                        On Error Resume Next

                        SetAttr(TempFolder & "OBSALIN_" & myFil, vbNormal)
                        Kill(TempFolder & "OBSALIN_" & myFil)
                        If Err.Number Then MsgBox(sErrDelete & ": " & TempFolder & "OBSALIN_" & myFil)

                        On Error GoTo attend
                    End If
                    myAttachment.SaveAsFile(TempFolder & "OBSALIN_" & myFil)

                    ' A saved copy that carries hidden or read-only attributes is reset to normal,
                    ' so the Kill after the insert can remove it.
                    If Dir(TempFolder & "OBSALIN_" & myFil, FileAttribute.Hidden Or FileAttribute.ReadOnly) <> "" Then
                        If bDebugMode Then dfile.WriteLine("File: " & TempFolder & "OBSALIN_" & myFil & " is readonly -> set to normal")

                        On Error Resume Next

                        SetAttr(TempFolder & "OBSALIN_" & myFil, vbNormal)
                        If Err.Number Then MsgBox(sErrSetAttrib & ": " & TempFolder & "OBSALIN_" & myFil)

                        On Error GoTo attend
                    End If

                    ' Older product versions use InsertDocAttachment without display name or
                    ' index. Newer ones pass DisplayName and ndxAttach.
                    If (myObsalin.Version < 300175 And ELOproduct = "ELOprofessional") Or (ELOproduct = "ELOoffice" And myObsalin.Version < 500000) Then
                        If bDebugMode Then dfile.WriteLine("InsertDocAttachment, ELOproduct=" & ELOproduct)
                        myObsalin.InsertDocAttachment(myUpl, TempFolder & "OBSALIN_" & myFil)
                    Else
                        If bDebugMode Then dfile.WriteLine("InsertDocAttachmentEx, ELOproduct=" & ELOproduct)
                        myObsalin.InsertDocAttachmentEx(myUpl, TempFolder & "OBSALIN_" & myFil, myAttachment.DisplayName, ndxAttach)
                    End If

                    ndxAttach = ndxAttach + 1

                    ' The copy is removed after each insert. A failure before this point jumps to
                    ' attend and leaves the file in place.
                    Kill(TempFolder & "OBSALIN_" & myFil)
attend:
                On Error GoTo -1
                Next
                On Error Resume Next

            End If

            ' Modes 3, 4, 6 and 8 file each attachment as a separate document. It is prepared,
            ' posted, moved under a parent and linked to myMainObjId, so mode 8 stores both the
            ' .msg and its attachments individually.
            If OutlMode = 3 Or OutlMode = 4 Or OutlMode = 6 Or OutlMode = 8 Then
                If bDebugMode Then dfile.WriteLine("OutlMode 3,4,6 or 8, Get Attachments")
                nrAtt = OutlItem.Attachments

                For Each myAttachment In nrAtt
                    On Error GoTo attend2
                    If bDebugMode Then dfile.WriteLine("Attachment type = " & myAttachment.Type)
                    If myAttachment.Type = 6 Then GoTo attend2
                    If bDebugMode Then dfile.WriteLine("Looking for attachment extension " & myAttachment.filename)
                    If (InStrRev(myAttachment.filename, ".") = 0) Then
                        myFil = myAttachment.filename & ".ukn"
                    Else
                        If (Len(myAttachment.filename) - InStrRev(myAttachment.filename, ".")) > 7 Then
                            myFil = myAttachment.filename & ".ukn"
                        Else
                            myFil = myAttachment.filename
                        End If
                    End If

                    myFil = MakeFileName(myFil)

                    If bDebugMode Then dfile.WriteLine("SaveAsFile, file name= " + TempFolder & "OBSALIN_" & myFil)

                    If Dir(TempFolder & "OBSALIN_" & myFil, FileAttribute.Hidden Or FileAttribute.ReadOnly) <> "" Then
                        If bDebugMode Then dfile.WriteLine("File: " & TempFolder + "OBSALIN_" & myFil & " is readonly -> set to normal")

                        On Error Resume Next

                        SetAttr(TempFolder & "OBSALIN_" & myFil, vbNormal)
                        Kill(TempFolder & "OBSALIN_" & myFil)
                        If Err.Number Then MsgBox(sErrDelete & ": " & TempFolder & "OBSALIN_" & myFil)

                        On Error GoTo attend2
                    End If
                    myAttachment.SaveAsFile(TempFolder & "OBSALIN_" & myFil)

                    If Dir(TempFolder & "OBSALIN_" & myFil, FileAttribute.Hidden Or FileAttribute.ReadOnly) <> "" Then
                        If bDebugMode Then dfile.WriteLine("File: " & TempFolder + "OBSALIN_" & myFil & " is readonly -> set to normal")
                        On Error Resume Next
                        SetAttr(TempFolder & "OBSALIN_" & myFil, vbNormal)
                        If Err.Number Then MsgBox(sErrSetAttrib & ": " & TempFolder & "OBSALIN_" & myFil)
                        On Error GoTo attend2
                    End If

                    ' Each attachment starts a new object with the same OutlMask as the main item.
                    myObsalin.PrepareObjectEx(-2, 254, OutlMask)

                    ' At or above these thresholds, a mask registered for the file's extension
                    ' replaces OutlMask. A return of -1 means none, and GetDocExtMask is called a
                    ' second time to read the value.
                    If ELOproduct = "ELOprofessional" And myObsalin.Version >= 600178 Or (ELOproduct = "ELOoffice" And myObsalin.Version >= 800026000) Then
                        If bDebugMode Then dfile.WriteLine("Try to get DocExtMask")
                        If myObsalin.GetDocExtMask(myFil) <> -1 Then
                            If bDebugMode Then dfile.WriteLine("DocExtMask found")
                            myObsalin.ObjMaskNo = myObsalin.GetDocExtMask(myFil)
                        End If
                    End If

                    If bDebugMode Then dfile.WriteLine("ObjShort=" & myObjShort & " ( " & myAttachment.DisplayName.ToString & " )")

                    ' For example, short name "[A] Offer" with display name "price.pdf" gives "[A]
                    ' Offer ( price.pdf )".
                    myObsalin.ObjShort = myObjShort & " ( " & myAttachment.DisplayName.ToString & " )"

                    If (ELOproduct = "ELOprofessional" And myObsalin.Version >= 400034) Or (ELOproduct = "ELOoffice" And myObsalin.Version >= 600000) Then
                        If bDebugMode Then dfile.WriteLine("Set ObjTypeEx")

                        myObsalin.ObjTypeEx = myObsalin.LookupDocType(myFil, 254)
                    End If

                    ' Colour is chosen as for the main item. Unlike the main item, the edit dialog
                    ' below is also offered during auto-save.
                    If bAutoSaveBtnClicked Then
                        If objNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Name = objExpl.Selection.Item(1).Parent.Name Then
                            'OBSALIN colour sended item
                            If ConfigFrm.ColorSended.Text <> "" Then
                                myObsalin.DocKind = Microsoft.VisualBasic.Val(ConfigFrm.ColorSended.Text)
                            End If
                        Else
                            'OBSALIN colour received item
                            If ConfigFrm.ColorReceived.Text <> "" Then
                                myObsalin.DocKind = Microsoft.VisualBasic.Val(ConfigFrm.ColorReceived.Text)
                            End If
                        End If
                    End If

                    If ConfigFrm.ShowEditObject.CheckState = CheckState.Checked Then
                        myObsalin.DoEditObject()
                    End If

                    If bDebugMode Then dfile.WriteLine("AddPostboxFile: " + TempFolder + "OBSALIN_" + myFil)
                    If myObsalin.AddPostboxFile(TempFolder + "OBSALIN_" + myFil) <> 1 Then
                        bDelItem = False
                        MsgBox(OL_ErrorMoveToMailbox & ": " & TempFolder & "OBSALIN_" & myFil & ", " & FnlUrl, MsgBoxStyle.OkOnly, "OBSALIN")
                    End If

                    ' The temp copy is deleted whether or not posting succeeded.
                    Kill(TempFolder + "OBSALIN_" + myFil)

                    ' Mode 4 resolves a parent from myObsalinDest for every attachment. Other modes
                    ' reuse the ParentId found for the main item.
                    If OutlMode = 4 Then
                        If bDebugMode Then dfile.WriteLine("OutlMode = 4 -> Call function CreateDestParent")
                        ' ParentId is ByRef, so in mode 4 the caller ends up with the parent
                        ' resolved for the last attachment.
                        ParentId = CreateDestParent(myObsalin, myObsalinDest, EllaNo.Functions.myObsalinName)
                    End If

                    If bDebugMode Then dfile.WriteLine("MoveToArchive, id=" & Str(ParentId))
                    ' On a failed move, bDelItem is cleared and the file named by ActivePostFile
                    ' is deleted.
                    If myObsalin.MoveToArchive("#" & ParentId) = 1 Then
                        ShowInfoMsg("OBSALIN", myObjShort, "")
                    Else
                        bDelItem = False
                        Kill(myObsalin.ActivePostFile)
                    End If

                    ' The new attachment's id is linked to the main document id captured before
                    ' both attachment blocks.
                    myUpl = myObsalin.GetEntryId(-2)
                    myChooser = myObsalin.AddLink(myMainObjId, myUpl)
attend2:
                On Error GoTo -1
                Next
                On Error Resume Next

            End If
endloc:
        End If
        ' SaveItem is only ever assigned Nothing, so the function returns Nothing on every path,
        ' including a normal finish.
        If bDebugMode Then dfile.WriteLine("End function SaveItem")
    End Function

End Class
