''' <summary>
''' Talks to HTTPJolie, the plug-in of DVD Profiler that answers HTTP requests, at the address and
''' port in clsSettings.
''' </summary>
Public Class clsJolie
    ''' <summary>
    ''' Returns HTTPJolie's version, or 0.0 when nothing answers.
    ''' </summary>
    Public Shared Function Ping() As Version
        Try
            Return Version.Parse(Request("version"))
        Catch ex As Net.WebException
            Return New Version(0, 0)
        End Try
    End Function

    ''' <summary>
    ''' Asks HTTPJolie to select the profile with this ID in DVD Profiler.
    ''' </summary>
    Public Shared Sub SelectProfile(ID As String)
        Request($"select?id={Uri.EscapeDataString(ID)}")
    End Sub

    Private Shared Function Request(PathAndQuery As String) As String
        Dim Address As New UriBuilder("http", clsSettings.IpAddress, clsSettings.PortNum)
        Using Client As New Net.WebClient
            Return Client.DownloadString(New Uri(Address.Uri, PathAndQuery))
        End Using
    End Function
End Class
