' Stand-in for the update web service that wsUS.UpdateService calls, which can't be reached
' from here. It answers the proxy's SOAP 1.1 RPC/encoded calls over HTTPS from a catalogue file
' (updates.txt beside this file shows its lines). PORT takes a web proxy's CONNECT requests and
' ends the caller's TLS with a certificate for the service's host, made and trusted on first start.
' Usage: mono UpdateServiceStub.exe [PORT [CATALOGUE]]

Module Program
    ''' <summary>
    ''' Reads the catalogue's password, update and message lines into lists, then listens on two
    ''' ports. The given loopback port takes proxy CONNECT requests, each handled on its own task. A
    ''' free port, found by briefly binding a loopback listener, carries the HttpListener that
    ''' parses each decrypted SOAP request. Serve runs on the main thread, one request at a time. It
    ''' checks the password argument, dispatches on the operation's element name, and answers with
    ''' an RPC/encoded envelope, or with a soap:Client fault and status 500 for any exception. The
    ''' certificate is loaded or made before either listener starts, so it exists before the first
    ''' tunnel.
    ''' </summary>
    Const EnvelopeFormat As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
        "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:soapenc=""http://schemas.xmlsoap.org/soap/encoding/"" " &
        "xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" &
        "<soap:Body{0}>{1}</soap:Body></soap:Envelope>"
    Const EncodingStyle As String = " soap:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/"""
    Const ServiceHost As String = "webservices.galdabex.com"

    Private Password As String
    Private ReadOnly Updates As New List(Of String())
    Private ReadOnly Messages As New List(Of String())

    Sub Main(args As String())
        Dim port As String = If(args.Length > 0, args(0), "8080")
        Dim catalogue As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "updates.txt"))
        For Each line As String In File.ReadAllLines(catalogue)
            If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
            Dim fields As String() = line.Split("|"c)
            Select Case fields(0)
                Case "password" : Password = fields(1)
                Case "update" : Updates.Add(fields)
                Case "message" : Messages.Add(fields)
            End Select
        Next

        Dim serviceCertificate As X509Certificate2 = Certificate()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim servicePort As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://+:" & servicePort & "/")
        listener.Start()
        Dim proxy As New TcpListener(IPAddress.Loopback, CInt(port))
        proxy.Start()
        Console.WriteLine("Update service stand-in listening on port " & port)
        Task.Run(Sub()
                     Do
                         Dim client As TcpClient = proxy.AcceptTcpClient()
                         Task.Run(Sub() Tunnel(client, servicePort, serviceCertificate))
                     Loop
                 End Sub)
        Do
            Serve(listener.GetContext())
        Loop
    End Sub

    ' A CONNECT to the service's host: the caller's TLS ends here and its requests go on, decrypted,
    ' to the HttpListener. Other requests are not served.
    Private Sub Tunnel(client As TcpClient, servicePort As Integer, serviceCertificate As X509Certificate2)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim head As New StreamReader(stream, Text.Encoding.ASCII)
            Dim requestLine As String = head.ReadLine()
            Do Until head.ReadLine() = ""
            Loop
            If Not requestLine Like "CONNECT *" Then Return
            Dim established As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
            stream.Write(established, 0, established.Length)
            Using tls As New SslStream(stream), service As New TcpClient("127.0.0.1", servicePort)
                tls.AuthenticateAsServer(serviceCertificate)
                Task.WaitAny(tls.CopyToAsync(service.GetStream()), service.GetStream().CopyToAsync(tls))
            End Using
        End Using
    End Sub

    ' The certificate for the service's host, made with openssl beside the stand-in on its first start
    ' and added to the trusted roots of this user's Mono (~/.config/.mono/new-certs/Trust).
    Private Function Certificate() As X509Certificate2
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim pfx As String = Path.Combine(folder, ServiceHost & ".pfx")
        If Not File.Exists(pfx) Then
            OpenSsl("req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=" & ServiceHost & " -addext subjectAltName=DNS:" & ServiceHost &
                " -addext basicConstraints=critical,CA:FALSE -keyout key.pem -out certificate.pem", folder)
            Dim trust As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "new-certs", "Trust")
            Dim hash As String = OpenSsl("x509 -hash -noout -in certificate.pem", folder).Trim()
            Dim index As Integer = 0
            Do While File.Exists(Path.Combine(trust, hash & "." & index))
                index += 1
            Loop
            Directory.CreateDirectory(trust)
            File.Copy(Path.Combine(folder, "certificate.pem"), Path.Combine(trust, hash & "." & index))
            ' Mono reads a PKCS#12 file only in the older 3DES form, not in OpenSSL 3's default.
            OpenSsl("pkcs12 -export -in certificate.pem -inkey key.pem -passout pass: -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1 -out " & ServiceHost & ".pfx", folder)
        End If
        Return New X509Certificate2(pfx, "")
    End Function

    Private Function OpenSsl(arguments As String, folder As String) As String
        Dim start As New ProcessStartInfo("openssl", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = folder}
        Using running As Process = Process.Start(start)
            Dim output As String = running.StandardOutput.ReadToEnd()
            running.WaitForExit()
            If running.ExitCode <> 0 Then Throw New InvalidOperationException("openssl " & arguments.Split(" "c)(0) & " failed.")
            Return output
        End Using
    End Function

    Private Sub Serve(context As HttpListenerContext)
        Dim status As Integer = 200
        Dim reply As String
        Try
            Dim operation As XElement = XDocument.Load(context.Request.InputStream).Root.Elements().Last().Elements().First()
            Dim method As String = operation.Name.LocalName
            Dim arguments As Dictionary(Of String, String) = operation.Elements().ToDictionary(Function(e) e.Name.LocalName, Function(e) e.Value)
            If arguments("p") <> Password Then Throw New UnauthorizedAccessException("Wrong password.")
            Dim resultType As String = "xsi:type=""xsd:string"""
            Dim result As String
            Select Case method
                Case "HelloWorld"
                    result = "Hello World"
                Case "GetUpdateByInstallerVer", "GetUpdateByMajMinRev", "GetUpdatesByMajMinRevSerial"
                    Dim update As String() = FindUpdate(arguments)
                    result = SecurityElement.Escape(If(update Is Nothing, "empty", String.Join("|", update, 1, 5)))
                Case "GetUpdateByInstallerVerXML", "GetUpdateByMajMinRevXML", "GetUpdatesByMajMinRevSerialXML"
                    Dim update As String() = FindUpdate(arguments)
                    Dim updates As XElement = <updates/>
                    If update IsNot Nothing Then updates.Add(<update code=<%= update(1) %> version=<%= update(2) %> name=<%= update(3) %> notes=<%= update(4) %> page=<%= update(5) %>/>)
                    result = SecurityElement.Escape(updates.ToString(SaveOptions.DisableFormatting))
                Case "GetMessages"
                    Dim items As String() = Messages.Where(Function(m) CInt(m(1)) = CInt(arguments("XMLProductCode")) AndAlso CInt(m(2)) > CInt(arguments("LastMessageID"))).
                        OrderBy(Function(m) CInt(m(2))).Select(Function(m) "<Item>" & SecurityElement.Escape(m(3)) & "</Item>").ToArray()
                    resultType = String.Format("xsi:type=""soapenc:Array"" soapenc:arrayType=""xsd:string[{0}]""", items.Length)
                    result = String.Concat(items)
                Case Else
                    Throw New NotSupportedException("Operation not served: " & method)
            End Select
            reply = String.Format(EnvelopeFormat, EncodingStyle, String.Format("<tns:{0}Response xmlns:tns=""{1}""><{0}Result {2}>{3}</{0}Result></tns:{0}Response>",
                method, operation.Name.NamespaceName, resultType, result))
        Catch ex As Exception
            status = 500
            reply = String.Format(EnvelopeFormat, "",
                "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>" & SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault>")
        End Try
        Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(reply)
        context.Response.StatusCode = status
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    ' The catalogue's update line for the caller's product with the highest version above the caller's,
    ' or Nothing. The version comes as InstallerVersion or as iMajor, iMinor and iRevision.
    Private Function FindUpdate(arguments As Dictionary(Of String, String)) As String()
        Dim code As Integer = CInt(arguments("XMLProductCode"))
        Dim current As Version = If(arguments.ContainsKey("InstallerVersion"), Version.Parse(arguments("InstallerVersion")),
            New Version(CInt(arguments("iMajor")), CInt(arguments("iMinor")), CInt(arguments("iRevision"))))
        Dim best As String() = Nothing
        For Each update As String() In Updates
            Dim offered As Version = Version.Parse(update(2))
            If CInt(update(1)) = code AndAlso offered > current AndAlso (best Is Nothing OrElse offered > Version.Parse(best(2))) Then best = update
        Next
        Return best
    End Function
End Module
