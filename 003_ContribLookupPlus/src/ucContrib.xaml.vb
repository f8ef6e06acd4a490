' Shows contribution notes for a profile ID in the wv2 web view and offers buttons for other PIDs
' named in those notes. SetUPC turns the input into a suffixed PID, then GetHtmlData downloads the
' notes page on a background task. If the page has notes, it is shown and CollectPids scans it;
' otherwise the control subscribes to clsAlternateLocations.AlternateFound and starts a search of
' other localities, whose progress and result arrive through AlternateFound. Each button opens a
' new winContrib for its PID, and m_SearchedPid and m_PidList are replaced on every SetUPC call.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls

Public Class ucContrib

	Friend Const m_cLookupURL As String = "http://www.invelos.com/Forums.aspx?task=contributionnotes&type=DVD&ProfileUPC="
	Dim m_PidList As List(Of String)
	Dim m_SearchedPid As String

	Public OwnerWindow As Window
	Private Delegate Sub AlternateDelegate(ByVal Data As String, ByVal Html As String)

	Public Sub SetUPC(ByVal UPC As String)
		Try
			If UPC <> String.Empty Then
				spBottom.Children.Clear()
				txtInfo.Text = String.Empty
				' Localities are reloaded here because GetPidWithSuffix, called next, reads them
				' to choose a locality suffix.
				clsLocalities.Load()
				m_SearchedPid = GetPidWithSuffix(UPC)
				m_PidList = New List(Of String)

				Dim url As String = String.Format("{0}{1}", m_cLookupURL, m_SearchedPid)
				GetHtmlData(url)


			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

	Private Sub AlternateFound(ByVal URL As String, ByVal Data As String)
		' The event can arrive off the UI thread, so the call is sent again through the Dispatcher
		' and the controls below are touched only on the UI thread.
		If Not Me.Dispatcher.CheckAccess Then
			Me.Dispatcher.Invoke(New AlternateDelegate(AddressOf AlternateFound), URL, Data)
			Return
		End If

		' The first page with notes, or the end with none, ends the search, and the handler that
		' GetHtmlData added is removed again.
		If URL IsNot Nothing OrElse Data Is Nothing Then RemoveHandler clsAlternateLocations.AlternateFound, AddressOf AlternateFound
		txtInfo.Text = String.Empty
		' Three cases: Data Nothing means the search ended without notes, so the lookup address
		' with 0 appended is shown; URL Nothing is a progress report naming the locality being
		' tried; both set means notes were found at URL.
		If Data Is Nothing Then
			wv2.Source = New Uri(String.Format("{0}0", m_cLookupURL))
		Else
			If URL Is Nothing Then
				txtInfo.Text = String.Format("Checking locality {0}", Data)
			Else
				wv2.Source = New Uri(URL)
				CollectPids(Data)
			End If
		End If
	End Sub

	Private Sub btn_Click(sender As Object, e As RoutedEventArgs)
		Try
			Dim pid As String = CType(sender, Button).Content

			Dim w As New winContrib
			w.SetUPC(pid)
			w.Tag = OwnerWindow.GetHashCode
			w.ShowActivated = True
			w.Show()

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' Collects Pids from a profile pages html code
	''' </summary>
	''' <param name="HtmlData"></param>
	Private Sub CollectPids(ByVal HtmlData As String)
		Try
			m_PidList = clsRegex.GetMatches(HtmlData)
			spBottom.Children.Clear()
			If m_PidList.Count > 0 Then
				Dim tb As New TextBlock
				tb.Text = "Fetch referenced contribution notes for: "
				spBottom.Children.Add(tb)
				For i As Integer = 0 To m_PidList.Count - 1
					Dim Pid As String = m_PidList(i)
					If Pid <> String.Empty Then
						Dim suffixed As String = GetPidWithSuffix(Pid)

						' PIDs that are part of the searched PID get no button, so the page's own
						' profile is not offered again.
						If m_SearchedPid.Contains(Pid) = False Then
							Dim btn As New Button
							btn.Content = suffixed
							btn.Margin = New Thickness(0, 0, 5, 0)
							btn.Padding = New Thickness(5, 0, 5, 0)
							AddHandler btn.Click, AddressOf btn_Click
							spBottom.Children.Add(btn)
						End If

					End If
				Next
				' When only the heading was added, every PID was blank or skipped, so the heading
				' is hidden.
				If spBottom.Children.Count = 1 Then tb.Visibility = Windows.Visibility.Collapsed
			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' Returns an empty string on an error, or when a 12 or 13 digit code's country matches no
	''' locality description.
	''' </summary>
	Private Function GetPidWithSuffix(ByVal Indata As String) As String
		Dim retVal As String = String.Empty
		Try
			Dim in_data As String = Indata.Replace("-", "")
			If in_data.Contains(".") OrElse in_data.StartsWith("I") Then
				'do nothing, its a onc-pid
				retVal = in_data
			ElseIf in_data.Length = 12 OrElse in_data.Length = 13 Then
				'a gtin-pid
				Dim country As String = clsGS1.GetCountry(in_data)
				' For example, if the country matches an entry whose ID is 2, 1234567890123
				' becomes 1234567890123.2, while an ID of 0 leaves the code without a suffix; each
				' read of Localities builds a new array from the table.
				For i As Integer = 0 To clsLocalities.Localities.Count - 1
					Dim entry As clsLocalities.StructLocation = clsLocalities.Localities(i)
					If entry.Description = country Then
						If entry.ID = "0" Then
							retVal = in_data
						Else
							retVal = String.Format("{0}.{1}", in_data, entry.ID)
						End If
						Exit For
					End If
				Next
			Else
				'must be a pre gtin i-pid
				If in_data.Length = 16 Then in_data = String.Format("I{0}", in_data)
				retVal = in_data
			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		Return retVal
	End Function

	Private Sub ucContrib_KeyUp(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyUp
		clsCopyHandler.HandleKeyup(OwnerWindow, e)
	End Sub

	Private Async Sub GetHtmlData(ByVal URL As String)
		Try
			Dim reply As String = String.Empty
			' The blocking request runs on a pool thread, and after the Await execution resumes on
			' the UI context, so the control updates below need no Dispatcher.
			Await Task.Run(
				Sub()
					Using stream As Stream = WebRequest.Create(URL).GetResponse.GetResponseStream
						Dim reader As StreamReader = New StreamReader(stream, Encoding.Default)
						reply = reader.ReadToEnd
					End Using
				End Sub)

			' A page counts as having no notes only when it contains this exact sentence; any
			' other reply is shown and scanned for PIDs.
			If Not reply.Contains("No comments have been submitted for this profile.") Then
				wv2.Source = New Uri(URL)
				CollectPids(reply)
			Else
				AddHandler clsAlternateLocations.AlternateFound, AddressOf AlternateFound
				clsAlternateLocations.CheckAlternateLocations(m_SearchedPid, False)
			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub
End Class
