Imports System.ComponentModel
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook

Partial Public Class Outladdin

    Private Function ChangeLockTime(ByRef Time As Integer, ByRef Mode As Short) As Integer
        Dim OldTime As Integer
        Dim PvTime As Integer
        Dim MajorVersion As Short
        Dim MinorVersion As Short
        Dim TheVersion As Integer
        Dim Result As Boolean
        If bDebugMode = True Then dfile.WriteLine("In function ChangeLockTime")
        TheVersion = GetVersion()
        'examine le numéro de version des système windows pour avoir accès aux bonnes API Windows
        MajorVersion = TheVersion And &HFF
        MinorVersion = (TheVersion / 256) And &HFF
        ' Both bytes must be checked together: 4.90 qualifies by its minor number, while any major
        ' version of 5 or more qualifies alone.
        If (MajorVersion = 4 And MinorVersion >= 90 Or MajorVersion >= 5) Then 'Page 1029 Microsoft MSDN library
            If bDebugMode = True Then dfile.WriteLine("OS ready to set LockTime")
            If Mode = 0 Then
                Result = SetSystemParametersInfoA(&H2001, 0, 0, 2) 'Enable or Disable LockTime 0, Disable, 1 Enable
            End If
            If Mode = 1 Then
                Result = SetSystemParametersInfoA(&H2001, 0, Time, 2) 'set Locktime
            End If

            If Mode = 2 Then
                Result = GetSystemParametersInfoA(&H2000, 0, OldTime, 0) 'Read Locktime
                PvTime = OldTime
            End If
        End If
        If bDebugMode = True Then dfile.WriteLine("End function ChangeLockTime")
        ' PvTime is only filled in Mode 2, so Modes 0 and 1, and any older system, always return
        ' 0.
        Return PvTime
    End Function

    Function ShowInfoMsg1(ByRef s As String, ByRef sItem As String, ByRef sAtt As String, ByRef ss As String)
        'show the interface information IF activated
        Dim PvMsg As String
        PvMsg = ShowMsg.msg.Text
        ShowMsg.msg.Text = ss
        ShowMsg.Text = s
        ShowMsg.OlItem.Text = sItem
        ShowMsg.OlAtt.Text = sAtt
        ShowMsg.Timer1.Enabled = True
        ShowMsg.Timer1.Interval = 2000
        Call AlwaysOnTop(ShowMsg, True)
        ShowMsg.Show()
        ShowMsg.Timer1.Start()
        ' This blocks the caller until Timer1.Enabled turns False while DoEvents pumps messages;
        ' other events, including another call here, can run inside the loop.
        While ShowMsg.Timer1.Enabled = True
            System.Windows.Forms.Application.DoEvents()
        End While
        ShowMsg.Hide()
        ' The previous message text is put back so the form keeps its own text between popups.
        ShowMsg.msg.Text = PvMsg
        Return Nothing
    End Function
    Function CollectAttachments(ByRef io As Object) As String
        Dim i As Short
        Dim s As String
        If bDebugMode = True Then dfile.WriteLine("In function CollectAttachments")
        ' The label is 12 characters plus 10 spaces; later names get 22 spaces of padding so they
        ' line up under the first.
        s = "Attachments:          "
        ' i is a Short, so this assumes no more than 32767 attachments.
        For i = 1 To io.Attachments.Count
            If i = io.Attachments.Count Then
                s = s & io.Attachments.Item(i).DisplayName.ToString & vbCrLf
            Else
                s = s & io.Attachments.Item(i).DisplayName.ToString & vbCrLf & "                      "
            End If
        Next
        ' With no attachments the label still gets its line break before the separator.
        If io.Attachments.Count = 0 Then
            s = s & vbCrLf
        End If
        s = s & "------------------------------------------------------------" & vbCrLf & vbCrLf
        Return s
    End Function
    Function GetSmtpAddressSender(ByRef EntryId As String) As String
        ' Get Smtp address for the sender
        ' Présuppose que le message a été sélectionné dans Outlook
        On Error Resume Next
        If bDebugMode = True Then dfile.WriteLine("In function GetSmtpAddressSender")
        Dim ofields, ofield
        Dim smtpaddress As String

        If gobjCDO Is Nothing Then
            MsgBox("Impossible to get the smtp address. CDO (Collaboration Data Objects) must be installed.")
            On Error GoTo 0
            GetSmtpAddressSender = ""
            Exit Function
        End If
        If bDebugMode = True Then dfile.WriteLine("Mapi session found, cdo is installed.")
        Dim myCDOMail = gobjCDO.GetMessage(EntryId)
        If myCDOMail Is Nothing Then
            On Error GoTo 0
            If bDebugMode = True Then dfile.WriteLine("CDO no message")
            GetSmtpAddressSender = ""
            Exit Function
        End If
        If bDebugMode = True Then dfile.WriteLine("CDO message found")
        On Error GoTo 0
        If myCDOMail.Sender.Type = "EX" Then
            If bDebugMode = True Then dfile.WriteLine("Type = EX")
            ofields = myCDOMail.Sender.Fields(&H800F101E)
            ' Scans the multi-valued field for the first entry prefixed "SMTP:"; if there is none
            ' the result stays Nothing.
            For Each ofield In ofields.Value
                If Left(ofield, 5) = "SMTP:" Then
                    smtpaddress = Mid(ofield, 6)
                    If bDebugMode = True Then dfile.WriteLine("Address=" & smtpaddress)
                    Exit For
                End If
            Next
        Else
            If bDebugMode = True Then dfile.WriteLine("No EX, Address=" & myCDOMail.Sender.Address)
            smtpaddress = myCDOMail.Sender.Address
        End If
        GetSmtpAddressSender = smtpaddress
    End Function
    Function GetSmtpAddressRecipient(ByRef EntryId As String, ByRef Index As Integer) As String
        'Récupère l'adresse SMTP du contact n du message sélectionné
        On Error Resume Next
        If bDebugMode = True Then dfile.WriteLine("In function GetSmtpAddressRecipient")
        Dim objAE As Object
        Dim out, smtpaddress As String

        If gobjCDO Is Nothing Then
            If bDebugMode = True Then dfile.WriteLine("CDO not installed")
            MsgBox("Impossible to get the smtp address. CDO (Collaboration Data Objects) must be installed.")
            On Error GoTo 0
            GetSmtpAddressRecipient = ""
            Exit Function
        End If
        If bDebugMode = True Then dfile.WriteLine("Mapi session found, cdo is installed.")
        ' OMsg is not local, so it still holds this message after the function returns.
        OMsg = gobjCDO.GetMessage(EntryId)
        If OMsg Is Nothing Then
            On Error GoTo 0
            GetSmtpAddressRecipient = ""
            Exit Function
        End If
        If bDebugMode = True Then dfile.WriteLine("Mapi session found")
        On Error GoTo 0
        With OMsg
            out = .Recipients.Item(Index).Address
            If bDebugMode = True Then dfile.WriteLine("Address string is: " & out)
            ' Only "EX:" addresses without an "@" are resolved through the address entry; an "EX:"
            ' address containing "@" yields "".
            If InStr(UCase(out), "EX:") = 1 Then
                If Not (InStr(out, "@") > 0) Then
                    objAE = .Recipients.Item(Index).AddressEntry.Fields(&H39FE001E)
                    smtpaddress = objAE.Value
                Else
                    smtpaddress = ""
                End If
            Else
                If InStr(UCase(out), "SMTP:") = 1 Then
                    smtpaddress = Right(out, Len(out) - 5)
                Else
                    smtpaddress = ""
                End If
            End If
        End With
        objAE = Nothing
        If bDebugMode = True Then dfile.WriteLine("End function GetSmtpAddressRecipient with: " & smtpaddress)
        GetSmtpAddressRecipient = smtpaddress
    End Function
    Function GetSmtpAddressForRecipients(ByVal mail As Outlook.MailItem) As String

        'This function loops through all the recipients of the message and returns 
        'a string with the SMTP address of every recipient on the message, 
        'regardless of whether the recipient is an Exchange recipient or an external recipient with an SMTP address.

        ' Store the recipient SMTP address in a string. 
        Dim strSMTPAddress As String = ""
        ' Loop through the Recipients collection of the mail item. 
        Dim myRecipient As Outlook.Recipient
        Dim myPA As Outlook.PropertyAccessor
        Dim recipients As Outlook.Recipients = mail.Recipients

        For Each myRecipient In recipients
            myPA = myRecipient.PropertyAccessor
            ' Addresses are joined with "; " and no leading separator; with no recipients the
            ' result is "".
            If strSMTPAddress = "" Then
                strSMTPAddress = myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x39FE001E")
            Else
                strSMTPAddress = strSMTPAddress & "; " & myPA.GetProperty( _
                   "http://schemas.microsoft.com/mapi/proptag/0x39FE001E")
            End If
        Next
        Return strSMTPAddress
    End Function
    Function GetSmtpAddressForSender(ByVal mail As Outlook.MailItem) As String
        ' Any error shows its number and text, then returns whatever smtpAddress held at that
        ' point, "" if nothing was set yet.
        On Error GoTo PError
        Dim myNamespace As Outlook.NameSpace
        Dim MyPA As Outlook.PropertyAccessor
        Dim myAddressEntry As Outlook.AddressEntry
        Dim myExchangeUser As Outlook.ExchangeUser
        Dim smtpAddress As String = ""
        myNamespace = mail.Session

        ' Check to see if the SenderEmailType property is "EX" (Exchange).
        If mail.SenderEmailType <> "EX" Then
            ' The property is something other than "EX" so the SenderEmailAddress is
            ' in SMTP format.
            smtpAddress = mail.SenderEmailAddress
        Else
            ' The property is "EX". Get the AddressEntry property of
            ' the sender.
            ' Use the PropertyAccessor object of the mail item to get the
            ' PidTagSenderEntryId property. 
            MyPA = mail.PropertyAccessor
            ' The sender entry ID is binary; BinaryToString turns it into the string form
            ' GetAddressEntryFromID takes.
            Dim EntryID As String = MyPA.BinaryToString(MyPA.GetProperty( _
                   "http://schemas.microsoft.com/mapi/proptag/0x00410102"))
            ' Get the AddressEntry of the sender.
            myAddressEntry = myNamespace.GetAddressEntryFromID(EntryID)
            If Not (myAddressEntry Is Nothing) Then
                ' If this AddressEntry represents an Exchange User, then
                ' use the GetExchangeUser method of the AddressEntry
                ' to get the ExchangeUser object. The ExchangeUser object
                ' exposes the PrimarySMTPAddress.
                If myAddressEntry.AddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry Or myAddressEntry.AddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry Then
                    ' This is an Exchange User. Get the corresponding Exchange User object.
                    myExchangeUser = myAddressEntry.GetExchangeUser()
                    If Not (myExchangeUser Is Nothing) Then
                        smtpAddress = myExchangeUser.PrimarySmtpAddress
                    End If
                Else
                    ' The sender is not an Exchange User. Just get
                    ' the PidTagEmailAddress property.
                    smtpAddress = myAddressEntry.PropertyAccessor. _
                        GetProperty("http://schemas.microsoft.com/mapi/proptag/0x39FE001E")
                End If
            End If
        End If
PExit:
        ' Return here keeps the normal path from running into the error handler below.
        Return smtpAddress

PError:
        MsgBox("error=" & Err.Number & " " & Err.Description)
        Resume PExit
    End Function

    Public Sub AlwaysOnTop(ByRef myfrm As System.Windows.Forms.Form, ByRef SetOnTop As Boolean)
        Dim lFlag As Integer
        If SetOnTop Then
            ' -1 and -2 are the SetWindowPos values for topmost and not topmost.
            lFlag = -1
        Else
            lFlag = -2
        End If
        ' The twips conversions cancel out, so this centres the form on the primary screen at its
        ' current size, e.g. screen 1920 and form 400 wide give x = 760; &H40 also shows the
        ' window.
        SetWindowPos(myfrm.Handle.ToInt32, lFlag, (Compatibility.VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - Compatibility.VB6.PixelsToTwipsX(myfrm.Width)) / 2 / Compatibility.VB6.TwipsPerPixelX, (Compatibility.VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - Compatibility.VB6.PixelsToTwipsY(myfrm.Height)) / 2 / Compatibility.VB6.TwipsPerPixelY, Compatibility.VB6.PixelsToTwipsX(myfrm.Width) / Compatibility.VB6.TwipsPerPixelX, Compatibility.VB6.PixelsToTwipsY(myfrm.Height) / Compatibility.VB6.TwipsPerPixelY, &H40)
    End Sub

End Class
