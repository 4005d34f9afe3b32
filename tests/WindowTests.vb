''' <summary>
''' Tests drive the polling window in-process through its controls, settings and log list, sharing
''' the Sandbox with the command-line tests. Opened puts values into the shared default settings
''' before the form is built, so its Load handler reads them exactly as it would read saved ones.
''' Timer ticks and awaited work only advance while Sandbox.PumpUntil runs the message loop, so each
''' test pumps until a log line or file shows the result. Values set here stay in that shared
''' settings object for later tests unless they are overwritten or reloaded.
''' </summary>
<Collection("Programs")>
Public Class WindowTests
    Private ReadOnly oSandbox As Sandbox
    ''' <summary>
    ''' This is the same instance the form reads and Save writes. Assignments stay in memory until
    ''' Save stores them.
    ''' </summary>
    Private ReadOnly oSettings As Global.HockeyTechCMD.My.MySettings = Global.HockeyTechCMD.My.MySettings.Default

    Public Sub New(sandbox As Sandbox)
        oSandbox = sandbox
        ' The window's awaits must resume on its own thread, as they do in the program.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
    End Sub

    ''' <summary>
    ''' The settings must be set before Show, because showing the form runs Load, which copies them
    ''' into the text boxes.
    ''' </summary>
    Private Function Opened(sAPIKey As String, sLeague As String, sTeamID As String) As frmMain
        oSettings.APIKey = sAPIKey
        oSettings.LeagueID = sLeague
        oSettings.TeamID = sTeamID
        Dim oForm As New frmMain()
        oForm.Show()
        Return oForm
    End Function

    Private Function Logged(oForm As frmMain, sMessage As String) As Boolean
        ' Matches a whole log entry exactly, not a prefix.
        Return oForm.lstLog.Items.Cast(Of String).Contains(sMessage)
    End Function

    <Fact>
    Public Sub LoadFillsTheSavedBoxesAndWaitsForTheMissingOne()
        Using oForm As frmMain = Opened("stubkey", "ohl", "")
            Assert.Equal("HockeyTech Polling " & GetType(frmMain).Assembly.GetName().Version.ToString, oForm.Text)
            Assert.Equal("stubkey", oForm.txtAPIKey.Text)
            Assert.Equal("ohl", oForm.txtLeague.Text)
            ' With the team ID empty, Load fills only the two saved boxes, prompts for the missing
            ' one and leaves polling stopped.
            Assert.Equal("", oForm.txtTeamID.Text)
            Assert.True(Logged(oForm, "Enter API Key, League and Team ID, then Save to begin polling."))
            Assert.Equal("Start", oForm.btnStopStart.Text)
            Assert.True(Directory.Exists(oSandbox.ExportFolder))
        End Using
    End Sub

    <Fact>
    Public Sub SaveStartsPollingAndACycleWritesTheExportOnlyWhenItChanged()
        Dim sExport As String = Path.Combine(oSandbox.ExportFolder, "ExportHockeyTech.xml")
        ' Removing any earlier export ensures the file read below was written by this cycle.
        If File.Exists(sExport) Then File.Delete(sExport)
        Using oForm As frmMain = Opened("", "", "")
            oForm.txtAPIKey.Text = "StubKey"
            oForm.txtLeague.Text = "OHL"
            oForm.txtTeamID.Text = "1"
            ' The key is typed in mixed case, and the lowercase check at the end shows it never
            ' reaches the export in any casing.
            oForm.btnSave.PerformClick()
            Assert.True(oForm.tmrPoll.Enabled)

            Sandbox.PumpUntil(Function() oForm.lstLog.Items.Cast(Of String).Any(Function(s) s.StartsWith("Poll cycle complete. Exported to ")), 60)
            Dim oExport As XElement = XDocument.Load(sExport).Root
            Assert.Equal("topscorers", oExport.Element("Parameters").Element("type").Value)
            For Each sSection As String In {"LeagueLeadersSkaters", "LeagueLeadersGoalies", "LeagueDivStandings", "LeagueConfStandings", "HomeRoster"}
                Assert.NotEmpty(oExport.Element(sSection).Elements())
            Next
            Assert.Equal(3, oExport.Element("HomeRoster").Descendants("SeasonStats").Count)
            Dim sWritten As String = File.ReadAllText(sExport)
            ' Content and timestamp are captured so the next cycle, which finds nothing changed,
            ' can be shown to leave both untouched and no .tmp file behind.
            Dim dtWritten As DateTime = File.GetLastWriteTime(sExport)

            Sandbox.PumpUntil(Function() Logged(oForm, "Poll cycle complete. No changes since last write; skipped."), 60)
            ' Stopping the timer keeps a further cycle from touching the file during the asserts.
            oForm.tmrPoll.Enabled = False
            Assert.Equal(sWritten, File.ReadAllText(sExport))
            Assert.Equal(dtWritten, File.GetLastWriteTime(sExport))
            Assert.False(File.Exists(sExport & ".tmp"))
            Assert.DoesNotContain("stubkey", sWritten.ToLower)
        End Using
    End Sub

    <Fact>
    Public Sub StopStartPausesAndSaveRefusesAPlaceholderTeam()
        Using oForm As frmMain = Opened("stubkey", "ohl", "1")
            ' With all three settings present, Load starts polling without needing Save.
            Assert.True(oForm.tmrPoll.Enabled)
            oForm.btnStopStart.PerformClick()
            Assert.False(oForm.tmrPoll.Enabled)
            Assert.Equal("Start", oForm.btnStopStart.Text)
            Assert.True(Logged(oForm, "Polling paused."))
            oForm.btnStopStart.PerformClick()
            Assert.True(oForm.tmrPoll.Enabled)
            Assert.Equal("Stop", oForm.btnStopStart.Text)

            ' Save still stores "####" (it is read back below) but stops polling and resets the
            ' button to Start.
            oForm.txtTeamID.Text = "####"
            oForm.btnSave.PerformClick()
            Assert.False(oForm.tmrPoll.Enabled)
            Assert.Equal("Start", oForm.btnStopStart.Text)
            oForm.btnClearLog.PerformClick()
            Assert.Empty(oForm.lstLog.Items)
        End Using

        ' What Save stored is read back from disk at the next start.
        oSettings.Reload()
        ' After Reload, the stored placeholder team ID also keeps the timer off at load.
        Using oForm As New frmMain()
            oForm.Show()
            Assert.Equal({"stubkey", "ohl", "####"}, {oForm.txtAPIKey.Text, oForm.txtLeague.Text, oForm.txtTeamID.Text})
            Assert.False(oForm.tmrPoll.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub OpenOutputDirRunsExplorerOnTheExportFolder()
        ' An explorer.exe of this test's own, first on PATH, records the folder it is given.
        Dim sBin As String = Path.Combine(oSandbox.Home, "bin")
        Dim sExplorer As String = Path.Combine(sBin, "explorer.exe")
        Directory.CreateDirectory(sBin)
        ' The script writes its first argument to a file next to itself. PATH is prepended with
        ' ':' so the lookup finds this script before any other.
        File.WriteAllText(sExplorer, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & sExplorer & ".args""" & vbLf)
        Process.Start("chmod", "+x " & sExplorer).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", sBin & ":" & Environment.GetEnvironmentVariable("PATH"))

        Using oForm As frmMain = Opened("", "", "")
            oForm.btnOpenDirectory.PerformClick()
            Sandbox.PumpUntil(Function() File.Exists(sExplorer & ".args"), 20)
            ' The shell redirect creates the file before echo writes to it, so the content is
            ' waited for separately.
            Sandbox.PumpUntil(Function() File.ReadAllText(sExplorer & ".args") = oSandbox.ExportFolder & vbLf, 5)
        End Using
    End Sub

    <Fact>
    Public Sub MinimizeGoesToTheTrayAndClosingAsksFirst()
        ' No Using here, because the form must stay alive after the "No" answer and is disposed
        ' only by "Yes".
        Dim oForm As frmMain = Opened("", "", "")
        oForm.WindowState = FormWindowState.Minimized
        ' Minimizing hides the window and leaves only the tray icon showing.
        Sandbox.PumpUntil(Function() Not oForm.Visible, 10)
        Assert.True(oForm.niHockeyTech.Visible)

        ' The confirmation is modal; a timer answers it from inside its message loop.
        For Each sAnswer As String In {"No", "Yes"}
            Dim sCaption As String = Nothing
            Using oAnswer As New Timer() With {.Interval = 200}
                AddHandler oAnswer.Tick, Sub()
                                             ' The confirmation is the one open form other than
                                             ' the window itself. Until it appears, the tick does
                                             ' nothing and tries again.
                                             Dim oBox As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot oForm)
                                             If oBox Is Nothing Then Return
                                             oAnswer.Stop()
                                             sCaption = oBox.Text
                                             ' Mnemonic ampersands are stripped so "&Yes" matches
                                             ' "Yes".
                                             oBox.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = sAnswer).PerformClick()
                                         End Sub
                oAnswer.Start()
                ' Close blocks inside the modal box's loop until the timer clicks an answer.
                oForm.Close()
            End Using
            Assert.Equal("Confirm Exit", sCaption)
            ' "No" cancels the close and leaves the form alive for the second pass. "Yes" disposes
            ' it.
            Assert.Equal(sAnswer = "Yes", oForm.IsDisposed)
        Next
    End Sub
End Class
