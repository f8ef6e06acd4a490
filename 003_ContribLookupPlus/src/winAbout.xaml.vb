Imports System.IO
Imports System.Windows
Imports System.Windows.Navigation

Public Class winAbout

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub hlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs) Handles hlink.RequestNavigate
        Try
            ' Hands the absolute URI to the shell so the system's default handler opens it;
            ' Handled is set only if the start succeeded.
            Process.Start(New System.Diagnostics.ProcessStartInfo(e.Uri.AbsoluteUri))
            e.Handled = True
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The date shown is the executable's last write time on disk, so copying or touching
            ' the file changes it.
            Dim FI As New IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Dim BuildDate As DateTime = FI.LastWriteTime

            txtProgram.Text = My.Application.Info.ProductName
            Dim NewVer As String
            With My.Application.Info.Version
                txtVersion.Text = String.Format("Version {0}.{1}.{2} {3}", .Major, .Minor, .Build, BuildDate.ToShortDateString)
            End With

            txtCopyright.Text = My.Application.Info.Copyright

            NewVer = CheckUpdate()
            ' An empty result means no newer version; any other text is shown as the available
            ' version.
            If NewVer = String.Empty Then
                ' Up to date
                brdCurrent.Visibility = Windows.Visibility.Visible
            Else
                ' New version available
                brdNewVersion.Visibility = Windows.Visibility.Visible
                txtNewVer.Text = String.Format("Version {0} is available.", NewVer)
            End If


        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

End Class
