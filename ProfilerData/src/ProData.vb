Imports System.ComponentModel
Imports System.Xml.Linq

''' <summary>
''' Reads a DVD Profiler collection export (a Collection root with one DVD element a profile) in
''' the background. ProgressChanged gives the percentage of profiles read; the results are complete
''' when RunWorkerCompleted is raised, and a file that can't be read leaves them empty.
''' </summary>
Public Class ProData
    Inherits BackgroundWorker

    Public Structure TitleID
        Public ID As String
        Public Title As String
    End Structure

    Public Property ProfilerDictionary As New Dictionary(Of String, clsProfile)
    Public Property TitleList As TitleID() = {}

    Public Sub New()
        WorkerReportsProgress = True
    End Sub

    ''' <summary>
    ''' An empty CollectionType loads every profile; otherwise only those whose CollectionType
    ''' equals it.
    ''' </summary>
    Public Sub Load(FileName As String, CollectionType As String)
        RunWorkerAsync({FileName, CollectionType})
    End Sub

    Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
        Dim args As String() = CType(e.Argument, String())
        Dim dvds As List(Of XElement) = XDocument.Load(args(0)).Root.Elements("DVD").ToList()
        Dim titles As New List(Of TitleID)
        For i As Integer = 0 To dvds.Count - 1
            If args(1) = String.Empty OrElse Field(dvds(i), "CollectionType") = args(1) Then
                Dim profile As New clsProfile With {
                    .ID = Field(dvds(i), "ID"),
                    .ID_Base = Field(dvds(i), "ID_Base"),
                    .ID_Type = Field(dvds(i), "ID_Type"),
                    .ID_LocalityDesc = Field(dvds(i), "ID_LocalityDesc"),
                    .Title = Field(dvds(i), "Title")}
                ProfilerDictionary(profile.ID) = profile
                titles.Add(New TitleID With {.ID = profile.ID, .Title = profile.Title})
            End If
            ReportProgress((i + 1) * 100 \ dvds.Count)
        Next
        TitleList = titles.ToArray()
    End Sub

    Private Shared Function Field(Dvd As XElement, Name As String) As String
        Dim element As XElement = Dvd.Element(Name)
        Return If(element Is Nothing, String.Empty, element.Value)
    End Function
End Class
