' Error report window built around one exception passed to the constructor. On load it shows the
' product, version, time, OS and a trimmed exception text. The email button packs those fields
' into a mailto link for the default mail client, then closes the window whether or not that
' worked.
Imports System.Text
Imports System.Windows

Public Class winError

    Private m_Ex As Exception


    Public Sub New(ex As Exception)
        MyBase.New()
        InitializeComponent()
        m_Ex = ex
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        With My.Application.Info
            txtProgram.Text = .ProductName
            txtVersion.Text = String.Format("{0}.{1}.{2}", .Version.Major, .Version.Minor, .Version.Build)
        End With
        txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
        txtOS.Text = My.Computer.Info.OSFullName
        ' m_Ex is only set by the constructor, so the window needs a non-null exception here.
        txtError.Text = FilterErrorText(m_Ex.ToString)
    End Sub

    Private Function FilterErrorText(ErrorText As String) As String
        Dim lines() As String = ErrorText.Split(vbCr)

        Dim sb As New StringBuilder
        sb.Append(lines(0))

        For Each line As String In lines
            If line.Contains(".vb:") Then
                sb.Append(line)
            End If
        Next

        Return sb.ToString

    End Function

    Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click

        Try
            Dim EmailAddress As String = "support@mail.example"
            Dim Subject As String = Uri.EscapeDataString(String.Format("Error in {0}", txtProgram.Text))
            ' %0D%0A is an encoded CR LF line break inside a mailto body. The fields are escaped, and
            ' the error text's bare LF breaks become CR LF.
            Dim Body As String = String.Format("{0} ver. {1}%0D%0A" &
                                               "Time: {2}%0D%0A" &
                                                "OS: {3}%0D%0A" &
                                                 "%0D%0A" &
                                                  "{4}", Uri.EscapeDataString(txtProgram.Text), Uri.EscapeDataString(txtVersion.Text), Uri.EscapeDataString(txtTime.Text),
                                                  Uri.EscapeDataString(txtOS.Text), Uri.EscapeDataString(txtError.Text).Replace("%0A", "%0D%0A"))

            ' Starting a mailto URI opens a new message in the system's default mail handler.
            Process.Start(String.Format("mailto:{0}?subject={1}&body={2}", EmailAddress, Subject, Body))
        Catch ex As Exception
            MessageBox.Show("Unable to create email")
        Finally
            ' Runs after success and after failure alike, so the window closes even when no mail
            ' client could start.
            Me.Close()
        End Try
    End Sub
End Class
