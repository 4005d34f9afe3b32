' Reads a "key,league,teamID" command-line argument, queries the stats feed for top skaters, top
' goalies, division and conference standings, and the given team's roster with each player's
' latest season stats, then writes everything to one indented XML file. Module-level fields hold
' the parsed arguments, the log and export paths, and the ExportHTS accumulator that each fetch
' method appends to. Main must set the paths before any LOG call. Each fetch builds a URL, gets
' the body through getJSONFromURL, deserializes it with Newtonsoft.Json, null-checks each level
' and copies rows into ExportHTS. A failed section is logged and left empty rather than stopping
' the run, so the XML holds whatever succeeded.
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json
Imports System.Xml

Module Module1
#Region "Vars"
    ''' <summary>
    ''' Both paths are set in Main under LocalApplicationData. LOG writes to sLogPath, so this must
    ''' be assigned before the first LOG call, or FileStream receives an empty path and throws.
    ''' </summary>
    Private sLogPath As String = ""
    Private sExportXMLPath As String = ""

    ''' <summary>
    ''' Filled by ConvertArgsToSettings, already lowercased. Every URL builder trims and lowercases
    ''' these again before substituting them.
    ''' </summary>
    Private sAPI_Key As String = ""
    Private sLeague As String = ""
    Private sTeamID As String = ""
#End Region

    ''' <summary>
    ''' Main replaces this with a fresh instance once the arguments validate, and the fetch methods
    ''' only append to its lists. SerializeXmlData then writes the whole object.
    ''' </summary>
    Private ExportHTS As New HockeyTechStats


#Region "Main"
    Sub Main()
        'Setup pathing for log and the save file once downloaded
        Dim sDirectory As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\HockeyTech"
        sLogPath = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\HockeyTech\HockeyTech.log"
        sExportXMLPath = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\HockeyTech\ExportHockeyTech.xml"
        ' The folder must exist before LOG_CLEAR and LOG run, because FileMode.Append creates a
        ' missing file but not a missing directory.
        If Directory.Exists(sDirectory) = False Then Directory.CreateDirectory(sDirectory)

        'Clear our log file
        LOG_CLEAR()

        'How we expect input
        Dim Args() As String = Environment.GetCommandLineArgs()
        If IsNothing(Args) Then
            LOG("Arguments are null")
            LOG("You must pass the 'key,league,teamID'")
            LOG("Example: '123456789,ohl,8'")
            LOG("Hint: Send '123456789,ohl,?' and we will open a browser to help find TeamID.")
            LOG("...Look for home_team if your team is playing as Home or visiting_team" & vbTab & "if playing as Visitor")
        Else
            'Get the api, league and teamid from the args
            If ConvertArgsToSettings(Args) = True Then
                'Now make sure we have values
                If String.IsNullOrEmpty(sAPI_Key) = True Then
                    ' Split on commas never yields Nothing, so these three checks catch empty
                    ' segments. For example, "123,,8" leaves sLeague empty, and Main returns at
                    ' the league check without fetching or writing XML.
                    LOG("ARG(0) : API Key was NULL or could not be found")
                    Return
                End If
                If String.IsNullOrEmpty(sLeague) = True Then
                    LOG("ARG(1) : League was NULL or could not be found")
                    Return
                End If
                If String.IsNullOrEmpty(sTeamID) = True Then
                    LOG("ARG(3) : TeamID was NULL or could not be found")
                    Return
                End If

                'Are we opening the browser to help you find the teamid
                If sTeamID.Trim.ToUpper = "?" Then
                    ' A TeamID of "?" opens the games-by-date feed in a browser instead of
                    ' exporting, so no XML is written on this path.
                    OpenBrowser()
                    Return
                End If

                'Those args are all of a sudden valid!
                ExportHTS = New HockeyTechStats

                'Now we can move on to getting our data
                LeadingSkaters()
                ' The requests run one after another with a one-second pause between them. The
                ' roster step adds a 100 ms pause plus one extra request per player.
                System.Threading.Thread.Sleep(1000)
                LeadingGoalies()
                System.Threading.Thread.Sleep(1000)
                ' "div" and "conf" are the only values LeagueStandings maps to both a URL and a
                ' target list.
                LeagueStandings("div")
                System.Threading.Thread.Sleep(1000)
                LeagueStandings("conf")
                System.Threading.Thread.Sleep(1000)
                GetHomeRoster()
                System.Threading.Thread.Sleep(1000)

                'Lets save our data as best as we can
                SerializeXmlData(sExportXMLPath, ExportHTS)
            End If
        End If
    End Sub
    Private Sub OpenBrowser()
        ' The [[KEY]] and [[LEAGUE]] placeholders are replaced with trimmed, lowercased values.
        ' Every request builder below uses the same pattern.
        Dim sURL As String = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=gamesbydate&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en"
        sURL = sURL.Replace("[[KEY]]", sAPI_Key.Trim.ToLower)
        sURL = sURL.Replace("[[LEAGUE]]", sLeague.Trim.ToLower)
        Try
            ' Any exception from launching the URL is swallowed, so a failed launch leaves no log
            ' entry.
            System.Diagnostics.Process.Start(sURL)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "All About Leageu Leaders"
    Private Sub LeadingSkaters()
        Dim sJSON As String = ""
        Dim sURL As String = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=topscorers&key=[[KEY]]&client_code=[[LEAGUE]]&lang=en&stat=all&first=&limit=20&fmt=json&sort=points"
        sURL = sURL.Replace("[[KEY]]", sAPI_Key.Trim.ToLower)
        sURL = sURL.Replace("[[LEAGUE]]", sLeague.Trim.ToLower)

        ' The lowercased key is passed to HideKey because that is the form the URL carries, and
        ' Replace only matches the same case.
        LOG("LeadingScorers: Request from URL " & HideKey(sURL, sAPI_Key.Trim.ToLower))
        'Lets connect and get our JSON Data
        If getJSONFromURL(sURL, sJSON) = False Then
            LOG("Error getting JSON from URL")
            Return
        End If

        'Now we have the JSON...Lets create an object
        Dim ResponseRoot As New clsResponseRoot_Leaders
        ' A parse failure is logged and ResponseRoot keeps the instance created above; a body
        ' of literal null makes it Nothing, which the checks below allow for.
        Try
            ResponseRoot = JsonConvert.DeserializeObject(Of clsResponseRoot_Leaders)(sJSON)
        Catch ex As Exception
            LOG("Error parsing JSON: " & ex.Message)
        End Try


        If Not ResponseRoot Is Nothing Then
            If Not ResponseRoot.SiteKit Is Nothing Then
                If Not ResponseRoot.SiteKit.Parameters Is Nothing Then
                    ' Only the skaters call copies the Parameters block, so the exported
                    ' Parameters always come from this response, never from the goalie or
                    ' standings responses.
                    ExportHTS.Parameters = ResponseRoot.SiteKit.Parameters
                End If
                If Not ResponseRoot.SiteKit.Statviewtype Is Nothing Then
                    If ResponseRoot.SiteKit.Statviewtype.Length > 0 Then
                        For Each svt As clsStatviewtype_Player In ResponseRoot.SiteKit.Statviewtype
                            ' Rows are appended rather than assigned, so they accumulate in the
                            ' ExportHTS instance Main created.
                            ExportHTS.LeagueLeadersSkaters.Add(svt)
                        Next
                    End If
                End If
            End If
        End If

    End Sub
    Private Sub LeadingGoalies()
        Dim sJSON As String = ""
        Dim sURL As String = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=topgoalies&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en&stat=all&limit=20&sort=gaa&qualified=qualified"
        sURL = sURL.Replace("[[KEY]]", sAPI_Key.Trim.ToLower)
        sURL = sURL.Replace("[[LEAGUE]]", sLeague.Trim.ToLower)

        LOG("LeadingGoalies: Request from URL " & HideKey(sURL, sAPI_Key.Trim.ToLower))
        'Lets connect and get our JSON Data
        If getJSONFromURL(sURL, sJSON) = False Then
            LOG("Error getting JSON from URL")
            Return
        End If

        'Now we have the JSON...Lets create an object
        Dim ResponseRoot As New clsResponseRoot_Leaders
        Try
            ' A parse failure or a null body is handled the same way as for skaters; only the
            ' goalie list is filled, and Parameters is left untouched.
            ResponseRoot = JsonConvert.DeserializeObject(Of clsResponseRoot_Leaders)(sJSON)
        Catch ex As Exception
            LOG("Error parsing JSON: " & ex.Message)
        End Try

        If Not ResponseRoot Is Nothing Then
            If Not ResponseRoot.SiteKit Is Nothing Then
                If Not ResponseRoot.SiteKit.Statviewtype Is Nothing Then
                    If ResponseRoot.SiteKit.Statviewtype.Length > 0 Then
                        For Each svt As clsStatviewtype_Player In ResponseRoot.SiteKit.Statviewtype
                            ExportHTS.LeagueLeadersGoalies.Add(svt)
                        Next
                    End If
                End If
            End If
        End If

    End Sub
    Private Sub LeagueStandings(Optional sDivOrConf As String = "div")
        Dim sJSON As String = String.Empty
        Dim sURL As String = String.Empty

        ' Only "div" or "conf", ignoring case and surrounding spaces, picks a URL. The two URLs
        ' differ only in stat=division versus stat=conference.
        If sDivOrConf.Trim.ToLower = "div" Then sURL = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=standings&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en&stat=division&limit=20"
        If sDivOrConf.Trim.ToLower = "conf" Then sURL = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=standings&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en&stat=conference&limit=20"
        sURL = sURL.Replace("[[KEY]]", sAPI_Key.Trim.ToLower)
        sURL = sURL.Replace("[[LEAGUE]]", sLeague.Trim.ToLower)

        LOG("LeagueStandings: Request from URL " & HideKey(sURL, sAPI_Key.Trim.ToLower))
        'Lets connect and get our JSON Data
        If getJSONFromURL(sURL, sJSON) = False Then
            LOG("Error getting JSON from URL")
            Return
        End If

        'Now we have the JSON...Lets create an object
        Dim obj As New clsResponseRoot_League
        Try
            obj = JsonConvert.DeserializeObject(Of clsResponseRoot_League)(sJSON)
        Catch ex As Exception
            LOG("Error parsing JSON: " & ex.Message)
        End Try

        If Not obj Is Nothing Then
            If Not obj.SiteKit Is Nothing Then
                If Not obj.SiteKit.Statviewtype Is Nothing Then
                    If obj.SiteKit.Statviewtype.Length > 0 Then
                        For Each svt As clsStatviewtype_League In obj.SiteKit.Statviewtype
                            ' Rows with a missing or blank team_id are skipped. The others go to
                            ' the division or conference list, using the same sDivOrConf test that
                            ' chose the URL.
                            If Not svt.team_id Is Nothing Then
                                If String.IsNullOrEmpty(svt.team_id.Trim) = False Then
                                    If sDivOrConf.Trim.ToLower = "div" = True Then
                                        ExportHTS.LeagueDivStandings.Add(svt)
                                    ElseIf sDivOrConf.Trim.ToLower = "conf" = True Then
                                        ExportHTS.LeagueConfStandings.Add(svt)
                                    End If

                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If

    End Sub
#End Region

#Region "Roster Info"
    Private Sub GetHomeRoster()

        Dim sJSON As String = ""
        ' The roster is fetched for the team given as the third argument.
        Dim sURL As String = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=roster&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en&team_id=[[TEAMID]]"
        sURL = sURL.Replace("[[KEY]]", sAPI_Key.Trim.ToLower)
        sURL = sURL.Replace("[[LEAGUE]]", sLeague.Trim.ToLower)
        sURL = sURL.Replace("[[TEAMID]]", sTeamID.Trim.ToLower)

        LOG("GetHomeRoster: Request from URL " & HideKey(sURL, sAPI_Key.Trim.ToLower))
        'Lets connect and get our JSON Data
        If getJSONFromURL(sURL, sJSON) = False Then
            LOG("Error getting JSON from URL")
            Return
        End If
        Dim ResponseRoot As New clsResponseRoot_Roster

        ' The error handler marks JsonSerializationException as handled, so the failing member is
        ' skipped and the rest of the object still loads. Syntax errors raise other exception
        ' types and reach the Catch below.
        Dim serializerSettings As Newtonsoft.Json.JsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings()
        serializerSettings.Error = AddressOf HandleDeserializationError
        serializerSettings.MissingMemberHandling = Newtonsoft.Json.MissingMemberHandling.Ignore

        Try
            ResponseRoot = JsonConvert.DeserializeObject(Of clsResponseRoot_Roster)(sJSON, serializerSettings)
        Catch ex As Exception
            LOG("Error parsing JSON: " & ex.Message)
        End Try

        If Not ResponseRoot Is Nothing Then
            If Not ResponseRoot.SiteKit Is Nothing Then
                If Not ResponseRoot.SiteKit.Roster Is Nothing Then
                    If ResponseRoot.SiteKit.Roster.Length > 0 Then

                        For Each svt As clsStatviewtype_RosterPlayer In ResponseRoot.SiteKit.Roster
                            ' GetPlayerStats sets SeasonStats on this same object before it is
                            ' added, so each exported roster row carries its stats when that
                            ' request succeeds.
                            GetPlayerStats(svt)
                            System.Threading.Thread.Sleep(100)

                            ' For example, name "X" with player_id "42" gives "X[42]".
                            svt.LaunchPadRosterId = svt.name & "[" & svt.player_id & "]"
                            ExportHTS.HomeRoster.Add(svt)
                        Next

                    End If
                End If
            End If
        End If

    End Sub
    Private Sub GetPlayerStats(ByRef svt As clsStatviewtype_RosterPlayer)
        ' Players without a player_id return here unchanged; the caller still adds them to
        ' HomeRoster, with no SeasonStats.
        If svt Is Nothing Then Return
        If String.IsNullOrEmpty(svt.player_id) = True Then Return

        Dim sJSON As String = ""
        Dim sURL As String = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=player&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en&player_id=[[PLAYERID]]&category=mostrecentseasonstats"
        sURL = sURL.Replace("[[KEY]]", sAPI_Key.Trim.ToLower)
        sURL = sURL.Replace("[[LEAGUE]]", sLeague.Trim.ToLower)
        sURL = sURL.Replace("[[PLAYERID]]", svt.player_id.Trim.ToLower)

        LOG("GetHomeRoster: Request from URL " & HideKey(sURL, sAPI_Key.Trim.ToLower))
        'Lets connect and get our JSON Data
        If getJSONFromURL(sURL, sJSON) = False Then
            LOG("Error getting JSON from URL")
            Return
        End If
        Dim ResponseRoot As New clsResponseRoot_SeasonStats

        Dim serializerSettings As Newtonsoft.Json.JsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings()
        serializerSettings.Error = AddressOf HandleDeserializationError
        serializerSettings.MissingMemberHandling = Newtonsoft.Json.MissingMemberHandling.Ignore

        Try
            ResponseRoot = JsonConvert.DeserializeObject(Of clsResponseRoot_SeasonStats)(sJSON, serializerSettings)
        Catch ex As Exception
            LOG("Error parsing JSON: " & ex.Message)
        End Try

        If Not ResponseRoot Is Nothing Then
            If Not ResponseRoot.SiteKit Is Nothing Then
                If Not ResponseRoot.SiteKit.Player Is Nothing Then
                    ' SeasonStats is only replaced when the response has a Player block; otherwise
                    ' it keeps whatever it already held.
                    svt.SeasonStats = ResponseRoot.SiteKit.Player
                End If
            End If
        End If

    End Sub
    Private Sub HandleDeserializationError(ByVal sender As Object, ByVal args As Newtonsoft.Json.Serialization.ErrorEventArgs)
        If TypeOf args.ErrorContext.Error Is Newtonsoft.Json.JsonSerializationException Then
            ' Setting Handled tells Newtonsoft.Json to continue past this error. Any other
            ' exception type stays unhandled and ends the deserialize call.
            args.ErrorContext.Handled = True
        End If
    End Sub
#End Region

#Region "Json"
    Private Function getJSONFromURL(API_URL As String, ByRef sJSON As String) As Boolean
        Try
            'Create an HttpWebRequest object
            Dim objHttp As HttpWebRequest = DirectCast(WebRequest.Create(API_URL.Replace("https://lscluster.hockeytech.com/feed/", My.Settings.FeedURL)), HttpWebRequest)
            objHttp.Method = "GET"

            Dim objWebResponse As HttpWebResponse = Nothing
            Try
                Dim objResponseStream As Stream
                ' HttpWebRequest throws WebException for error statuses, so those land in the
                ' inner Catch. The Else branch only sees other statuses that GetResponse returns
                ' without throwing.
                objWebResponse = DirectCast(objHttp.GetResponse(), HttpWebResponse)
                Dim sResponseStream As String = ""

                If objWebResponse.StatusCode = HttpStatusCode.OK Then
                    objResponseStream = objWebResponse.GetResponseStream()

                    Dim objStreamReader As New StreamReader(objResponseStream)

                    sResponseStream = objStreamReader.ReadToEnd

                    objStreamReader.Close()
                    objStreamReader.Dispose()
                    objResponseStream.Close()
                Else
                    LOG("getJSONFromURL: StatudCode" & objWebResponse.StatusCode.ToString)
                    sResponseStream = ""
                End If

                objResponseStream = Nothing
                objWebResponse.Close()
                objWebResponse = Nothing
                objHttp = Nothing

                ' An empty or whitespace-only body counts as failure. sJSON is only written on
                ' success, so callers keep their empty string.
                If sResponseStream.Trim <> "" Then
                    sJSON = sResponseStream
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' Closes the response when one was obtained before the failure, which releases its
                ' connection.
                If Not objWebResponse Is Nothing Then objWebResponse.Close()
                If Not ex.Message Is Nothing Then
                    LOG("getJSONFromURL: " & ex.Message)
                End If
                Return False
            End Try
        Catch ex As Exception
            ' The outer Catch covers failures before the request is sent, such as building a
            ' request from a malformed URL.
            If Not ex.Message Is Nothing Then
                LOG("getJSONFromURL: " & ex.Message)
            End If
            Return False
        End Try
    End Function
#End Region

#Region "Utils"
    Private Function ConvertArgsToSettings(Args() As String) As Boolean
        If Not Args Is Nothing Then
            If Args.Length > 0 Then
                Dim sARGs As String = ""

                If ReturnProperARG(Args, sARGs) Then
                    ' The first comma segment is treated as the key for masking. For example,
                    ' "123456789,ohl,8" is logged as "****,ohl,8".
                    LOG("Passed:  " & HideKey(sARGs, sARGs.Split(","c)(0).Trim))
                    If sARGs.Trim <> "" And sARGs.Contains(",") = True Then
                        Dim New_API_ARGS() As String = sARGs.Split(","c)
                        ' Exactly three segments are required. "k,ohl,8,x" splits into four, skips
                        ' the assignment and reaches the end of the function without a Return,
                        ' which yields False.
                        If New_API_ARGS.Count = 3 Then
                            'Assign our known vars
                            sAPI_Key = New_API_ARGS(0).ToLower
                            sLeague = New_API_ARGS(1).ToLower
                            sTeamID = New_API_ARGS(2).ToLower

                            Return True
                        End If
                    Else
                        LOG("Returned ARG was Empty")
                        Return False
                    End If
                Else
                    LOG("Could not find properly formatted ARG")
                    Return False
                End If
            Else
                LOG("ARGs LEN 0")
                Return False
            End If
        Else
            LOG("ARGs NULL")
            Return False
        End If
    End Function
    Private Function ReturnProperARG(args As String(), ByRef sReturnARG As String) As Boolean
        sReturnARG = ""

        If Not args Is Nothing Then
            'Loop through args and locate the one with our proper string
            For Each item As String In args
                ' The first argument containing a comma wins. GetCommandLineArgs lists the program
                ' path first, and the remaining items are scanned in order. If none matches, the
                ' loop ends without a Return, so the function yields False with sReturnARG empty.
                If item.Contains(",") Then
                    sReturnARG = item
                    Return True
                End If
            Next

        Else
            Return False
        End If
    End Function
    Private Function HideKey(sText As String, sKey As String) As String
        'Keep the API key out of the console and the log file
        If sText Is Nothing OrElse String.IsNullOrEmpty(sKey) Then Return sText
        Return sText.Replace(sKey, "****")
    End Function
#End Region

#Region "Log"
    Private Sub LOG_CLEAR()
        If File.Exists(sLogPath) = True Then
            ' The log is deleted at startup, so each run's log holds only that run.
            File.Delete(sLogPath)
        End If
    End Sub
    Private Sub LOG(sMSG As String)
        Console.WriteLine(sMSG)
        ' The file is reopened in append mode for every message, so each line is written and
        ' flushed before LOG returns. The console gets the bare message, while the file line is
        ' prefixed with the current time and ">".
        Using oStream = New FileStream(sLogPath, FileMode.Append)
            Using writer = New StreamWriter(oStream)
                writer.WriteLine(Now.ToString & ">" & sMSG)
                writer.Flush()
                writer.Close()
            End Using
        End Using
    End Sub
#End Region

#Region "Xml"
    ''' <summary>
    ''' The serializer is built from the runtime type of cls; any failure gives False, a failed write
    ''' is logged, and an existing file at xmlPath is replaced.
    ''' </summary>
    Public Function SerializeXmlData(xmlPath As String, cls As Object) As Boolean
        Dim oXmlSerializer As Xml.Serialization.XmlSerializer = Nothing
        Dim bError As Boolean = False
        Dim bSuccess As Boolean = False

        'get our type
        Try
            ' The XmlSerializer constructor throws for types it cannot map. That failure is not
            ' logged and only shows up as the False return.
            oXmlSerializer = New Xml.Serialization.XmlSerializer(cls.GetType)
        Catch ex As Exception
            bError = True
        End Try

        'Write our Settings
        If bError = False Then
            If Not oXmlSerializer Is Nothing Then
                'Get an XMLWriter
                Dim oXmlWriterSettings As New XmlWriterSettings With {.Indent = True} 'We want formatting so we can use in the text editors and also for note taking
                Try
                    Using oXmlWriter As XmlWriter = XmlWriter.Create(xmlPath, oXmlWriterSettings)
                        oXmlSerializer.Serialize(oXmlWriter, cls)
                        oXmlWriter.Flush()
                        oXmlWriter.Close()
                        ' bSuccess is set only after Serialize and Flush have both completed
                        ' inside the Using block.
                        bSuccess = True
                    End Using
                Catch ex As Exception
                    LOG("SerializeXmlData: " & ex.Message)
                End Try
            End If
        End If

        Return bSuccess
    End Function
#End Region

End Module
