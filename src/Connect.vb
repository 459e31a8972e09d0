' Acts as the COM entry point that connects an add-in to Outlook and adds a custom ribbon tab to
' its explorer windows. The host hands over its application object in OnConnection. That object is
' kept and later passed to the shared Outladdin instance: to init once startup completes, and to
' uninit on disconnection. Office calls GetCustomUI for the ribbon XML, then GetLabel and GetImage
' for each control, which read captions from an ini file and icons from PNG files in the
' assembly's directory. Each button press reaches a handler here that forwards to one Outladdin
' method.
Option Strict Off
Option Explicit On


Imports Microsoft.Win32
Imports Microsoft.Office.Core
Imports Extensibility
Imports System.Runtime.InteropServices
Imports System.IO

<GuidAttribute("C7C749D6-3514-4FF2-9B4C-15A3B6D7DB27"), ProgIdAttribute("EllaNo.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2, IRibbonExtensibility
    ''' <summary>
    ''' Set in OnConnection and handed unchanged to addin.init and addin.uninit; it stays Nothing
    ''' until OnConnection runs.
    ''' </summary>
    Private applicationObject As Object
    Private addInInstance As Object
    ''' <summary>
    ''' One Outladdin instance is created with Connect and shared by the lifecycle methods and every
    ''' ribbon button handler.
    ''' </summary>
    Private addin As New Outladdin 'Methodenparameter definieren, die der Connect - KLasse


    Public Sub OnBeginShutdown(ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnStartupComplete(ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        ' Runs after the host finishes loading, using the application object saved earlier in
        ' OnConnection.
        addin.init(applicationObject)
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        addin.uninit(applicationObject)
    End Sub

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As Array) Implements Extensibility.IDTExtensibility2.OnConnection
        applicationObject = application
        addInInstance = addInInst
        ' Visual styles are switched on before any Windows Forms window of the add-in opens;
        ' DoEvents then processes pending window messages.
        System.Windows.Forms.Application.EnableVisualStyles()
        System.Windows.Forms.Application.DoEvents()
    End Sub


#Region "Ribbon Functions"
    Public Function GetCustomUI(ByVal RibbonID As String) As String Implements IRibbonExtensibility.GetCustomUI
        ' Office passes the ID of the ribbon it is building; only the Outlook explorer window gets
        ' the tab, and the empty string returned for any other ID adds nothing to that ribbon.
        If RibbonID = "Microsoft.Outlook.Explorer" Then
            Return GetRibbonXML()
        End If
        Return ""
    End Function

    Public Function GetRibbonXML() As String
        Dim Ribbon As String
        ' The getLabel, getImage and onAction values must match public method names of this class
        ' exactly, since Office finds the callbacks by name; the group also names GetLabel, so
        ' GetLabel must handle ObsalinGroup.
        Ribbon = "<customUI xmlns=""http://schemas.microsoft.com/office/2006/01/customui"">" & _
                 "<ribbon>" & _
                    "<tabs>" & _
                        "<tab id=""CustomTab"" label=""OBSALIN"">" & _
                            "<group id=""ObsalinGroup"" getLabel=""GetLabel"">" & _
                                   "<button id=""ButtonTransfer"" getImage=""GetImage"" getLabel=""GetLabel"" size=""large"" onAction=""ArchivTransfer"" />" & _
                                    "<separator id=""mySeparator1"" />" & _
                                   "<button id=""ButtonAutoTransfer"" getImage=""GetImage"" getLabel=""GetLabel"" size=""large"" onAction=""AutoTransfer"" />" & _
                                    "<separator id=""mySeparator2"" />" & _
                                    "<button id=""ButtonSearch"" getImage=""GetImage"" getLabel=""GetLabel"" size=""large"" onAction=""StartSearch"" />" & _
                                    "<separator id=""mySeparator3"" />" & _
                                    "<button id=""ButtonCfg"" getLabel=""GetLabel"" size=""large"" onAction=""ShowConfigDlg"" getImage=""GetImage"" />" & _
                            "</group >" & _
                        "</tab>" & _
                    "</tabs>" & _
                "</ribbon>" & _
                "</customUI>"
        Return Ribbon
    End Function

    Public Function GetLabel(ByVal Control As IRibbonControl) As String
        Dim MeinText As String
        Dim Value As New System.Text.StringBuilder(255)
        Dim iniFile As String
        Dim language As String

        ' The ini path and language are read again on every call, so edits to the file show the
        ' next time Office asks for a label.
        iniFile = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location) & "\ObsalinMakro.ini"
        ' With no Language key the section name falls back to English; values are cut to fit the
        ' 255-character buffer.
        GetPrivateProfileString("System", "Language", "English", Value, Value.Capacity, iniFile)
        language = Value.ToString

        MeinText = ""
        ' Each known ID reads its own key from the section named by the language, e.g.
        ' Language=German with ButtonSearch reads key ObsalinSearch in section German; a missing
        ' key yields Config, and any other ID returns an empty label.
        Select Case Control.Id
            Case "ButtonCfg"
                GetPrivateProfileString(language, "OL_ObsalinConfig", "Config", Value, Value.Capacity, iniFile)
                MeinText = Value.ToString
            Case "ButtonSearch"
                GetPrivateProfileString(language, "ObsalinSearch", "Config", Value, Value.Capacity, iniFile)
                MeinText = Value.ToString
            Case "ButtonTransfer"
                GetPrivateProfileString(language, "OL_TransferDlgTitle", "Config", Value, Value.Capacity, iniFile)
                MeinText = Value.ToString
            Case "ButtonAutoTransfer"
                GetPrivateProfileString(language, "OL_AutoTransfer", "Config", Value, Value.Capacity, iniFile)
                MeinText = Value.ToString
            Case "ObsalinGroup"
                GetPrivateProfileString(language, "OL_ObsalinArchiveTransfer", "Config", Value, Value.Capacity, iniFile)
                MeinText = Value.ToString
        End Select

        Return MeinText
    End Function

    Public Function GetImage(ByVal Control As IRibbonControl) As stdole.IPictureDisp
        ' ButtonAutoTransfer has no case of its own. It and any other new control that uses
        ' getImage fall through to ObsalinAutoArchive.png. A missing PNG file makes the Bitmap
        ' constructor throw.
        Select Case Control.Id
            Case "ButtonCfg"
                ' Each call builds a new Bitmap from the PNG beside the assembly.
                Return PictureDispConverter.ToIPictureDisp(New Bitmap(Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "Config.png")))
            Case "ButtonSearch"
                Return PictureDispConverter.ToIPictureDisp(New Bitmap(Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "ObsalinSearch.png")))
            Case "ButtonTransfer"
                Return PictureDispConverter.ToIPictureDisp(New Bitmap(Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "ObsalinArchive.png")))
            Case Else
                Return PictureDispConverter.ToIPictureDisp(New Bitmap(Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "ObsalinAutoArchive.png")))
        End Select
    End Function

    ''' <summary>
    ''' Each onAction handler ignores Control and calls one Outladdin method with True: ButtonCfg
    ''' reaches objConfigButton_Click, ButtonAutoTransfer objAutoSaveButton_Click, ButtonTransfer
    ''' objCBButton_Click and ButtonSearch objSearchButton_Click.
    ''' </summary>
    Public Sub ShowConfigDlg(ByVal Control As IRibbonControl)
        addin.objConfigButton_Click(True)
    End Sub

    Public Sub AutoTransfer(ByVal Control As IRibbonControl)
        addin.objAutoSaveButton_Click(True)
    End Sub


    Public Sub ArchivTransfer(ByVal Control As IRibbonControl)
        addin.objCBButton_Click(True)
    End Sub


    Public Sub StartSearch(ByVal Control As IRibbonControl)
        addin.objSearchButton_Click(True)
    End Sub


#End Region

#Region "Type Declarations"

    Public Structure PICTDESC
        Dim Size As Long
        Dim Type As Long
        Dim hPic As Long
        Dim hPal As Long
    End Structure

    Structure GdiplusStartupInput
        Dim GdiplusVersion As Long           ' Must be 1
        Dim DebugEventCallback As Long       ' Ignored on free builds
        Dim SuppressBackgroundThread As Long   ' FALSE unless you're prepared to call
        ' the hook/unhook functions properly
        Dim SuppressExternalCodecs As Long   ' FALSE unless you want GDI+ only to use
        ' its internal image codecs.
    End Structure


#End Region
#Region "API Declarations"

    'API to get value from ini


#End Region

End Class
