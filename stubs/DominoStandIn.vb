''' <summary>
''' Stand-in for the Domino web server that the monitor talks to; the real one can't be had here.
''' It serves, from the data folder named on the command line: the login (/names.nsf?login) and
''' the two SOAP web services (monitor client and updates) over HTTPS on port 443, and the tone
''' pages (/tones/TAG.latest.html) over HTTP on port 80, all on localhost.
''' Data folder: users.txt (a line "userid:password" a user), departments.xml (DEPTINFO and
''' SUBSCRIPTIONINFO elements, a subscription's USER naming whose it is), news.xml (NEWS),
''' version.xml (VERSIONUPDATE of the newest VERSION) and tones/TAG.txt (the tone's last time).
''' </summary>
Public Module DominoStandIn
    Private datafolder As String
    'session id and token -> user id of each session that the login issued
    Private ReadOnly sessions As New Hashtable
    Private Const SessionCookie As String = "DomAuthSessId"
    Private Const TokenCookie As String = "LtpaToken"
    Private Const Soapenv As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const Soapenc As String = "http://schemas.xmlsoap.org/soap/encoding/"
    Private Const Xsi As String = "http://www.w3.org/2001/XMLSchema-instance"

    Sub Main(ByVal args() As String)
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: DominoStandIn.exe DATAFOLDER")
            Environment.Exit(2)
        End If
        Start(args(0))
        Console.WriteLine("Stand-in server on https://localhost/ and http://localhost/, data from " & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    'Starts serving the data folder on both listeners; returns at once.
    Public Sub Start(ByVal folder As String)
        datafolder = folder
        For Each prefix As String In New String() {"https://localhost:443/", "http://localhost:80/"}
            Dim listener As New HttpListener
            listener.Prefixes.Add(prefix)
            listener.Start()
            Dim worker As New Threading.Thread(Sub() Serve(listener))
            worker.IsBackground = True
            worker.Start()
        Next
    End Sub

    Private Sub Serve(ByVal listener As HttpListener)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Answer(context))
        Loop
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Dim path As String = request.Url.AbsolutePath.ToLowerInvariant
        Dim query As String = request.Url.Query.ToLowerInvariant
        Dim body As String = New StreamReader(request.InputStream, Text.Encoding.UTF8).ReadToEnd
        Dim status As Integer = 200
        Dim reply As String
        Try
            If request.IsSecureConnection AndAlso request.HttpMethod = "POST" AndAlso path = "/names.nsf" AndAlso query = "?login" Then
                reply = Login(body, context.Response)
            ElseIf request.IsSecureConnection AndAlso request.HttpMethod = "POST" AndAlso path = "/sscomms.nsf/monitorclient" AndAlso query = "?openwebservice" Then
                reply = MonitorClient(SessionUser(request), body)
            ElseIf request.IsSecureConnection AndAlso request.HttpMethod = "POST" AndAlso path = "/sscomms.nsf/getupdates" AndAlso query = "?openwebservice" Then
                reply = Updates(SessionUser(request), body, status)
            ElseIf Not request.IsSecureConnection AndAlso request.HttpMethod = "GET" AndAlso path.StartsWith("/tones/") AndAlso path.EndsWith(".latest.html") Then
                reply = Tone(request.Url.AbsolutePath.Substring(7, request.Url.AbsolutePath.Length - 19), status)
            Else
                status = 404
                reply = "<html><body>Not found</body></html>"
            End If
        Catch ex As Exception
            status = 500
            reply = "<html><body>" & Security.SecurityElement.Escape(ex.Message) & "</body></html>"
        End Try
        Console.WriteLine(request.HttpMethod & " " & request.Url.PathAndQuery & " " & status)
        context.Response.StatusCode = status
        context.Response.ContentType = If(reply.StartsWith("<?xml"), "text/xml; charset=utf-8", "text/html; charset=utf-8")
        Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(reply)
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    'A known pair gets a fresh random session id and token in two cookies; anything else only gets a page.
    Private Function Login(ByVal body As String, ByVal response As HttpListenerResponse) As String
        Dim form As New Hashtable
        For Each pair As String In body.Split("&"c)
            Dim parts As String() = pair.Split("="c)
            If parts.Length = 2 Then form(Uri.UnescapeDataString(parts(0))) = Uri.UnescapeDataString(parts(1).Replace("+", " "))
        Next
        Dim userid As String = form("Username")
        Dim users As String = Path.Combine(datafolder, "users.txt")
        ' The user id and password must match a plain "userid:password" line in users.txt exactly.
        ' Domino instead checks the person's Internet password in its directory.
        If userid <> "" AndAlso File.Exists(users) AndAlso File.ReadAllLines(users).Contains(userid & ":" & form("password")) Then
            Dim random(15) As Byte
            Using generator As New Security.Cryptography.RNGCryptoServiceProvider
                generator.GetBytes(random)
            End Using
            Dim sessionid As String = BitConverter.ToString(random).Replace("-", "")
            Dim token As String = Convert.ToBase64String(random)
            SyncLock sessions
                sessions(sessionid & " " & token) = userid
            End SyncLock
            response.Headers.Add("Set-Cookie", SessionCookie & "=" & sessionid & "; path=/")
            response.Headers.Add("Set-Cookie", TokenCookie & "=" & token & "; path=/")
            Return "<html><body>You are logged in.</body></html>"
        End If
        Return "<html><body>Invalid username or password was specified.</body></html>"
    End Function

    'The user of the session and token cookies that the request carries, or Nothing.
    Private Function SessionUser(ByVal request As HttpListenerRequest) As String
        Dim cookie As Cookie = request.Cookies(SessionCookie)
        Dim token As Cookie = request.Cookies(TokenCookie)
        If cookie Is Nothing OrElse token Is Nothing Then Return Nothing
        SyncLock sessions
            Return sessions(cookie.Value & " " & token.Value)
        End SyncLock
    End Function

    'GETDATA: the departments and the user's subscriptions, or STATUS 1 and why.
    Private Function MonitorClient(ByVal userid As String, ByVal body As String) As String
        Dim operation As XmlElement = SoapOperation(body)
        Dim w As XmlWriter = Nothing
        Dim result As New StringWriter
        Dim errortxt As String = ""
        Dim config As New XmlDocument
        If operation.LocalName <> "GETDATA" Then
            errortxt = "Unknown operation " & operation.LocalName & "."
        ElseIf userid Is Nothing Then
            errortxt = "Your session is not valid; please log in."
        ElseIf Not File.Exists(Path.Combine(datafolder, "departments.xml")) Then
            errortxt = "No department configuration is set up."
        Else
            config.Load(Path.Combine(datafolder, "departments.xml"))
        End If
        w = BeginResponse(result, "GETDATA", "DEPTMONITORINFOSET")
        w.WriteStartElement("STATUS")
        w.WriteAttributeString("type", Xsi, "xsd:int")
        w.WriteString(If(errortxt = "", "0", "1"))
        w.WriteEndElement()
        WriteField(w, "ERRORTXT", errortxt)
        Dim departments As New ArrayList
        Dim subscriptions As New ArrayList
        If errortxt = "" Then
            departments.AddRange(config.GetElementsByTagName("DEPTINFO").Cast(Of XmlElement).ToList)
            For Each subscription As XmlElement In config.GetElementsByTagName("SUBSCRIPTIONINFO")
                If subscription.GetAttribute("USER") = userid Then subscriptions.Add(subscription)
            Next
        End If
        For Each list As Object() In New Object() {New Object() {"DEPARTMENTS", "DEPTINFO", departments}, New Object() {"SUBSCRIPTIONS", "SUBSCRIPTIONINFO", subscriptions}}
            w.WriteStartElement(list(0))
            If errortxt <> "" Then
                w.WriteAttributeString("nil", Xsi, "true")
            Else
                w.WriteAttributeString("type", Xsi, "soapenc:Array")
                w.WriteAttributeString("arrayType", Soapenc, "ns1:" & list(1) & "[" & list(2).Count & "]")
                For Each item As XmlElement In list(2)
                    WriteStruct(w, "item", item, "USER")
                Next
            End If
            w.WriteEndElement()
        Next
        Return EndResponse(w, result)
    End Function

    'GETUPDATES, GETNEWS and GETVERSIONINFO: the news, and the newest version when VERSION is older.
    Private Function Updates(ByVal userid As String, ByVal body As String, ByRef status As Integer) As String
        Dim operation As XmlElement = SoapOperation(body)
        If userid Is Nothing Then
            status = 500
            Return Fault("Your session is not valid; please log in.")
        End If
        Dim news As XmlElement = DataElement("news.xml")
        Dim version As XmlElement = DataElement("version.xml")
        Dim callerversion As String = Argument(operation, "VERSION")
        If version IsNot Nothing AndAlso Not System.Version.Parse(callerversion) < System.Version.Parse(version.GetAttribute("VERSION")) Then version = Nothing
        Dim result As New StringWriter
        Dim w As XmlWriter
        Select Case operation.LocalName
            Case "GETUPDATES"
                w = BeginResponse(result, "GETUPDATES", "UPDATES")
                WriteStruct(w, "NEWNEWS", news, "")
                WriteStruct(w, "NEWVERSION", version, "VERSION")
            Case "GETNEWS"
                w = BeginResponse(result, "GETNEWS", "NEWS")
                WriteFields(w, news, "")
            Case "GETVERSIONINFO"
                w = BeginResponse(result, "GETVERSIONINFO", "VERSIONUPDATE")
                WriteFields(w, version, "VERSION")
            Case Else
                status = 500
                Return Fault("Unknown operation " & operation.LocalName & ".")
        End Select
        Return EndResponse(w, result)
    End Function

    'The tone page: a line "GMT: time" from tones/TAG.txt; an unknown tag is not found.
    Private Function Tone(ByVal tag As String, ByRef status As Integer) As String
        Dim tonefile As String = Path.Combine(Path.Combine(datafolder, "tones"), Path.GetFileName(tag) & ".txt")
        If Not File.Exists(tonefile) Then
            status = 404
            Return "<html><body>No such tone</body></html>"
        End If
        Return "<html><body><pre>" & vbLf & "GMT: " & File.ReadAllText(tonefile).Trim & vbLf & "</pre></body></html>"
    End Function

    Private Function SoapOperation(ByVal body As String) As XmlElement
        Dim envelope As New XmlDocument
        envelope.LoadXml(body)
        Return envelope.GetElementsByTagName("Body", Soapenv)(0).SelectSingleNode("*")
    End Function

    Private Function Argument(ByVal operation As XmlElement, ByVal name As String) As String
        For Each node As XmlNode In operation.ChildNodes
            If node.LocalName = name Then Return node.InnerText
        Next
        Return ""
    End Function

    Private Function DataElement(ByVal filename As String) As XmlElement
        If Not File.Exists(Path.Combine(datafolder, filename)) Then Return Nothing
        Dim document As New XmlDocument
        document.Load(Path.Combine(datafolder, filename))
        Return document.DocumentElement
    End Function

    'Opens an RPC/encoded response whose return value is of the given type.
    Private Function BeginResponse(ByVal output As StringWriter, ByVal operation As String, ByVal returntype As String) As XmlWriter
        Dim w As XmlWriter = XmlWriter.Create(output)
        w.WriteStartDocument()
        w.WriteStartElement("soapenv", "Envelope", Soapenv)
        w.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
        w.WriteAttributeString("xmlns", "xsi", Nothing, Xsi)
        w.WriteAttributeString("xmlns", "soapenc", Nothing, Soapenc)
        w.WriteAttributeString("xmlns", "ns1", Nothing, "urn:DefaultNamespace")
        w.WriteStartElement("Body", Soapenv)
        w.WriteStartElement(operation & "Response", "urn:DefaultNamespace")
        w.WriteAttributeString("encodingStyle", Soapenv, Soapenc)
        w.WriteStartElement(operation & "Return")
        w.WriteAttributeString("type", Xsi, "ns1:" & returntype)
        Return w
    End Function

    Private Function EndResponse(ByVal w As XmlWriter, ByVal output As StringWriter) As String
        w.WriteEndDocument()
        w.Close()
        Return output.ToString
    End Function

    Private Function Fault(ByVal message As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soapenv:Envelope xmlns:soapenv=""" & Soapenv & """><soapenv:Body><soapenv:Fault>" &
            "<faultcode>soapenv:Server</faultcode><faultstring>" & Security.SecurityElement.Escape(message) & "</faultstring></soapenv:Fault></soapenv:Body></soapenv:Envelope>"
    End Function

    'A data element as a SOAP struct: nil when there is none, else its fields.
    Private Sub WriteStruct(ByVal w As XmlWriter, ByVal name As String, ByVal data As XmlElement, ByVal skip As String)
        w.WriteStartElement(name)
        If data Is Nothing Then
            w.WriteAttributeString("nil", Xsi, "true")
        Else
            w.WriteAttributeString("type", Xsi, "ns1:" & data.LocalName)
            WriteFields(w, data, skip)
        End If
        w.WriteEndElement()
    End Sub

    'Each attribute of the data element is a field of the struct, and its text (if any) is TEXT.
    Private Sub WriteFields(ByVal w As XmlWriter, ByVal data As XmlElement, ByVal skip As String)
        If data Is Nothing Then Return
        For Each field As XmlAttribute In data.Attributes
            If field.Name <> skip Then WriteField(w, field.Name, field.Value)
        Next
        If data.InnerText.Trim <> "" Then WriteField(w, "TEXT", data.InnerText.Trim)
    End Sub

    Private Sub WriteField(ByVal w As XmlWriter, ByVal name As String, ByVal value As String)
        w.WriteStartElement(name)
        w.WriteAttributeString("type", Xsi, If(value = "true" OrElse value = "false", "xsd:boolean", "xsd:string"))
        w.WriteString(value)
        w.WriteEndElement()
    End Sub
End Module
