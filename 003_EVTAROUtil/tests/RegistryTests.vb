Imports EVTARO.Util
Imports Microsoft.Win32

''' <summary>The Windows registry (Mono's emulated store here).</summary>
Public Class RegistryTests
    Implements IDisposable
    Private ReadOnly app As New clsMyApp
    ''' <summary>
    ''' Each test instance uses its own key name, so leftovers from other runs cannot collide;
    ''' Dispose deletes it.
    ''' </summary>
    Private ReadOnly khoa As String = "Software\EVTAROTest_" & Guid.NewGuid().ToString("N")

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree(khoa, False)
        ' SaveSetHLM writes under LocalMachine\Software\EVTARO\ followed by the given name, so
        ' that tree is removed too. False means no exception is thrown when it is absent.
        Registry.LocalMachine.DeleteSubKeyTree("Software\EVTARO\" & khoa, False)
    End Sub

    <Fact>
    Public Sub GhiDocRegistry_CacKieuGiaTri()
        ' RegWriteRegistryWin creates the missing "\Con" subkey and returns True.
        Assert.True(app.RegWriteRegistryWin(RegistryHive.CurrentUser, khoa & "\Con", "Ten", "giá trị"))
        Assert.Equal("giá trị", app.RegReadRegistryWin(RegistryHive.CurrentUser, khoa & "\Con", "Ten"))
        Assert.Equal("giá trị", app.RegReadRegistryK3(RegistryHive.CurrentUser, khoa & "\Con", "Ten"))
        Assert.Equal("giá trị", app.RegReadRegistryX3(RegistryHive.CurrentUser, khoa & "\Con", "Ten"))
        ' A key that does not exist gives "", not Nothing or an exception.
        Assert.Equal("", app.RegReadRegistryWin(RegistryHive.CurrentUser, khoa & "\KhongCo", "Ten"))
        Assert.Equal("", app.RegReadRegistryK3(RegistryHive.CurrentUser, khoa & "\KhongCo", "Ten"))

        Registry.CurrentUser.CreateSubKey(khoa).SetValue("Nhi", New Byte() {&HA, &HFF}, RegistryValueKind.Binary)
        ' Each byte becomes two upper-case hex digits followed by a space: {&HA, &HFF} gives "0A
        ' FF ".
        Assert.Equal("0A FF ", app.RegReadRegistry_Binary(RegistryHive.CurrentUser, khoa, "Nhi"))
        ' A string value, or a key that does not exist, gives "" from the binary reader.
        Assert.Equal("", app.RegReadRegistry_Binary(RegistryHive.CurrentUser, khoa & "\Con", "Ten"))
        Assert.Equal("", app.RegReadRegistry_Binary(RegistryHive.CurrentUser, khoa & "\KhongCo", "Nhi"))
    End Sub

    <Fact>
    Public Sub SaveSetHLM_GetSetHLM_MacDinhKhiThieu()
        Assert.Equal("mặc định", app.GetSetHLM(khoa, "Muc", "Khoa", "mặc định"))
        ' The numeric value 12 comes back as the string "12".
        app.SaveSetHLM(khoa, "Muc", "Khoa", 12)
        Assert.Equal("12", app.GetSetHLM(khoa, "Muc", "Khoa", "mặc định"))
        Assert.Equal("12", Registry.LocalMachine.OpenSubKey("Software\EVTARO\" & khoa & "\Muc").GetValue("Khoa"))
    End Sub

    <Fact>
    Public Sub checkDecimalNumber_TheoDauThapPhan()
        ' checkDecimalNumber reads sDecimal under CurrentUser\Control Panel\International: "."
        ' gives True and "," gives False.
        Dim intl As RegistryKey = Registry.CurrentUser.CreateSubKey("Control Panel\International")
        Dim cu As Object = intl.GetValue("sDecimal")
        Try
            intl.SetValue("sDecimal", ".")
            Assert.True(app.checkDecimalNumber())
            intl.SetValue("sDecimal", ",")
            Assert.False(app.checkDecimalNumber())
        Finally
            ' The original value is put back, or deleted if it was absent, so other tests see the
            ' setting unchanged.
            If cu Is Nothing Then intl.DeleteValue("sDecimal") Else intl.SetValue("sDecimal", cu)
        End Try
    End Sub
End Class
