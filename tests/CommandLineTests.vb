Imports System.Text.RegularExpressions

''' <summary>
''' Joining the "Programs" collection makes these tests share one Sandbox with the window tests, so
''' the export file and log below are the same ones the window writes.
''' </summary>
<Collection("Programs")>
Public Class CommandLineTests
    Private ReadOnly oSandbox As Sandbox
    Private ReadOnly sExport As String

    Public Sub New(sandbox As Sandbox)
        oSandbox = sandbox
        ' xUnit builds a new instance for each test, so every test starts with no export. Tests
        ' that assert no file was written rely on this.
        sExport = Path.Combine(sandbox.ExportFolder, "ExportHockeyTech.xml")
        If File.Exists(sExport) Then File.Delete(sExport)
    End Sub

    ''' <summary>
    ''' Returns one child value per element of the section, in document order, so each assert also
    ''' checks the ranking. A missing section or child throws rather than returning fewer values.
    ''' </summary>
    Private Function Field(oExport As XElement, sSection As String, sName As String) As String()
        Return oExport.Element(sSection).Elements().Select(Function(e) e.Element(sName).Value).ToArray()
    End Function

    <Fact>
    Public Sub ExportHoldsEverySectionTheFeedComputed()
        Directory.CreateDirectory(oSandbox.ExportFolder)
        ' Stale text is planted in the log so the assert below can show the run replaces the log
        ' rather than appending to it.
        File.WriteAllText(Path.Combine(oSandbox.ExportFolder, "HockeyTech.log"), "an earlier run")
        ' The single argument is key, league and team ID, separated by commas.
        Dim sLog As String = oSandbox.RunCommandLine("StubKey,ohl,1")
        Dim oExport As XElement = XDocument.Load(sExport).Root

        Assert.Equal({"301", "101", "201", "102", "401", "202", "402", "302"}, Field(oExport, "LeagueLeadersSkaters", "player_id"))
        Assert.Equal({"303", "103", "403", "203"}, Field(oExport, "LeagueLeadersGoalies", "player_id"))
        Assert.Equal({"1", "2", "3", "4"}, Field(oExport, "LeagueDivStandings", "team_id"))
        Assert.Equal({"3", "1", "2", "4"}, Field(oExport, "LeagueConfStandings", "team_id"))
        Assert.Equal({"Sam Carter[101]", "Eli Brandt[102]", "Noah Pelt[103]"}, Field(oExport, "HomeRoster", "LaunchPadRosterId"))
        Assert.Equal({"22", "18", "1"}, oExport.Element("HomeRoster").Descendants("SeasonStats").Select(Function(e) e.Element("points").Value))
        Assert.Equal("topscorers", oExport.Element("Parameters").Element("type").Value)

        Assert.DoesNotContain("an earlier run", sLog)
        ' Each of the eight feed requests is logged with the key masked as ****. The lowercase
        ' checks below catch the key in any casing.
        Assert.Equal(8, Regex.Matches(sLog, "Request from URL .*key=\*\*\*\*&").Count)
        Assert.DoesNotContain("stubkey", sLog.ToLower)
        Assert.DoesNotContain("stubkey", File.ReadAllText(sExport).ToLower)
    End Sub

    <Fact>
    Public Sub WrongKeyLogsEveryRefusedRequestAndExportsEmptySections()
        Dim sLog As String = oSandbox.RunCommandLine("wrongkey,ohl,1")
        ' The stub refuses every request with 403, and each refusal leaves two log lines. The
        ' export is still written, with five sections and nothing in them.
        Assert.Equal(5, Regex.Matches(sLog, "getJSONFromURL: .*\(403\)").Count)
        Assert.Equal(5, Regex.Matches(sLog, "Error getting JSON from URL").Count)
        Dim oSections As XElement() = XDocument.Load(sExport).Root.Elements().ToArray()
        Assert.Equal(5, oSections.Length)
        Assert.All(oSections, Sub(e) Assert.Empty(e.Elements()))
    End Sub

    <Fact>
    Public Sub QuestionMarkAsksNoFeedAndWritesNoExport()
        Assert.DoesNotContain("Request from URL", oSandbox.RunCommandLine("stubkey,ohl,?"))
        Assert.False(File.Exists(sExport))
    End Sub

    <Fact>
    Public Sub BadInputIsLoggedAndNothingIsExported()
        ' Space-separated input fails the format check. Comma-separated input with an empty league
        ' gets the league message instead of the format one.
        Assert.Contains("Could not find properly formatted ARG", oSandbox.RunCommandLine("KEY ohl 8"))
        Dim sLog As String = oSandbox.RunCommandLine("KEY,,8")
        Assert.Contains("ARG(1) : League was NULL or could not be found", sLog)
        Assert.DoesNotContain("Could not find properly formatted ARG", sLog)
        Assert.False(File.Exists(sExport))
    End Sub
End Class
