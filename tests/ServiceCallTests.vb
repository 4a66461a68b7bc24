' The proxy's calls of the update web service, answered by the stand-in from the tests' catalogue.
Public Class ServiceCallTests
    Implements IClassFixture(Of StandIn)

    Const Password As String = "YOUR_SERVICE_PASSWORD"
    ''' <summary>
    ''' This is the catalogue's 2.1.0 line without its leading "update" field, as the stub joins
    ''' fields one to five.
    ''' </summary>
    Const Newest As String = "12|2.1.0|Newest|Third|http://localhost/12/2.1.0"
    Const NewestXml As String = "<updates><update code=""12"" version=""2.1.0"" name=""Newest"" notes=""Third"" page=""http://localhost/12/2.1.0"" /></updates>"

    Private ReadOnly Service As New wsUS.UpdateService()

    Public Sub New(standIn As StandIn)
        ' Calls go through the StandIn's CONNECT port, where the HTTPS traffic is decrypted and
        ' answered.
        Service.Proxy = New WebProxy("127.0.0.1", standIn.Port)
    End Sub

    <Fact>
    Public Sub SaysHelloAndFaultsOnAWrongPassword()
        Assert.Equal("Hello World", Service.HelloWorld(Password))
        Assert.ThrowsAny(Of SoapException)(Function() Service.HelloWorld("wrong"))
    End Sub

    <Fact>
    Public Sub FindsTheNewestUpdateByMajorMinorRevision()
        ' The version given lies below both 2.0.0 and 2.1.0. The higher one is expected, even
        ' though 2.0.0 comes later in the catalogue.
        Assert.Equal(Newest, Service.GetUpdateByMajMinRev(12, 1, 5, 0, Password))
        Assert.Equal(NewestXml, Service.GetUpdateByMajMinRevXML(12, 1, 5, 0, Password))
    End Sub

    <Fact>
    Public Sub FindsTheUpdateForASerialNumber()
        Assert.Equal(Newest, Service.GetUpdatesByMajMinRevSerial(12, 1, 0, 0, "A-1", Password))
        Assert.Equal(NewestXml, Service.GetUpdatesByMajMinRevSerialXML(12, 1, 0, 0, "A-1", Password))
    End Sub

    <Fact>
    Public Sub FindsTheUpdateForAnInstallerVersionAsXml()
        ' Installer version 2.0.0 equals the Middle update, so only 2.1.0 is strictly higher.
        Assert.Equal(NewestXml, Service.GetUpdateByInstallerVerXML(12, "2.0.0", Password))
    End Sub

    <Fact>
    Public Sub ListsTheMessagesAfterTheLastOneSeen()
        Dim pending As IAsyncResult = Service.BeginGetMessages(12, 2, Password, Nothing, Nothing)
        ' Product 12's messages with an id above 2 are 3 and 5. They come ordered by id, although
        ' the catalogue lists 5 first. Product 7's message 4 is left out.
        Assert.Equal({"Three", "Five"}, Service.EndGetMessages(pending))
    End Sub
End Class
