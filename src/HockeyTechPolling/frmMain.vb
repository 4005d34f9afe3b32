' Polls a hockey statistics feed on a timer and writes the combined results to one XML file under
' the local application data folder. Each timer tick runs one cycle: it rebuilds the shared
' ExportHTS object, fills it through five API steps run one after another (skaters, goalies,
' division standings, conference standings, then the roster with each player's season stats),
' serialises it, and writes the file only when the XML differs from the last text written.
' StartPolling reads the key, league and team ID from the text boxes and must accept them before
' the timer runs. Every API step fetches through getJSONFromURL, which returns an empty string on
' failure, so a failed step logs and leaves its part of the export empty. The bPolling flag keeps
' a slow cycle from overlapping the next tick.
Imports System.IO
Imports System.Net
Imports System.Xml
Imports System.Xml.Serialization

Public Class frmMain

    ''' <summary>
    ''' Full path of the export file. It is set in frmMain_Load and is empty until then, which
    ''' btnOpenDirectory_Click checks before using it.
    ''' </summary>
    Private sExportXMLPath As String = ""
    ''' <summary>
    ''' These three fields hold the trimmed, lower-cased text box values captured by StartPolling,
    ''' and the API methods substitute them into their URL templates.
    ''' </summary>
    Private sAPI_Key As String = ""
    Private sLeague As String = ""
    Private sTeamID As String = ""
    ''' <summary>
    ''' Replaced with a new object at the start of every poll cycle, filled by the API methods, and
    ''' serialised as a whole at the end of the cycle.
    ''' </summary>
    Private ExportHTS As New HockeyTechStats()

    ' Last serialised XML string that was successfully written to disk.
    ' Used to skip redundant file writes when nothing has changed between cycles.
    Private sLastExportXML As String = ""

    ' Guard against re-entrant poll cycles if the previous one hasn't finished.
    Private bPolling As Boolean = False

    ''' <summary>
    ''' Appends the message and selects it, so the list scrolls to show the newest entry.
    ''' </summary>
    Private Sub LOG(Message As String)

        lstLog.Items.Add(Message)
        lstLog.SelectedIndex = lstLog.Items.Count - 1

    End Sub

    ''' <summary>
    ''' Saves the trimmed values to user settings, then restarts polling. StartPolling rereads the
    ''' text boxes itself, so the polled values match the saved ones apart from lower-casing.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        My.Settings.APIKey = txtAPIKey.Text.Trim
        My.Settings.LeagueID = txtLeague.Text.Trim
        My.Settings.TeamID = txtTeamID.Text.Trim
        My.Settings.Save()
        LOG("Settings saved.")

        StartPolling()
    End Sub

    Private Sub btnStopStart_Click(sender As Object, e As EventArgs) Handles btnStopStart.Click
        ' Disabling the timer stops future ticks. A cycle that is already running is awaited by
        ' its own tick handler, so it still finishes and may still write the file.
        If tmrPoll.Enabled Then
            tmrPoll.Enabled = False
            LOG("Polling paused.")
        Else
            StartPolling()
        End If

        ' StartPolling refreshes the button itself, but the pause branch does not, so this call
        ' keeps the caption in step in both cases.
        UpdateStopStartButton()
    End Sub

    Private Sub UpdateStopStartButton()
        If tmrPoll.Enabled Then
            btnStopStart.Text = "Stop"
        Else
            btnStopStart.Text = "Start"
        End If
    End Sub

    Private Sub btnClearLog_Click(sender As Object, e As EventArgs) Handles btnClearLog.Click
        lstLog.Items.Clear()
    End Sub

    Private Sub btnOpenDirectory_Click(sender As Object, e As EventArgs) Handles btnOpenDirectory.Click
        If String.IsNullOrEmpty(sExportXMLPath) Then
            LOG("Output directory is not set yet.")
            Exit Sub
        End If

        ' A folder that was deleted is created again, so Explorer opens it instead of failing.
        Dim sDirectory As String = System.IO.Path.GetDirectoryName(sExportXMLPath)
        If Not Directory.Exists(sDirectory) Then
            Directory.CreateDirectory(sDirectory)
        End If

        Try
            Process.Start("explorer.exe", sDirectory)
        Catch ex As Exception
            LOG("Could not open output directory: " + ex.Message)
        End Try
    End Sub

    Private Sub frmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Minimising swaps the window for the tray icon, and niHockeyTech_Click reverses both
        ' steps.
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Hide()
            niHockeyTech.Visible = True
        End If
    End Sub

    Private Sub niHockeyTech_Click(sender As Object, e As EventArgs) Handles niHockeyTech.Click
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        niHockeyTech.Visible = False
        Me.Activate()
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Any close that raises this event asks for confirmation, and every answer other than Yes
        ' cancels the close.
        Dim result = MessageBox.Show("Are you sure?", "Confirm Exit", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If result <> DialogResult.Yes Then
            e.Cancel = True
        End If
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The window title shows the executing assembly's version.
        Dim _version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version

        Me.Text = "HockeyTech Polling " & _version.ToString

        ' Settings that are empty leave the text boxes at their designer values.
        If Not String.IsNullOrEmpty(My.Settings.APIKey) Then
            txtAPIKey.Text = My.Settings.APIKey
        End If

        If Not String.IsNullOrEmpty(My.Settings.LeagueID) Then
            txtLeague.Text = My.Settings.LeagueID
        End If

        If Not String.IsNullOrEmpty(My.Settings.TeamID) Then
            txtTeamID.Text = My.Settings.TeamID
        End If

        niHockeyTech.Icon = Me.Icon
        niHockeyTech.Text = "HockeyTech Polling"
        ' The tray icon stays hidden until the form is minimised.
        niHockeyTech.Visible = False

        ' The export folder is a fixed subfolder of local application data. It is created here if
        ' missing, so the temp-file write in RunPollCycle does not fail for want of a directory.
        Dim sObraViaDirectory As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\ObraVia\HockeyTech"

        sExportXMLPath = sObraViaDirectory + "\ExportHockeyTech.xml"

        If Not Directory.Exists(sObraViaDirectory) Then
            Directory.CreateDirectory(sObraViaDirectory)
        End If

        ' Polling starts straight away when all three values were restored from settings.
        StartPolling()
    End Sub

    Private Sub StartPolling()

        ' Values are captured only here, so edits to the text boxes have no effect until Save or
        ' Start calls this method again.
        sAPI_Key = txtAPIKey.Text.Trim.ToLower
        sLeague = txtLeague.Text.Trim.ToLower
        sTeamID = txtTeamID.Text.Trim.ToLower

        ' A team ID of exactly "####" is treated like an empty one. For example, a blank league
        ' box disables the timer, logs the prompt and sets the button to "Start".
        If String.IsNullOrEmpty(sAPI_Key) OrElse
           String.IsNullOrEmpty(sLeague) OrElse
           String.IsNullOrEmpty(sTeamID) OrElse
           sTeamID = "####" Then
            tmrPoll.Enabled = False
            LOG("Enter API Key, League and Team ID, then Save to begin polling.")
            UpdateStopStartButton()
            Exit Sub
        End If

        ' Nothing is fetched here. The first cycle waits for the timer's first tick.
        tmrPoll.Enabled = True
        LOG("Polling started for league '" & sLeague & "', team '" & sTeamID & "'.")
        UpdateStopStartButton()

    End Sub

    '--- Serialisation helpers ---------------------------------------------------

    Private Sub HandleDeserializationError(sender As Object, args As Newtonsoft.Json.Serialization.ErrorEventArgs)
        ' GetHomeRoster and GetPlayerStats pass this as their Error callback. Marking a
        ' JsonSerializationException as handled lets Newtonsoft skip the bad member and keep
        ' deserialising, while other error types still reach the caller's Catch.
        If TypeOf args.ErrorContext.Error Is Newtonsoft.Json.JsonSerializationException Then
            args.ErrorContext.Handled = True
        End If
    End Sub

    ' Custom subclass so the XML declaration carries UTF-8, not the default UTF-16.
    Private Class Utf8StringWriter
        Inherits IO.StringWriter
        ''' <summary>
        ''' StringWriter reports UTF-16 by default, and XmlWriter copies that into the XML
        ''' declaration. Overriding it makes the declaration say UTF-8, which matches the UTF-8 that
        ''' File.WriteAllText writes by default.
        ''' </summary>
        Public Overrides ReadOnly Property Encoding As System.Text.Encoding
            Get
                Return System.Text.Encoding.UTF8
            End Get
        End Property
    End Class

    ' Serializes any object to a clean UTF-8 XML string.
    ' Returns Nothing if serialization fails.
    Private Function SerializeXmlToString(cls As Object) As String
        ' Returning Nothing on failure lets RunPollCycle tell a failed serialisation apart from
        ' unchanged data.
        Try
            Dim oXmlSerializer As New XmlSerializer(cls.GetType())
            Dim odXmlWriterSettings As New XmlWriterSettings With {.Indent = True}

            Using oUtf8Writer As New Utf8StringWriter()
                Using oXmlWriter As XmlWriter = XmlWriter.Create(oUtf8Writer, odXmlWriterSettings)
                    oXmlSerializer.Serialize(oXmlWriter, cls)
                    ' Flush pushes any buffered output into the StringWriter before ToString reads
                    ' it.
                    oXmlWriter.Flush()
                End Using
                Return oUtf8Writer.ToString()
            End Using
        Catch ex As Exception
            LOG("SerializeXmlToString failed: " + ex.Message)
            Return Nothing
        End Try
    End Function

    '--- Polling -----------------------------------------------------------------

    Private Async Sub tmrPoll_Tick(sender As Object, e As EventArgs) Handles tmrPoll.Tick
        ' An Async Sub returns to the timer at its first Await, so ticks keep arriving during a
        ' cycle. The flag drops those ticks, and Finally clears it even if the cycle throws.
        If bPolling Then Exit Sub
        bPolling = True
        Try
            Await RunPollCycle()
        Finally
            bPolling = False
        End Try
    End Sub

    Private Async Function RunPollCycle() As Task

        ' A new object each cycle stops lists from being appended to twice. It also means a step
        ' that fails leaves its list empty in this cycle's export.
        ExportHTS = New HockeyTechStats

        ' The five steps run one at a time with a one-second pause after each. With the roster's
        ' per-player pauses, a cycle takes at least five seconds plus 100 ms per roster player.
        Await LeadingSkaters()
        Await Task.Delay(1000)
        Await LeadingGoalies()
        Await Task.Delay(1000)
        Await LeagueStandings("div")
        Await Task.Delay(1000)
        Await LeagueStandings("conf")
        Await Task.Delay(1000)
        Await GetHomeRoster()
        Await Task.Delay(1000)

        ' Serialise the complete HockeyTechStats object once and compare against
        ' the last successfully-written export, so identical data is not written again.
        Dim sXml As String = SerializeXmlToString(ExportHTS)

        If sXml Is Nothing Then
            ' Serialization failed (already logged inside SerializeXmlToString).
            LOG("Poll cycle complete. Serialization failed; nothing written.")
        ElseIf sXml = sLastExportXML Then
            ' No changes since the last write: skip the file operation entirely.
            LOG("Poll cycle complete. No changes since last write; skipped.")
        Else
            Try
                ' Write to a temp file then replace, so external readers
                ' always see a complete file.
                Dim sTempPath As String = sExportXMLPath & ".tmp"
                ' The temp file sits beside the export file with ".tmp" appended, which keeps both
                ' on the same volume as File.Replace requires.
                System.IO.File.WriteAllText(sTempPath, sXml)
                If System.IO.File.Exists(sExportXMLPath) Then
                    ' Passing Nothing as the backup path means no backup copy is kept.
                    System.IO.File.Replace(sTempPath, sExportXMLPath, Nothing)
                Else
                    System.IO.File.Move(sTempPath, sExportXMLPath)
                End If
                ' Stamp the modification time with the local clock at poll time.
                System.IO.File.SetLastWriteTime(sExportXMLPath, DateTime.Now)
                ' The XML is recorded only after a successful write, so a failed write is tried
                ' again on the next cycle even when the data has not changed.
                sLastExportXML = sXml
                LOG("Poll cycle complete. Exported to " & sExportXMLPath)
            Catch ex As Exception
                LOG("Export failed for [" & sExportXMLPath & "]: " & ex.Message)
            End Try
        End If

    End Function

    '--- API calls ---------------------------------------------------------------

    Private Async Function LeadingSkaters() As Task

        ' If API has max data (about 300 players - makes pretty big file
        ' "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=topscorers&key=[[KEY]]&client_code=[[LEAGUE]]&lang=en&stat=all&first=&limit=300&fmt=json&sort=points"

        ' Only Export Top 20 Skaters based on points
        ' LeadingScorers
        Dim sAPI_URL As String = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=topscorers&key=[[KEY]]&client_code=[[LEAGUE]]&lang=en&stat=all&first=&limit=20&fmt=json&sort=points"
        ' The log line below masks the key by replacing the exact "key=" plus key text with
        ' asterisks.
        sAPI_URL = sAPI_URL.Replace("[[KEY]]", sAPI_Key)
        sAPI_URL = sAPI_URL.Replace("[[LEAGUE]]", sLeague)
        Me.LOG("LeadingScorers: Request from URL " & sAPI_URL.Replace("key=" & sAPI_Key, "key=****"))

        Dim sJSON As String = Await getJSONFromURL(sAPI_URL)
        If String.IsNullOrEmpty(sJSON) = True Then
            Me.LOG("Error getting JSON from URL")
        Else
            Dim odResponseRoot As New clsResponseRoot_Leaders

            Try
                ' If DeserializeObject throws, odResponseRoot keeps its freshly built value.
                ' DeserializeObject can also return Nothing, for example for the JSON text null,
                ' which is why each level is checked below.
                odResponseRoot = Newtonsoft.Json.JsonConvert.DeserializeObject(Of clsResponseRoot_Leaders)(sJSON)
            Catch ex As Exception
                Me.LOG("Error parsing JSON: " & ex.Message)
            End Try

            If odResponseRoot IsNot Nothing AndAlso
               odResponseRoot.SiteKit IsNot Nothing AndAlso
               odResponseRoot.SiteKit.Parameters IsNot Nothing Then
                ' Only the skaters request fills the export's Parameters.
                Me.ExportHTS.Parameters = odResponseRoot.SiteKit.Parameters
            End If

            If odResponseRoot IsNot Nothing AndAlso
               odResponseRoot.SiteKit IsNot Nothing AndAlso
               odResponseRoot.SiteKit.Statviewtype IsNot Nothing AndAlso
               odResponseRoot.SiteKit.Statviewtype.Length > 0 Then

                Dim odStatviewtype As clsStatviewtype_Player

                ' Rows are appended in feed order, and the limit=20 in the URL caps how many the
                ' feed returns.
                For Each odStatviewtype In odResponseRoot.SiteKit.Statviewtype
                    Me.ExportHTS.LeagueLeadersSkaters.Add(odStatviewtype)
                Next
            End If


        End If
    End Function

    ''' <summary>
    ''' Follows the same flow as LeadingSkaters against the top-goalies view, sorted by GAA and
    ''' restricted to qualified goalies. Results go to LeagueLeadersGoalies, and Parameters is not
    ''' copied.
    ''' </summary>
    Private Async Function LeadingGoalies() As Task
        ' If API has max data (about 300 players - makes pretty big file
        '"https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=topgoalies&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en&stat=all&limit=300&sort=gaa&qualified=qualified&team_id="

        ' Only the top 20 Goalies based on GAA
        ' "http://lscluster.hockeytech.com/feed/index.php?feed=statviewfeed&view=topgoalies&stat=gaa&qualified=qualified&limit=20&client_code=[[LEAGUE]]&key=[[KEY]]&callback=statviewCb_new2"

        Dim sAPI_URL As String = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=topgoalies&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en&stat=all&limit=20&sort=gaa&qualified=qualified"
        sAPI_URL = sAPI_URL.Replace("[[KEY]]", sAPI_Key)
        sAPI_URL = sAPI_URL.Replace("[[LEAGUE]]", sLeague)
        Me.LOG("LeadingGoalies: Request from URL " & sAPI_URL.Replace("key=" & sAPI_Key, "key=****"))

        Dim sJSON As String = Await getJSONFromURL(sAPI_URL)
        If String.IsNullOrEmpty(sJSON) = True Then
            Me.LOG("Error getting JSON from URL")
        Else
            Dim odResponseRoot As New clsResponseRoot_Leaders

            Try
                odResponseRoot = Newtonsoft.Json.JsonConvert.DeserializeObject(Of clsResponseRoot_Leaders)(sJSON)
            Catch ex As Exception
                Me.LOG("Error parsing JSON: " & ex.Message)
            End Try

            If odResponseRoot IsNot Nothing AndAlso
               odResponseRoot.SiteKit IsNot Nothing AndAlso
               odResponseRoot.SiteKit.Statviewtype IsNot Nothing AndAlso
               odResponseRoot.SiteKit.Statviewtype.Length > 0 Then

                Dim odStatviewtype As clsStatviewtype_Player

                For Each odStatviewtype In odResponseRoot.SiteKit.Statviewtype
                    Me.ExportHTS.LeagueLeadersGoalies.Add(odStatviewtype)
                Next
            End If

        End If
    End Function

    Private Async Function LeagueStandings(Optional sDivOrConf As String = "div") As Task

        Dim sAPI_URL As String = String.Empty
        ' The comparison is trimmed and case-insensitive, so " Conf " selects the conference URL.
        ' The same test later picks the target list.
        If sDivOrConf.Trim.ToLower = "div" Then
            ' https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=standings&key=[[KEY]]&fmt=json&client_code=shl&lang=en&stat=division&limit=20
            sAPI_URL = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=standings&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en&stat=division&limit=20"
        ElseIf sDivOrConf.Trim.ToLower = "conf" Then

            ' https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=standings&key=[[KEY]]&fmt=json&client_code=khl&lang=en&stat=conference&limit=20
            sAPI_URL = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=statviewtype&type=standings&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en&stat=conference&limit=20"
        End If
        sAPI_URL = sAPI_URL.Replace("[[KEY]]", sAPI_Key)
        sAPI_URL = sAPI_URL.Replace("[[LEAGUE]]", sLeague)
        Me.LOG("LeagueStandings: Request from URL " & sAPI_URL.Replace("key=" & sAPI_Key, "key=****"))

        Dim sJSON As String = Await getJSONFromURL(sAPI_URL)
        If String.IsNullOrEmpty(sJSON) = True Then
            Me.LOG("Error getting JSON from URL")
        Else
            Dim odResponseRoot As New clsResponseRoot_League

            Try
                odResponseRoot = Newtonsoft.Json.JsonConvert.DeserializeObject(Of clsResponseRoot_League)(sJSON)
            Catch ex As Exception
                Me.LOG("Error parsing JSON: " & ex.Message)
            End Try

            If odResponseRoot IsNot Nothing AndAlso
               odResponseRoot.SiteKit IsNot Nothing AndAlso
               odResponseRoot.SiteKit.Statviewtype IsNot Nothing AndAlso
               odResponseRoot.SiteKit.Statviewtype.Length > 0 Then

                Dim odStatviewtype As clsStatviewtype_League

                For Each odStatviewtype In odResponseRoot.SiteKit.Statviewtype
                    ' Rows without a non-blank team_id are skipped. A row whose team_id is "  ",
                    ' for example, fails the Trim check and is not exported.
                    If odStatviewtype.team_id IsNot Nothing Then
                        If Not String.IsNullOrEmpty(odStatviewtype.team_id.Trim) Then
                            If sDivOrConf.Trim.ToLower = "div" Then
                                Me.ExportHTS.LeagueDivStandings.Add(odStatviewtype)
                            ElseIf sDivOrConf.Trim.ToLower = "conf" Then
                                Me.ExportHTS.LeagueConfStandings.Add(odStatviewtype)
                            End If
                        End If
                    End If
                Next
            End If

        End If
    End Function

    ''' <summary>
    ''' Fetches the team roster, then requests each player's season stats in turn before adding the
    ''' player to HomeRoster, so every exported roster entry carries whatever stats were found.
    ''' </summary>
    Private Async Function GetHomeRoster() As Task

        'http://lscluster.hockeytech.com/feed/index.php?feed=statviewfeed&view=roster&team_id=[[TEAMID]]&client_code=[[LEAGUE]]&key=[[KEY]]&fmt=json&callback=onRosterCb

        Dim sAPI_URL As String = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=roster&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en&team_id=[[TEAMID]]"
        sAPI_URL = sAPI_URL.Replace("[[KEY]]", sAPI_Key)
        sAPI_URL = sAPI_URL.Replace("[[LEAGUE]]", sLeague)
        sAPI_URL = sAPI_URL.Replace("[[TEAMID]]", sTeamID)
        Me.LOG("GetHomeRoster: Request from URL " & sAPI_URL.Replace("key=" & sAPI_Key, "key=****"))

        Dim sJSON As String = Await getJSONFromURL(sAPI_URL)
        If String.IsNullOrEmpty(sJSON) = True Then
            Me.LOG("Error getting JSON from URL")
            Exit Function
        End If

        Dim odResponseRoot As New clsResponseRoot_Roster

        ' Unlike the leader and standings calls, these settings ignore unknown members and skip
        ' serialization errors, so one malformed field does not discard the whole roster.
        Dim odJsonSerializerSettings As New Newtonsoft.Json.JsonSerializerSettings With {
                .Error = AddressOf HandleDeserializationError,
                .MissingMemberHandling = Newtonsoft.Json.MissingMemberHandling.Ignore
            }

        Try
            odResponseRoot = Newtonsoft.Json.JsonConvert.DeserializeObject(Of clsResponseRoot_Roster)(sJSON, odJsonSerializerSettings)
        Catch ex As Exception
            Me.LOG("Error parsing JSON: " & ex.Message)
        End Try

        If odResponseRoot IsNot Nothing AndAlso
           odResponseRoot.SiteKit IsNot Nothing AndAlso
           odResponseRoot.SiteKit.Roster IsNot Nothing Then

            If odResponseRoot.SiteKit.Roster.Length > 0 Then

                Dim asSVT() As clsStatviewtype_RosterPlayer = odResponseRoot.SiteKit.Roster
                Dim odRosterPlayer As clsStatviewtype_RosterPlayer
                Dim iCount As Integer = 0

                ' Players are processed one at a time with a 100 ms pause after each stats
                ' request. A roster of 30, for example, adds 30 requests and at least 3 seconds to
                ' the cycle.
                While iCount < asSVT.Length

                    odRosterPlayer = asSVT(iCount)

                    Me.LOG(" Process Stats for PlayerID " & odRosterPlayer.player_id)
                    Await GetPlayerStats(odRosterPlayer)
                    Await Task.Delay(100)

                    ' Builds the ID from the name followed by the player ID in brackets. For
                    ' example, name "A" with player_id "12" gives "A[12]".
                    odRosterPlayer.LaunchPadRosterId = odRosterPlayer.name & "[" & odRosterPlayer.player_id & "]"
                    ' The player is added even when GetPlayerStats found nothing, in which case
                    ' SeasonStats keeps whatever value it already had.
                    Me.ExportHTS.HomeRoster.Add(odRosterPlayer)

                    iCount += 1

                End While
            Else
                Me.LOG("Roster Count = 0")
            End If
        End If

    End Function

    ''' <summary>
    ''' Sets svt.SeasonStats in place from the player's most recent season stats. It returns without
    ''' sending a request when the player or its ID is missing.
    ''' </summary>
    Private Async Function GetPlayerStats(ByVal svt As clsStatviewtype_RosterPlayer) As Task

        ' for Player ID get
        ' https://lscluster.hockeytech.com/feed/?feed=modulekit&view=player&key=[[KEY]]&fmt=json&client_code=ahl&lang=en&player_id=264361&category=mostrecentseasonstats

        If svt Is Nothing OrElse String.IsNullOrEmpty(svt.player_id) Then Exit Function

        Dim sAPI_URL As String = "https://lscluster.hockeytech.com/feed/?feed=modulekit&view=player&key=[[KEY]]&fmt=json&client_code=[[LEAGUE]]&lang=en&player_id=[[PLAYERID]]&category=mostrecentseasonstats"
        sAPI_URL = sAPI_URL.Replace("[[KEY]]", sAPI_Key)
        sAPI_URL = sAPI_URL.Replace("[[LEAGUE]]", sLeague)
        ' The player ID is trimmed and lower-cased, like the other values substituted into URLs.
        sAPI_URL = sAPI_URL.Replace("[[PLAYERID]]", svt.player_id.Trim.ToLower)
        Me.LOG("GetPlayerStats: Request from URL " & sAPI_URL.Replace("key=" & sAPI_Key, "key=****"))

        Dim sJSON As String = Await getJSONFromURL(sAPI_URL)
        If String.IsNullOrEmpty(sJSON) = True Then
            Me.LOG("Error getting JSON from URL")
            Exit Function
        End If

        Dim odResponseRoot As New clsResponseRoot_SeasonStats

        Dim odJsonSerializerSettings As New Newtonsoft.Json.JsonSerializerSettings With {
                .Error = AddressOf HandleDeserializationError,
                .MissingMemberHandling = Newtonsoft.Json.MissingMemberHandling.Ignore
            }

        Try
            odResponseRoot = Newtonsoft.Json.JsonConvert.DeserializeObject(Of clsResponseRoot_SeasonStats)(sJSON, odJsonSerializerSettings)
        Catch ex As Exception
            Me.LOG("Error parsing JSON: " & ex.Message)
        End Try

        If odResponseRoot IsNot Nothing AndAlso
           odResponseRoot.SiteKit IsNot Nothing AndAlso
           odResponseRoot.SiteKit.Player IsNot Nothing Then
            ' SeasonStats is assigned only when the response contains a Player object.
            svt.SeasonStats = odResponseRoot.SiteKit.Player
        End If

    End Function

    '--- HTTP --------------------------------------------------------------------

    Private Async Function getJSONFromURL(ByVal API_URL As String) As Task(Of String)
        Try
            ' The fixed feed base is swapped for the FeedURL setting, so requests can be sent to
            ' another host. The swap only happens when the template starts with exactly this
            ' prefix, as every template here does.
            Dim oWebRequest As HttpWebRequest = DirectCast(WebRequest.Create(API_URL.Replace("https://lscluster.hockeytech.com/feed/", My.Settings.FeedURL)), HttpWebRequest)
            oWebRequest.Method = "GET"

            Try
                Using oWebResponse As HttpWebResponse = DirectCast(Await oWebRequest.GetResponseAsync(), HttpWebResponse)
                    ' A non-OK status is logged and falls through to the final empty return.
                    ' HttpWebRequest also raises WebException for most error statuses, and the
                    ' Catch below logs those.
                    If oWebResponse.StatusCode = HttpStatusCode.OK Then
                        Using oStream As IO.Stream = oWebResponse.GetResponseStream()
                            Using oStreamReader As New IO.StreamReader(oStream)
                                Dim sJSON As String = Await oStreamReader.ReadToEndAsync()
                                ' A blank body falls through to return String.Empty, so callers,
                                ' which test IsNullOrEmpty, treat it as a failure.
                                If sJSON IsNot Nothing AndAlso sJSON.Trim <> "" Then
                                    Return sJSON
                                End If
                            End Using
                        End Using
                    Else
                        Me.LOG("getJSONFromURL: StatusCode " & oWebResponse.StatusCode.ToString)
                    End If
                End Using
            Catch ex As Exception
                If ex.Message IsNot Nothing Then
                    Me.LOG("getJSONFromURL: " & ex.Message)
                End If
                Return String.Empty
            End Try
        Catch ex As Exception
            If ex.Message IsNot Nothing Then
                Me.LOG("getJSONFromURL: " & ex.Message)
            End If
            Return String.Empty
        End Try

        Return String.Empty
    End Function


End Class
