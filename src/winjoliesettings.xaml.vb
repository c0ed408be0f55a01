' Shows and saves the HTTPJolie connection settings (IP address, port, whether Jolie is used, and
' whether the local IP is used), all stored in clsSettings. Loading copies the stored values into
' the controls, and OK validates the address and port before writing everything back. Enabling
' Jolie first requires a successful clsJolie.Ping. Choosing the local IP fills the address box
' from the machine's IPv4 address.
Imports System.Net.Sockets
Imports System.Net
Imports System.Windows

Class winJolieSettings

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' Collects every validation error before reporting, so one message can list all problems
    ''' joined by ", ". Settings are written and the dialog closes only when the list is empty.
    ''' </summary>
    Private Sub btnOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        Dim Errors As New System.Collections.Generic.List(Of String)
        Try
            Dim IpAddr As IPAddress = Nothing
            If Not IPAddress.TryParse(txtIpAddress.Text, IpAddr) Then
                Errors.Add("Invalid IP Address")
            End If
            If Not IsNumeric(txtPortNum.Text) Then
                Errors.Add("Port number must be numeric")
            End If
            If Errors.Count = 0 Then
                clsSettings.IPAddress = txtIpAddress.Text
                ' IsNumeric also accepts text such as "80.4", which CInt rounds to 80.
                clsSettings.PortNum = CInt(txtPortNum.Text)
                clsSettings.UseHttpJolie = chkUseJolie.IsChecked.Value
                clsSettings.UseLocalIP = chkUseLocalIP.IsChecked.Value
                Me.DialogResult = True
            Else
                MessageBox.Show(String.Format("Error: {0}", String.Join(", ", Errors.ToArray)))
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' If the ping fails, setting IsChecked back to False raises Unchecked, which greys the address
    ''' and port labels again.
    ''' </summary>
    Private Sub chkUseJolie_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkUseJolie.Checked
        Try
            If clsJolie.Ping Then
                tbIpAddress.Foreground = System.Windows.Media.Brushes.Black
                tbPortNum.Foreground = System.Windows.Media.Brushes.Black
            Else
                ' user is unable to select the check box
                MessageBox.Show("HTTPJolie cannot be enabled")
                chkUseJolie.IsChecked = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkUseJolie.Unchecked
        Try
            tbIpAddress.Foreground = System.Windows.Media.Brushes.Gray
            tbPortNum.Foreground = System.Windows.Media.Brushes.Gray
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winJolieSettings_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' Setting IsChecked here raises the Checked handlers, so a stored Jolie setting
            ' triggers a ping when the window loads.
            chkUseJolie.IsChecked = clsSettings.UseHttpJolie
            chkUseLocalIP.IsChecked = clsSettings.UseLocalIP
            txtIpAddress.Text = clsSettings.IPAddress
            txtPortNum.Text = CStr(clsSettings.PortNum)
            ' The local-IP Checked handler already fills the address box, but the stored address
            ' assigned just above overwrites it, so the local address is looked up again here.
            If chkUseLocalIP.IsChecked Then
                txtIpAddress.Text = GetIpAddress()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseLocalIP_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkUseLocalIP.Checked
        txtIpAddress.Text = GetIpAddress()
    End Sub

    ''' <summary>
    ''' Returns the last IPv4 address the host name resolves to, because the loop keeps overwriting
    ''' the result. It returns an empty string when there is none or when the lookup fails.
    ''' </summary>
    Private Shared Function GetIpAddress() As String
        GetIpAddress = String.Empty

        Try
            Dim Ips As System.Net.IPAddress() = Dns.GetHostAddresses(Dns.GetHostName())

            For Each ipa As IPAddress In Ips
                If ipa.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                    GetIpAddress = ipa.ToString
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Function

End Class
