' Reads and writes registry values through advapi32 calls and uses them to find which of two
' archive products has an active user, which COM prog id to start for it, and how the mail add-in
' should behave. GetKeyValueEx opens a key, QueryValueEx reads a string or DWORD, and the trailing
' nul is then trimmed; SetKeyValue creates the key and passes the write to SetValueEx.
' GetObsalinProgId picks a prog id and GetKeyFromProgId maps it to an Options key, where
' GetActiveOBSALIN and GetActiveUser read ActiveUser, the professional product first.
' GetActiveUser also checks Autosend and fills shared module fields.
Option Explicit On
Imports Exception = System.Exception
Imports System.Reflection


''' <summary>
''' Module-level state is shared by all callers. GetActiveUser and GetActiveOBSALIN overwrite
''' ELOproduct, and GetActiveUser also sets OwnReg, OutlMode and myObsalin. Every debug write assumes
''' dfile is open whenever bDebugMode is True.
''' </summary>
Module Functions

    ''' <summary>
    ''' ANSI entry point (the A alias), so string arguments are marshalled as ANSI; phkResult
    ''' receives the handle of the created or opened key, and lpdwDisposition reports which of the
    ''' two happened.
    ''' </summary>
    Public Declare Function RegCreateKeyEx Lib "advapi32.dll" Alias "RegCreateKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal _
        Reserved As Integer, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByVal lpSecurityAttributes As Integer, _
        ByRef phkResult As Integer, ByRef lpdwDisposition As Integer) As Integer
    ''' <summary>
    ''' ANSI entry point as well; the opened handle comes back through phkResult and must be closed
    ''' by the caller, as GetKeyValueEx does with RegCloseKey.
    ''' </summary>
    Public Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, _
        ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer

    ''' <summary>
    ''' Predefined root handles passed as the lKey argument of GetKeyValueEx and SetKeyValue; the
    ''' functions here use only HKEY_CURRENT_USER and HKEY_LOCAL_MACHINE.
    ''' </summary>
    Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Public Const HKEY_USERS As Integer = &H80000003

    ''' <summary>
    ''' These two type codes are the only ones SetValueEx writes and QueryValueEx reads; any other
    ''' type is skipped on write and reported as -1 on read.
    ''' </summary>
    Public Const REG_SZ As Integer = 1                      ' Unicode nul terminated string
    Public Const REG_DWORD As Integer = 4                   ' 32-bit number

    ' result codes from registry functions
    Public Const ERROR_NONE As Short = 0
    Public Const ERROR_BADDB As Short = 1
    Public Const ERROR_BADKEY As Short = 2
    Public Const ERROR_CANTOPEN As Short = 3
    Public Const ERROR_CANTREAD As Short = 4
    Public Const ERROR_CANTWRITE As Short = 5
    Public Const ERROR_OUTOFMEMORY As Short = 6
    Public Const ERROR_INVALID_PARAMETER As Short = 7
    Public Const ERROR_ACCESS_DENIED As Short = 8
    Public Const ERROR_INVALID_PARAMETERS As Short = 87
    Public Const ERROR_NO_MORE_ITEMS As Short = 259

    Public Const KEY_ALL_ACCESS As Integer = &H3F                ' REGSAM security information

    Public Const REG_OPTION_NON_VOLATILE As Short = 0       ' RegCreateKeyEx() call


    Public OL_DlgConfigTitle, OL_DlgConfigCheckBoxTxt, OL_DlgConfigMsg, OL_DlgConfigBtnTxt, OL_PostAusgangNotExists, _
            OL_ErrorCreateIndex, OL_PrefixCheckOn, OL_SelectIndex1, OL_SelectIndex2, OL_SelectIndex3, OL_StartOBSALIN, OL_TransferDlgTitle, OL_Error, _
            OL_TransferToArchive, OL_ObsalinNotActivate, OL_QuestionMsg, OL_QuestionMsg1, OL_From, OL_Send, OL_To, OL_CC, OL_Subject As String
    Public OL_ObsalinArchiveTransfer, OL_MailboxOut, OL_ErrorMoveToMailbox, OL_MailboxAdministration, OL_ErrorCreateEmailFolder, ObsalinTitle, OL_ErrorCreateUserFolder As String
    Public OL_ErrorCreateIndexX, OL_ErrorDocumentExists, OL_ObsalinConfig, OL_ObsalinConfigSettings, OL_ObsalinSearch, OL_ObsalinArchive, OL_ObsalinTransfer As String
    Public OL_MailSave, OL_WithoutName, OL_PrtTimeOut, OL_OnlyForWinNT, OL_PrintDirNotEmpty, OL_AskToDelete As String
    Public sOL_NoCdoInstalled As String
    Public AlternateMailItem, ErrNoSystemAccess, CollectSelectedEntries, OL_ReadMail, UnKnown, ErrWrongConditions As String
    Public OL_SaveEmail, OL_TransferMsg, ContactMask, NoSubject, MoreText, AutomaticTransfer, NoRightToWrite1, NoRightToWrite2 As String
    Public NoObsalinTarget As String
    Public OL_WrongArchive As String

    Public AltMailItem As Object
    Public bIsELOoffice As Boolean

    ''' <summary>
    ''' Holds the COM object that GetActiveUser creates for the active product; if CreateObject
    ''' fails or no product is active, it keeps whatever object it held before.
    ''' </summary>
    Public myObsalin As Object
    Public myObsalinName As String  'added 12/4/2014 to store OBSALIN format
    Public ObsalinProgId, sErrDelete, sTooMuchSelected, sOnlyMailItemDocuments, sSelectedEntries, sErrSetAttrib, sErrSaveAs As String
    ''' <summary>
    ''' Both are set only by GetActiveUser, and only when it gets past the Autosend check; OwnReg
    ''' ends up 0 or 1, and OutlMode defaults to 1.
    ''' </summary>
    Public OutlMode, OwnReg As Short
    Public AutoSend As String
    Public LockTime As Integer
    Public sDruckTempPath As String
    Public sNothingFound As String
    Public sDlgActive As String
    ''' <summary>
    ''' When True, GetActiveUser skips the Autosend check entirely, so a click on the save button
    ''' still starts the archive object.
    ''' </summary>
    Public bAutoSaveBtnClicked As Boolean
    Public AutoSendDlgTitle, AutoSendDlgAutoTarget, AutoSendDlgManualTarget, AutoSendDlgNoTransfer, AutoSendDlgCanceled As String
    Public bDelItem As Boolean               ' steuert, ob ein Mail-Item bei der Ablage gelöscht wird
    Public sTreeViewStart As String
    Public bManTarget As Boolean                 ' wahr, wenn "Ziel selber wählen" im Konfigdialog gesetzt
    Public WriteFieldObsalinArchived As String  'in diese Maskenfelder wird der Ablagestatus geschrieben
    Public MaskFieldSmtpRecipient, MaskFieldSmtpSender, ReciListSmtp As String
    Public iMaskFieldLength As Integer
    Public gobjCDO, OMsg As Object
    Public ID As Integer
    Public MaxRecipientsCount As Integer
    Public sMaxRecipientsCount, sTooMuchRecipients As String
    Public iMaxBodyCharacters As Integer
    Public sUseHtmlInsteadOfTxt As String
    Public sUseUniCodeMsgFormat As String
    ''' <summary>
    ''' Every debug write in this module is guarded by this flag, so dfile must be open before any
    ''' function runs with it set.
    ''' </summary>
    Public bDebugMode As Boolean
    ''' <summary>
    ''' Written only when an active user is found; otherwise it keeps the product name from an
    ''' earlier call.
    ''' </summary>
    Public ELOproduct As String
    Public dfile As System.IO.StreamWriter

    ''' <summary>
    ''' Returns 1 when the professional product has a non-empty ActiveUser value, 2 when only the
    ''' office product has one, and 0 when neither has one. The professional key is checked first,
    ''' so when both products have a user the result is 1.
    ''' </summary>
    Public Function GetActiveOBSALIN() As Short

        Dim ProgId4Prof, sProfKey, ProgId4Office, sOfficeKey As String
        Dim userProf, userOffice As Object
        Dim ProductIs As Short

        ' Both prog ids and key paths are resolved before the debug check, so GetObsalinProgId and
        ' GetKeyFromProgId write their own trace lines ahead of this function's first one.
        ProgId4Prof = GetObsalinProgId("ELOprofessional") 'x2
        sProfKey = GetKeyFromProgId(ProgId4Prof)
        ProgId4Office = GetObsalinProgId("ELOoffice") 'x1
        sOfficeKey = GetKeyFromProgId(ProgId4Office)

        ProductIs = 0   'changes to 1 if ELOprofessional or 2 if ELOoffice is active

        If bDebugMode Then dfile.WriteLine("Begin function GetActiveOBSALIN")

        userProf = GetKeyValueEx(HKEY_CURRENT_USER, sProfKey, "ActiveUser")
        If bDebugMode Then dfile.WriteLine("ActiveUser Professional=" + userProf)

        If userProf <> "" Then
            'User ELOprofessional is active
            ProductIs = 1
            ELOproduct = "ELOprofessional"
        Else
            'Professional license is not active, check for ELOoffice
            userOffice = GetKeyValueEx(HKEY_CURRENT_USER, sOfficeKey, "ActiveUser")
            If bDebugMode Then dfile.WriteLine("ActiveUser Office=" + userOffice)
            If userOffice <> "" Then
                'User ELOoffice is active
                ProductIs = 2
                ELOproduct = "ELOoffice"
            End If
            If bDebugMode Then dfile.WriteLine("End function GetActiveOBSALIN")
        End If
        GetActiveOBSALIN = ProductIs

    End Function

    ''' <summary>
    ''' The parameter shadows the module field of the same name, so this function reads only its
    ''' argument and never changes the shared product name. Only the exact office product string
    ''' takes the office branch; any other text, including an empty one, is treated as the
    ''' professional product.
    ''' </summary>
    Public Function GetObsalinProgId(ByRef ELOproduct As String) As String
        ' OBSALINOffice  prog id: OBSALIN.Office.6
        ' OBSALINProf: OBSALIN.Professional.6
        ' OBSALINProf2: OBSALIN.Professional2.6
        ' OBSALIN Enterprise: OBSALIN.Enterprise.6
        Dim ProgID, ProgIdKey As String
        If bDebugMode Then dfile.WriteLine("Try to get a special prog id for " & ELOproduct)

        If (ELOproduct = "ELOoffice") Then
            If bDebugMode Then dfile.WriteLine("ELOproduct = ELOoffice")
            ' An ObsalinOfficeProgId value in HKCU replaces the default prog id; an empty or
            ' missing value gives the fallback below.
            ProgIdKey = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital", "ObsalinOfficeProgId")
            If ProgIdKey = "" Then
                ProgID = "OBSALIN.Office"
                If bDebugMode Then dfile.WriteLine("No special Office prog id found, prog id = OBSALIN.Office")
            Else
                If bDebugMode Then dfile.WriteLine("Prog id found: " & ProgIdKey)
                ProgID = ProgIdKey
            End If
        Else
            If bDebugMode Then dfile.WriteLine("Product = ELOprofessional")
            ProgIdKey = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital", "ObsalinProfProgId")
            If ProgIdKey = "" Then
                If bDebugMode Then dfile.WriteLine("No special ObsalinProfProgId found, prog id = OBSALIN.Professional")
                ProgID = "OBSALIN.Professional"
            Else
                If bDebugMode Then dfile.WriteLine("ELOprof prog id = " & ProgIdKey)
                ProgID = ProgIdKey
            End If
        End If
        GetObsalinProgId = ProgID

    End Function

    ''' <summary>
    ''' Maps a prog id to its Options key under HKCU Software; the comparison is case-insensitive
    ''' because of UCase, so "obsalin.office" and "OBSALIN.Office" both give the Obsalin32.2 path.
    ''' An id with no matching case returns "", and callers then query ActiveUser with that empty
    ''' key path.
    ''' </summary>
    Public Function GetKeyFromProgId(ByRef ProgID As String) As String
        Dim sKey As String = ""
        Dim pKey As String = "Software\OBSALIN Digital\"

        Select Case UCase(ProgID)
            Case "OBSALIN.PROFESSIONAL"
                sKey = pKey & "Obsalin32.1\Options"
            Case "OBSALIN.PROFESSIONAL2"
                sKey = pKey & "Obsalin32d.1\Options"
            Case "OBSALIN.PROFESSIONAL3"
                sKey = pKey & "Obsalin32e.1\Options"
            Case "OBSALIN.PROFESSIONAL4"
                sKey = pKey & "Obsalin32f.1\Options"
            Case "OBSALIN.PROFESSIONAL5"
                sKey = pKey & "Obsalin32g.1\Options"
            Case "OBSALIN.OFFICE"
                sKey = pKey & "Obsalin32.2\Options"
        End Select
        If bDebugMode Then dfile.WriteLine("End function GetKeyFromProgId, Key=" & sKey)
        GetKeyFromProgId = sKey

    End Function

    ''' <summary>
    ''' Same mapping as GetKeyFromProgId, but rooted under the Wow6432Node branch, where Windows
    ''' keeps the 32-bit view of HKLM Software on 64-bit systems.
    ''' </summary>
    Public Function GetKeyFromProgIdWoW(ByRef ProgID As String) As String
        Dim sKey As String = ""
        Dim pKey As String
        If bDebugMode Then dfile.WriteLine("Start function GetKeyFromProgIdWow, ProgID=" & ProgID)
        pKey = "Software\Wow6432Node\OBSALIN Digital\"

        Select Case UCase(ProgID)
            Case "OBSALIN.PROFESSIONAL"
                sKey = pKey & "Obsalin32.1\Options"
            Case "OBSALIN.PROFESSIONAL2"
                sKey = pKey & "Obsalin32d.1\Options"
            Case "OBSALIN.PROFESSIONAL3"
                sKey = pKey & "Obsalin32e.1\Options"
            Case "OBSALIN.PROFESSIONAL4"
                sKey = pKey & "Obsalin32f.1\Options"
            Case "OBSALIN.PROFESSIONAL5"
                sKey = pKey & "Obsalin32g.1\Options"
            Case "OBSALIN.OFFICE"
                sKey = pKey & "Obsalin32.2\Options"
        End Select
        If bDebugMode Then dfile.WriteLine("End function GetKeyFromProgIdWow, Key=" & sKey)
        GetKeyFromProgIdWoW = sKey

    End Function

    ''' <summary>
    ''' Writes one value to an already open key handle and returns the API result code. A REG_SZ
    ''' write passes the string and its character count; a REG_DWORD write passes a 4-byte integer.
    ''' Any other type skips the write and returns 0.
    ''' </summary>
    Public Function SetValueEx(ByVal hKey As Integer, ByRef sValueName As String, ByRef lType As Integer, ByRef vValue As Object) As Integer

        Dim lValue As Integer
        Dim SetValueEx1 As Integer

        Select Case lType

            Case REG_SZ
                Dim sValue As String = vValue
                SetValueEx1 = RegSetValueExString(hKey, sValueName, 0, lType, sValue, Len(sValue))

            Case REG_DWORD
                lValue = vValue
                SetValueEx1 = RegSetValueExLong(hKey, sValueName, 0, lType, lValue, 4)

        End Select

        SetValueEx = SetValueEx1          ' Return the result

    End Function

    ''' <summary>
    ''' Reads a value in two calls: the first passes no buffer and only learns the type and the size
    ''' in cch, the second reads the data into a buffer of that size. The return is the API code, or
    ''' -1 for an unsupported type.
    ''' </summary>
    Public Function QueryValueEx(ByVal lhKey As Integer, ByVal szValueName As String, ByRef vValue As Object) As Integer

        Dim cch As Integer, lrc As Integer, lType As Integer, lValue As Integer
        Dim sbuff As String

        On Error GoTo QueryValueExError

        ' Determine the size and type of data to be read
        lrc = RegQueryValueExNULL(lhKey, szValueName, 0, lType, 0, cch)
        ' A failed size query raises error 5, the handler resumes at the exit label, and the
        ' nonzero code from the size query is what the caller gets back.
        If lrc <> 0 Then Error 5

        Select Case lType               ' Select Case on type of data

            Case REG_SZ
                sbuff = New String(Chr(0), cch) ' Allocate the required space
                lrc = RegQueryValueExString(lhKey, szValueName, 0, lType, sbuff, cch)
                If lrc = 0 Then
                    ' The ANSI API counts the terminating nul in cch, so a stored "1" comes back
                    ' as "1" followed by Chr(0), two characters; GetKeyValueEx trims that last
                    ' character.
                    vValue = Left(sbuff, cch)
                Else
                    vValue = Nothing
                End If

            Case REG_DWORD
                lrc = RegQueryValueExLong(lhKey, szValueName, 0, lType, lValue, cch)
                If lrc = 0 Then vValue = lValue

            Case Else
                'all other data types not supported
                lrc = -1

        End Select

QueryValueExExit:
        QueryValueEx = lrc
        Exit Function

QueryValueExError:

        Resume QueryValueExExit

    End Function

    ''' <summary>
    ''' Opens the key, reads the value and closes the handle, giving back the value as a String, an
    ''' Integer for a DWORD, or Nothing when nothing could be read. Codes from the open and query
    ''' calls are not checked; only a runtime error sends control to the handler, which returns "".
    ''' </summary>
    Public Function GetKeyValueEx(ByRef lKey As Integer, ByRef sKeyName As String, ByRef sValueName As String) As Object

        Dim lRetVal As Integer             ' Result of the registry calls
        Dim hKey As Integer                ' Handle of open key
        Dim vValue As Object = Nothing

        On Error GoTo GetKeyValueExError

        ' Open the key
        lRetVal = OSRegOpenKey(lKey, sKeyName, hKey)

        ' Determine the value data type
        lRetVal = QueryValueEx(hKey, sValueName, vValue)

        If Len(vValue) <> 0 Then

            ' Removes exactly one trailing nul left by QueryValueEx, for example "j" plus Chr(0)
            ' becomes "j"; embedded nuls stay untouched.
            If Right(vValue, 1) = Chr(0) Then vValue = Left(vValue, Len(vValue) - 1)

        End If

        GetKeyValueEx = vValue
        Call RegCloseKey(hKey)

GetKeyValueExExit:

        Exit Function

GetKeyValueExError:

        GetKeyValueEx = ""
        Resume GetKeyValueExExit

    End Function

    ''' <summary>
    ''' Returns True once the create and set calls run without a runtime error; their API result
    ''' codes are not inspected. An error sends control to the exit label with the default False.
    ''' </summary>
    Public Function SetKeyValue(ByRef lKey As Integer, ByRef sKeyName As String, ByRef sValueName As String, ByRef vValueSetting As Object, ByRef lValueType As Integer) As Boolean

        Dim lRetVal As Integer, hKey As Integer

        On Error GoTo SetKeyValueError

        ' sKeyName is ByRef, so stripping one leading backslash also changes the caller's
        ' variable; an empty name returns False without opening anything.
        If Left(sKeyName, 1) = "\" Then
            sKeyName = Mid(sKeyName, 2)
        ElseIf sKeyName = "" Then
            SetKeyValue = False
            Exit Function
        End If

        ' Open the specified key and set the value
        lRetVal = OSRegCreateKey(lKey, sKeyName, hKey)
        lRetVal = SetValueEx(hKey, sValueName, lValueType, vValueSetting)

        RegCloseKey(hKey)

        SetKeyValue = True
SetKeyValueExit:
        Exit Function

SetKeyValueError:

        Resume SetKeyValueExit

    End Function

    ''' <summary>
    ''' Cuts the string at its first nul, for example "abc" &amp; Chr(0) &amp; "xyz" gives "abc";
    ''' without a nul, the input comes back unchanged.
    ''' </summary>
    Public Function StripTerminator(ByVal strString As String) As String

        Dim intZeroPos As Short
        intZeroPos = InStr(strString, Chr(0))

        If intZeroPos > 0 Then
            StripTerminator = Left(strString, intZeroPos - 1)
        Else
            StripTerminator = strString
        End If

    End Function

    ''' <summary>
    ''' Returns the active user name for the professional or office product and, as side effects,
    ''' sets OwnReg, creates myObsalin, records ELOproduct and sets OutlMode. When the Autosend
    ''' check refuses, it returns "" at once. When neither product has a user, it returns the office
    ''' lookup result and still sets OutlMode.
    ''' </summary>
    Public Function GetActiveUser() As Object

        Dim ProgId4Prof, sProfKey, ProgId4Office, sOfficeKey As String
        Dim userProf, userOffice As Object

        ProgId4Prof = GetObsalinProgId("ELOprofessional") 'x2
        sProfKey = GetKeyFromProgId(ProgId4Prof)
        ProgId4Office = GetObsalinProgId("ELOoffice") 'x1
        sOfficeKey = GetKeyFromProgId(ProgId4Office)

        If bDebugMode Then
            dfile.WriteLine("Function GetActiveUser()")
        End If

        ' From here on, runtime errors are skipped. If CreateObject fails, myObsalin keeps its
        ' previous object and the function continues.
        On Error Resume Next

        ' wenn Prof, oder Office, oder Optimal-Sync
        If bDebugMode Then
            dfile.WriteLine("RegRead AutoSend")
        End If
        ' When the save button was clicked, Autosend is not consulted. Otherwise the HKCU value
        ' wins, and only an empty one falls back to HKLM Wow6432Node. Only "1", "j" or "J" let the
        ' function go on. Any other text, or no value in either place, returns "" here before
        ' OwnReg, myObsalin and OutlMode are set, so they keep their earlier values.
        If Not bAutoSaveBtnClicked Then
            userProf = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ObsalinOutl", "Autosend")
            If userProf <> "" Then
                If userProf <> "1" And userProf <> "j" And userProf <> "J" Then
                    If bDebugMode Then
                        dfile.WriteLine("GetActiveUser = no")
                    End If
                    GetActiveUser = ""
                    Exit Function
                End If
            Else
                userProf = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\WoW6432Node\OBSALIN Digital\ObsalinOutl", "Autosend")
                If userProf <> "1" And userProf <> "j" And userProf <> "J" Then
                    If bDebugMode Then
                        dfile.WriteLine("GetActiveUser = no")
                    End If
                    GetActiveUser = ""
                    Exit Function
                End If
            End If
        End If

        ' Ownreg holen (damit nicht immer als Master angemeldet)
        userProf = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ObsalinOutl", "Ownreg")
        ' HKCU wins when it has any text; only when it is empty does HKLM decide. In both places
        ' "0", "n" or "N" give OwnReg 0, and everything else, including a missing value, gives 1.
        If userProf <> "" Then
            If bDebugMode Then
                dfile.WriteLine("HKCU\Software\OBSALIN Digital\ObsalinOutl\Ownreg" + userProf)
            End If
            If userProf = "0" Or userProf = "n" Or userProf = "N" Then
                If bDebugMode Then
                    dfile.WriteLine("Ownreg=0" + userProf)
                End If
                OwnReg = 0
            Else
                OwnReg = 1
            End If
        Else
            userProf = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\WoW6432Node\OBSALIN Digital\ObsalinOutl", "Ownreg")
            If userProf = "0" Or userProf = "n" Or userProf = "N" Then
                If bDebugMode Then
                    dfile.WriteLine("Ownreg=0" + userProf)
                End If
                OwnReg = 0
            Else
                OwnReg = 1
            End If
        End If

        ' ObsalinServer starten
        userProf = GetKeyValueEx(HKEY_CURRENT_USER, sProfKey, "ActiveUser")
        If bDebugMode Then
            dfile.WriteLine("ActiveUser Professional=" + userProf)
        End If
        If userProf <> "" Then
            If bDebugMode Then
                dfile.WriteLine("CreateObject")
            End If
            ' Runs under On Error Resume Next, so a prog id that cannot be created leaves
            ' myObsalin unchanged, yet the function still returns the user name and records the
            ' product.
            myObsalin = CreateObject(GetObsalinProgId("ELOprofessional"), "")
            GetActiveUser = userProf
            ELOproduct = "ELOprofessional"
        Else
            userOffice = GetKeyValueEx(HKEY_CURRENT_USER, sOfficeKey, "ActiveUser")
            If bDebugMode Then
                dfile.WriteLine("ActiveUser Office=" + userOffice)
            End If
            If userOffice <> "" Then
                myObsalin = CreateObject(GetObsalinProgId("ELOoffice"), "")
                ELOproduct = "ELOoffice"
            End If
            ' Returned even when it is empty, so a caller cannot tell a missing office user from
            ' the Autosend refusal by the return value alone.
            GetActiveUser = userOffice
            If bDebugMode Then
                dfile.WriteLine("End function GetActiveUser")
            End If
        End If

        ' ins Backend verschoben, um doppelte Dialog-Abfrage bei Ablage über
        'Abheben aus Mailbox (AbheftenAusMailBox) zu unterdrücken
        ' Ausgabemodus auslesen
        userProf = ""
        ' Default mode; "0" also maps to 1, so a stored value of 1 and a stored value of 0 behave
        ' alike.
        OutlMode = 1
        userProf = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ObsalinOutl", "OutlMode")
        If userProf <> "" Then
            If userProf = "0" Then
                OutlMode = 1
            Else
                ' The registry text is converted to Short, so "3" gives mode 3. A value that does
                ' not convert raises an error that On Error Resume Next skips, which leaves
                ' OutlMode at the 1 set above.
                OutlMode = userProf
            End If
        Else
            userProf = GetKeyValueEx(HKEY_LOCAL_MACHINE, "Software\WoW6432Node\OBSALIN Digital\ObsalinOutl", "OutlMode")
            If userProf = "0" Then
                OutlMode = 1
            Else
                OutlMode = userProf
            End If
        End If

    End Function


End Module
