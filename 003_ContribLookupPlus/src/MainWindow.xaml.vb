' Looks up an identifier in the contrib control, either typed or pasted into txtUPC or stepped
' through from a loaded flag-set file. In list mode, mnuList_Click reads a .lst file with one PID
' per line into m_List. MoveNext and MovePrev then move through it, storing the checkbox state
' into the entry being left, closing open winContrib windows and handing the new PID to
' contrib.SetUPC. SaveList writes back every entry not marked verified. The Closing handler and
' mnuStopList_Click both offer that save and treat a non-Nothing m_List as list mode. Window size
' and the verified-default option are loaded from clsSettings on Loaded and saved on Closing.
Imports System.IO
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class MainWindow

    ''' <summary>
    ''' The loaded flag set, or Nothing when no list is open. Being non-Nothing is what makes
    ''' closing the window ask about saving.
    ''' </summary>
    Dim m_List As List(Of clsPID)
    ''' <summary>
    ''' Position of the entry on screen. It is -1 right after a list loads, before the first
    ''' MoveNext, and is set back to 0 when a list is stopped.
    ''' </summary>
    Dim m_ListIndex As Integer
    Dim m_SubWindows As WindowCollection = New WindowCollection

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnNext.Click

        MoveNext()

    End Sub

    Private Sub btnPrev_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnPrev.Click

        MovePrev()

    End Sub

    ''' <summary>
    ''' Closes every winContrib open anywhere in the application, not only those owned by this
    ''' window, so detail windows of the previous entry do not stay open after a move.
    ''' </summary>
    Private Sub CloseSubWindows()

        Try
            For Each w As Window In Application.Current.Windows
                If (TypeOf w Is winContrib) Then w.Close()
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Cancel keeps the window open, and so does Yes when the save dialog is cancelled or the save
    ''' fails. Size is stored only in the Normal state, so a maximized or minimized window leaves
    ''' the saved size unchanged.
    ''' </summary>
    Private Sub MainWindow_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Dim result As MessageBoxResult

        Try

            If m_List IsNot Nothing Then
                result = MessageBox.Show("Do you wish to save a flag set of the profiles not yet verified?", "ContribLookupPlus", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                If result = MessageBoxResult.Cancel Then
                    e.Cancel = True
                Else
                    If result = MessageBoxResult.Yes Then
                        If Not SaveList() Then e.Cancel = True
                    End If
                End If
            End If

            If Me.WindowState = WindowState.Normal Then
                clsSettings.winWidth = Me.Width
                clsSettings.winHeight = Me.Height
            End If

            clsSettings.Save()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Left/Right and Ctrl+P/Ctrl+N both step through the list. When no list is loaded, MoveNext
    ''' and MovePrev only disable their buttons.
    ''' </summary>
    Private Sub MainWindow_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp

        Try

            If e.Key = Key.Left Then
                MovePrev()
            ElseIf e.Key = Key.Right Then
                MoveNext()
            End If

            If My.Computer.Keyboard.CtrlKeyDown Then
                If e.Key = Key.P Then
                    MovePrev()
                ElseIf e.Key = Key.N Then
                    MoveNext()
                End If
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Settings must load before the size and menu check are applied. The paste handler is attached
    ''' so that pasted text is checked and looked up immediately.
    ''' </summary>
    Private Sub MainWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try

            clsSettings.Load()

            Me.Width = clsSettings.winWidth
            Me.Height = clsSettings.winHeight

            mnuVerified.IsChecked = clsSettings.VerifiedAsDefault

            DataObject.AddPastingHandler(Me.txtUPC, AddressOf PasteHandler)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuAbout.Click
        Dim dlgAbout As New winAbout
        dlgAbout.ShowDialog()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuHelp.Click
        Try
            ' The help file is expected beside the executable; when it is missing, nothing
            ' happens.
            Dim helpPath As String = Path.Combine(My.Application.Info.DirectoryPath, "ContribLookupPlus.chm")
            If File.Exists(helpPath) Then
                Process.Start(helpPath)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuLinkFinder_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuLinkFinder.Click

        Try
            Dim lfPath As String = Path.Combine(My.Application.Info.DirectoryPath, "LinkFinder/LinkFinder.exe")
            If File.Exists(lfPath) Then
                Process.Start(lfPath)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Every line of the file, blank ones included, becomes an entry with Verified set to Nothing,
    ''' meaning not yet visited. An empty file leaves list mode off, but m_List stays a non-Nothing
    ''' empty list.
    ''' </summary>
    Private Sub mnuList_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuList.Click

        Dim dlgOpen As OpenFileDialog

        Try

            dlgOpen = New OpenFileDialog
            With dlgOpen
                .DefaultExt = ".lst"
                .Filter = "Flag sets (*.lst)|*.lst"
                .FilterIndex = 0
            End With

            If dlgOpen.ShowDialog Then
                m_List = New List(Of clsPID)
                Dim l() As String = System.IO.File.ReadAllLines(dlgOpen.FileName)
                For Each s In l
                    Dim pid As New clsPID
                    pid.PID = s
                    pid.Verified = Nothing
                    m_List.Add(pid)
                Next
                If m_List.Count > 0 Then
                    brdButtons.Visibility = Visibility.Visible
                    txtUPC.IsEnabled = False
                    mnuStopList.IsEnabled = True
                    ' Starting at -1 lets MoveNext skip storing a checkbox value and advance
                    ' straight to entry 0.
                    m_ListIndex = -1
                    btnNext.IsEnabled = True
                    MoveNext()
                    ' MoveNext always enables Prev, so Prev is switched off again here while the
                    ' first entry is shown.
                    btnPrev.IsEnabled = False
                Else
                    brdButtons.Visibility = Visibility.Collapsed
                    txtUPC.IsEnabled = True
                End If
            End If

            dlgOpen = Nothing

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuLocalityCheck_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuLocalityCheck.Click

        Try
            Dim lcPath As String = Path.Combine(My.Application.Info.DirectoryPath, "LocalityCheck/LocalityCheck.exe")
            If File.Exists(lcPath) Then
                Process.Start(lcPath)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same save prompt as closing. The list is dropped only if the user did not cancel
    ''' and any requested save was written.
    ''' </summary>
    Private Sub mnuStopList_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuStopList.Click

        Dim cancelled As Boolean
        Dim result As MessageBoxResult

        Try

            cancelled = False

            result = MessageBox.Show("Do you wish to save a flag set of the profiles not yet verified?", "ContribLookupPlus", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            If result = MessageBoxResult.Cancel Then
                cancelled = True
            Else
                If result = MessageBoxResult.Yes Then
                    If Not SaveList() Then cancelled = True
                End If
            End If

            If Not cancelled Then
                m_List = Nothing
                m_ListIndex = 0
                mnuStopList.IsEnabled = False
                txtUPC.IsEnabled = True
                brdButtons.Visibility = Visibility.Collapsed
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The value is kept in clsSettings and persisted by clsSettings.Save when the window closes.
    ''' </summary>
    Private Sub mnuVerified_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuVerified.Click

        clsSettings.VerifiedAsDefault = mnuVerified.IsChecked

    End Sub

    ''' <summary>
    ''' An entry that has never been visited gets the default from clsSettings; a visited one gets
    ''' back its stored value. Example with two entries at index 0: since 0 &lt; 1, entry 0 is
    ''' stored and index 1 is shown. A further call finds 1 &lt; 1 false and only disables Next.
    ''' </summary>
    Private Sub MoveNext()

        Dim pid As String
        Dim verified As Nullable(Of Boolean)

        Try

            ' At the last entry, or with no list loaded, this only disables Next and the index stays
            ' the same.
            If m_List IsNot Nothing AndAlso m_ListIndex < (m_List.Count - 1) Then
                ' Stores the checkbox of the entry being left, which is skipped on the first step
                ' from -1.
                If m_ListIndex >= 0 Then m_List(m_ListIndex).Verified = chkVerified.IsChecked
                btnPrev.IsEnabled = True
                CloseSubWindows()
                m_ListIndex += 1
                pid = m_List(m_ListIndex).PID
                verified = m_List(m_ListIndex).Verified
                If verified Is Nothing Then
                    chkVerified.IsChecked = clsSettings.VerifiedAsDefault
                Else
                    chkVerified.IsChecked = verified
                End If
                txtUPC.Text = pid
                txtUPC.Foreground = Brushes.Black
                contrib.OwnerWindow = Me
                contrib.SetUPC(txtUPC.Text)
            Else
                btnNext.IsEnabled = False
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The index can reach k only through MoveNext leaving k-1, which stores that entry's Verified.
    ''' So the entry moved back to already holds a value. With no list, the index is 0 or -1 and
    ''' only Prev is disabled.
    ''' </summary>
    Private Sub MovePrev()

        Dim pid As String
        Dim verified As Boolean

        Try
            If m_ListIndex > 0 Then
                m_List(m_ListIndex).Verified = chkVerified.IsChecked
                btnNext.IsEnabled = True
                m_ListIndex -= 1
                CloseSubWindows()
                pid = m_List(m_ListIndex).PID
                txtUPC.Text = pid
                txtUPC.Foreground = Brushes.Black
                contrib.OwnerWindow = Me
                contrib.SetUPC(txtUPC.Text)
                verified = m_List(m_ListIndex).Verified
                chkVerified.IsChecked = verified
            Else
                btnPrev.IsEnabled = False
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Accepts the trimmed text when it is valid as is or with "I" prefixed, and looks it up
    ''' without an Enter press. Red text marks an invalid paste. The paste itself is not cancelled,
    ''' so the text still lands in the box.
    ''' </summary>
    Private Sub PasteHandler(ByVal sender As Object, ByVal e As DataObjectPastingEventArgs)

        Dim s As String

        Try

            If e.DataObject.GetDataPresent(GetType(String)) Then
                s = TryCast(e.DataObject.GetData(GetType(String)), String)
                If clsRegex.IsValidPID(s.Trim()) OrElse clsRegex.IsValidPID(String.Format("I{0}", s.Trim())) Then
                    contrib.OwnerWindow = Me
                    contrib.SetUPC(s.Trim())
                    txtUPC.Foreground = Brushes.Black
                Else
                    txtUPC.Foreground = Brushes.Red
                End If
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the file was written. A cancelled dialog or an exception returns
    ''' False, which makes the callers cancel closing or stopping.
    ''' </summary>
    Private Function SaveList() As Boolean

        Dim saveAs As SaveFileDialog
        Dim l As List(Of String)

        SaveList = False

        Try

            l = New List(Of String)

            ' The shown entry's checkbox is stored first, as MoveNext stores the entry it leaves.
            If m_ListIndex >= 0 AndAlso m_ListIndex < m_List.Count Then m_List(m_ListIndex).Verified = chkVerified.IsChecked
            For Each p In m_List
                ' Entries with Nothing (never visited) or False are kept, one PID per line, in the
                ' same format mnuList_Click reads back.
                If p.Verified Is Nothing OrElse Not p.Verified Then
                    l.Add(p.PID)
                End If
            Next

            saveAs = New SaveFileDialog
            With saveAs
                .DefaultExt = ".lst"
                .Filter = "Flag set (*.lst)|*.lst"
                .FilterIndex = 0
                .Title = "Save unverified profiles"
            End With

            If saveAs.ShowDialog Then
                File.WriteAllLines(saveAs.FileName, l.ToArray)
                SaveList = True
            End If

            saveAs = Nothing

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Function

    ''' <summary>
    ''' Enter looks up whatever is in the box as is, without the trimming or PID check the paste
    ''' handler applies.
    ''' </summary>
    Private Sub txtUPC_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtUPC.KeyDown

        Try
            If e.Key = Key.Return Then
                contrib.OwnerWindow = Me
                contrib.SetUPC(txtUPC.Text)
                txtUPC.Foreground = Brushes.Black
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
