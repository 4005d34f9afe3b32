' Stand-in for the HockeyTech modulekit feed, which these machines cannot reach. It serves the small
' league in league.json beside it on http://127.0.0.1:PORT/feed/ and computes each answer from the
' query string, as {"SiteKit": {...}}. Start: mono HockeyTechFeed.exe PORT, then point the programs'
' FeedURL setting at that address.
Public Module Feed
    Private ReadOnly oLeague As JObject = JObject.Parse(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "league.json")))

    Sub Main(args As String())
        Start(Integer.Parse(args(0)))
        Console.WriteLine("HockeyTech feed stand-in on http://127.0.0.1:" & args(0) & "/feed/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts listening and answers each request on a background thread.
    ''' </summary>
    Public Sub Start(port As Integer)
        Dim oListener As New HttpListener()
        oListener.Prefixes.Add("http://127.0.0.1:" & port & "/feed/")
        oListener.Start()
        Dim oThread As New Threading.Thread(Sub()
                                                While True
                                                    Answer(oListener.GetContext())
                                                End While
                                            End Sub) With {.IsBackground = True}
        oThread.Start()
    End Sub

    Private Sub Answer(oContext As HttpListenerContext)
        Dim oQuery As Specialized.NameValueCollection = oContext.Request.QueryString
        Dim sBody As String = ""
        ' A key or league that the data does not hold is refused, as the feed does.
        If oLeague("keys").Values(Of String).Contains(oQuery("key")) AndAlso oQuery("client_code") = CStr(oLeague("client_code")) Then
            sBody = New JObject(New JProperty("SiteKit", SiteKit(oQuery))).ToString()
        Else
            oContext.Response.StatusCode = 403
        End If
        Dim abBody As Byte() = Text.Encoding.UTF8.GetBytes(sBody)
        oContext.Response.ContentType = "application/json"
        oContext.Response.OutputStream.Write(abBody, 0, abBody.Length)
        oContext.Response.Close()
    End Sub

    Private Function SiteKit(oQuery As Specialized.NameValueCollection) As JObject
        ' Parameters echoes the request, all but the key.
        Dim oParameters As New JObject()
        For Each sName As String In oQuery.AllKeys.Where(Function(s) s <> "key")
            oParameters(sName) = oQuery(sName)
        Next
        Dim oSiteKit As New JObject(New JProperty("Parameters", oParameters))
        Dim oPlayers As IEnumerable(Of JObject) = oLeague("players").Children(Of JObject).Select(AddressOf PlayerRow)
        Dim oTeams As IEnumerable(Of JObject) = oLeague("teams").Children(Of JObject).Select(AddressOf TeamRow)
        Dim iLimit As Integer
        If Not Integer.TryParse(oQuery("limit"), iLimit) Then iLimit = Integer.MaxValue

        Select Case oQuery("view") & "/" & oQuery("type")
            Case "statviewtype/topscorers"
                oSiteKit("Statviewtype") = New JArray(oPlayers.Where(Function(p) CStr(p("position")) <> "G").OrderByDescending(Function(p) CInt(p("points"))).Take(iLimit))
            Case "statviewtype/topgoalies"
                oSiteKit("Statviewtype") = New JArray(oPlayers.Where(Function(p) CStr(p("position")) = "G").OrderBy(Function(p) Double.Parse(CStr(p("gaa")), Globalization.CultureInfo.InvariantCulture)).Take(iLimit))
            Case "statviewtype/standings"
                ' Each division or conference is led by a heading row with an empty team_id.
                Dim sGroup As String = If(oQuery("stat") = "division", "division", "conference")
                Dim oRows As New JArray()
                For Each oGroup In oTeams.GroupBy(Function(t) CStr(t(sGroup)))
                    oRows.Add(New JObject(New JProperty("team_id", ""), New JProperty("name", oGroup.Key)))
                    For Each oTeam In oGroup.OrderByDescending(Function(t) CInt(t("points")))
                        oRows.Add(oTeam)
                    Next
                Next
                oSiteKit("Statviewtype") = oRows
            Case "roster/"
                oSiteKit("Roster") = New JArray(oPlayers.Where(Function(p) CStr(p("team_id")) = oQuery("team_id")))
            Case "player/"
                oSiteKit("Player") = oPlayers.FirstOrDefault(Function(p) CStr(p("player_id")) = oQuery("player_id"))
        End Select
        Return oSiteKit
    End Function

    ' A player with the team's code, the season and the points the feed works out, numbers as text.
    Private Function PlayerRow(oPlayer As JObject) As JObject
        Dim oRow As JObject = CType(oPlayer.DeepClone(), JObject)
        oRow("team_code") = oLeague("teams").Children(Of JObject).First(Function(t) CStr(t("team_id")) = CStr(oPlayer("team_id")))("team_code")
        oRow("season_name") = oLeague("season_name")
        oRow("points") = (CInt(oPlayer("goals")) + CInt(oPlayer("assists"))).ToString()
        Return oRow
    End Function

    ' A team with its games and points: two for a win, one for an overtime loss.
    Private Function TeamRow(oTeam As JObject) As JObject
        Dim oRow As JObject = CType(oTeam.DeepClone(), JObject)
        oRow("games_played") = (CInt(oTeam("wins")) + CInt(oTeam("losses")) + CInt(oTeam("ot_losses"))).ToString()
        oRow("points") = (2 * CInt(oTeam("wins")) + CInt(oTeam("ot_losses"))).ToString()
        Return oRow
    End Function
End Module
