<Collection("Programs")>
Public Class WindowTests
    Private ReadOnly oSandbox As Sandbox
    Private ReadOnly oSettings As Global.HockeyTechCMD.My.MySettings = Global.HockeyTechCMD.My.MySettings.Default

    Public Sub New(sandbox As Sandbox)
        oSandbox = sandbox
        ' The window's awaits must resume on its own thread, as they do in the program.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
    End Sub

    <Fact>
    Public Sub LoadFillsTheSavedBoxesAndWaitsForTheMissingOne()
        oSettings.APIKey = "stubkey"
        oSettings.LeagueID = "ohl"
        oSettings.TeamID = ""
        Using oForm As New frmMain()
            oForm.Show()
            Assert.Equal("HockeyTech Polling " & GetType(frmMain).Assembly.GetName().Version.ToString, oForm.Text)
            Assert.Equal("stubkey", oForm.txtAPIKey.Text)
            Assert.Equal("ohl", oForm.txtLeague.Text)
            Assert.Equal("", oForm.txtTeamID.Text)
            Assert.Contains("Enter API Key, League and Team ID, then Save to begin polling.", oForm.lstLog.Items.Cast(Of String))
            Assert.Equal("Start", oForm.btnStopStart.Text)
            Assert.True(Directory.Exists(oSandbox.ExportFolder))
        End Using
    End Sub
End Class
