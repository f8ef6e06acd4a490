' Edits four settings in clsSettings: the HTTPJolie flag, the local-IP flag, the IP address and
' the port. Loaded copies the stored values into the controls. The checkbox handlers enable or
' grey out the address fields. OK checks the input before writing all four values back. HTTPJolie
' can be enabled only when clsJolie.Ping returns a version other than 0.0, and setting
' DialogResult closes the dialog.
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows
Imports System.Windows.Media

Public Class winJolieSettings

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        DialogResult = False
    End Sub

    'On clicking of OK button
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            Dim lstErros As New List(Of String)
            Dim oIPAddress As IPAddress = Nothing
            ' TryParse accepts both IPv4 and IPv6 text. All errors are collected before any is
            ' shown, so one message lists every problem.
            If IPAddress.TryParse(txtIpAddress.Text, oIPAddress) = False Then
                lstErros.Add("Invalid IP Address")
            End If

            Dim port As Integer
            ' A failed TryParse leaves port at 0, and OrElse stops at the first true test. For
            ' example, "abc" and "70000" both give this error.
            If Integer.TryParse(txtPortNum.Text, port) = False OrElse port < 1 OrElse port > 65535 Then
                lstErros.Add("Port number must be a whole number from 1 to 65535")
            End If

            ' Settings change only when both checks pass, so a rejected entry leaves the stored
            ' values untouched and the dialog open.
            If lstErros.Count = 0 Then
                'Update the setting from values entered by user
                clsSettings.IpAddress = txtIpAddress.Text
                clsSettings.PortNum = port
                clsSettings.UseHttpJolie = chkUseJolie.IsChecked.Value
                clsSettings.UseLocalIP = chkUseLocalIP.IsChecked.Value
                DialogResult = True
            Else
                MessageBox.Show($"Error: {String.Join(", ", lstErros.ToArray)}")
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Checked(sender As Object, e As RoutedEventArgs) Handles chkUseJolie.Checked
        Try
            ' A Ping result of 0.0 counts as no response. Unchecking the box then runs the
            ' Unchecked handler, which greys out the address fields again.
            If clsJolie.Ping <> New Version(0, 0) Then
                tbIpAddress.Foreground = Brushes.Black
                tbPortNum.Foreground = Brushes.Black
                txtIpAddress.IsEnabled = True
                txtPortNum.IsEnabled = True
                chkUseLocalIP.IsEnabled = True
            Else
                MessageBox.Show("HTTPJolie cannot be enabled")
                chkUseJolie.IsChecked = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkUseJolie.Unchecked
        Try
            tbIpAddress.Foreground = Brushes.Gray
            tbPortNum.Foreground = Brushes.Gray
            txtIpAddress.IsEnabled = False
            txtPortNum.IsEnabled = False
            chkUseLocalIP.IsEnabled = False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winJolieSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Assigning IsChecked raises the Checked handlers, so a stored true here calls Ping or
            ' fills in the local address before the stored text is applied.
            chkUseJolie.IsChecked = clsSettings.UseHttpJolie
            chkUseLocalIP.IsChecked = clsSettings.UseLocalIP
            txtIpAddress.Text = clsSettings.IpAddress
            txtPortNum.Text = CStr(clsSettings.PortNum)

            ' Needed because the stored address assigned just above replaces the one that
            ' chkUseLocalIP_Checked filled in.
            If chkUseLocalIP.IsChecked Then
                txtIpAddress.Text = GetIpAddress()
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseLocalIP_Checked(sender As Object, e As RoutedEventArgs) Handles chkUseLocalIP.Checked
        txtIpAddress.Text = GetIpAddress()
    End Sub

    Private Shared Function GetIpAddress() As String
        Dim strIpAddress = String.Empty
        Try
            Dim arradress As IPAddress() = Dns.GetHostAddresses(Dns.GetHostName)
            ' Each IPv4 address overwrites the one before it, so the last IPv4 address the host
            ' lists is returned. With none, or on an error, the result is an empty string.
            For Each adress In arradress
                If adress.AddressFamily = AddressFamily.InterNetwork Then
                    strIpAddress = adress.ToString
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return strIpAddress
    End Function
End Class
