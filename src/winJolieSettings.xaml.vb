' Dialog for editing the HTTPJolie connection settings held in clsSettings. Loaded copies the
' stored values into the controls. The checkbox handlers enable or grey out the address fields and
' can fill in this machine's IPv4 address. OK validates the fields, writes them back and closes
' with DialogResult True. Turning HTTPJolie on first pings it, and a failed ping unticks the box
' again.
Imports System.Net.Sockets
Imports System.Windows
Imports System.Windows.Media

Public Class winJolieSettings
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            Dim Messages As New List(Of String)
            Dim ip As System.Net.IPAddress = Nothing
            ' Both checks always run, so every problem is reported together in one message;
            ' IsNumeric also accepts text like "80.6", which CInt then rounds to 81.
            If Not System.Net.IPAddress.TryParse(Me.txtIpAddress.Text, ip) Then Messages.Add("Invalid IP Address")
            If Not IsNumeric(txtPortNum.Text) Then Messages.Add("Port number must be numeric")
            If Messages.Count = 0 Then
                clsSettings.IpAddress = Me.txtIpAddress.Text
                clsSettings.PortNum = CInt(Me.txtPortNum.Text)
                clsSettings.UseHttpJolie = Me.chkUseJolie.IsChecked.Value
                clsSettings.UseLocalIP = Me.chkUseLocalIP.IsChecked.Value
                Me.DialogResult = True
            Else
                MessageBox.Show($"Error: {String.Join(", ", Messages)}")
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Checked(sender As Object, e As RoutedEventArgs) Handles chkUseJolie.Checked
        Try
            ' A Ping result of version 0.0 is treated as unreachable; unticking the box then
            ' raises the Unchecked handler, which greys the fields out again.
            If clsJolie.Ping() <> New Version(0, 0) Then
                Me.tbIpAddress.Foreground = Brushes.Black
                Me.tbPortNum.Foreground = Brushes.Black
                Me.txtIpAddress.IsEnabled = True
                Me.txtPortNum.IsEnabled = True
                Me.chkUseLocalIP.IsEnabled = True
            Else
                MessageBox.Show("HTTPJolie cannot be enabled")
                Me.chkUseJolie.IsChecked = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkUseJolie.Unchecked
        Try
            Me.tbIpAddress.Foreground = Brushes.Gray
            Me.tbPortNum.Foreground = Brushes.Gray
            Me.txtIpAddress.IsEnabled = False
            Me.txtPortNum.IsEnabled = False
            Me.chkUseLocalIP.IsEnabled = False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winJolieSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Setting these boxes raises their Checked handlers when they become ticked, so
            ' loading with HTTPJolie on pings it. The address the local-IP handler fills in is
            ' overwritten by the stored one below and then restored by the final step.
            Me.chkUseJolie.IsChecked = clsSettings.UseHttpJolie
            Me.chkUseLocalIP.IsChecked = clsSettings.UseLocalIP
            Me.txtIpAddress.Text = clsSettings.IpAddress
            Me.txtPortNum.Text = CStr(clsSettings.PortNum)
            If chkUseLocalIP.IsChecked Then txtIpAddress.Text = GetIpAddress()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseLocalIP_Checked(sender As Object, e As RoutedEventArgs) Handles chkUseLocalIP.Checked
        txtIpAddress.Text = GetIpAddress()
    End Sub

    Private Shared Function GetIpAddress() As String
        Dim localIP As String = String.Empty
        Try
            ' Keeps the last IPv4 address in the host's list; if there is none or the lookup
            ' fails, the empty string is returned and later fails the IP check on OK.
            Dim host = System.Net.Dns.GetHostAddresses(System.Net.Dns.GetHostName)
            For Each ip In host
                If ip.AddressFamily = AddressFamily.InterNetwork Then
                    localIP = ip.ToString()
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return localIP
    End Function
End Class
