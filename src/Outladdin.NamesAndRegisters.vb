' Provides helpers that turn Outlook items into archive entries: a compact local timestamp string,
' file-name cleaning, a function that finds or builds the chain of index nodes for a destination,
' a delimiter counter and a timed success message. CreateDestParent reads the target path from
' ConfigFrm, walks it through the archive object with LookupIndex and creates missing nodes.
' GetLevels gives the depth that a newly created child will get. The archive object carries a
' current object between PrepareObjectEx, setting ObjShort and ObjIndex, UpdateObject and
' GetEntryId, so those calls must run in that order.
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook


Partial Public Class Outladdin

    ''' <summary>
    ''' Builds a 14-character local timestamp, year then month, day, hour, minute and second, by
    ''' padding each part below 10 to two digits, so a month of 3 becomes "03".
    ''' </summary>
    Public Function GetTimeStr() As String
        Dim lpSystemTime As SYSTEMTIME
        GetLocalTime(lpSystemTime)
        GetTimeStr = lpSystemTime.wYear
        Dim Mstr As String = lpSystemTime.wMonth
        If Len(Mstr) = 1 Then Mstr = "0" & Mstr
        GetTimeStr = GetTimeStr & Mstr
        Mstr = lpSystemTime.wDay
        If Len(Mstr) = 1 Then Mstr = "0" & Mstr
        GetTimeStr = GetTimeStr & Mstr
        Mstr = lpSystemTime.wHour
        If Len(Mstr) = 1 Then Mstr = "0" & Mstr
        GetTimeStr = GetTimeStr & Mstr
        Mstr = lpSystemTime.wMinute
        If Len(Mstr) = 1 Then Mstr = "0" & Mstr
        GetTimeStr = GetTimeStr & Mstr
        Mstr = lpSystemTime.wSecond
        If Len(Mstr) = 1 Then Mstr = "0" & Mstr
        GetTimeStr = GetTimeStr & Mstr
    End Function

    ''' <summary>
    ''' sName is ByRef and is overwritten in place, so the caller's variable also ends up holding
    ''' the cleaned name.
    ''' </summary>
    Public Function MakeFileName(ByRef sName) As Object
        sName = UnicodeToAscii(sName)
        sName = Replace(sName, "/", "_")
        sName = Replace(sName, "\", "_")
        sName = Replace(sName, ":", "_")
        sName = Replace(sName, "<", "_")
        sName = Replace(sName, ">", "_")
        sName = Replace(sName, "*", "_")
        ' Question marks become "X" rather than "_", unlike the other characters that are not
        ' allowed in file names.
        sName = Replace(sName, "?", "X")
        sName = Replace(sName, """", "_")
        sName = Replace(sName, "|", "_")
        MakeFileName = sName
    End Function


    ''' <summary>
    ''' Rebuilds the string one character at a time via Asc and Chr, so each result character is
    ''' what Chr gives for the code Asc returned; input must stay within the Short range of 32767
    ''' characters.
    ''' </summary>
    Function UnicodeToAscii(ByRef pstrUnicode) As Object
        Dim intLoop As Short
        Dim intLen As Short
        Dim strReturn As String
        Dim strchar As String

        strReturn = ""
        intLen = Len(pstrUnicode)

        For intLoop = 1 To intLen
            strchar = Asc(Mid(pstrUnicode, intLoop, 1))
            strReturn = strReturn + Chr(CInt(strchar))
        Next

        UnicodeToAscii = strReturn
    End Function
    '--------------------------------------------------------------------------------
    ' Function CreateDestParent
    '   Creates an index node
    ' Parameters:
    '   ByRef myObsalin - Archive automation object
    '   myObsalinDest   - Dest path
    '--------------------------------------------------------------------------------
    Private Function CreateDestParent(ByRef myObsalin As Object, ByRef myObsalinDest As Object, ByRef myObsalinName As Object)
        Dim RC As Integer
        Dim Delim As String, RegisterStr As String, TmpPath As Object, TmpNr As Object, iLevel As Object, i As Object, MaskNo As Object, FirstLetter As Object
        Dim LookupCmd As String
        Dim TmpStruct As Object

        If bDebugMode = True Then dfile.WriteLine("Function CreateDestParent")
        myObsalinDest = Replace(myObsalinDest, """", "")
        myObsalinDest = Replace(myObsalinDest, "<", "")
        myObsalinDest = Replace(myObsalinDest, ">", "")
        myObsalinDest = Replace(myObsalinDest, "|", "-")
        Delim = myObsalin.LookupDelimiter
        If bAutoSaveBtnClicked = True Then
            ' Tells sent items apart by comparing the Sent Mail folder name with the parent folder
            ' name of the first selected item.
            If Me.objNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Name = objExpl.Selection.Item(1).Parent.Name Then
                RegisterStr = Replace(ConfigFrm.AutoSaveBtnTargetSended.Text, ";", Delim)
            Else
                RegisterStr = Replace(ConfigFrm.AutoSaveBtnTarget.Text, ";", Delim)
            End If
        Else
            RegisterStr = Replace(ConfigFrm.AutoSendTarget.Text, ";", Delim)
        End If
        ' The leading delimiter makes Split yield an empty element 0, which is why the creation
        ' loop starts at level 1.
        RegisterStr = Delim & RegisterStr
        If ConfigFrm.MyNameIndex.CheckState = CheckState.Checked Then
            RegisterStr = RegisterStr & Delim & myObsalinName
        End If
        If ConfigFrm.RegAndOwnIndex.CheckState = CheckState.Checked Then
            RegisterStr = RegisterStr & Delim & Left(myObsalinDest, 1)
        End If
        If bDebugMode = True Then dfile.WriteLine("Destination=" & RegisterStr)
        i = myObsalin.LookupIndex(RegisterStr)
        If i < 1 Then
            If bDebugMode = True Then dfile.WriteLine("Destination not found, create it")
            TmpStruct = Split(RegisterStr, Delim)
            iLevel = 1
            i = 1
            ' Walks the path one level at a time, with i holding the parent id. Each step looks up
            ' "Delim#parent Delim name" and only creates the node when the result is not above 1.
            Do Until iLevel > UBound(TmpStruct)
                TmpPath = Delim & "#" & i & Delim & TmpStruct(iLevel)
                TmpNr = myObsalin.LookupIndex(TmpPath)
                If TmpNr > 1 Then
                    i = TmpNr
                Else
                    If myObsalin.QueryOption(13) = "ERROR" Or myObsalin.QueryOption(13) = "Error" Then
                        MaskNo = 0
                    Else
                        MaskNo = CShort(myObsalin.QueryOption(13))
                    End If
                    myObsalin.PrepareObjectEx(0, iLevel, MaskNo)
                    myObsalin.ObjShort = TmpStruct(iLevel)
                    myObsalin.ObjIndex = "#" & i
                    ' A negative UpdateObject result aborts with -99, leaving any levels already
                    ' created in place.
                    If (myObsalin.UpdateObject) < 0 Then
                        MsgBox(OL_ErrorCreateIndexX & " " & TmpStruct(iLevel))
                        CreateDestParent = -99
                        Exit Function
                    End If
                    ' The new id becomes the parent for the next level. When the loop ends, iLevel
                    ' is one past the last created level, which is the level for the leaf.
                    i = myObsalin.GetEntryId(-2)
                End If
                iLevel = iLevel + 1
            Loop
        Else
            ' SaveObject(1) and SaveObject(2) bracket the PrepareObjectEx call used only to read
            ' ObjTypeEx, and SaveObject(2) runs on both the error and the success path.
            Call myObsalin.SaveObject(1)
            If bDebugMode = True Then dfile.WriteLine("Call PrepareObjectEx with ObjId")
            RC = myObsalin.PrepareObjectEx(i, 0, 0)
            RC = myObsalin.ObjTypeEx
            If RC >= 254 Then
                Call myObsalin.SaveObject(2)
                MsgBox(OL_ErrorCreateIndexX & " " & RegisterStr & ". " & OL_ErrorDocumentExists)
                CreateDestParent = -1
                Exit Function
            End If
            Call myObsalin.SaveObject(2)
            ' Gives the same depth the loop would give: ";A;B" has two delimiters, so the result
            ' is 3, as is UBound(Split) + 1.
            iLevel = GetLevels(RegisterStr, Delim)
        End If
        If OwnReg = 0 Then
            If bDebugMode = True Then dfile.WriteLine("OwnReg = 0")
            ' Skips one leading quote or angle bracket so the letter comes from the real name, and
            ' falls back to "*" when nothing is left.
            FirstLetter = UCase(Left(myObsalinDest, 1))
            If (FirstLetter = "'") Or (FirstLetter = """") Or (FirstLetter = "<") Then
                FirstLetter = UCase(Mid(myObsalinDest, 2, 1))
                If bDebugMode = True Then dfile.WriteLine("TmpDest=" & FirstLetter)
            End If
            If FirstLetter = "" Then FirstLetter = "*"
            myObsalinDest = FirstLetter
            If bDebugMode = True Then dfile.WriteLine("TmpDest=" & FirstLetter)
        End If

        ' Only when OwnReg is 1 does the destination become its own path element; otherwise the
        ' lookup below runs on the parent path as built so far.
        If OwnReg = 1 Then RegisterStr = RegisterStr & Delim & myObsalinDest

        TmpNr = myObsalin.LookupIndex(RegisterStr)
        If TmpNr < 1 Then
            If bDebugMode = True Then dfile.WriteLine("NewID < 1, Lookup ContactMask=" & ContactMask)
            ' Mask choice for the leaf is the named ContactMask, then option 13, then 1, while
            ' intermediate levels fall back to 0.
            MaskNo = myObsalin.LookupMaskName(ContactMask)
            If MaskNo = -1 Then
                If bDebugMode = True Then dfile.WriteLine("No ContactMask, lookup structure element")
                LookupCmd = myObsalin.QueryOption(13)
                If LookupCmd = "ERROR" Or LookupCmd = "Error" Then
                    If bDebugMode = True Then dfile.WriteLine("No structure element, MaskNo=1")
                    MaskNo = 1
                Else
                    If bDebugMode = True Then dfile.WriteLine("MaskNo=" & LookupCmd)
                    MaskNo = CShort(LookupCmd)
                End If
            End If
            myObsalin.PrepareObjectEx(0, iLevel, MaskNo)
            myObsalin.ObjShort = myObsalinDest
            myObsalin.ObjIndex = "#" & i
            If (myObsalin.UpdateObject) < 0 Then
                MsgBox(OL_ErrorCreateIndexX & " " & myObsalinDest)
                CreateDestParent = -99
                Exit Function
            End If
            CreateDestParent = myObsalin.GetEntryId(-2)
        Else
            Call myObsalin.SaveObject(1)
            If bDebugMode = True Then dfile.WriteLine("Call PrepareObjectEx with ObjId")
            RC = myObsalin.PrepareObjectEx(TmpNr, 0, 0)
            RC = myObsalin.ObjTypeEx
            If RC >= 254 Then
                Call myObsalin.SaveObject(2)
                MsgBox(OL_ErrorCreateIndexX & " " & RegisterStr & ". " & OL_ErrorDocumentExists)
                CreateDestParent = -1
                Exit Function
            End If
            Call myObsalin.SaveObject(2)
            CreateDestParent = TmpNr
        End If
        If bDebugMode = True Then dfile.WriteLine("End function CreateRegister")
    End Function

    ''' <summary>
    ''' Delim is compared one character at a time, so only single-character delimiters are counted.
    ''' The result is the count plus 1, so "|A|B" gives 3.
    ''' </summary>
    Public Function GetLevels(ByVal TargetString As String, ByVal Delim As String) As Short
        Dim i, Count As Object
        Count = 0
        For i = 1 To Len(TargetString)
            If Mid(TargetString, i, 1) = Delim Then
                Count = Count + 1
            End If
        Next
        Return (Count + 1)
    End Function

    ''' <summary>
    ''' Does nothing unless ShowSuccessMsg is checked. Otherwise it shows the topmost ShowMsg form
    ''' with a 2000 ms timer.
    ''' </summary>
    Public Function ShowInfoMsg(ByRef s As String, ByRef sItem As String, ByRef sAtt As String)
        If ConfigFrm.ShowSuccessMsg.CheckState = CheckState.Checked Then
            ShowMsg.Text = s
            ShowMsg.OlItem.Text = sItem
            ShowMsg.OlAtt.Text = sAtt
            ShowMsg.Timer1.Enabled = True
            ShowMsg.Timer1.Interval = 2000
            AlwaysOnTop(ShowMsg, True)
            ShowMsg.Show()
            ShowMsg.Timer1.Start()
            ' Blocks the caller while DoEvents keeps messages flowing. The loop ends only once
            ' Timer1.Enabled is set to False elsewhere, after which the form is hidden.
            Do While ShowMsg.Timer1.Enabled = True
                Application.DoEvents()
            Loop
            ShowMsg.Hide()
        End If
    End Function


End Class
