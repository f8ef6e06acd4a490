' Contribution lookup window that passes a product ID to its contrib control and takes the main
' window's width when it loads. Closing it also closes every other winContrib whose Tag equals
' this window's hash code, so windows tagged that way close with it. Escape closes it, and Ctrl+M
' raises the main window.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Automation.Peers
Imports System.Windows.Input

Public Class winContrib

    ' ==================================================

    Private m_SubWindows As New Windows.WindowCollection

    Public Sub SetUPC(ByVal PID As String)
        contrib.SetUPC(PID)
    End Sub

    Private Sub winContrib_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            For Each Win As Window In Application.Current.Windows
                ' Tag is an Object compared with the Integer hash code, so only windows given this
                ' exact value as their Tag are closed.
                If TypeOf Win Is winContrib AndAlso Win.Tag = Me.GetHashCode Then Win.Close()
            Next

        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    Private Sub winContrib_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If e.Key = Key.Escape Then Me.Close()

        If My.Computer.Keyboard.CtrlKeyDown AndAlso e.Key = Key.M Then
            With My.Application.MainWindow
                ' Switching Topmost on and then off raises the main window above the others
                ' without leaving it pinned on top.
                .Topmost = True
                .Topmost = False
            End With
        End If
    End Sub

    Private Sub winContrib_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Gives the contrib control a reference to this window once the window exists.
            contrib.OwnerWindow = Me
            Me.Width = My.Application.MainWindow.Width
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

End Class
