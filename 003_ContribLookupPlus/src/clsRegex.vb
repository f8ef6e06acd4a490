' Recognises PIDs in two ways: IsValidPID tests a whole string against anchored patterns, while
' GetMatches finds occurrences anywhere in page text, strips their dashes and blanks entries
' contained in an earlier one.
Imports System.Text.RegularExpressions
Public Class clsRegex
	Public Shared Function IsValidPID(ByVal PID As String)
		Dim IsValid As Boolean = False
		Try
			' The anchors make a string valid only when all of it is one of these forms, and the
			' first pattern that matches ends the loop.
			Dim OurExp As Regex() = {New Regex("^\d{13}$"),
														New Regex("^\d{12}$"),
														New Regex("^\d-\d{6}-\d{6}$"),
														New Regex("^\d{6}-\d{6}$"),
														New Regex("^I[a-zA-Z0-9]{4}-[a-zA-Z0-9]{4}-[a-zA-Z0-9]{4}-[a-zA-Z0-9]{4}$"),
														New Regex("^I\S{16}$")}
			For Each exp In OurExp
				If exp.Match(PID).Success Then
					IsValid = True
					Exit For
				End If
			Next
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		Return IsValid
	End Function



	Public Shared Function GetMatches(ByVal Data As String) As List(Of String)
		Dim oList As New List(Of String)
		Try
			Dim OurExp As Regex() = {New Regex("\d{13}"),
														New Regex("\d{12}"),
														New Regex("\d-\d{6}-\d{6}"),
														New Regex("\d{6}-\d{6}"),
														New Regex("I[a-zA-Z0-9]{4}-[a-zA-Z0-9]{4}-[a-zA-Z0-9]{4}-[a-zA-Z0-9]{4}"),
													 New Regex("[a-zA-Z0-9]{4}-[a-zA-Z0-9]{4}-[a-zA-Z0-9]{4}-[a-zA-Z0-9]{4}")}
			For i As Integer = 0 To OurExp.Count - 1
				For Each m As Match In OurExp(i).Matches(Data)
					If Not oList.Contains(m.Value) Then oList.Add(m.Value.Replace("-", String.Empty))
				Next
			Next

			' Each entry is checked against every earlier one and blanked rather than removed, so
			' indexes stay fixed; for example, 1234567890123 found first makes the later 12-digit
			' match 123456789012 an empty string.
			For i As Integer = oList.Count - 1 To 1 Step -1
				For j As Integer = i - 1 To 0 Step -1
					If oList(j).Contains(oList(i)) Then oList(i) = String.Empty
				Next
			Next

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		Return oList
	End Function

End Class
