' Loads an exported collection of profiles in the background, then fetches a web page for each
' profile ID and lists the profiles whose page shows a product number other than their own.
' Opening a file creates a ProData loader whose progress and completion events drive the progress
' bar. On completion the loader's dictionary is copied and Run starts, which walks the profiles on
' a worker task, fetching each page through GetHtmlData and testing it with CheckForMatches. Hits
' collect as PID/Title rows in m_Table, which is bound to the grid once the walk ends and can be
' saved as a list of PIDs. Pressing Escape sets m_Abort to stop the walk early.
Option Strict On

Imports System.ComponentModel
Imports System.Net
Imports System.IO
Imports System.Threading.Tasks
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Input

Imports ProfilerData
Imports Microsoft.Win32
Imports System.Data
Public Class MainWindow

    ''' <summary>
    ''' Each profile's ID is appended directly to this query string to form its lookup URL.
    ''' </summary>
    Private Const m_cLookupURL As String = "http://www.invelos.com/Forums.aspx?task=contributionnotes&type=DVD&ProfileUPC="

    ''' <summary>
    ''' Set by Escape on the UI thread and read by the worker loop in Run on each iteration; Run
    ''' clears it after an aborted walk.
    ''' </summary>
    Private m_Abort As Boolean = False
    ''' <summary>
    ''' Profiles keyed by string, taken from the loader on completion; Run walks its values by
    ''' position.
    ''' </summary>
    Private m_Dict As Dictionary(Of String, clsProfile)
    Private m_List As ProData.TitleID()
    Private m_objData As ProData
    ''' <summary>
    ''' Result rows with PID and Title columns; created once when the window loads and cleared at
    ''' the start of each Run.
    ''' </summary>
    Private m_Table As DataTable

#Region "Menu handling"
    Private Sub mnuOpen_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpen.Click
        Try
            Dim ofd As New Microsoft.Win32.OpenFileDialog
            ofd.Filter = "Profiler exports (*.xml)|*.xml"
            ofd.FilterIndex = 0
            ofd.Title = "Select exported collection"

            If ofd.ShowDialog Then
                ' The menu stays disabled until the load and the check that follows it complete, so
                ' a second load cannot start over a running one.
                mnuMain.IsEnabled = False
                m_objData = New ProData
                ' The handlers are attached before Load is called, so the completion handler that
                ' starts the lookup pass is in place before loading begins.
                AddHandler m_objData.ProgressChanged, AddressOf objData_ProgressChanged
                AddHandler m_objData.RunWorkerCompleted, AddressOf objData_RunWorkerCompleted

                mnuShowProcessing.Header = "Loading the xml file"
                pbarLoad.Value = 0

                m_objData.Load(ofd.FileName, "")
            End If
            ofd = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub objData_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            ' The load reports a percentage, so the bar runs 0 to 100 here; Run later rescales the
            ' bar to the profile count.
            mnuShowProcessing.Header = String.Format("Processing {0}%", e.ProgressPercentage)
            pbarLoad.Value = e.ProgressPercentage
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub objData_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            m_Dict = m_objData.ProfilerDictionary
            m_List = m_objData.TitleList

            If e.Cancelled Then
                mnuShowProcessing.Header = "Aborted!"
            Else
                mnuShowProcessing.Header = String.Format("{0} profiles loaded.", m_Dict.Count)
                pbarLoad.Value = 100
            End If
            ' Run starts whether or not the load was cancelled, over whatever profiles the loader
            ' holds; because Run is Async Sub, this handler returns at Run's first Await.
            Run()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Function CheckForMatches(HtmlData As String, TestedPID As String) As Boolean
        Dim Match As Boolean = False
        Try

            'Try 13-digit match
            If CheckMatch("\d{13}", HtmlData, TestedPID) Then
                Match = True
            ElseIf CheckMatch("\d{12}", HtmlData, TestedPID) Then
                'Try UPC match
                Match = True
            ElseIf CheckMatch("\d-\d{6}-\d{6}", HtmlData, TestedPID) Then
                Match = True
            ElseIf CheckMatch("\d{6}-\d{6}", HtmlData, TestedPID) Then
                Match = True
            Else
                Match = False

            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Match
    End Function

    Private Function CheckMatch(exp As String, HTML As String, TestedPID As String) As Boolean
        Dim Match As Boolean = False
        Try
            ' Every match is tested, not just the first: the page is a hit when any number in it
            ' is not part of the profile's own ID. Example: with TestedPID 0123456789012, a page
            ' showing only that number gives False, since even the 12-digit pass finds
            ' 012345678901, a substring of it; a page also showing 9999999999999 gives True. Any
            ' error is shown and counts as no match.
            Dim rePID As New Regex(exp)
            For Each m As RegularExpressions.Match In rePID.Matches(HTML)
                If m.Length > 0 Then
                    'Make sure that the tested PID is not found
                    If Not TestedPID.Contains(m.Value) Then
                        Match = True
                        Exit For
                    End If
                End If
            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Match
    End Function

    Private Sub GetHtmlData(URL As String, Profile As clsProfile)
        Try
            Dim HtmlData As String = String.Empty
            ' The whole page is read with the system's default encoding; a network or read failure
            ' is reported through clsError, and that profile gets no row.
            Using myR As Stream = WebRequest.Create(URL).GetResponse().GetResponseStream()
                HtmlData = New StreamReader(myR, Encoding.Default).ReadToEnd()
            End Using

            If CheckForMatches(HtmlData, Profile.ID_Base) Then
                ' Called from the worker task in Run, so rows are added off the UI thread; the
                ' grid is bound to the table only after the loop finishes.
                Dim dr As DataRow = m_Table.NewRow
                dr("PID") = Profile.ID
                dr("Title") = Profile.Title
                m_Table.Rows.Add(dr)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub InitializeDatatable()
        Try
            ' Columns created without a type hold strings. Run clears this table, so it must exist
            ' before any load completes.
            m_Table = New DataTable

            Dim col1 As New DataColumn("PID")
            Dim col2 As New DataColumn("Title")

            With m_Table.Columns
                .Add(col1)
                .Add(col2)
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Settings loaded in MainWindow_Loaded are written back on every close.
        clsSettings.Save()
    End Sub

#End Region


#Region "mainWindow"
    Private Sub MainWindow_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If e.Key = Key.Escape Then
            ' This only raises the flag; the worker loop stops at its next iteration, after the
            ' current page request returns.
            m_Abort = True
        End If
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            clsSettings.Load()
            InitializeDatatable()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Dim win As New winAbout
        win.ShowDialog()
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuSaveFlags_Click(sender As Object, e As RoutedEventArgs) Handles mnuSaveFlags.Click
        Try
            Dim sb As New StringBuilder
            ' One PID per line in table order; with no hits, an empty file is written if the user
            ' confirms.
            For Each Dr As DataRow In m_Table.Rows
                Dim PID As String = CStr(Dr("PID"))
                sb.AppendLine(PID)
            Next

            Dim sfd As New SaveFileDialog
            sfd.DefaultExt = ".lst"
            sfd.Filter = "Flag sets (*.lst)|*.lst"
            sfd.FilterIndex = 0
            sfd.Title = "Save as flag set"

            ' ShowDialog returns a nullable Boolean; False or Nothing writes nothing.
            If sfd.ShowDialog Then
                IO.File.WriteAllText(sfd.FileName, sb.ToString)
            End If
            sfd = Nothing

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
#End Region

    Private Async Sub Run()
        Try
            Dim total As Integer = m_Dict.Count
            ' The Progress is created on the UI thread, so its callback runs there and can update
            ' the controls while the loop runs on a worker thread.
            Dim progress As IProgress(Of Integer) = New Progress(Of Integer)(Sub(value)
                                                                                 pbarLoad.Value = value
                                                                                 mnuShowProcessing.Header = String.Format("{0} of {1} checked. {2} found.", value, total, m_Table.Rows.Count)
                                                                             End Sub)
            m_Table.Clear()
            pbarLoad.Value = 0
            ' The bar now counts profiles rather than percent; reports pass the loop index, so
            ' with 250 profiles they are 0, 10, and so on up to 240.
            pbarLoad.Maximum = total

            Await Task.Run(Sub()
                               For i As Integer = 0 To total - 1
                                   If m_Abort Then Exit For
                                   ' Profiles are taken by position from the dictionary's values,
                                   ' so they are checked in the dictionary's enumeration order.
                                   Dim t As clsProfile = m_Dict.Values(i)
                                   Dim PID As String = t.ID
                                   Dim URL As String = m_cLookupURL & PID
                                   ' Reporting only every tenth profile keeps UI updates down; the
                                   ' found count shown is read from m_Table when the callback
                                   ' runs.
                                   If i Mod 10 = 0 Then progress.Report(i)
                                   GetHtmlData(URL, t)

                               Next
                           End Sub)

            ' The flag is reset here so that the next run does not stop at once.
            If m_Abort Then
                mnuShowProcessing.Header = "ABORTED!"
                m_Abort = False
            End If

            ' The grid is bound only after the walk, so all hits appear together at the end.
            grdHits.ItemsSource = m_Table.DefaultView

        Catch ex As Exception
            clsError.ShowError(ex)
        Finally
            ' Re-enables the menu disabled in mnuOpen_Click, whether the walk finished, was
            ' aborted or failed.
            mnuMain.IsEnabled = True
        End Try
    End Sub
End Class
