' Runs the update service stand-in (stubs/UpdateService) on a free port with the tests' own catalogue.
' One at a time, as the first to start makes the certificate that the others use.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StandIn
    Implements IDisposable

    Public ReadOnly Port As Integer
    Private ReadOnly Service As Process

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim catalogue As String = Path.GetTempFileName()
        File.WriteAllLines(catalogue, {
            "# tests' catalogue",
            "password|YOUR_SERVICE_PASSWORD",
            "update|12|1.0.0|Base|First|http://localhost/12/1.0.0",
            "update|12|2.1.0|Newest|Third|http://localhost/12/2.1.0",
            "update|12|2.0.0|Middle|Second|http://localhost/12/2.0.0",
            "update|7|9.0.0|Other|Other product|http://localhost/7/9.0.0",
            "message|12|5|Five",
            "message|12|1|One",
            "message|12|3|Three",
            "message|7|4|Other product"})
        Service = Mono("UpdateServiceStub.exe", Port & " """ & catalogue & """")
        For tries As Integer = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", Port)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(200)
            End Try
        Next
        Throw New TimeoutException("The stand-in does not answer.")
    End Sub

    ' Starts a program of the test's output folder under mono, its requests sent to the stand-in.
    Public Function Mono(program As String, arguments As String) As Process
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, program) & """ " & arguments)
        start.UseShellExecute = False
        start.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & Port
        Return Process.Start(start)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Service.Kill()
    End Sub
End Class
