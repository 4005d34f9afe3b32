''' <summary>
''' One home folder for the whole run: the programs' LocalAppData (export and log) and the window's
''' user settings land there, not in the user's own folders. Both programs ask the feed stand-in,
''' started here on a free port. Every test shares them, one at a time.
''' </summary>
Public Class Sandbox
    Public ReadOnly Home As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly ExportFolder As String = Path.Combine(Home, "ObraVia", "HockeyTech")

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Home)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Home)

        Dim oFreePort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oFreePort.Start()
        Dim iPort As Integer = CType(oFreePort.LocalEndpoint, Net.IPEndPoint).Port
        oFreePort.Stop()
        HockeyTechFeed.Feed.Start(iPort)
        Dim sFeedURL As String = "http://127.0.0.1:" & iPort & "/feed/"

        Dim sConfig As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HockeyTechCMD.exe.config")
        File.WriteAllText(sConfig, Text.RegularExpressions.Regex.Replace(File.ReadAllText(sConfig), "<value>.*</value>", "<value>" & sFeedURL & "</value>"))
        Global.HockeyTechCMD.My.MySettings.Default("FeedURL") = sFeedURL
    End Sub

    ''' <summary>
    ''' Runs HockeyTechCMD.exe as its users do, with one argument, and returns its log.
    ''' </summary>
    Public Function RunCommandLine(argument As String) As String
        Dim info As New ProcessStartInfo("mono", "HockeyTechCMD.exe """ & argument & """") With {
            .UseShellExecute = False,
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        }
        Using oProcess As Process = Process.Start(info)
            Assert.True(oProcess.WaitForExit(120000), "HockeyTechCMD did not finish")
        End Using
        Return File.ReadAllText(Path.Combine(ExportFolder, "HockeyTech.log"))
    End Function

    ''' <summary>
    ''' Runs the window's message loop, where its timer ticks and its awaits resume, until the
    ''' condition holds.
    ''' </summary>
    Public Shared Sub PumpUntil(condition As Func(Of Boolean), seconds As Integer)
        Dim oDeadline As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not condition()
            Assert.True(DateTime.Now < oDeadline, "timed out")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub
End Class

<CollectionDefinition("Programs")>
Public Class ProgramsCollection
    Implements ICollectionFixture(Of Sandbox)
End Class
