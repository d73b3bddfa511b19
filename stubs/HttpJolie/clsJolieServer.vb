' Stand-in for HTTPJolie, the plug-in of DVD Profiler that answers HTTP requests. DVD Profiler
' cannot be had here; this answers the two requests that NotInDb sends.
Imports System.Net

''' <summary>
''' Listens on this machine's loopback. GET /version answers the stand-in's own version;
''' GET /select?id=ID takes that profile as the selected one and prints its ID.
''' </summary>
Public Class clsJolieServer
    Public Const DefaultPort As Integer = 8089
    Private m_Listener As New HttpListener
    Public Property SelectedID As String

    Public Sub New(Port As Integer)
        m_Listener.Prefixes.Add($"http://127.0.0.1:{Port}/")
    End Sub

    Public Sub Start()
        m_Listener.Start()
        Dim Worker As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
        Worker.Start()
    End Sub

    Public Sub [Stop]()
        m_Listener.Close()
    End Sub

    Private Sub Listen()
        Try
            Do
                Dim Context As HttpListenerContext = m_Listener.GetContext()
                Dim Answer As String = String.Empty
                Select Case Context.Request.Url.AbsolutePath
                    Case "/version"
                        Answer = GetType(clsJolieServer).Assembly.GetName().Version.ToString()
                    Case "/select"
                        SelectedID = Context.Request.QueryString("id")
                        Console.WriteLine($"Selected profile {SelectedID}")
                    Case Else
                        Context.Response.StatusCode = 404
                End Select
                Dim Bytes As Byte() = Text.Encoding.UTF8.GetBytes(Answer)
                Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
                Context.Response.Close()
            Loop
        Catch ex As Exception When Not m_Listener.IsListening
            ' Stop closes the listener, which ends the waiting GetContext.
        End Try
    End Sub
End Class
