''' <summary>
''' Keeps an ordered list of localities, each an ID and description pair, in a shared DataTable
''' whose Order column records each row's position. Load must run first: it builds the three-column
''' table and reads Localities.xml from the application folder into it, and Save writes the table
''' back to that same file. Reading Localities walks Order values 0 to row count minus one and picks
''' each row by that value, so the values must form that unbroken run; on an error it returns the
''' rows gathered so far. Assigning Localities clears the table and numbers the given items again
''' from 0. PrepDatatable instead fills the table from Localities.txt, skipping lines that begin
''' with an apostrophe and splitting each other line into ID, then description.
''' </summary>
Public Class clsLocalities
	Structure StructLocation
		Dim Description As String
		Dim ID As String
	End Structure

	Public Shared Property Localities As StructLocation()
		Get
			Dim oList As New List(Of StructLocation)
			Try
				For i As Integer = 0 To m_Datatable.Rows.Count - 1
					Dim dr As DataRow = m_Datatable.Select(String.Format("Order = {0}", i))(0)
					Dim loc As New StructLocation
					loc.ID = dr("ID")
					loc.Description = dr("Description")
					oList.Add(loc)
				Next
			Catch ex As Exception
				clsError.ShowError(ex)
			End Try
			Return oList.ToArray
		End Get
		Set(value As StructLocation())
			m_Datatable.Rows.Clear()
			Dim i As Integer = -1
			For Each itm In value
				i += 1
				Dim dr As DataRow = m_Datatable.NewRow
				dr("Order") = i
				dr("ID") = itm.ID
				dr("Description") = itm.Description
				m_Datatable.Rows.Add(dr)
			Next
		End Set
	End Property

	Private Shared m_Datatable As DataTable
	Private Shared m_DataFile As String
	Private Shared m_DataPath As String = My.Application.Info.DirectoryPath

	Shared Sub Load()
		Try
			DefineDatatable()
			m_DataFile = IO.Path.Combine(m_DataPath, "Localities.xml")
			m_Datatable.ReadXml(m_DataFile)
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

	Shared Sub Save()
		Try
			If Not IO.Directory.Exists(m_DataPath) Then IO.Directory.CreateDirectory(m_DataPath)
			m_Datatable.WriteXml(m_DataFile)
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

	Private Shared Sub DefineDatatable()
		Try
			m_Datatable = New DataTable("Locality")
			Dim dc0 As New DataColumn("Order", Type.GetType("System.Int32"))
			Dim dc2 As New DataColumn("Description")
			Dim dc3 As New DataColumn("ID")
			m_Datatable.Columns.Add(dc0)
			m_Datatable.Columns.Add(dc2)
			m_Datatable.Columns.Add(dc3)
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

	Private Shared Sub PrepDatatable()
		Try
			Dim lines() As String = IO.File.ReadAllLines(IO.Path.Combine(My.Application.Info.DirectoryPath, "Localities.txt"))
			Dim i As Integer = -1
			For Each ln In lines
				If ln.StartsWith("'") Then
					'Not needed, just for clarification.
				Else
					i += 1
					Dim dr As DataRow = m_Datatable.NewRow
					dr("Order") = i
					dr("Description") = ln.Split(","c)(1)
					dr("ID") = ln.Split(","c)(0)
					m_Datatable.Rows.Add(dr)
				End If
			Next
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

End Class
