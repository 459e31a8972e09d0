' Reads string values from INI files through the Windows profile API, logging each value read when
' debug mode is on.
Imports System.Windows.Forms
Imports System

Partial Public Class Outladdin


    Private Function GetPPS(ByVal IniFile As String, ByVal IniSection As String, ByVal IniKey As String, ByRef ReturnStr As String)

        Dim X As Integer
        ' A 1024-character buffer receives the value, and its length tells the API how much it may
        ' fill.
        Dim RetStr As String = Space(1024)
        X = GetPrivateProfileStringA(IniSection, IniKey, "", RetStr, Len(RetStr), IniFile)
        ' The value ends at the first null: for "abc" plus a null, InStr gives 4 and Left keeps 3
        ' characters.
        ReturnStr = Trim(Left$(RetStr, InStr(RetStr, Chr(0)) - 1))

    End Function

    Public Function OBSALINReadBigIni(ByVal IniFile As String, ByVal IniSection As String, ByVal IniKey As String, ByRef ReturnStr As String)
        GetPPS(IniFile, IniSection, IniKey, ReturnStr)

        If (bDebugMode) Then
            dfile.WriteLine("IniRead: " & IniKey & " = " & ReturnStr)
        End If
    End Function
End Class
