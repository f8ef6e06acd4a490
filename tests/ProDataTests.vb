Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports ProfilerData
Imports Xunit

Public Class ProDataTests
    ''' <summary>
    ''' The third DVD lacks ID_Base and ID_LocalityDesc, and the second is the only Wish List entry.
    ''' </summary>
    Private Const Export As String =
        "<Collection>" &
        "<DVD><ID>012345678905</ID><ID_Base>012345678905</ID_Base><ID_Type>UPCEAN</ID_Type><ID_LocalityDesc>United States</ID_LocalityDesc><Title>First</Title><CollectionType>Owned</CollectionType></DVD>" &
        "<DVD><ID>5012345678900.4</ID><ID_Base>5012345678900</ID_Base><ID_Type>UPCEAN</ID_Type><ID_LocalityDesc>United Kingdom</ID_LocalityDesc><Title>Second</Title><CollectionType>Wish List</CollectionType></DVD>" &
        "<DVD><ID>I1234ABCD5678EFGH</ID><ID_Type>Disc ID</ID_Type><Title>Third</Title><CollectionType>Owned</CollectionType></DVD>" &
        "</Collection>"

    ''' <summary>
    ''' Loads FileName as the windows do and waits for RunWorkerCompleted; Progress gets every
    ''' percentage reported.
    ''' </summary>
    Private Shared Function Load(FileName As String, CollectionType As String, Progress As List(Of Integer), ByRef Data As ProData) As RunWorkerCompletedEventArgs
        ' The RunWorkerCompleted handler sets this before done is signalled, so it is read only
        ' after the wait.
        Dim result As RunWorkerCompletedEventArgs = Nothing
        Dim done As New ManualResetEvent(False)
        Data = New ProData
        ' With no synchronization context, the worker raises its events on pool threads, so adds
        ' to Progress are locked.
        AddHandler Data.ProgressChanged, Sub(s, e)
                                             SyncLock Progress
                                                 Progress.Add(e.ProgressPercentage)
                                             End SyncLock
                                         End Sub
        AddHandler Data.RunWorkerCompleted, Sub(s, e)
                                                result = e
                                                done.Set()
                                            End Sub
        Data.Load(FileName, CollectionType)
        ' A load that never completes fails here after ten seconds instead of hanging.
        Assert.True(done.WaitOne(10000))
        Return result
    End Function

    <Fact>
    Public Sub LoadReadsEveryProfileInFileOrder()
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, Export)
        Dim progress As New List(Of Integer)
        Dim data As ProData = Nothing

        ' Error is Nothing when OnDoWork finished without throwing.
        Assert.Null(Load(file, "", progress, data).Error)
        Assert.Equal({"012345678905", "5012345678900.4", "I1234ABCD5678EFGH"}, data.TitleList.Select(Function(t) t.ID))
        Assert.Equal("Second", data.TitleList(1).Title)
        Dim profile As clsProfile = data.ProfilerDictionary("5012345678900.4")
        Assert.Equal({"5012345678900", "UPCEAN", "United Kingdom"}, {profile.ID_Base, profile.ID_Type, profile.ID_LocalityDesc})
        ' Field gives String.Empty for a missing element.
        Assert.Equal(String.Empty, data.ProfilerDictionary("I1234ABCD5678EFGH").ID_Base)
        ' Progress events are posted separately from completion and may arrive after it; with
        ' three profiles the last report is 3 * 100 \ 3 = 100.
        Assert.True(SpinWait.SpinUntil(Function()
                                           SyncLock progress
                                               Return progress.Contains(100)
                                           End SyncLock
                                       End Function, 5000))

        ' Load builds a new ProData, so the dictionary holds just the two Owned profiles and not
        ' the Wish List one.
        Load(file, "Owned", progress, data)
        Assert.Equal({"012345678905", "I1234ABCD5678EFGH"}, data.ProfilerDictionary.Keys)
    End Sub

    <Fact>
    Public Sub MissingFileEndsWithErrorAndEmptyResults()
        Dim data As ProData = Nothing
        ' XDocument.Load throws in OnDoWork before any profile is added, so BackgroundWorker
        ' reports the exception in Error and the results keep their empty starting values.
        Dim result = Load(Path.Combine(Path.GetTempPath(), "no such export.xml"), "", New List(Of Integer), data)
        Assert.IsAssignableFrom(Of IOException)(result.Error)
        Assert.Empty(data.ProfilerDictionary)
        Assert.Empty(data.TitleList)
    End Sub
End Class
