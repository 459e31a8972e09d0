' Stand-in for the Office host types (Microsoft.Office.Core) that EllaNo uses: the ribbon interfaces
' the host calls and the controls it hands in, and the host's language setting. Office itself is not rebuilt.
Namespace Microsoft.Office.Core

    Public Interface IRibbonExtensibility
        Function GetCustomUI(ByVal RibbonID As String) As String
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
    End Interface

    ''' <summary>The control that Office hands to a ribbon callback.</summary>
    Public Class RibbonControl
        Implements IRibbonControl

        Public Sub New(ByVal Id As String)
            Me.Id = Id
        End Sub

        Public ReadOnly Property Id As String Implements IRibbonControl.Id
    End Class

    Public Enum MsoAppLanguageID
        msoLanguageIDInstall = 1
        msoLanguageIDUI = 2
    End Enum

    ''' <summary>
    ''' The host's language ids, Windows LANGIDs such as 1033 (English) or 1031 (German).
    ''' </summary>
    Public Class LanguageSettings
        Private ReadOnly ids As New Dictionary(Of MsoAppLanguageID, Integer)

        Public Sub New(ByVal LanguageID As Integer)
            ids(MsoAppLanguageID.msoLanguageIDInstall) = LanguageID
            ids(MsoAppLanguageID.msoLanguageIDUI) = LanguageID
        End Sub

        Default Public ReadOnly Property LanguageID(ByVal Id As MsoAppLanguageID) As Integer
            Get
                Return ids(Id)
            End Get
        End Property
    End Class

End Namespace
