' Declares a handler for a mail item's Send event that leaves the ByRef Cancel flag untouched,
' plus two private structures whose fields are laid out in order for native interop.
Option Strict Off

Imports Microsoft.Office.Core

Partial Public Class Outladdin


#Region "Eigene Sende-Ereignisse"

    Private Sub objMailItem_Send(ByRef Cancel As Boolean)
    End Sub


#End Region 'Eigene Sende-Ereignisse

    Private Structure OSVERSIONINFO
        Dim dwOSVersionInfoSize As Integer
        Dim dwMajorVersion As Integer
        Dim dwMinorVersion As Integer
        Dim dwBuildNumber As Integer
        Dim dwPlatformID As Integer
        ''' <summary>
        ''' Marshaled as an inline block of exactly 128 chars, so the structure's native size stays
        ''' fixed.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=128), VBFixedString(128)> Dim szCSDVersion() As Char
    End Structure

    ''' <summary>
    ''' Eight 16-bit fields in this order; reordering them changes the native layout.
    ''' </summary>
    Private Structure SYSTEMTIME
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short
    End Structure
End Class
