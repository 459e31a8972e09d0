Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Turns an image into the stdole.IPictureDisp that the ribbon's getImage callback returns. It does not
''' use AxHost, which Mono lacks.
''' </summary>
Public Class PictureDispConverter

    Public Shared Function ToIPictureDisp(ByVal image As Image) As stdole.IPictureDisp
        Return New PictureDisp(image)
    End Function

    ''' <summary>
    ''' A bitmap picture (type 1); Width and Height are in HIMETRIC units (2540 a inch). Its handle
    ''' numbers the pictures of this process.
    ''' </summary>
    Private Class PictureDisp
        Implements stdole.IPictureDisp

        Private Shared LastHandle As Integer
        Private ReadOnly picture As Image
        Private ReadOnly pictureHandle As Integer

        Public Sub New(ByVal image As Image)
            picture = image
            pictureHandle = Threading.Interlocked.Increment(LastHandle)
        End Sub

        Public ReadOnly Property Handle As Integer Implements stdole.IPictureDisp.Handle
            Get
                Return pictureHandle
            End Get
        End Property

        Public Property hPal As Integer Implements stdole.IPictureDisp.hPal

        Public ReadOnly Property Type As Short Implements stdole.IPictureDisp.Type
            Get
                Return 1
            End Get
        End Property

        Public ReadOnly Property Width As Integer Implements stdole.IPictureDisp.Width
            Get
                Return CInt(picture.Width * 2540 / picture.HorizontalResolution)
            End Get
        End Property

        Public ReadOnly Property Height As Integer Implements stdole.IPictureDisp.Height
            Get
                Return CInt(picture.Height * 2540 / picture.VerticalResolution)
            End Get
        End Property

        ''' <summary>
        ''' Draws the picture, or the source part of it in HIMETRIC, into the rectangle x, y, cx, cy of
        ''' the device context hdc.
        ''' </summary>
        Public Sub Render(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal cxSrc As Integer, ByVal cySrc As Integer, ByVal prcWBounds As IntPtr) Implements stdole.IPictureDisp.Render
            Using g As Graphics = Graphics.FromHdc(New IntPtr(hdc))
                g.DrawImage(picture, New Rectangle(x, y, cx, cy), CSng(xSrc * picture.HorizontalResolution / 2540), CSng(ySrc * picture.VerticalResolution / 2540), CSng(cxSrc * picture.HorizontalResolution / 2540), CSng(cySrc * picture.VerticalResolution / 2540), GraphicsUnit.Pixel)
            End Using
        End Sub
    End Class

End Class
