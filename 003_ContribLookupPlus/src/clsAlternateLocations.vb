Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' Looks for contribution notes of the same barcode under the other localities.
''' </summary>
Public Class clsAlternateLocations

	''' <summary>
	''' Raised on a worker thread: (Nothing, locality) before each try, (URL, HTML) for the first
	''' page with notes, and (Nothing, Nothing) when none has notes.
	''' </summary>
	Public Shared Event AlternateFound(ByVal URL As String, ByVal Data As String)

	''' <summary>
	''' Tries PID's barcode with each locality's suffix; IncludeSearched also tries PID itself.
	''' </summary>
	Public Shared Sub CheckAlternateLocations(ByVal PID As String, ByVal IncludeSearched As Boolean)
		Dim localities As clsLocalities.StructLocation() = clsLocalities.Localities
		Task.Run(Sub() Search(PID, IncludeSearched, localities))
	End Sub

	Private Shared Sub Search(ByVal PID As String, ByVal IncludeSearched As Boolean, ByVal Localities As clsLocalities.StructLocation())
		Try
			Dim code As String = PID.Split("."c)(0)
			' Only a 12- or 13-digit barcode has locality variants.
			If (code.Length = 12 OrElse code.Length = 13) AndAlso code.All(AddressOf Char.IsDigit) Then
				For Each entry In Localities
					Dim candidate As String = If(entry.ID = "0", code, String.Format("{0}.{1}", code, entry.ID))
					If candidate = PID AndAlso Not IncludeSearched Then Continue For

					RaiseEvent AlternateFound(Nothing, entry.Description)
					Dim url As String = ucContrib.m_cLookupURL & candidate
					Dim reply As String
					Using reader As New StreamReader(WebRequest.Create(url).GetResponse.GetResponseStream, Encoding.Default)
						reply = reader.ReadToEnd
					End Using
					If Not reply.Contains("No comments have been submitted for this profile.") Then
						RaiseEvent AlternateFound(url, reply)
						Return
					End If
				Next
			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		RaiseEvent AlternateFound(Nothing, Nothing)
	End Sub
End Class
