' Client-side proxy that turns ordinary method calls into SOAP RPC requests against the remote
' update service. Each remote operation appears as a blocking method plus a Begin/End pair. All
' three hand the arguments to the base class's Invoke or BeginInvoke under the operation's name
' and cast the first returned value back to the declared type. The endpoint address set in the
' constructor is the only state the class adds, and every call made through an instance shares it.
' Module1 uses only the blocking GetUpdateByInstallerVer call and disposes the instance right
' after.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsUS
    
    '''<remarks/>
    <System.Web.Services.WebServiceBindingAttribute(Name:="UpdateServiceSoap", [Namespace]:="http://webservices.galdabex.com/UpdateService"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        Public Sub New()
            ' The base constructor must run first so the inherited protocol settings exist before
            ' Url is assigned.
            MyBase.New
            ' Every instance starts at this fixed HTTPS endpoint; a caller can overwrite Url
            ' before the first call to reach a different server.
            Me.Url = "https://webservices.galdabex.com/20/UpdateService/UpdateService.asmx"
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://webservices.galdabex.com/UpdateService/HelloWorld", RequestNamespace:="http://webservices.galdabex.com/UpdateService", ResponseNamespace:="http://webservices.galdabex.com/UpdateService")>  _
        Public Function HelloWorld(ByVal p As String) As String
            ' Invoke finds this method's SOAP attributes by the name passed, so the string must
            ' match the method name exactly. Arguments are serialized in array order, and the
            ' reply's return value arrives at index 0.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object() {p})
            ' A Nothing return value from the service stays Nothing after the cast, so callers
            ' must check for it.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginHelloWorld(ByVal p As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Sends the same request without blocking the caller. The callback runs when the reply
            ' arrives, and asyncState comes back on the returned IAsyncResult for the callback to
            ' use.
            Return Me.BeginInvoke("HelloWorld", New Object() {p}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndHelloWorld(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke must receive the IAsyncResult from the matching Begin call on this
            ' instance. It waits if the reply has not yet arrived, and rethrows any failure raised
            ' by the request.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://webservices.galdabex.com/UpdateService/GetUpdateByMajMinRev", RequestNamespace:="http://webservices.galdabex.com/UpdateService", ResponseNamespace:="http://webservices.galdabex.com/UpdateService")>  _
        Public Function GetUpdateByMajMinRev(ByVal XMLProductCode As Integer, ByVal iMajor As Integer, ByVal iMinor As Integer, ByVal iRevision As Integer, ByVal p As String) As String
            ' Five values are sent in this order: product code, the three version parts, then p.
            ' Because RPC parameters are matched by position, swapping two entries silently
            ' changes which SOAP parameter each value fills.
            Dim results() As Object = Me.Invoke("GetUpdateByMajMinRev", New Object() {XMLProductCode, iMajor, iMinor, iRevision, p})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginGetUpdateByMajMinRev(ByVal XMLProductCode As Integer, ByVal iMajor As Integer, ByVal iMinor As Integer, ByVal iRevision As Integer, ByVal p As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Argument array must stay identical in content and order to the blocking call above,
            ' or the asynchronous form sends a different request.
            Return Me.BeginInvoke("GetUpdateByMajMinRev", New Object() {XMLProductCode, iMajor, iMinor, iRevision, p}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetUpdateByMajMinRev(ByVal asyncResult As System.IAsyncResult) As String
            ' Same result handling as the blocking call: element 0 of the decoded reply, cast to
            ' String.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://webservices.galdabex.com/UpdateService/GetUpdateByMajMinRevXML", RequestNamespace:="http://webservices.galdabex.com/UpdateService", ResponseNamespace:="http://webservices.galdabex.com/UpdateService")>  _
        Public Function GetUpdateByMajMinRevXML(ByVal XMLProductCode As Integer, ByVal iMajor As Integer, ByVal iMinor As Integer, ByVal iRevision As Integer, ByVal p As String) As String
            ' Same signature and argument order as GetUpdateByMajMinRev; only the operation name
            ' differs, and the reply is still handed back as a plain String for the caller to
            ' parse.
            Dim results() As Object = Me.Invoke("GetUpdateByMajMinRevXML", New Object() {XMLProductCode, iMajor, iMinor, iRevision, p})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginGetUpdateByMajMinRevXML(ByVal XMLProductCode As Integer, ByVal iMajor As Integer, ByVal iMinor As Integer, ByVal iRevision As Integer, ByVal p As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the XML variant without blocking; pair it with EndGetUpdateByMajMinRevXML,
            ' not the non-XML End method.
            Return Me.BeginInvoke("GetUpdateByMajMinRevXML", New Object() {XMLProductCode, iMajor, iMinor, iRevision, p}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetUpdateByMajMinRevXML(ByVal asyncResult As System.IAsyncResult) As String
            ' Waits for and unwraps the reply started by BeginGetUpdateByMajMinRevXML.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://webservices.galdabex.com/UpdateService/GetUpdateByInstallerVerXML", RequestNamespace:="http://webservices.galdabex.com/UpdateService", ResponseNamespace:="http://webservices.galdabex.com/UpdateService")>  _
        Public Function GetUpdateByInstallerVerXML(ByVal XMLProductCode As Integer, ByVal InstallerVersion As String, ByVal p As String) As String
            ' The installer version travels as a string rather than separate integer parts, so the
            ' service, not this proxy, decides how to interpret its format.
            Dim results() As Object = Me.Invoke("GetUpdateByInstallerVerXML", New Object() {XMLProductCode, InstallerVersion, p})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginGetUpdateByInstallerVerXML(ByVal XMLProductCode As Integer, ByVal InstallerVersion As String, ByVal p As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Asynchronous form of the installer-version XML query, with the same three arguments
            ' in the same order.
            Return Me.BeginInvoke("GetUpdateByInstallerVerXML", New Object() {XMLProductCode, InstallerVersion, p}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetUpdateByInstallerVerXML(ByVal asyncResult As System.IAsyncResult) As String
            ' Returns element 0 of the reply as String, or rethrows the request's failure.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://webservices.galdabex.com/UpdateService/GetUpdateByInstallerVer", RequestNamespace:="http://webservices.galdabex.com/UpdateService", ResponseNamespace:="http://webservices.galdabex.com/UpdateService")>  _
        Public Function GetUpdateByInstallerVer(ByVal XMLProductCode As Integer, ByVal InstallerVersion As String, ByVal p As String) As String
            ' This is the operation Main calls. The string it returns is the text Main checks for
            ' emptiness, splits on pipes, and reads the fifth field of as a link.
            Dim results() As Object = Me.Invoke("GetUpdateByInstallerVer", New Object() {XMLProductCode, InstallerVersion, p})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginGetUpdateByInstallerVer(ByVal XMLProductCode As Integer, ByVal InstallerVersion As String, ByVal p As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Non-blocking form of the installer-version query; the callback receives the
            ' IAsyncResult to pass to EndGetUpdateByInstallerVer.
            Return Me.BeginInvoke("GetUpdateByInstallerVer", New Object() {XMLProductCode, InstallerVersion, p}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetUpdateByInstallerVer(ByVal asyncResult As System.IAsyncResult) As String
            ' Blocks until the matching request completes, then casts its first result to String.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://webservices.galdabex.com/UpdateService/GetUpdatesByMajMinRevSerialXML", RequestNamespace:="http://webservices.galdabex.com/UpdateService", ResponseNamespace:="http://webservices.galdabex.com/UpdateService")>  _
        Public Function GetUpdatesByMajMinRevSerialXML(ByVal XMLProductCode As Integer, ByVal iMajor As Integer, ByVal iMinor As Integer, ByVal iRevision As Integer, ByVal SerialNum As String, ByVal p As String) As String
            ' Adds SerialNum as the fifth argument, ahead of p, so this operation takes six values
            ' where the Maj/Min/Rev queries take five.
            Dim results() As Object = Me.Invoke("GetUpdatesByMajMinRevSerialXML", New Object() {XMLProductCode, iMajor, iMinor, iRevision, SerialNum, p})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginGetUpdatesByMajMinRevSerialXML(ByVal XMLProductCode As Integer, ByVal iMajor As Integer, ByVal iMinor As Integer, ByVal iRevision As Integer, ByVal SerialNum As String, ByVal p As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same six arguments in the same order as the blocking XML serial query.
            Return Me.BeginInvoke("GetUpdatesByMajMinRevSerialXML", New Object() {XMLProductCode, iMajor, iMinor, iRevision, SerialNum, p}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetUpdatesByMajMinRevSerialXML(ByVal asyncResult As System.IAsyncResult) As String
            ' Unwraps element 0 of the reply as String.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://webservices.galdabex.com/UpdateService/GetUpdatesByMajMinRevSerial", RequestNamespace:="http://webservices.galdabex.com/UpdateService", ResponseNamespace:="http://webservices.galdabex.com/UpdateService")>  _
        Public Function GetUpdatesByMajMinRevSerial(ByVal XMLProductCode As Integer, ByVal iMajor As Integer, ByVal iMinor As Integer, ByVal iRevision As Integer, ByVal SerialNum As String, ByVal p As String) As String
            ' Non-XML counterpart of the serial query, with the identical six-argument order.
            Dim results() As Object = Me.Invoke("GetUpdatesByMajMinRevSerial", New Object() {XMLProductCode, iMajor, iMinor, iRevision, SerialNum, p})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginGetUpdatesByMajMinRevSerial(ByVal XMLProductCode As Integer, ByVal iMajor As Integer, ByVal iMinor As Integer, ByVal iRevision As Integer, ByVal SerialNum As String, ByVal p As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begins the serial query asynchronously; the IAsyncResult must later go to
            ' EndGetUpdatesByMajMinRevSerial.
            Return Me.BeginInvoke("GetUpdatesByMajMinRevSerial", New Object() {XMLProductCode, iMajor, iMinor, iRevision, SerialNum, p}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetUpdatesByMajMinRevSerial(ByVal asyncResult As System.IAsyncResult) As String
            ' Waits if needed, rethrows any request failure, and returns the first result as
            ' String.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://webservices.galdabex.com/UpdateService/GetMessages", RequestNamespace:="http://webservices.galdabex.com/UpdateService", ResponseNamespace:="http://webservices.galdabex.com/UpdateService")>  _
        Public Function GetMessages(ByVal XMLProductCode As Integer, ByVal LastMessageID As Integer, ByVal p As String) As String()
            ' LastMessageID is sent alongside the product code. Unlike every other operation here,
            ' the reply is cast to a String array, so a reply of another shape fails with a cast
            ' error in this method rather than in the caller.
            Dim results() As Object = Me.Invoke("GetMessages", New Object() {XMLProductCode, LastMessageID, p})
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Function BeginGetMessages(ByVal XMLProductCode As Integer, ByVal LastMessageID As Integer, ByVal p As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Asynchronous form of GetMessages with the same three arguments.
            Return Me.BeginInvoke("GetMessages", New Object() {XMLProductCode, LastMessageID, p}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetMessages(ByVal asyncResult As System.IAsyncResult) As String()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Casts to a String array to match GetMessages; a Nothing reply stays Nothing.
            Return CType(results(0),String())
        End Function
    End Class
End Namespace
