Imports EllaNo

Public Class FunctionsTests
    Inherits HostTest

    <Fact>
    Public Sub GetKeyValueEx_MissingValueOrKeyGivesNothing()
        SetUser(ConfigKey, "Present", "1")
        Assert.Null(GetKeyValueEx(HKEY_CURRENT_USER, ConfigKey, "Absent"))
        Assert.Null(GetKeyValueEx(HKEY_CURRENT_USER, ConfigKey & "\Absent", "Present"))
    End Sub

    <Fact>
    Public Sub SetKeyValue_StoresStringsAndNumbersThatGetKeyValueExReads()
        Assert.True(SetKeyValue(HKEY_CURRENT_USER, "\" & ConfigKey, "Text", "abc", REG_SZ))
        Assert.True(SetKeyValue(HKEY_CURRENT_USER, ConfigKey, "Number", 42, REG_DWORD))
        Assert.Equal("abc", GetKeyValueEx(HKEY_CURRENT_USER, ConfigKey, "Text"))
        Assert.Equal(42, GetKeyValueEx(HKEY_CURRENT_USER, ConfigKey, "Number"))
        Assert.False(SetKeyValue(HKEY_CURRENT_USER, "", "Text", "abc", REG_SZ))
    End Sub

    <Fact>
    Public Sub GetKeyValueEx_CutsOneTrailingTerminator()
        SetUser(ConfigKey, "Text", "ab" & Chr(0))
        Assert.Equal("ab" & Chr(0), GetKeyValueEx(HKEY_CURRENT_USER, ConfigKey, "Text"))
    End Sub

    <Fact>
    Public Sub QueryValueEx_RefusesMissingValuesAndOtherTypes()
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(ConfigKey)
            k.SetValue("Binary", New Byte() {1, 2}, RegistryValueKind.Binary)
        End Using
        Dim hKey As Integer
        Dim value As Object = "unchanged"
        OSRegOpenKey(HKEY_CURRENT_USER, ConfigKey, hKey)
        Assert.NotEqual(0, QueryValueEx(hKey, "Absent", value))
        Assert.Equal("unchanged", value)
        Assert.Equal(-1, QueryValueEx(hKey, "Binary", value))
        RegCloseKey(hKey)
    End Sub

    <Fact>
    Public Sub GetObsalinProgId_TakesTheUsersOverride()
        Assert.Equal("OBSALIN.Professional", GetObsalinProgId("ELOprofessional"))
        Assert.Equal("OBSALIN.Office", GetObsalinProgId("ELOoffice"))
        Assert.Equal("OBSALIN.Professional", GetObsalinProgId("elooffice"))
        SetUser(RootKey, "ObsalinProfProgId", "OBSALIN.Professional3")
        Assert.Equal("OBSALIN.Professional3", GetObsalinProgId("ELOprofessional"))
    End Sub

    <Fact>
    Public Sub GetKeyFromProgId_MapsTheBareNames()
        Assert.Equal("Software\OBSALIN Digital\Obsalin32d.1\Options", GetKeyFromProgId("obsalin.professional2"))
        Assert.Equal("Software\OBSALIN Digital\Obsalin32.2\Options", GetKeyFromProgId("OBSALIN.Office"))
        Assert.Equal("", GetKeyFromProgId("OBSALIN.Professional.6"))
        Assert.Equal("Software\Wow6432Node\OBSALIN Digital\Obsalin32.1\Options", GetKeyFromProgIdWoW("OBSALIN.Professional"))
        Assert.Equal("", GetKeyFromProgIdWoW("OBSALIN.Enterprise"))
    End Sub
End Class
