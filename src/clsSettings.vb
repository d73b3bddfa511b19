Imports Microsoft.Win32

''' <summary>
''' The HTTPJolie settings. They are kept in a subkey of the program's registry key, so that Reset
''' no show, which deletes the values of the program's key, leaves them.
''' </summary>
Public Class clsSettings
    Private Shared ReadOnly m_cKeyName As String = $"Software\Erik Lindqvist\{My.Application.Info.ProductName}\Settings"

    Public Shared Property UseHttpJolie As Boolean
    Public Shared Property UseLocalIP As Boolean
    Public Shared Property IpAddress As String = "127.0.0.1"
    ''' <summary>
    ''' 8089 is the port the HttpJolie stand-in listens on by default.
    ''' </summary>
    Public Shared Property PortNum As Integer = 8089

    ''' <summary>
    ''' A value that was never saved keeps its current value.
    ''' </summary>
    Public Shared Sub Load()
        Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey(m_cKeyName)
            UseHttpJolie = CBool(Key.GetValue("UseHttpJolie", UseHttpJolie))
            UseLocalIP = CBool(Key.GetValue("UseLocalIP", UseLocalIP))
            IpAddress = CStr(Key.GetValue("IpAddress", IpAddress))
            PortNum = CInt(Key.GetValue("PortNum", PortNum))
        End Using
    End Sub

    Public Shared Sub Save()
        Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey(m_cKeyName)
            Key.SetValue("UseHttpJolie", UseHttpJolie)
            Key.SetValue("UseLocalIP", UseLocalIP)
            Key.SetValue("IpAddress", IpAddress)
            Key.SetValue("PortNum", PortNum)
        End Using
    End Sub
End Class
