Imports LocalityCheck
Imports Xunit

Public Class JolieTests
    <Fact>
    Public Sub SettingsSavedAreLoadedBack()
        ' Save writes through the key that Load opens, so Load runs first.
        clsSettings.Load()
        clsSettings.IpAddress = "127.0.0.2"
        clsSettings.PortNum = 4321
        clsSettings.UseHttpJolie = True
        clsSettings.UseLocalIP = True
        clsSettings.Save()
        ' Clearing the fields after Save means only Load can restore them.
        clsSettings.IpAddress = Nothing
        clsSettings.PortNum = 0
        clsSettings.UseHttpJolie = False
        clsSettings.UseLocalIP = False

        clsSettings.Load()
        Assert.Equal("127.0.0.2", clsSettings.IpAddress)
        Assert.Equal(4321, clsSettings.PortNum)
        Assert.True(clsSettings.UseHttpJolie)
        Assert.True(clsSettings.UseLocalIP)
    End Sub

    <Fact>
    Public Sub PingGivesThePlugInsVersionOrZero()
        clsSettings.IpAddress = "127.0.0.1"
        clsSettings.PortNum = StubServer.Port
        Assert.Equal(New Version(ProfilerStub.ProfilerStub.Version), clsJolie.Ping())

        ' With no listener on port 1, the request fails and Ping returns 0.0 instead of throwing.
        clsSettings.PortNum = 1
        Assert.Equal(New Version(0, 0), clsJolie.Ping())
    End Sub

    <Fact>
    Public Sub SelectProfileReachesThePlugInOnlyWhenInUse()
        clsSettings.IpAddress = "127.0.0.1"
        clsSettings.PortNum = StubServer.Port
        clsSettings.UseHttpJolie = True
        clsJolie.SelectProfile("5012345678900.4")
        Assert.Equal("5012345678900.4", ProfilerStub.ProfilerStub.SelectedPID)

        clsSettings.UseHttpJolie = False
        clsJolie.SelectProfile("012345678905")
        Assert.Equal("5012345678900.4", ProfilerStub.ProfilerStub.SelectedPID)
    End Sub
End Class
