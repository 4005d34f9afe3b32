<Collection("Programs")>
Public Class CommandLineTests
    Private ReadOnly oSandbox As Sandbox
    Private ReadOnly sExport As String

    Public Sub New(sandbox As Sandbox)
        oSandbox = sandbox
        sExport = Path.Combine(sandbox.ExportFolder, "ExportHockeyTech.xml")
        If File.Exists(sExport) Then File.Delete(sExport)
    End Sub

    <Fact>
    Public Sub BadInputIsLoggedAndNothingIsExported()
        Assert.Contains("Could not find properly formatted ARG", oSandbox.RunCommandLine("KEY ohl 8"))
        Dim sLog As String = oSandbox.RunCommandLine("KEY,,8")
        Assert.Contains("ARG(1) : League was NULL or could not be found", sLog)
        Assert.DoesNotContain("Could not find properly formatted ARG", sLog)
        Assert.False(File.Exists(sExport))
    End Sub
End Class
