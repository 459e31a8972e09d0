Imports System.Threading
Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Each test starts from clean settings.
''' </summary>
Public MustInherit Class HostTest
    Protected Sub New()
        ResetRegistry()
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
        Dim addin As New EllaNo.Connect()
        addin.OnConnection(app, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        addin.OnStartupComplete(Nothing)
        Return addin
    End Function

    Public Function Load() As EllaNo.Connect
        Return Load(New Outlook.Application("Test User"))
    End Function

    ''' <summary>The ribbon control that Office hands to a callback.</summary>
    Public Function Control(ByVal id As String) As IRibbonControl
        Return New RibbonControl(id)
    End Function

    Private Class RibbonControl
        Implements IRibbonControl
        Private ReadOnly controlId As String

        Public Sub New(ByVal id As String)
            controlId = id
        End Sub

        Public ReadOnly Property Id As String Implements IRibbonControl.Id
            Get
                Return controlId
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Answers the next modal window that the calling thread shows (a message box or a dialog): act runs
    ''' inside its message loop. Set it up before the call that shows the window.
    ''' </summary>
    Public Sub Answer(ByVal act As Action(Of Form))
        Dim t As New System.Windows.Forms.Timer() With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Modal AndAlso f.Visible Then
                                       t.Stop()
                                       t.Dispose()
                                       act(f)
                                       Exit Sub
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    ''' <summary>Closes the next message box with the given answer; gives its title once it was shown.</summary>
    Public Function AnswerMessage(ByVal result As DialogResult) As Func(Of String)
        Dim title As String = Nothing
        Answer(Sub(f)
                   title = f.Text
                   f.DialogResult = result
               End Sub)
        Return Function() title
    End Function
End Module
