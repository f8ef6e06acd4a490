Imports Xunit

Public Class LocalityTests
    ''' <summary>
    ''' 712345678904 gains a leading 0, which gives prefix 071, inside 60 to 139. Dashes are removed
    ''' before the digits are counted. 200 falls in no range and 11 digits is no code, so both give
    ''' an empty string.
    ''' </summary>
    <Theory>
    <InlineData("712345678904", "United States")>
    <InlineData("0-12345-67890-5", "United States")>
    <InlineData("5012345678900", "United Kingdom")>
    <InlineData("9312345678907.2", "Australia")>
    <InlineData("7541234567890.3", "Canada")>
    <InlineData("2001234567890", "")>
    <InlineData("I1234ABCD5678EFGH", "")>
    <InlineData("50123456789", "")>
    Public Sub GetCountryGivesTheCountryOfTheGS1Prefix(PID As String, Country As String)
        Assert.Equal(Country, LocalityCheck.clsGS1.GetCountry(PID))
    End Sub

    <Fact>
    Public Sub LocalitiesComeInOrderWithTheirIDs()
        ContribLookupPlus.clsLocalities.Load()
        Dim localities = ContribLookupPlus.clsLocalities.Localities
        ' Index 20 holds ID 22, so IDs are not positions in the list.
        Assert.Equal(21, localities.Length)
        Assert.Equal({"United States", "0"}, {localities(0).Description, localities(0).ID})
        Assert.Equal({"Australia", "2"}, {localities(2).Description, localities(2).ID})
        Assert.Equal({"Switzerland", "22"}, {localities(20).Description, localities(20).ID})
    End Sub
End Class
