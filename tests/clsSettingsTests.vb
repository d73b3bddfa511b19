Imports Xunit

''' <summary>
''' Checks that the four settings survive a round trip through the registry. It saves known values,
''' overwrites every property, then calls Load. Load keeps a property's current value only when
''' nothing was saved, so each assert shows that value was read back.
''' </summary>
Public Class clsSettingsTests
    <Fact>
    Public Sub LoadBringsBackWhatWasSaved()
        clsSettings.UseHttpJolie = True
        clsSettings.UseLocalIP = True
        clsSettings.IpAddress = "192.0.2.7"
        clsSettings.PortNum = 4711
        clsSettings.Save()
        clsSettings.UseHttpJolie = False
        clsSettings.UseLocalIP = False
        clsSettings.IpAddress = ""
        clsSettings.PortNum = 0
        clsSettings.Load()
        Assert.True(clsSettings.UseHttpJolie)
        Assert.True(clsSettings.UseLocalIP)
        Assert.Equal("192.0.2.7", clsSettings.IpAddress)
        Assert.Equal(4711, clsSettings.PortNum)
    End Sub
End Class
