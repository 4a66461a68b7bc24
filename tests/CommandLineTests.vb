' The program's job: "code|version" on its command line, answered by a window.
Public Class CommandLineTests
    Implements IClassFixture(Of StandIn)

    Private ReadOnly Service As StandIn

    Public Sub New(service As StandIn)
        Me.Service = service
    End Sub

    Private Function ShowsWindow(argument As String, title As String) As Boolean
        ' The argument is wrapped in quotes so that "12|1.0.0" reaches the program as one
        ' argument. The program's service calls reach the StandIn because Mono sets http_proxy to
        ' its port.
        Dim program As Process = Service.Mono("GaldaBexUpdateService.exe", """" & argument & """")
        Try
            ' With --sync, xdotool waits until a window whose whole name matches the title
            ' appears. timeout ends that wait after 30 seconds with a non-zero exit code.
            Dim search As New ProcessStartInfo("timeout", "30 xdotool search --sync --name ""^" & title & "$""")
            search.UseShellExecute = False
            search.RedirectStandardOutput = True
            Dim xdotool As Process = Process.Start(search)
            Dim found As String = xdotool.StandardOutput.ReadToEnd()
            xdotool.WaitForExit()
            Return xdotool.ExitCode = 0 AndAlso found.Trim() <> ""
        Finally
            ' The program is killed whether or not the window was found, so the next call starts a
            ' fresh process.
            If Not program.HasExited Then program.Kill()
        End Try
    End Function

    <Fact>
    Public Sub ShowsWhetherAnUpdateIsAvailable()
        ' In the tests' catalogue, product 12's highest update is 2.1.0. Version 1.0.0 lies below
        ' it, so an update is offered. Version 2.1.0 equals it, and the stub offers only strictly
        ' higher versions.
        Assert.True(ShowsWindow("12|1.0.0", "Update Available"))
        Assert.True(ShowsWindow("12|2.1.0", "No Updates Available"))
    End Sub

    <Fact>
    Public Sub EndsQuietlyWithoutCodeAndVersion()
        ' An empty argument, and a product code with no version, must each end the process within
        ' 30 seconds rather than leave it waiting with a window.
        For Each argument As String In {"", "12"}
            Dim program As Process = Service.Mono("GaldaBexUpdateService.exe", argument)
            Dim ended As Boolean = program.WaitForExit(30000)
            If Not ended Then program.Kill()
            Assert.True(ended, "No window expected for """ & argument & """")
        Next
    End Sub
End Class
