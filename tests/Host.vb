Imports System.Reflection
Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Each test starts from clean settings.
''' </summary>
Public MustInherit Class HostTest
    Implements IDisposable

    Protected Sub New()
        ResetRegistry()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Assert.Empty(StopAnswers())
    End Sub
End Class

''' <summary>
''' Does the host's part for the tests: the settings an administrator deploys, the registration that
''' regasm writes, Outlook loading the add-in, and a user answering its dialogs.
''' </summary>
Friend Module Host
    Public Const RootKey As String = "Software\OBSALIN Digital"
    Public Const ConfigKey As String = RootKey & "\ELOoutl"
    Public Const OutlKey As String = RootKey & "\ObsalinOutl"

    Public ReadOnly AddinFolder As String = Path.GetDirectoryName(GetType(EllaNo.Connect).Assembly.Location)

    ''' <summary>Clean settings with debug mode off, and the add-in registered.</summary>
    Public Sub ResetRegistry()
        Registry.CurrentUser.DeleteSubKeyTree(RootKey, False)
        Registry.LocalMachine.DeleteSubKeyTree(RootKey, False)
        Registry.LocalMachine.DeleteSubKeyTree("Software\WoW6432Node\OBSALIN Digital", False)
        Using k As RegistryKey = Registry.ClassesRoot.CreateSubKey("CLSID\{C7C749D6-3514-4FF2-9B4C-15A3B6D7DB27}\InprocServer32")
            k.SetValue("CodeBase", GetType(EllaNo.Connect).Assembly.Location)
        End Using
        SetUser(ConfigKey, "Debug", "0")
    End Sub

    Public Sub SetUser(ByVal key As String, ByVal name As String, ByVal value As Object)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(key)
            k.SetValue(name, value)
        End Using
    End Sub

    Public Sub SetMachine(ByVal key As String, ByVal name As String, ByVal value As Object)
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(key)
            k.SetValue(name, value)
        End Using
    End Sub

    Public Function UserValue(ByVal key As String, ByVal name As String) As Object
        Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(key)
            If k Is Nothing Then Return Nothing
            Return k.GetValue(name)
        End Using
    End Function

    ''' <summary>Outlook starting with the add-in: OnConnection, then OnStartupComplete.</summary>
    Public Function Load(ByVal app As Outlook.Application) As EllaNo.Connect
        StartGuard()
        Dim addin As New EllaNo.Connect()
        addin.OnConnection(app, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        addin.OnStartupComplete(Nothing)
        Return addin
    End Function

    Public Function Load() As EllaNo.Connect
        Return Load(New Outlook.Application("Test User"))
    End Function

    ''' <summary>
    ''' Installs the archive client (Professional edition) in a new folder with a logged-in user, as the
    ''' client does, and gives that folder; its archive holds the registers named (paths such as "Email|Inbox").
    ''' </summary>
    Public Function InstallClient(ParamArray registers As String()) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "obsalin-" & Guid.NewGuid().ToString("N"))
        For Each register As String In registers
            Directory.CreateDirectory(Path.Combine(folder, "Archive", register.Replace("|", "/")))
        Next
        SetMachine(RootKey & "\Obsalin32.1\Options", "Syslog", folder)
        SetUser(RootKey & "\Obsalin32.1\Options", "ActiveUser", "Test User")
        Return folder
    End Function

    ''' <summary>The running client, as its automation object.</summary>
    Public Function Client() As Object
        Return CreateObject("OBSALIN.Professional")
    End Function

    ''' <summary>The documents filed in the client's archive, as sorted paths below it.</summary>
    Public Function Filed(ByVal clientFolder As String) As String()
        Dim archive As String = Path.Combine(clientFolder, "Archive")
        Return Directory.GetFiles(archive, "*", SearchOption.AllDirectories).Where(Function(f) File.Exists(f & ".info.txt")).Select(Function(f) f.Substring(archive.Length + 1)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function

    ''' <summary>What the client noted about a filed document.</summary>
    Public Function Info(ByVal clientFolder As String, ByVal document As String) As String
        Return File.ReadAllText(Path.Combine(clientFolder, "Archive", document & ".info.txt"))
    End Function

    ''' <summary>A mail filed in an Outlook folder, with attachments made from the named texts.</summary>
    Public Function Mail(ByVal app As Outlook.Application, ByVal folder As Outlook.OlDefaultFolders, ByVal subject As String, ByVal sender As String, ByVal recipients As String(), ParamArray attachments As String()) As Outlook.MailItem
        Dim m As New Outlook.MailItem() With {.Subject = subject, .Body = "Body of " & subject, .SenderName = sender, .SenderEmailAddress = sender.ToLower().Replace(" ", ".") & "@example.com", .ReceivedTime = #12/1/2026 10:00:00 AM#}
        For Each r As String In recipients
            m.Recipients.Add(r).Address = r.ToLower().Replace(" ", ".") & "@example.com"
        Next
        For Each a As String In attachments
            Dim file As String = Path.Combine(Path.GetTempPath(), a)
            System.IO.File.WriteAllText(file, "Content of " & a)
            m.Attachments.Add(file)
            System.IO.File.Delete(file)
        Next
        app.GetNamespace("MAPI").GetDefaultFolder(folder).Items.Add(m)
        Return m
    End Function

    ''' <summary>The ribbon control that Office hands to a callback.</summary>
    Public Function Control(ByVal id As String) As IRibbonControl
        Return New RibbonControl(id)
    End Function

    Private ReadOnly Answers As New List(Of System.Windows.Forms.Timer)
    Private ReadOnly Unanswered As New List(Of String)
    Private Guard As System.Windows.Forms.Timer

    ''' <summary>
    ''' Answers the modal windows that the calling thread shows next (message boxes, dialogs): act runs inside
    ''' the loop of each, for at most times windows. Set it up before the call that shows them.
    ''' </summary>
    Public Sub Answer(ByVal act As Action(Of Form), Optional ByVal times As Integer = 1)
        Dim answered As New List(Of Form)
        Dim t As New System.Windows.Forms.Timer() With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f) Then
                                       answered.Add(f)
                                       If answered.Count = times Then t.Stop()
                                       act(f)
                                       Exit Sub
                                   End If
                               Next
                           End Sub
        Answers.Add(t)
        t.Start()
    End Sub

    ''' <summary>
    ''' From a test's first load on, a modal window that no answer takes is closed after three to six
    ''' seconds and noted, so that the test fails instead of waiting.
    ''' </summary>
    Private Sub StartGuard()
        If Guard IsNot Nothing Then Return
        Dim seen As New List(Of Form)
        Guard = New System.Windows.Forms.Timer() With {.Interval = 3000}
        AddHandler Guard.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If f.Modal AndAlso f.Visible AndAlso seen.Contains(f) Then
                                           Unanswered.Add(TextOf(f))
                                           f.DialogResult = DialogResult.Cancel
                                       ElseIf f.Modal AndAlso f.Visible Then
                                           seen.Add(f)
                                       End If
                                   Next
                               End Sub
        Answers.Add(Guard)
        Guard.Start()
    End Sub

    ''' <summary>Stops the answers still waiting; gives the texts of the windows that none took.</summary>
    Public Function StopAnswers() As List(Of String)
        Dim left As New List(Of String)(Unanswered)
        For Each t As System.Windows.Forms.Timer In Answers
            t.Dispose()
        Next
        Answers.Clear()
        Unanswered.Clear()
        Guard = Nothing
        Return left
    End Function

    ' Mono's message box keeps its text in a field.
    Private Function TextOf(ByVal f As Form) As String
        Dim field = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(field Is Nothing, f.Text, CStr(field.GetValue(f)))
    End Function

    ''' <summary>Closes the next message boxes with the given answer; gives the texts of those shown so far.</summary>
    Public Function AnswerMessages(ByVal result As DialogResult, Optional ByVal times As Integer = 1) As List(Of String)
        Dim texts As New List(Of String)
        Answer(Sub(f)
                   texts.Add(TextOf(f))
                   f.DialogResult = result
               End Sub, times)
        Return texts
    End Function
End Module
