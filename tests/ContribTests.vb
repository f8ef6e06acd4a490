Imports System.IO
Imports System.Threading
Imports ContribLookupPlus
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' CheckAlternateLocations hands the current clsLocalities.Localities to the worker, so the list is
''' loaded first.
''' </summary>
Public Class ContribTests
    ''' <summary>
    ''' Runs CheckAlternateLocations and gives its events, up to the one that ends the search.
    ''' </summary>
    Private Shared Function Alternates(PID As String) As List(Of String())
        clsLocalities.Load()
        Dim events As New List(Of String())
        Dim done As New ManualResetEvent(False)
        Dim handler As clsAlternateLocations.AlternateFoundEventHandler =
            Sub(URL, Data)
                events.Add({URL, Data})
                ' A URL marks the page with notes and (Nothing, Nothing) marks the end, while
                ' (Nothing, locality) only reports a try, so the wait ends on either of the first
                ' two.
                If URL IsNot Nothing OrElse Data Is Nothing Then done.Set()
            End Sub
        AddHandler clsAlternateLocations.AlternateFound, handler
        clsAlternateLocations.CheckAlternateLocations(PID, False)
        Assert.True(done.WaitOne(20000))
        ' AlternateFound is Shared, so removing the handler keeps it out of later calls.
        RemoveHandler clsAlternateLocations.AlternateFound, handler
        Return events
    End Function

    <Fact>
    Public Sub AlternateLocationsFindTheLocalityWithNotes()
        File.WriteAllText(Path.Combine(StubServer.Folder, "5012345678900.2.html"), "Notes naming 9312345678907")
        Dim events = Alternates("5012345678900.4")
        ' The United States candidate is the bare code, which differs from PID, so it is tried;
        ' Australia is the third try and ends the search.
        Assert.Equal({"United States", "New Zealand", "Australia"}, events.Take(3).Select(Function(e) e(1)))
        Assert.True(events.Take(3).All(Function(e) e(0) Is Nothing))
        Assert.Equal({"http://www.invelos.com/Forums.aspx?task=contributionnotes&type=DVD&ProfileUPC=5012345678900.2", "Notes naming 9312345678907"}, events(3))
    End Sub

    <Fact>
    Public Sub AlternateLocationsEndWithNothingWhenNoneHasNotes()
        Dim events = Alternates("0123456789012")
        ' The bare code equals PID and is skipped, so each of the other 20 localities raises a try
        ' event, and the end event makes 21.
        Assert.Equal(21, events.Count)
        Assert.DoesNotContain("United States", events.Select(Function(e) e(1)))
        Assert.Equal({Nothing, Nothing}, events.Last())

        ' Letters rule out locality variants, so only the end event is raised.
        Assert.Equal({({Nothing, Nothing})}, Alternates("I1234ABCD5678EFGH"))
    End Sub

    <Fact>
    Public Sub CheckUpdateGivesOnlyANewerListedVersion()
        File.WriteAllText(Path.Combine(StubServer.Folder, "Versions.txt"), "Tool 1.9.0" & vbLf & "Other 2.0.0")
        Assert.Equal("1.9.0", clsUpdate.CheckUpdate("Tool", "1.8.5"))
        Assert.Equal("", clsUpdate.CheckUpdate("Tool", "1.9.0"))
        ' Compared as text, 1.10.0 would sort before 1.9.0, but the test expects version order.
        Assert.Equal("", clsUpdate.CheckUpdate("Tool", "1.10.0"))
        Assert.Equal("", clsUpdate.CheckUpdate("Missing", "1.0.0"))
    End Sub

    <Theory>
    <InlineData("5012345678900", True)>
    <InlineData("012345678905", True)>
    <InlineData("5-012345-678900", True)>
    <InlineData("012345-678905", True)>
    <InlineData("I1234-ABCD-5678-EFGH", True)>
    <InlineData("I1234ABCD5678EFGH", True)>
    <InlineData("PID 5012345678900", False)>
    <InlineData("50123456789", False)>
    Public Sub IsValidPIDTakesOnlyAWholePID(PID As String, Valid As Boolean)
        Assert.Equal(Valid, clsRegex.IsValidPID(PID))
    End Sub

    <Fact>
    Public Sub GetMatchesBlanksCodesFoundInsideLongerOnes()
        ' Dashes are dropped from 1-234567-890123, and each blank follows a 13-digit code, where a
        ' shorter match lies inside it.
        Dim found = clsRegex.GetMatches("See 5012345678900, 012345678905 and 1-234567-890123.")
        Assert.Equal({"5012345678900", "", "012345678905", "1234567890123", ""}, found)
    End Sub

    ''' <summary>
    ''' Values are changed after Save, so the asserts prove that Load read them back.
    ''' </summary>
    <Fact>
    Public Sub SettingsKeepVerifiedByDefaultAndWindowSize()
        clsSettings.Load()
        clsSettings.VerifiedAsDefault = False
        clsSettings.winWidth = 900
        clsSettings.winHeight = 700
        clsSettings.Save()
        clsSettings.VerifiedAsDefault = True
        clsSettings.winWidth = 0
        clsSettings.winHeight = 0

        clsSettings.Load()
        Assert.False(clsSettings.VerifiedAsDefault)
        Assert.Equal({900, 700}, {clsSettings.winWidth, CInt(clsSettings.winHeight)})
    End Sub
End Class
