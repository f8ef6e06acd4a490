' Lets the user pick an exported XML file, loads it in the background through ProData, and lists
' UPCEAN profiles whose recorded locality differs from the country that clsGS1 derives from the
' ID. The steps run in a fixed order. Loaded builds the empty table. The Open menu starts
' ProData.Load. ProgressChanged updates the menu header and the bar. RunWorkerCompleted copies the
' loader's dictionary and title list, then calls Run to fill the grid, so Run needs both m_Table
' from Loaded and m_Dict from a finished load. Double-clicking a grid row passes its PID to
' clsJolie.SelectProfile.
Imports System.Windows
Imports Microsoft.Win32
Imports ProfilerData

Class MainWindow
    ''' <summary>
    ''' Profiles keyed by string, copied from the loader when a load completes; Run reads only its
    ''' values.
    ''' </summary>
    Private m_Dict As Dictionary(Of String, clsProfile)
    Private m_List() As ProData.TitleID
    ''' <summary>
    ''' A new loader is created on each Open, so the progress and completion handlers attach to that
    ''' instance only.
    ''' </summary>
    Private m_objData As ProData
    ''' <summary>
    ''' Built once on Loaded with four text columns; each Run clears it and fills it again.
    ''' </summary>
    Private m_Table As DataTable

    Private Sub mnuOpen_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpen.Click
        Try
            Dim op As New OpenFileDialog
            op.Filter = "Profiler exports (*.xml)|*.xml"
            op.FilterIndex = 0
            op.Title = "Select exported collection"
            If op.ShowDialog() Then
                'Prevent multiple threads opening at the same time
                'Allow only one thread to be available
                mnuMain.IsEnabled = False
                ' The menu stays disabled until RunWorkerCompleted enables it again, so a second
                ' file cannot be opened while this loader is still working.
                m_objData = New ProData
                AddHandler m_objData.ProgressChanged, AddressOf objData_ProgressChanged
                AddHandler m_objData.RunWorkerCompleted, AddressOf objData_RunWorkerCompleted
                mnuShowProcessing.Header = "Loading the xml file"
                pbarLoad.Value = 0
                ' Results come back only through the ProgressChanged and RunWorkerCompleted
                ' handlers attached above.
                m_objData.Load(op.FileName, "")
            End If
            op = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub objData_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        ' Runs for each progress report; a report of 40 shows "Processing 40%" and moves the bar
        ' to 40, on the same 0 to 100 scale the completion handler uses when it sets 100.
        mnuShowProcessing.Header = $"Processing {e.ProgressPercentage}%"
        pbarLoad.Value = e.ProgressPercentage
    End Sub

    Private Sub objData_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' The dictionary and list are read whether or not the load was cancelled, and Run below
        ' works on whatever the dictionary holds.
        m_Dict = m_objData.ProfilerDictionary
        m_List = m_objData.TitleList

        If e.Cancelled Then
            mnuShowProcessing.Header = "Aborted!"
        Else
            mnuShowProcessing.Header = $"{m_Dict.Count} profiles loaded."
            pbarLoad.Value = 100
        End If

        mnuMain.IsEnabled = True
        'Once the profile is loaded, continue local location check
        Run()
    End Sub
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Saving on close keeps any values changed in the settings dialog for the next session,
        ' where Loaded reads them back.
        clsSettings.Save()
    End Sub
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        clsSettings.Load()
        InitializeDatatable()
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Dim win As New winAbout
        win.ShowDialog()
    End Sub

    Private Sub mnuJolieSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuJolieSettings.Click
        Dim win As New winJolieSettings
        win.Owner = Me
        win.ShowDialog()
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Close()
    End Sub

    Private Sub Run()
        Try
            ' Clearing first stops rows from an earlier load from mixing with this one.
            m_Table.Rows.Clear()
            For Each obj In m_Dict.Values
                If obj.ID_Type = "UPCEAN" Then
                    'We are only interested in UPCEAN type profile ID (PIDs)
                    Dim Pid = obj.ID

                    'PID in V range is assigned; filter out PID starts with V
                    If Not Pid.StartsWith("V") Then
                        'Get profile locality
                        Dim profileLocality As String = obj.ID_LocalityDesc
                        'Get locality based on the GS1 prefix
                        Dim strGCPLocality = clsGS1.GetCountry(Pid)

                        'if PID locality and GS1 locality different, raise a flag on the pid
                        'by adding a row to the diagrid
                        If profileLocality <> strGCPLocality Then
                            ' Only this one pairing is exempt. A Canada profile with a United
                            ' States prefix is skipped, but Canada against any other country, or
                            ' United States against Canada, still adds a row.
                            If profileLocality = "Canada" AndAlso strGCPLocality = "United States" Then
                                'Profiles with Canada / United States discrepancies can be ignored
                            Else
                                Dim oRow As DataRow = m_Table.NewRow
                                oRow.Item("PID") = Pid
                                oRow.Item("Title") = obj.Title
                                oRow.Item("Locality") = profileLocality
                                oRow.Item("GS1 country") = strGCPLocality
                                m_Table.Rows.Add(oRow)
                            End If
                        End If
                    End If
                End If
            Next

            ' Binding the default view after the loop shows the refreshed rows in the grid.
            grdLocality.ItemsSource = m_Table.DefaultView
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub InitializeDatatable()
        Try
            ' These column names must match the names Run writes to and the double-click handler
            ' reads back ("PID").
            m_Table = New DataTable()
            Dim PID = New System.Data.DataColumn("PID")
            Dim Title = New System.Data.DataColumn("Title")
            Dim Locality = New System.Data.DataColumn("Locality")
            Dim GS1country = New System.Data.DataColumn("GS1 country")

            With m_Table.Columns
                .Add(PID)
                .Add(Title)
                .Add(Locality)
                .Add(GS1country)
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub grdLocality_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles grdLocality.MouseDoubleClick
        Try
            ' SelectedIndex is -1 when no row is selected, so a double-click with nothing selected
            ' does nothing.
            If grdLocality.SelectedIndex >= 0 Then
                'Attempt to select the profile in Profiler
                Dim selectedRow As DataRowView = CType(grdLocality.SelectedItem, DataRowView)
                ' The cast holds because the grid's ItemsSource is the table's DataView, whose
                ' items are DataRowView objects.
                clsJolie.SelectProfile(CStr(selectedRow.Row.Item("PID")))
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
