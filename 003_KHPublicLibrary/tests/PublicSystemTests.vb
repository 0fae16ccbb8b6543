' The jobs of PublicSystem that run here: Mono's file registry, shortcut names, host name and IP.
Public Class PublicSystemTests

    <Fact>
    Public Sub KhSetRegValue_stores_a_value_that_KhGetRegValue_reads_back()
        ' A fresh GUID subkey under a test root keeps runs apart; the Finally deletes the whole
        ' root, and False means no error if the root is missing.
        Dim subKey As String = "SOFTWARE\KHPublicLibrary.Tests\" & Guid.NewGuid().ToString("N")
        Try
            ' A key that does not exist gives Nothing rather than an exception.
            Assert.Null(PublicSystem.KhGetRegValue(RegistryHive.CurrentUser, subKey, "Name"))
            Assert.True(PublicSystem.KhSetRegValue(RegistryHive.CurrentUser, subKey, "Name", "报表"))
            Assert.Equal("报表", PublicSystem.KhGetRegValue(RegistryHive.CurrentUser, subKey, "Name"))
            ' Writing the same value name again replaces the stored text.
            Assert.True(PublicSystem.KhSetRegValue(RegistryHive.CurrentUser, subKey, "Name", "新值"))
            Assert.Equal("新值", PublicSystem.KhGetRegValue(RegistryHive.CurrentUser, subKey, "Name"))
            ' A missing value name under an existing key also gives Nothing.
            Assert.Null(PublicSystem.KhGetRegValue(RegistryHive.CurrentUser, subKey, "Other"))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\KHPublicLibrary.Tests", False)
        End Try
    End Sub

    <Fact>
    Public Sub GetShortCutKeyValueByName_maps_names_to_Keys_values()
        ' The result is the Keys value as an Integer, with modifiers joined by Or; the digit 1
        ' maps to Keys.D1.
        Assert.Equal(CInt(Keys.F5), PublicSystem.GetShortCutKeyValueByName("F5"))
        Assert.Equal(CInt(Keys.Control Or Keys.S), PublicSystem.GetShortCutKeyValueByName("ctrl+s"))
        Assert.Equal(CInt(Keys.Alt Or Keys.D1), PublicSystem.GetShortCutKeyValueByName("Alt+1"))
        Assert.Equal(CInt(Keys.Shift Or Keys.Delete), PublicSystem.GetShortCutKeyValueByName("Shift+Delete"))
        Assert.Equal(CInt(Keys.Control Or Keys.Shift Or Keys.A), PublicSystem.GetShortCutKeyValueByName("Ctrl+Shift+A"))
        ' Only the CTRL+SHIFT order and no spaces are known.
        Assert.Equal(0, PublicSystem.GetShortCutKeyValueByName("Shift+Ctrl+A"))
        ' Spaces around "+" also make the name unknown, which gives 0.
        Assert.Equal(0, PublicSystem.GetShortCutKeyValueByName("Ctrl + A"))
    End Sub

    <Fact>
    Public Sub Host_name_and_addresses_are_resolved_both_ways()
        Assert.Equal(Environment.MachineName, PublicSystem.KhComputerName())
        Assert.True(Net.IPAddress.TryParse(PublicSystem.KhComputerIP(), Nothing))
        ' Lookup works both ways: a name gives an address and an address gives a name.
        Assert.Equal("127.0.0.1", PublicSystem.KhGetHostName("localhost"))
        Assert.Equal("localhost", PublicSystem.KhGetHostName("127.0.0.1"))
        ' A name that cannot be resolved gives "" rather than an exception.
        Assert.Equal("", PublicSystem.KhGetHostName("no-such-host.invalid"))
    End Sub

End Class
