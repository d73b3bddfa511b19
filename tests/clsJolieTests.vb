Imports HttpJolie
Imports Xunit

' clsSettings is shared by every test, so none run in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class clsJolieTests
    ''' <summary>
    ''' Points clsSettings at a free port of this machine's loopback and starts the stand-in there.
    ''' </summary>
    Private Shared Function StartStandIn() As clsJolieServer
        Dim Probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Probe.Start()
        clsSettings.IpAddress = "127.0.0.1"
        clsSettings.PortNum = CType(Probe.LocalEndpoint, Net.IPEndPoint).Port
        Probe.Stop()
        Dim Server As New clsJolieServer(clsSettings.PortNum)
        Server.Start()
        Return Server
    End Function

    <Fact>
    Public Sub PingAnswersTheVersionUntilNothingListens()
        Dim Server As clsJolieServer = StartStandIn()
        Assert.Equal(GetType(clsJolieServer).Assembly.GetName().Version, clsJolie.Ping())
        Server.Stop()
        Assert.Equal(New Version(0, 0), clsJolie.Ping())
        Assert.Throws(Of Net.WebException)(Sub() clsJolie.SelectProfile("012345678901"))
    End Sub

    <Fact>
    Public Sub SelectProfileSelectsThatID()
        Dim Server As clsJolieServer = StartStandIn()
        Try
            clsJolie.SelectProfile("012345678901.2")
            Assert.Equal("012345678901.2", Server.SelectedID)
        Finally
            Server.Stop()
        End Try
    End Sub
End Class
