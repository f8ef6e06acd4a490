' Shows an exception in a window together with the program's name and version, the current time
' and the OS, and lets the user send those details by email. The exception is passed to the
' constructor and rendered only on Loaded. The email button builds a mailto URL from the displayed
' fields and then always closes the window.
Imports System.Windows.Threading
Imports System.Text
Imports System.Windows

Public Class winError

    Private m_Ex As Exception

    Public Sub New(ex As Exception)
        InitializeComponent()
        m_Ex = ex
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Dim infoProgram As ApplicationServices.AssemblyInfo = My.Application.Info

        txtProgram.Text = infoProgram.ProductName
        ' Only major, minor and build are shown; the revision number is left out.
        txtVersion.Text = String.Format("{0}.{1}.{2}", infoProgram.Version.Major, infoProgram.Version.Minor, infoProgram.Version.Build)

        infoProgram = Nothing

        txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
        txtOS.Text = My.Computer.Info.OSFullName
        txtError.Text = FilterErrorText(m_Ex.ToString)

    End Sub

    Private Function FilterErrorText(ErrorText As String) As String
        Dim Lines As String() = ErrorText.Split(vbCr)
        Dim sb As New StringBuilder

        sb.Append(Lines(0)) 'just add the first line

        For Each line As String In Lines
            If line.Contains(".vb:") Then
                sb.Append(line)
            End If
        Next

        Return sb.ToString

    End Function

    Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click
        Try
            Dim address As String = "developer@mail.example"
            Dim subject As String = Uri.EscapeDataString(String.Format("Error in {0}", txtProgram.Text))
            ' %0D%0A is a URL-encoded CRLF, used as a line break in the mailto body. The fields are
            ' escaped, and the error text's bare LF breaks become CRLF.
            Dim body As String = String.Format("{0} ver. {1}%0D%0ATime: {2}%0D%0AOS: {3}%0D%0A%0D%0A{4}", _
                                               Uri.EscapeDataString(txtProgram.Text), Uri.EscapeDataString(txtVersion.Text), Uri.EscapeDataString(txtTime.Text), _
                                               Uri.EscapeDataString(txtOS.Text), Uri.EscapeDataString(txtError.Text).Replace("%0A", "%0D%0A"))

            Dim url As String = String.Format("mailto:{0}?subject={1}&body={2}", address, subject, body)
            ' Starts the system's handler for mailto URLs; if that fails, a generic message is
            ' shown instead.
            Process.Start(url)
        Catch ex As Exception
            MessageBox.Show("Unable to create email")
        Finally
            ' The window closes whether or not the email could be created.
            Me.Close()
        End Try
    End Sub

End Class
