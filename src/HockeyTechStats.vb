''' <summary>
''' What the export holds: the request parameters and the lists that each fetch appends to.
''' </summary>
Public Class HockeyTechStats
    ''' <summary>
    ''' Set only from the leading-skaters response, so it stays Nothing when that request fails in a
    ''' cycle.
    ''' </summary>
    Public Parameters As clsParameters
    ''' <summary>
    ''' Each list starts empty, and RunPollCycle builds a fresh HockeyTechStats every cycle, so a
    ''' fetch that fails leaves its section empty instead of repeating older rows.
    ''' </summary>
    Public LeagueLeadersSkaters As New List(Of clsStatviewtype_Player)
    Public LeagueLeadersGoalies As New List(Of clsStatviewtype_Player)
    ''' <summary>
    ''' Division and conference standings share one row type, and LeagueStandings picks the list by
    ''' its argument.
    ''' </summary>
    Public LeagueDivStandings As New List(Of clsStatviewtype_League)
    Public LeagueConfStandings As New List(Of clsStatviewtype_League)
    Public HomeRoster As New List(Of clsStatviewtype_RosterPlayer)
End Class

#Region "Feed responses"
Public Class clsResponseRoot_Leaders
    Public SiteKit As clsSiteKit_Leaders
End Class
Public Class clsSiteKit_Leaders
    Public Parameters As clsParameters
    ''' <summary>
    ''' The feed may omit this array, so callers check it for Nothing and zero length before copying
    ''' rows.
    ''' </summary>
    Public Statviewtype() As clsStatviewtype_Player
End Class

Public Class clsResponseRoot_League
    Public SiteKit As clsSiteKit_League
End Class
Public Class clsSiteKit_League
    Public Statviewtype() As clsStatviewtype_League
End Class

Public Class clsResponseRoot_Roster
    Public SiteKit As clsSiteKit_Roster
End Class
Public Class clsSiteKit_Roster
    Public Roster() As clsStatviewtype_RosterPlayer
End Class

Public Class clsResponseRoot_SeasonStats
    Public SiteKit As clsSiteKit_SeasonStats
End Class
Public Class clsSiteKit_SeasonStats
    ''' <summary>
    ''' A single object rather than an array, which GetPlayerStats copies into the roster player's
    ''' SeasonStats.
    ''' </summary>
    Public Player As clsSeasonStats
End Class
#End Region

#Region "Rows (the feed sends numbers as text)"
''' <summary>
''' The parameters the feed echoes; the key is never among them.
''' </summary>
Public Class clsParameters
    ''' <summary>
    ''' There is no key field, and unmatched JSON members are ignored, so the exported parameters
    ''' never include the API key.
    ''' </summary>
    Public feed As String
    Public view As String
    Public type As String
    Public client_code As String
    Public lang As String
    Public stat As String
    Public sort As String
    Public limit As String
End Class

''' <summary>
''' A skater or a goalie of the league leaders.
''' </summary>
Public Class clsStatviewtype_Player
    Public player_id As String
    Public name As String
    Public jersey_number As String
    Public position As String
    Public team_id As String
    Public team_code As String
    Public games_played As String
    Public goals As String
    Public assists As String
    Public points As String
    Public wins As String
    Public losses As String
    ''' <summary>
    ''' One class serves both skaters and goalies, so the fields that a row's feed does not send
    ''' stay Nothing.
    ''' </summary>
    Public gaa As String
    Public save_percentage As String
End Class

''' <summary>
''' A standings row; heading rows come with an empty team_id.
''' </summary>
Public Class clsStatviewtype_League
    ''' <summary>
    ''' Rows whose team_id is Nothing or blank are dropped before export.
    ''' </summary>
    Public team_id As String
    Public name As String
    Public team_code As String
    Public games_played As String
    Public wins As String
    Public losses As String
    Public ot_losses As String
    Public points As String
End Class

Public Class clsStatviewtype_RosterPlayer
    Public player_id As String
    Public name As String
    Public jersey_number As String
    Public position As String
    ''' <summary>
    ''' Not read from the feed; GetHomeRoster builds it as name followed by player_id in square
    ''' brackets.
    ''' </summary>
    Public LaunchPadRosterId As String
    ''' <summary>
    ''' Left Nothing when the player's stats request or its parsing fails.
    ''' </summary>
    Public SeasonStats As clsSeasonStats
End Class

Public Class clsSeasonStats
    Public season_name As String
    Public games_played As String
    Public goals As String
    Public assists As String
    Public points As String
    Public wins As String
    Public losses As String
    Public gaa As String
    Public save_percentage As String
End Class
#End Region
