Imports System.IO

Public Class clsUpdate
	Private Shared dict As Dictionary(Of String, String)
	Const VersionFile As String = "http://updates.example/Versions.txt"

	''' <summary>
	''' Returns new version if exists
	''' </summary>
	''' <param name="ProgName">The Assembly/Namespace name</param>
	''' <param name="CurrentVersion">The current version in the form of 1.2.3</param>
	''' <returns>Returns new version if exists, otherwise empty string</returns>
	Public Shared Function CheckUpdate(ByVal ProgName As String, ByVal CurrentVersion As String) As String
		Try
			If Not System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable Then Return String.Empty
			If Not BuildDictionary() Then Return String.Empty
			If Not dict.ContainsKey(ProgName) Then Return String.Empty
			' An exact text match means there is no update. Otherwise the versions are compared
			' numerically, part by part.
			If dict(ProgName) = CurrentVersion Then Return String.Empty
			' Assigning the function name sets the result without leaving the function. It is
			' returned only if NewExists confirms the listed version is higher.
			CheckUpdate = dict(ProgName)
			If Not NewExists(ProgName, CurrentVersion) Then Return String.Empty
		Catch ex As Exception
			clsError.ShowError(ex)
			Return String.Empty
		End Try
	End Function

	''' <summary>
	''' Returns new version if exists
	''' </summary>
	''' <param name="assembly">The current Assembly</param>
	''' <returns>Returns new version if exists, otherwise empty string</returns>
	Public Shared Function CheckUpdate(ByVal assembly As System.Reflection.Assembly) As String
		Dim tmp() As String = assembly.FullName.Split(",")
		Dim ProgName As String = tmp(0)
		Dim ver() As String = tmp(1).Split("=")(1).Split(".")
		Dim verTxt As String = String.Join(".", {ver(0), ver(1), ver(2)})
		Return CheckUpdate(ProgName, verTxt)
	End Function

	''' <summary>
	''' Returns new version if exists
	''' </summary>
	''' <returns>Returns new version if exists, otherwise empty string</returns>
	Public Shared Function CheckUpdate() As String
		Dim v As Version = My.Application.Info.Version
		Dim verTxt As String = String.Format("{0}.{1}.{2}", v.Major, v.Minor, v.Build)
		v = Nothing
		Return CheckUpdate(My.Application.Info.ProductName, verTxt)
	End Function

	''' <summary>
	''' Reads a version file from the net with each programs latest versional number
	''' </summary>
	''' <returns></returns>
	Private Shared Function BuildDictionary() As Boolean
		Dim retVal As Boolean = False
		Try
			dict = New Dictionary(Of String, String)
			Dim wc As New System.Net.WebClient()
			Dim stream As Stream
			Try
				wc.Headers.Add("User-Agent: Other")
				stream = wc.OpenRead(VersionFile)
			Catch ex As Exception
				' A failed download is silent and is reported as no update.
				Return False
			End Try
			Using reader As New StreamReader(stream)
				While reader.Peek >= 0
					' Split with no arguments splits on whitespace, so only "Name Version" lines with
					' exactly two fields count. A repeated name makes Add throw.
					Dim tmp() As String = reader.ReadLine.Split
					If tmp.Count = 2 Then
						dict.Add(tmp(0), tmp(1))
						retVal = True
					End If
				End While
			End Using
			wc.Dispose()
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		Return retVal
	End Function

	''' <summary>
	''' Compares the 2 versions
	''' </summary>
	''' <returns></returns>
	Private Shared Function NewExists(ByVal ProgName As String, CurrentVersion As String) As Boolean
		Try
			Dim current() As String = CurrentVersion.Split(".")
			Dim update() As String = dict(ProgName).Split(".")
			' The numeric comparison treats 1.10.0 as newer than 1.9.0. A version with fewer than
			' three parts, or with non-numeric parts, throws and yields False.
			If CInt(current(0)) > CInt(update(0)) Then Return False
			If CInt(current(0)) < CInt(update(0)) Then Return True

			If CInt(current(1)) > CInt(update(1)) Then Return False
			If CInt(current(1)) < CInt(update(1)) Then Return True

			If CInt(current(2)) > CInt(update(2)) Then Return False
			If CInt(current(2)) < CInt(update(2)) Then Return True

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		' Equal versions fall through to here.
		Return False
	End Function
End Class
