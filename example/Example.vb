' The host's part, as Outlook does it, for trying EllaNo on a machine without Outlook: it imports the
' settings an administrator deploys, registers the add-in as regasm /codebase does, loads it by its ProgId
' and shows its ribbon buttons above an explorer of a mailbox folder, on the Outlook stand-in
' (stubs/Outlook.vb). Usage: Example.exe settings.reg mailbox-folder
Imports System.Globalization
Imports System.Xml.Linq
Imports Microsoft.Win32
Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

Module Program
    Public Const AddinKey As String = "CLSID\{C7C749D6-3514-4FF2-9B4C-15A3B6D7DB27}\InprocServer32"

    Sub Main(ByVal args As String())
        If args.Length < 2 Then
            MsgBox("Usage: Example.exe settings.reg mailbox-folder", , "EllaNo example")
            Return
        End If
        ImportRegFile(args(0))
        Using k As RegistryKey = Registry.ClassesRoot.CreateSubKey(AddinKey)
            k.SetValue("CodeBase", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EllaNo.dll"))
        End Using
        Application.Run(New ExplorerWindow(args(1)))
    End Sub

    ''' <summary>
    ''' Imports a REGEDIT4 file: [HKEY_CURRENT_USER\...] and [HKEY_LOCAL_MACHINE\...] headers, then
    ''' "name"="value" lines, with \\ and \" for a backslash and a quote.
    ''' </summary>
    Sub ImportRegFile(ByVal file As String)
        Dim key As RegistryKey = Nothing
        For Each line As String In System.IO.File.ReadAllLines(file).Select(Function(l) l.Trim())
            If line.StartsWith("[") And line.EndsWith("]") Then
                If key IsNot Nothing Then key.Close()
                Dim name As String = line.Substring(1, line.Length - 2)
                Dim hive As RegistryKey = If(name.StartsWith("HKEY_LOCAL_MACHINE\"), Registry.LocalMachine, Registry.CurrentUser)
                key = hive.CreateSubKey(name.Substring(name.IndexOf("\"c) + 1))
            ElseIf line.StartsWith("""") And line.Contains("""=""") And key IsNot Nothing Then
                Dim eq As Integer = line.IndexOf("""=""")
                key.SetValue(line.Substring(1, eq - 1), line.Substring(eq + 3, line.Length - eq - 4).Replace("\\", "\").Replace("\""", """"))
            End If
        Next
        If key IsNot Nothing Then key.Close()
    End Sub
End Module

''' <summary>Outlook's main window: the add-in's ribbon group, the folders and their mail, a Send button.</summary>
Class ExplorerWindow
    Inherits Form

    Private ReadOnly app As New Outlook.Application(Environment.UserName)
    Private ReadOnly addin As Object
    Private ReadOnly folders As New ListBox() With {.Dock = DockStyle.Left, .Width = 120, .DisplayMember = "Name"}
    Private ReadOnly mails As New ListView() With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False}
    Private ReadOnly ribbon As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 96}
    Private ReadOnly sendButton As New Button() With {.Text = "Send", .Dock = DockStyle.Bottom}

    Public Sub New(ByVal mailbox As String)
        Text = "Outlook - " & Path.GetFullPath(mailbox)
        Size = New Size(760, 480)
        mails.Columns.Add("From", 160)
        mails.Columns.Add("To", 180)
        mails.Columns.Add("Subject", 220)
        mails.Columns.Add("Received", 140)
        Controls.AddRange(New Control() {mails, folders, sendButton, ribbon})
        For Each folderType In {Outlook.OlDefaultFolders.olFolderInbox, Outlook.OlDefaultFolders.olFolderSentMail, Outlook.OlDefaultFolders.olFolderOutbox}
            Dim folder As Outlook.MAPIFolder = app.GetNamespace("MAPI").GetDefaultFolder(folderType)
            For Each file As String In Directory.GetFiles(Path.Combine(mailbox, folder.Name), "*.mail").OrderBy(Function(f) f)
                folder.Items.Add(ReadMail(file))
            Next
            folders.Items.Add(folder)
        Next
        AddHandler folders.SelectedIndexChanged, Sub() ShowFolder()
        AddHandler mails.SelectedIndexChanged, Sub() SelectMails()
        AddHandler sendButton.Click, Sub() SendMails()
        AddHandler app.ActiveExplorer().Activated, Sub() Activate()

        Dim key As String = CStr(Registry.ClassesRoot.OpenSubKey(AddinKey).GetValue("CodeBase"))
        Reflection.Assembly.LoadFrom(key)
        addin = CreateObject("EllaNo.Connect")
        DirectCast(addin, Extensibility.IDTExtensibility2).OnConnection(app, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        DirectCast(addin, Extensibility.IDTExtensibility2).OnStartupComplete(Nothing)
        ShowRibbon(DirectCast(addin, IRibbonExtensibility).GetCustomUI("Microsoft.Outlook.Explorer"))
        folders.SelectedIndex = 0
    End Sub

    ''' <summary>A mail file: From, To, Cc, Subject, Received and Attachment lines, a blank line, the body.</summary>
    Private Function ReadMail(ByVal file As String) As Outlook.MailItem
        Dim m As New Outlook.MailItem()
        Dim lines As String() = System.IO.File.ReadAllLines(file)
        Dim i As Integer = 0
        Do While i < lines.Length AndAlso lines(i) <> ""
            Dim value As String = lines(i).Substring(lines(i).IndexOf(":"c) + 1).Trim()
            Select Case lines(i).Substring(0, lines(i).IndexOf(":"c))
                Case "From"
                    m.SenderName = PersonName(value)
                    m.SenderEmailAddress = PersonAddress(value)
                Case "To", "Cc"
                    For Each r As String In value.Split(";"c)
                        m.Recipients.Add(PersonName(r)).Address = PersonAddress(r)
                    Next
                Case "Subject"
                    m.Subject = value
                Case "Received"
                    m.ReceivedTime = Date.Parse(value, CultureInfo.InvariantCulture)
                Case "Attachment"
                    m.Attachments.Add(Path.Combine(Path.GetDirectoryName(file), value))
            End Select
            i += 1
        Loop
        m.Body = String.Join(vbCrLf, lines.Skip(i + 1))
        Return m
    End Function

    ' "Anna Berg <anna.berg@example.com>": the name, and the address.
    Private Shared Function PersonName(ByVal person As String) As String
        Return person.Split("<"c)(0).Trim()
    End Function

    Private Shared Function PersonAddress(ByVal person As String) As String
        If Not person.Contains("<") Then Return ""
        Return person.Substring(person.IndexOf("<"c) + 1).TrimEnd(">"c, " "c)
    End Function

    ''' <summary>
    ''' A group for each group of the add-in's ribbon XML, a button for each of its buttons; captions,
    ''' pictures and clicks go to the callbacks the XML names.
    ''' </summary>
    Private Sub ShowRibbon(ByVal xml As String)
        For Each group As XElement In XDocument.Parse(xml).Descendants().Where(Function(e) e.Name.LocalName = "group")
            ribbon.Controls.Add(New Label() With {.Text = Callback(group, "getLabel") & ":", .AutoSize = True})
            For Each b As XElement In group.Elements().Where(Function(e) e.Name.LocalName = "button")
                Dim button As New Button() With {.Text = Callback(b, "getLabel"), .AutoSize = True}
                Dim picture As stdole.IPictureDisp = Callback(b, "getImage")
                ' The picture's pixels are behind a GDI handle, which Mono cannot give to a window: the
                ' button keeps room of the picture's size (HIMETRIC, 2540 an inch) above its caption.
                button.Padding = New Padding(0, CInt(picture.Height * 96 / 2540), 0, 0)
                Dim onAction As String = b.Attribute("onAction").Value
                Dim id As String = b.Attribute("id").Value
                AddHandler button.Click, Sub()
                                             CallByName(addin, onAction, CallType.Method, New RibbonControl(id))
                                             ShowFolder()
                                         End Sub
                ribbon.Controls.Add(button)
            Next
        Next
    End Sub

    Private Function Callback(ByVal element As XElement, ByVal name As String) As Object
        Return CallByName(addin, element.Attribute(name).Value, CallType.Method, New RibbonControl(element.Attribute("id").Value))
    End Function

    Private ReadOnly Property CurrentFolder As Outlook.MAPIFolder
        Get
            Return DirectCast(folders.SelectedItem, Outlook.MAPIFolder)
        End Get
    End Property

    Private Sub ShowFolder()
        mails.Items.Clear()
        For Each m As Outlook.MailItem In CurrentFolder.Items
            Dim row As New ListViewItem({m.SenderName, String.Join("; ", m.Recipients.Cast(Of Outlook.Recipient)().Select(Function(r) r.Name)), m.Subject, If(m.ReceivedTime.Year < 4501, m.ReceivedTime.ToString("g"), "")}) With {.Tag = m}
            mails.Items.Add(row)
        Next
        sendButton.Enabled = CurrentFolder.Name = "Outbox"
        SelectMails()
    End Sub

    ''' <summary>The list's selection is the explorer's selection.</summary>
    Private Sub SelectMails()
        app.ActiveExplorer().ClearSelection()
        For Each row As ListViewItem In mails.SelectedItems
            app.ActiveExplorer().AddToSelection(row.Tag)
        Next
    End Sub

    Private Sub SendMails()
        For Each row As ListViewItem In mails.SelectedItems.Cast(Of ListViewItem)().ToList()
            DirectCast(row.Tag, Outlook.MailItem).Send()
        Next
        ShowFolder()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        DirectCast(addin, Extensibility.IDTExtensibility2).OnBeginShutdown(Nothing)
        DirectCast(addin, Extensibility.IDTExtensibility2).OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        MyBase.OnFormClosed(e)
    End Sub
End Class
