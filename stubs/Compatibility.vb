' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6), which is not
' on these machines: the twips conversions that Outladdin.AlwaysOnTop uses, from the screen's dots per
' inch (1440 twips make an inch).
Imports System.Drawing

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        Private Function DotsPerInch(ByVal horizontal As Boolean) As Single
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                If horizontal Then Return g.DpiX
                Return g.DpiY
            End Using
        End Function

        Public Function TwipsPerPixelX() As Single
            Return 1440 / DotsPerInch(True)
        End Function

        Public Function TwipsPerPixelY() As Single
            Return 1440 / DotsPerInch(False)
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TwipsPerPixelX()
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixelY()
        End Function

    End Module

End Namespace
