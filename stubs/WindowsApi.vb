' Stand-in for the Windows DLL functions that EllaNo declares (advapi32 registry, kernel32 ini files,
' temp path, time and version, user32 window position and lock timeout), which Mono does not have.
' Compiled into EllaNo.dll, under the names and call shapes that the files call, so that no caller
' changes. Like the Windows functions, they write a returned string and its Chr(0) into the caller's
' buffer and return Windows' error codes.
Imports System.IO
Imports System.Text
Imports Microsoft.Win32

Module WindowsApi

    Private Const ERROR_FILE_NOT_FOUND As Integer = 2
    Private Const ERROR_INVALID_HANDLE As Integer = 6
    Private Const ERROR_MORE_DATA As Integer = 234
    Private Const SPI_GETFOREGROUNDLOCKTIMEOUT As Integer = &H2000
    Private Const SPI_SETFOREGROUNDLOCKTIMEOUT As Integer = &H2001

    ' Keys opened by OSRegOpenKey and OSRegCreateKey, by handle.
    Private ReadOnly OpenKeys As New Dictionary(Of Integer, RegistryKey)
    Private NextHandle As Integer = 1
    ' Windows' foreground lock timeout in milliseconds, 200000 until it is set.
    Private ForegroundLockTimeout As Integer = 200000

#Region "advapi32: registry"

    Private Function KeyOf(ByVal hKey As Integer) As RegistryKey
        Select Case hKey
            Case HKEY_CLASSES_ROOT : Return Registry.ClassesRoot
            Case HKEY_CURRENT_USER : Return Registry.CurrentUser
            Case HKEY_LOCAL_MACHINE : Return Registry.LocalMachine
            Case HKEY_USERS : Return Registry.Users
        End Select
        If OpenKeys.ContainsKey(hKey) Then Return OpenKeys(hKey)
        Return Nothing
    End Function

    Private Function OpenKey(ByVal hKey As Integer, ByVal lpSubKey As String, ByVal create As Boolean, ByRef phkResult As Integer) As Integer
        Dim parent As RegistryKey = KeyOf(hKey)
        Dim key As RegistryKey
        If parent Is Nothing Then Return ERROR_INVALID_HANDLE
        If create Then key = parent.CreateSubKey(lpSubKey) Else key = parent.OpenSubKey(lpSubKey)
        If key Is Nothing Then Return ERROR_FILE_NOT_FOUND
        phkResult = NextHandle
        NextHandle += 1
        OpenKeys(phkResult) = key
        Return 0
    End Function

    ' Value names are matched ignoring case, as Windows does; Mono's registry does not.
    Private Function ValueName(ByVal key As RegistryKey, ByVal lpValueName As String) As String
        For Each name As String In key.GetValueNames()
            If String.Equals(name, lpValueName, StringComparison.OrdinalIgnoreCase) Then Return name
        Next
        Return Nothing
    End Function

    Private Function QueryValue(ByVal hKey As Integer, ByVal lpValueName As String, ByRef lpType As Integer, ByRef value As Object) As Integer
        Dim key As RegistryKey = KeyOf(hKey)
        Dim name As String
        If key Is Nothing Then Return ERROR_INVALID_HANDLE
        name = ValueName(key, lpValueName)
        If name Is Nothing Then Return ERROR_FILE_NOT_FOUND
        lpType = key.GetValueKind(name)
        value = key.GetValue(name)
        Return 0
    End Function

    Private Function SetValue(ByVal hKey As Integer, ByVal lpValueName As String, ByVal value As Object, ByVal kind As RegistryValueKind) As Integer
        Dim key As RegistryKey = KeyOf(hKey)
        If key Is Nothing Then Return ERROR_INVALID_HANDLE
        key.SetValue(If(ValueName(key, lpValueName), lpValueName), value, kind)
        Return 0
    End Function

    Public Function OSRegOpenKey(ByVal hKey As Integer, ByVal lpszSubKey As String, ByRef phkResult As Integer) As Integer
        Return OpenKey(hKey, lpszSubKey, False, phkResult)
    End Function

    Public Function OSRegCreateKey(ByVal hKey As Integer, ByVal lpszSubKey As String, ByRef phkResult As Integer) As Integer
        Return OpenKey(hKey, lpszSubKey, True, phkResult)
    End Function

    Public Function RegCloseKey(ByVal hKey As Integer) As Integer
        If Not OpenKeys.ContainsKey(hKey) Then Return ERROR_INVALID_HANDLE
        OpenKeys(hKey).Close()
        OpenKeys.Remove(hKey)
        Return 0
    End Function

    ''' <summary>
    ''' Gives the value's type and its size in bytes; a string's size counts its terminating Chr(0).
    ''' </summary>
    Public Function RegQueryValueExNULL(ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As Integer, ByRef lpcbData As Integer) As Integer
        Dim value As Object = Nothing
        Dim rc As Integer = QueryValue(hKey, lpValueName, lpType, value)
        If rc <> 0 Then Return rc
        If TypeOf value Is String Then lpcbData = Len(value) + 1 Else lpcbData = 4
        Return 0
    End Function

    Public Function RegQueryValueExString(ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As String, ByRef lpcbData As Integer) As Integer
        Dim value As Object = Nothing
        Dim rc As Integer = QueryValue(hKey, lpValueName, lpType, value)
        If rc <> 0 Then Return rc
        If Len(value) + 1 > lpcbData Then
            lpcbData = Len(value) + 1
            Return ERROR_MORE_DATA
        End If
        WriteBuffer(lpData, CStr(value))
        lpcbData = Len(value) + 1
        Return 0
    End Function

    Public Function RegQueryValueExLong(ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Integer, ByRef lpcbData As Integer) As Integer
        Dim value As Object = Nothing
        Dim rc As Integer = QueryValue(hKey, lpValueName, lpType, value)
        If rc <> 0 Then Return rc
        lpData = CInt(value)
        lpcbData = 4
        Return 0
    End Function

    ''' <summary>Stores the first cbData characters of lpValue as a REG_SZ value.</summary>
    Public Function RegSetValueExString(ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByVal lpValue As String, ByVal cbData As Integer) As Integer
        Return SetValue(hKey, lpValueName, Left(lpValue, cbData), RegistryValueKind.String)
    End Function

    Public Function RegSetValueExLong(ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByRef lpValue As Integer, ByVal cbData As Integer) As Integer
        Return SetValue(hKey, lpValueName, lpValue, RegistryValueKind.DWord)
    End Function

#End Region

#Region "kernel32: ini files, temp path, version"

    ' Writes value and its terminating Chr(0) over the start of the caller's buffer.
    Private Sub WriteBuffer(ByRef buffer As String, ByVal value As String)
        buffer = value & Chr(0) & Mid(buffer, Len(value) + 2)
    End Sub

    ''' <summary>
    ''' The value of a key in a section of an ini file, both names ignoring case, or lpDefault when the
    ''' file, the section or the key is missing. Surrounding quotes are taken off, as Windows does.
    ''' </summary>
    Private Function ReadProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpFileName As String) As String
        Dim inSection As Boolean = False
        Dim line, value As String
        Dim eq As Integer
        If File.Exists(lpFileName) Then
            For Each raw As String In File.ReadAllLines(lpFileName, Encoding.Default)
                line = raw.Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), lpAppName, StringComparison.OrdinalIgnoreCase)
                ElseIf inSection Then
                    eq = line.IndexOf("="c)
                    If eq > 0 AndAlso String.Equals(line.Substring(0, eq).Trim(), lpKeyName, StringComparison.OrdinalIgnoreCase) Then
                        value = line.Substring(eq + 1).Trim()
                        If value.Length >= 2 AndAlso (value(0) = """"c OrElse value(0) = "'"c) AndAlso value(value.Length - 1) = value(0) Then
                            value = value.Substring(1, value.Length - 2)
                        End If
                        Return value
                    End If
                End If
            Next
        End If
        Return If(lpDefault, "").TrimEnd()
    End Function

    Public Function GetPrivateProfileStringA(ByVal lpIniSectionName As String, ByVal lpIniKeyName As String, ByVal lpIniDefault As String, ByRef lpIniReturnedString As String, ByVal nSize As Integer, ByVal lpIniFileName As String) As Integer
        Dim value As String = Left(ReadProfileString(lpIniSectionName, lpIniKeyName, lpIniDefault, lpIniFileName), nSize - 1)
        WriteBuffer(lpIniReturnedString, value)
        Return Len(value)
    End Function

    Public Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim value As String = Left(ReadProfileString(lpAppName, lpKeyName, lpDefault, lpFileName), nSize - 1)
        lpReturnedString.Length = 0
        lpReturnedString.Append(value)
        Return Len(value)
    End Function

    ''' <summary>Reads the user's win.ini.</summary>
    Public Function GetProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer) As Integer
        Dim winIni As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "win.ini")
        Return GetPrivateProfileStringA(lpAppName, lpKeyName, lpDefault, lpReturnedString, nSize, winIni)
    End Function

    ''' <summary>Writes the temp folder, ending in its separator; returns its length, or the size needed.</summary>
    Public Function GetTempPathA(ByVal nBufferLength As Integer, ByRef lpBuffer As String) As Integer
        Dim tempPath As String = Path.GetTempPath()
        If Len(tempPath) + 1 > nBufferLength Then Return Len(tempPath) + 1
        WriteBuffer(lpBuffer, tempPath)
        Return Len(tempPath)
    End Function

    ''' <summary>Major version in the low byte, minor in the next, build in the high word.</summary>
    Public Function GetVersion() As Integer
        Dim v As Version = Environment.OSVersion.Version
        Return (v.Major And &HFF) Or ((v.Minor And &HFF) << 8) Or ((Math.Max(v.Build, 0) And &H7FFF) << 16)
    End Function

#End Region

#Region "user32: window position, system parameters"

    ''' <summary>
    ''' Moves and sizes the form behind hWnd; hWndInsertAfter -1 puts it on top of all windows, -2 takes
    ''' that back. wFlags SWP_NOSIZE (1) and SWP_NOMOVE (2) keep size or position.
    ''' </summary>
    Public Function SetWindowPos(ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
        Dim frm As Form = TryCast(Control.FromHandle(New IntPtr(hWnd)), Form)
        If frm Is Nothing Then Return 0
        If hWndInsertAfter = -1 Then frm.TopMost = True
        If hWndInsertAfter = -2 Then frm.TopMost = False
        If (wFlags And 2) = 0 Then frm.Location = New Point(x, Y)
        If (wFlags And 1) = 0 Then frm.Size = New Size(cx, cy)
        Return 1
    End Function

    Public Function SetSystemParametersInfoA(ByVal UiAction As Integer, ByVal UiParam As Integer, ByVal pvParam As Integer, ByVal flag As Integer) As Boolean
        If UiAction <> SPI_SETFOREGROUNDLOCKTIMEOUT Then Return False
        ForegroundLockTimeout = pvParam
        Return True
    End Function

    Public Function GetSystemParametersInfoA(ByVal UiAction As Integer, ByVal UiParam As Integer, ByRef pvParam As Integer, ByVal flag As Integer) As Boolean
        If UiAction <> SPI_GETFOREGROUNDLOCKTIMEOUT Then Return False
        pvParam = ForegroundLockTimeout
        Return True
    End Function

#End Region

End Module

Partial Public Class Outladdin

    ' These two take Outladdin's own structures.
    Private Function GetVersionEx(ByRef lpVersionInformation As OSVERSIONINFO) As Integer
        Dim os As OperatingSystem = Environment.OSVersion
        lpVersionInformation.dwMajorVersion = os.Version.Major
        lpVersionInformation.dwMinorVersion = os.Version.Minor
        lpVersionInformation.dwBuildNumber = Math.Max(os.Version.Build, 0)
        lpVersionInformation.dwPlatformID = os.Platform
        lpVersionInformation.szCSDVersion = os.ServicePack.ToCharArray()
        Return 1
    End Function

    Private Sub GetLocalTime(ByRef lpSystemTime As SYSTEMTIME)
        Dim t As Date = Now
        lpSystemTime.wYear = t.Year
        lpSystemTime.wMonth = t.Month
        lpSystemTime.wDayOfWeek = t.DayOfWeek
        lpSystemTime.wDay = t.Day
        lpSystemTime.wHour = t.Hour
        lpSystemTime.wMinute = t.Minute
        lpSystemTime.wSecond = t.Second
        lpSystemTime.wMilliseconds = t.Millisecond
    End Sub

End Class
