' Stand-in for the licence web service (SOAP 1.1, namespace http://webservice.wellanor.com), which
' can't be had here. It listens on 127.0.0.1 and refuses every request: checkLicense answers
' active = False and svcCustomer a failing resultCode.
Imports System.Net

''' <summary>
''' Main starts a background thread that answers each HTTP request on the port, then blocks forever.
''' Each request body is parsed as XML, and the local name of the first element in the service
''' namespace picks the reply; any other operation gets a SOAP Client fault.
''' </summary>
Public Module LicenceServiceStub

    Private Const ServiceNs As String = "http://webservice.wellanor.com"

    Sub Main(ByVal args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8731)
        Start(port)
        Console.WriteLine("Licence service stand-in on http://127.0.0.1:" & port & "/ (every request is refused)")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Starts answering on the port in the background and returns the listener.</summary>
    Public Function Start(ByVal port As Integer) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim worker As New Threading.Thread(Sub() Serve(listener)) With {.IsBackground = True}
        worker.Start()
        Return listener
    End Function

    Private Sub Serve(ByVal listener As HttpListener)
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As HttpListenerException
                Return
            End Try
            Dim request As String
            Using reader As New IO.StreamReader(context.Request.InputStream)
                request = reader.ReadToEnd()
            End Using
            Dim body = Text.Encoding.UTF8.GetBytes(Answer(request))
            context.Response.ContentType = "text/xml; charset=utf-8"
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        End While
    End Sub

    Private Function Answer(ByVal request As String) As String
        Dim operation = XDocument.Parse(request).Descendants().First(Function(e) e.Name.Namespace = ServiceNs).Name.LocalName
        Dim members As String
        Select Case operation
            Case "checkLicense"
                members = Result("http://checklicense.webservice.wellanor.com/xsd", "<x:active>false</x:active><x:comment>Licence refused</x:comment><x:resultCode>1</x:resultCode>")
            Case "svcCustomer"
                members = Result("http://customer.webservice.wellanor.com/xsd", "<x:comment>Request refused</x:comment><x:resultCode>1</x:resultCode>")
            Case Else
                Return Envelope("<soapenv:Fault><faultcode>soapenv:Client</faultcode><faultstring>Unknown operation " & operation & "</faultstring></soapenv:Fault>")
        End Select
        Return Envelope("<ns:" & operation & "Response xmlns:ns=""" & ServiceNs & """>" & members & "</ns:" & operation & "Response>")
    End Function

    Private Function Result(ByVal typeNs As String, ByVal members As String) As String
        Return "<ns:return xmlns:x=""" & typeNs & """>" & members & "</ns:return>"
    End Function

    Private Function Envelope(ByVal body As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/""><soapenv:Body>" & body & "</soapenv:Body></soapenv:Envelope>"
    End Function

End Module
