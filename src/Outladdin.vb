' Attaches the add-in to a running Outlook instance and runs a manual archive transfer of selected
' items. init stores the application, the MAPI namespace and the Sent Items collection in fields,
' reads settings, records the add-in's file version in the registry, and opens an append-mode log
' in the temp folder when the registry Debug value is "1". uninit only closes that log. The
' AutoSave button handler checks the active user and, optionally, the archive name, then shows a
' progress form and passes each selected item to objMailItems_ItemAdd while bAutoSaveBtnClicked is
' True. init must run first, because the other methods rely on objOutlook, dfile and bDebugMode
' being set there.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class Outladdin
    Inherits Object

    Public Sub test()
        MsgBox("Button gedrückt")
    End Sub

    Private WithEvents myOutl As Outlook.Explorer
    Private WithEvents myExplorers As Outlook.Explorers

    Private Sub myOutl_SelectionChange()

    End Sub

    ''' <summary>
    ''' Both steps happen only in debug mode, because dfile is opened only when init finds the Debug
    ''' value set.
    ''' </summary>
    Public Sub uninit(ByVal app As Outlook.Application)
        If bDebugMode Then
            dfile.WriteLine("Uninit application")
        End If
        If bDebugMode Then
            dfile.WriteLine("Close log file")
            dfile.Close()
        End If


    End Sub

    Public Sub init(ByVal app As Outlook.Application)
        Dim strCodeBase As String
        Dim fvi As FileVersionInfo
        Dim fname As String
        Dim fverz As String
        Dim result As Object
        Dim rdebug As Object

        myOutl = app.ActiveExplorer
        objOutlook = app
        objNS = objOutlook.GetNamespace("MAPI")
        ' The Sent Items collection is kept in a WithEvents field, so item additions to that
        ' folder can be handled through objMailItems.
        objMailItems = objNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items
        OutlookApplication_definst = app

        ReadIni()

        ' The form's Load handler is called directly, with Me as sender, so its load logic runs
        ' now and before the button handler reads its check boxes and text fields.
        ConfigFrm.ConfigFrm_Load(Me, System.EventArgs.Empty)

        strCodeBase = GetKeyValueEx(HKEY_CLASSES_ROOT, "CLSID\{C7C749D6-3514-4FF2-9B4C-15A3B6D7DB27}\InprocServer32", "CodeBase").ToString
        If UCase(Left(strCodeBase, 8)) = "FILE:///" Then
            strCodeBase = Mid(strCodeBase, 9)
        End If
        fvi = FileVersionInfo.GetVersionInfo(strCodeBase)
        result = fvi.FileVersion & " @ " & strCodeBase
        SetKeyValue(HKEY_CURRENT_USER, "SOFTWARE\OBSALIN Digital\Versions", "Microsoft Outlook Add-In (OBSALINAddinX64.dll)", result, REG_SZ)

        rdebug = GetKeyValueEx(HKEY_CURRENT_USER, "Software\OBSALIN Digital\ELOoutl", "Debug")

        ' Only the exact string "1" turns on debug mode; any other value leaves logging off.
        If rdebug.ToString = "1" Then
            fverz = System.IO.Path.GetTempPath
            fname = fverz & "ObsalinAddin.log"
            MsgBox("Note!" & vbCrLf & vbCrLf & "Debug mode, LOG-File name is: " & fname, , "OBSALIN Message")
            ' Append mode keeps earlier sessions in the same file. AutoFlush writes each line to
            ' disk at once.
            dfile = My.Computer.FileSystem.OpenTextFileWriter(fname, True)
            dfile.AutoFlush = True
            dfile.WriteLine("OpenTmpFile: " & fname)
            dfile.WriteLine("Start loading time: " & DateString & " " & TimeString)
            bDebugMode = True
            ' AutoSendDialog keeps its own debug flag, so both flags are set together in each
            ' branch.
            AutoSendDialog.bDebugMode = True

        Else
            bDebugMode = False
            AutoSendDialog.bDebugMode = False
        End If


        If bDebugMode Then
            dfile.WriteLine("Compiled without BIG_INI")
        End If

        If bDebugMode Then
            dfile.WriteLine("Outlook-Version=" & app.Version)
        End If

        If bDebugMode Then
            dfile.WriteLine("Loaded Addin=" & strCodeBase)
        End If

        If bDebugMode Then
            dfile.WriteLine("ObsalinAddin-Version=" & fvi.FileVersion)
        End If

        If bDebugMode Then
            dfile.WriteLine("Exit Init function")
        End If

        If bDebugMode Then
            dfile.WriteLine("End loading time: " & DateString & " " & TimeString)
        End If


    End Sub

    Private WithEvents objOutlook As Outlook.Application
    Private WithEvents objNS As Outlook.NameSpace
    Private WithEvents objExpl As Outlook.Explorer
    Private WithEvents colExpl As Outlook.Explorers
    Private WithEvents objInsp As Outlook.Inspector
    Private WithEvents colInsp As Outlook.Inspectors
    Private WithEvents objMailItem As Outlook.MailItem
    Private WithEvents objMailItems As Outlook.Items
    Private WithEvents objPostItem As Outlook.PostItem
    Private WithEvents objContactItem As Outlook.ContactItem
    Private WithEvents objDistListItem As Outlook.DistListItem
    Private WithEvents objApptItem As Outlook.AppointmentItem
    Private WithEvents objTaskItem As Outlook.TaskItem
    Private WithEvents objJournalItem As Outlook.JournalItem
    Private WithEvents objDocumentItem As Outlook.DocumentItem
    Private gstrProgID As String

    Public Sub objAutoSaveButton_Click(ByRef CancelDefault As Boolean)
        Dim i As Integer
        Dim elItem
        Dim elSelection As Outlook.Selection

        Dim username As String

        If bDebugMode Then
            dfile.WriteLine("AutoSave button clicked")
        End If

        ' The flag stays True for the whole run and is reset on every exit path, including the
        ' early returns below.
        bAutoSaveBtnClicked = True

        username = GetActiveUser.ToString
        If bDebugMode Then
            dfile.WriteLine("Active User =" & username)
        End If
        If username = "" Then
            If bDebugMode Then
                dfile.WriteLine("No active user")
            End If
            MsgBox(OL_ObsalinNotActivate, MsgBoxStyle.MsgBoxSetForeground, OL_TransferDlgTitle)
            bAutoSaveBtnClicked = False
            Exit Sub ' No active user
        End If

        ' When archive checking is enabled, the active archive name must match the configured one
        ' exactly, or nothing is transferred.
        If ConfigFrm.CheckArchive.CheckState = System.Windows.Forms.CheckState.Checked Then
            If myObsalin.GetArcName.ToString <> ConfigFrm.EmailArchive.Text Then
                MsgBox(OL_WrongArchive)
                bAutoSaveBtnClicked = False
                Exit Sub
            End If
        End If

        If bDebugMode Then
            dfile.WriteLine("Set Selection")
        End If

        ' DoEvents lets the UI finish handling the click before the Outlook object calls that
        ' follow.
        System.Windows.Forms.Application.DoEvents()

        ' Resume Next covers both ActiveExplorer and Selection. If either fails, elSelection stays
        ' Nothing and the too-many-selected message is shown.
        On Error Resume Next
        objExpl = objOutlook.ActiveExplorer
        elSelection = objExpl.Selection

        If elSelection Is Nothing Then
            If bDebugMode Then
                dfile.WriteLine("No selection object")
            End If
            MsgBox(sTooMuchSelected, MsgBoxStyle.OkOnly, "OBSALIN")
            bAutoSaveBtnClicked = False
            Exit Sub
        End If
        On Error GoTo 0
        ' The limit is 200 items. A selection of 201 aborts the whole run, and no item is
        ' processed.
        If elSelection.Count > 200 Then
            If bDebugMode Then
                dfile.WriteLine("Selection count > 200, actual = " & Str(elSelection.Count))
            End If
            MsgBox(sTooMuchSelected & vbCrLf & vbCrLf & sSelectedEntries & " " & Str(elSelection.Count), MsgBoxStyle.OkOnly, "OBSALIN")
            bAutoSaveBtnClicked = False
            Exit Sub
        End If

        ' The progress form is reset and shown before the loop. Its abort button is enabled so the
        ' user can stop the run partway.
        OBSALINMailFrm.Text = OL_ObsalinArchiveTransfer
        OBSALINMailFrm.Label1.Text = OL_TransferMsg
        OBSALINMailFrm.MailAbort.Text = AutoSendDlgCanceled
        OBSALINMailFrm.MailNo.Text = ""
        OBSALINMailFrm.MailTotal.Text = ""
        OBSALINMailFrm.MailShort.Text = ""
        OBSALINMailFrm.MailAbort.Enabled = True
        OBSALINMailFrm.Show()
        OBSALINMailFrm.MailStatus.Text = ""
        System.Windows.Forms.Application.DoEvents()

        OBSALINMailFrm.MailTotal.Text = Str(elSelection.Count)
        If bDebugMode Then
            dfile.WriteLine("Start loop")
        End If

        ' Selection indices start at 1, so the loop runs from 1 to Count inclusive.
        For i = 1 To elSelection.Count
            Dim MLMailSubject As String
            If bDebugMode Then
                dfile.WriteLine("No = " & Str(i))
            End If

            ' bDelItem is set to True again for each item, so a value left over from the previous
            ' item does not carry over.
            bDelItem = True

            elItem = elSelection.Item(i)

            If ConfigFrm.cbAutoSavePrefix.CheckState = System.Windows.Forms.CheckState.Checked Then
                If bDebugMode Then
                    dfile.WriteLine("Check for prefix")
                End If
                ' An empty prefix is skipped, because InStr with an empty search string returns 1
                ' and would match every subject.
                If ConfigFrm.AutoSavePrefix.Text <> "" Then
                    If bDebugMode Then
                        dfile.WriteLine("Prefix text found")
                    End If
                    ' A result of 1 means the subject starts with the prefix. With prefix "[A]",
                    ' the subject "[A] Report" is skipped, while "Re: [A] Report" returns 4 and is
                    ' processed.
                    If InStr(elItem.Subject.ToString, ConfigFrm.AutoSavePrefix.Text) = 1 Then
                        If bDebugMode Then
                            dfile.WriteLine("Prefix text found, goto next selection")
                        End If
                        GoTo EndOfLoop
                    End If
                End If
            End If

            If bDebugMode Then
                dfile.WriteLine("Subject = " & elItem.Subject.ToString)
            End If
            System.Windows.Forms.Application.DoEvents()

            If bDebugMode Then
                dfile.WriteLine("Check for MailAbort")
            End If
            ' The user's cancel shows up as a disabled MailAbort button. The DoEvents call just
            ' before this lets that click be handled. Items already passed on stay processed.
            If OBSALINMailFrm.MailAbort.Enabled = False Then
                If bDebugMode Then
                    dfile.WriteLine("Mail abort pressed -> exit for")
                End If
                Exit For
            Else
                OBSALINMailFrm.MailNo.Text = i
            End If
            If bDebugMode Then
                dfile.WriteLine("MailNo = " & OBSALINMailFrm.MailNo.Text)
            End If

            MLMailSubject = elItem.Subject.ToString

            If MLMailSubject = "" Then
                If bDebugMode Then
                    dfile.WriteLine("Mail abort pressed -> exit for")
                End If
                ' An empty subject is shown on the progress form as the NoSubject text.
                MLMailSubject = NoSubject
            End If

            If bDebugMode Then
                dfile.WriteLine("MailShort = " & MLMailSubject)
            End If
            OBSALINMailFrm.MailShort.Text = MLMailSubject

            OBSALINMailFrm.MailNo.Text = i

            If bDebugMode Then
                dfile.WriteLine("Set Mailstatus")
            End If
            ' Int truncates the size in thousands of bytes, so an item of 15,360 bytes shows as 15
            ' kB.
            OBSALINMailFrm.MailStatus.Text = OL_SaveEmail & " " & Str(Int(elItem.Size / 1000)) & " kB."
            If bDebugMode Then
                dfile.WriteLine("MailForm filled")
            End If
            System.Windows.Forms.Application.DoEvents()
            If bDebugMode Then
                dfile.WriteLine("OutlookItem=" & elItem.Subject.ToString)
            End If
            ' elItem is late-bound, so any selected item type that has Subject and Size reaches
            ' this call.
            objMailItems_ItemAdd(elItem)
            If bDebugMode Then
                dfile.WriteLine("Return from objMailItems_ItemAdd")
            End If

EndOfLoop:
        Next i
        ' Runs after a normal finish or an abort. It hides the progress form and clears the flag
        ' for later events.
        OBSALINMailFrm.Hide()
        bAutoSaveBtnClicked = False
        If bDebugMode Then
            dfile.WriteLine("Quit function AutoSaveBtn")
        End If

    End Sub

    Private OutlookApplication_definst As Outlook.Application

    Private Declare Function ShellExecute Lib "Shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Private Declare Function GetLastError Lib "kernel32.dll" () As Integer
    Private Declare Function MessageBoxA Lib "user32" (ByVal hWnd As Integer, ByVal lpstr1 As String, ByVal lpStr2 As String, ByVal lpdwType As Integer) As Short


End Class
