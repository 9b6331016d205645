Imports System.Data.OleDb
Imports System.Xml
Imports System.IO
Imports System.Web
Imports System.ServiceProcess
Imports UCClient
Imports System.Net

''' <summary>
''' Serves a web interface over HTTP and HTTPS from one HttpListener and hands each request to
''' UCClient objects for processing. Startup runs Main, then InitVars, which loads settings and
''' opens the page library, then starts listening; HttpCallback re-arms the listener and passes each
''' request to ProcessHttpRequest. ProcessHttpRequest parses POST bodies through ProcessHttpPost and
''' ParseJson, finds a pooled Session by cookie, and either redirects or renders a page through
''' HtmlFile. Pages come from a disk folder when pathHTML is set and from the Html.lib database
''' otherwise. Because callbacks run concurrently, the session pool scPool is only touched under
''' SyncLock.
''' </summary>
Module modHttpServer
    Public Const MergeChar = "*"
    ''' <summary>
    ''' Main blocks on this event in debug mode, so the process keeps serving until something sets
    ''' it.
    ''' </summary>
    Public mQuit As New Threading.ManualResetEvent(False)
    Public UCServer As String = "127.0.0.1"
    ''' <summary>
    ''' Keyed by client address, "-" and upper-cased user name (see GetDbSession); concurrent
    ''' request callbacks share it, so every access locks it.
    ''' </summary>
    Public scPool As New Dictionary(Of String, Session)
    Public lHttp As HttpListener
    ''' <summary>
    ''' When non-empty, pages are read from this folder on disk; when empty, they come from the
    ''' Html.lib database beside the executable.
    ''' </summary>
    Public pathHTML As String = ""
    Public dbConn As OleDbConnection
    Public dbTimeout As Integer = 15000
    Public CurrPath As String
    ''' <summary>
    ''' Cached result of IsNotInstalled; it is re-checked only on root requests while it is still
    ''' True, so it can become False without a restart.
    ''' </summary>
    Public gNotInstalled As Boolean = False
    Public encUtf8 As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")

    Sub Main()
        ' Shared error pattern: any run-time error is passed to DealError with the method name,
        ' and execution resumes at the statement after the one that failed.
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  Main")
        Resume Next
over:

        ' "-debug" runs the server in-process instead of as a service, with pages from a folder
        ' given as the second argument or a built-in default.
        If My.Application.CommandLineArgs.Count > 0 Then
            If My.Application.CommandLineArgs.Item(0) = "-debug" Then
                pathHTML = "c:\source\suite.25\html.UCserver"
                If My.Application.CommandLineArgs.Count > 1 Then pathHTML = My.Application.CommandLineArgs.Item(1)
                ' Ensures a trailing separator so file names can be appended directly, e.g.
                ' "D:\pages" becomes "D:\pages\".
                If Right(pathHTML, 1) <> "\" And Right(pathHTML, 1) <> "/" Then pathHTML &= "\"
                InitVars()
                mQuit.WaitOne()
                Quit()
                End
            End If
        End If

        ' Without "-debug", control passes to the service host, and this call returns only when
        ' the service stops.
        ServiceBase.Run(New HttpService())
    End Sub


    Sub Quit()
        On Error GoTo eh
        Exit Sub
eh:     DealError(Err.Description & "  @  Quit")
        Resume Next
    End Sub

    Sub InitVars()
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  InitVars")
        Resume Next
over:
        ' Settings must load first, because the server address and both listener ports below are
        ' read from them.
        LoadSettings("UCHttp")

        UCServer = GetSetting("Machine\Server", "127.0.0.1") & ":" & Val(GetSetting("Machine\Port", "21050"))

        CurrPath = System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase
        CurrPath = Replace(CurrPath, "file:///", "", , , CompareMethod.Text)
        CurrPath = Path.GetDirectoryName(CurrPath) & "\"

        libBranding.LoadBranding()
        ' These delegates route the client library's session and page lookups back to this
        ' module's GetDbSession, GetHtmlFile and HtmlExist.
        Help.DbSessionHost = AddressOf GetDbSession
        UCClientUi.HtmlFileHost = AddressOf GetHtmlFile
        UCClientUi.HtmlExistHost = AddressOf HtmlExist

        InitDb()
        ' Needs UCServer set above, since it opens a service session to that server.
        gNotInstalled = IsNotInstalled()

        ' Applies to outgoing TLS connections from this process: a server certificate is accepted
        ' only when it has no policy errors.
        Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf CheckCertificate)
        ' http://stackoverflow.com/questions/7399777/http-listener-basehttplistener

        lHttp = New Net.HttpListener

        ' "+" binds every host name on the port; the defaults are 21080 for HTTP and 21083 for
        ' HTTPS.
        lHttp.Prefixes.Add("http://+:" & Val(GetSetting("Machine\HttpPort", "21080")) & "/")
        lHttp.Prefixes.Add("https://+:" & Val(GetSetting("Machine\HttpsPort", "21083")) & "/")

        lHttp.AuthenticationSchemes = Net.AuthenticationSchemes.Anonymous

        lHttp.Realm = "Unified Communications Server"
        ' Start must precede BeginGetContext; from here on, HttpCallback keeps one pending accept
        ' outstanding.
        lHttp.Start()
        lHttp.BeginGetContext(New AsyncCallback(AddressOf HttpCallback), lHttp)
    End Sub

    ''' <summary>
    ''' Accepts a certificate only when validation reported no errors.
    ''' </summary>
    Public Function CheckCertificate(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Returns True when a service session finds no USER entity matching the filter ShortName /
    ''' SYSTEM / "NE". A failed connect also leaves xEntity Nothing through the resume-next handler,
    ''' so it also yields True.
    ''' </summary>
    Public Function IsNotInstalled() As Boolean
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  IsNotInstalled")
        Resume Next
over:
        Dim xEntity As Entity
        Dim xResult As dbResult
        Dim scSession As New Session
        xResult = scSession.AutoConnectService(UCServer, "UCHttp", "SVC", "")
        xEntity = scSession.dbGetEntity("USER", New dbFilter("ShortName", "SYSTEM", "NE"))
        scSession.Close()
        Return xEntity Is Nothing
    End Function

    ''' <summary>
    ''' Leaves dbConn Nothing when Html.lib is missing; the OLE DB provider is chosen by process
    ''' bitness, since each provider is available only for one of them.
    ''' </summary>
    Public Sub InitDb()
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  InitDb")
        Resume Next
over:
        If Exist(CurrPath & "Html.lib") Then
            dbConn = New OleDbConnection
            If Environment.Is64BitProcess Then
                dbConn.ConnectionString = "Provider=Microsoft.Ace.Oledb.12.0;Data source=" & CurrPath & "Html.lib"
            Else
                dbConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & CurrPath & "Html.lib"
            End If
            dbConn.Open()
        End If
    End Sub

    Public Function AppSetting(ByVal VarName As String, ByVal DefaultValue As String) As String
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  AppSetting")
        Resume Next
over:
        Return DefaultValue
    End Function

    ''' <summary>
    ''' Completes one accept and immediately posts the next one before processing. Requests
    ''' therefore overlap on pool threads, and a slow request does not stop new connections from
    ''' being accepted.
    ''' </summary>
    Public Sub HttpCallback(ByVal Result As IAsyncResult)
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  HttpCallback")
        Resume Next
over:
        Dim Context As HttpListenerContext
        Dim Listener As HttpListener = CType(Result.AsyncState, HttpListener)
        Context = Listener.EndGetContext(Result)
        Listener.BeginGetContext(New AsyncCallback(AddressOf HttpCallback), Listener)
        ProcessHttpRequest(Context)
    End Sub

    ''' <summary>
    ''' Builds a request packet (form data, client address, host, method and cookies) and resolves a
    ''' session from the SessionId cookie. It then routes by path: "/DB" data calls, "BLANK",
    ''' redirects for paths with no extension, ".HXML" pages that name another page to render, and
    ''' ordinary files whose content type comes from the extension. Every path ends at SendOutput,
    ''' which writes the buffer.
    ''' </summary>
    Public Sub ProcessHttpRequest(ByVal Context As HttpListenerContext)
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  ProcessHttpRequest")
        Resume Next
over:
        Dim scSession As Session = Nothing
        Dim xResult As New dbPacket
        Dim sHomePage As String = ""
        Dim Request As HttpListenerRequest
        Dim Response As HttpListenerResponse
        Dim Output As Stream

        Request = Context.Request
        Response = Context.Response

        ' Starts as a single zero byte, so a redirect or an invalid page still sends a one-byte
        ' body.
        Dim buffer(0) As Byte
        Dim sFilename As String
        Dim html As HtmlFile

        sFilename = Request.Url.LocalPath

        ' With the "-anonymous" command switch, every request gets a fresh "$ANON" session, and
        ' the cookie lookup below is skipped.
        If InStr(Command, "-anonymous") Then
            scSession = GetDbSession("", "$ANON", "NOPASSWORD", sHomePage)
        End If


        ' The parsed body replaces the empty packet, so form fields and the metadata below travel
        ' together into HtmlFile.
        If Request.HasEntityBody Then
            xResult = ProcessHttpPost(scSession, Request)
            Console.WriteLine("Post: " & sFilename)
        Else
            ' CORS preflight: answers with allow headers and the one-byte buffer, without touching
            ' any page.
            If Request.HttpMethod = "OPTIONS" Then
                Console.WriteLine("Options: " & sFilename)
                Response.AppendHeader("Access-Control-Allow-Origin", "*")
                Response.AppendHeader("Access-Control-Allow-Headers", "content-type, x-access-token, x-refresh-token, x-domain")
                Response.AppendHeader("Access-Control-Allow-Credentials", "true")
                Output = Response.OutputStream
                Output.Write(buffer, 0, buffer.Length)
                Output.Close()
                Exit Sub
            End If
            Console.WriteLine("Get: " & sFilename)
        End If

        xResult.Value("RemoteIp") = Request.RemoteEndPoint.ToString()
        xResult.Value("Host") = Request.Url.Host & ":" & Request.Url.Port
        xResult.Value("Method") = Request.HttpMethod

        Dim myCookie As Cookie
        For Each myCookie In Request.Cookies
            xResult.Value("Cookies\" & myCookie.Name) = myCookie.Value
        Next
        ' An absent cookie gives an empty id, and GetDbSession then returns Nothing, so the
        ' request proceeds without a session.
        Dim sSessionId As String = xResult.Value("Cookies\SessionId")

        If scSession Is Nothing Then
            scSession = GetDbSession(sSessionId)
        End If


        If UCase(Right(sFilename, 3)) = ".JS" Then
            Response.ContentType = "application/x-javascript"
        End If


        If Len(sFilename) = 0 Then sFilename = "$NoDatabase.htm"
        ' Any path ending in "/DB" is served by processing "DB.XML" with the query string and is
        ' always returned as XML.
        If UCase(Right(sFilename, 3)) = "/DB" Then
            html = New HtmlFile(scSession, "DB.XML", Request.Url.Query, xResult)     ' pretending this is Text/XML
            html.GetParams()
            html.Process(Response)
            buffer = html.GetBytes
            Response.ContentType = "application/xml"
        ElseIf UCase(Right(sFilename, 5)) = "BLANK" Then
            buffer = New Byte(0) {}
        Else
            ' A path with no dot and no query names a folder, so the client is redirected rather
            ' than served.
            If (InStr(sFilename, ".") = 0 AndAlso Len(Request.Url.Query) = 0) Then
                ' For "/" the home page comes from the user's settings; a session that sees no
                ' EQUIPMENT entities is sent to the setup wizard instead.
                If Len(sFilename) <= 1 Then
                    If scSession IsNot Nothing Then
                        sHomePage = scSession.Custom.SubPacket("User").Value("HomePage")
                        Dim xEq As dbResult
                        xEq = scSession.dbGet("EQUIPMENT", New dbFilter("All"), New dbFields("Id"))
                        If xEq.Entities.Count = 0 Then
                            sHomePage = "/config/wizard/"
                        End If
                    End If
                    If Len(sHomePage) = 0 Then
                        sHomePage = "/config/"
                        ' Only runs while the cached flag is True; once the system reports
                        ' installed, the check stops.
                        If gNotInstalled Then
                            gNotInstalled = IsNotInstalled()
                            If gNotInstalled Then
                                sHomePage = "/Initialize.htm"
                            End If
                        End If
                    End If
                Else
                    ' Any extensionless "/config..." path is served as the config index directly,
                    ' skipping the redirect, and still gets its content type from ".htm".
                    If Left(sFilename, 7) = "/config" Then
                        sFilename = "/config/index.htm"
                        GoTo FileType
                    Else
                        ' E.g. "/reports" becomes "/reports/index.htm"; "/reports/" would give
                        ' "//", which Replace collapses to the same result.
                        sHomePage = Replace(sFilename & "/index.htm", "//", "/")
                    End If
                End If
                Response.StatusCode = "302"
                Response.Redirect(sHomePage)
                GoTo SendOutput
            End If

            ' A ".HXML" page is processed first; its output is parsed as XML, merged into the
            ' request packet, and its "Render" value names the page actually rendered.
            If UCase(Right(sFilename, 5)) = ".HXML" Then
                Response.ContentType = "text/html"
                html = New HtmlFile(scSession, sFilename, Request.Url.Query, xResult)     ' pretending this is Text/XML
                html.Read()
                html.Process(Response)
                If html.Valid Then
                    Dim xml As New dbPacket(XmlHelper.StringToElement(html.GetText()))
                    xResult.Append(xml)
                    html = New HtmlFile(scSession, xml.Value("Render"), Request.Url.Query, xResult)
                    GoTo ReadHtml
                End If
                GoTo SendOutput
            End If

FileType:
            Dim sExt As String = Right(sFilename, 10)
            ' The extension is taken from the last dot within the final ten characters, e.g.
            ' "/a/style.CSS" gives "CSS"; unknown extensions keep whatever content type is already
            ' set.
            Select Case UCase(Mid(sExt, InStrRev(sExt, ".") + 1))
                Case "HTML", "HTM", "XML", "JSON"
                    Response.ContentType = "text/html"
                Case "CSS"
                    Response.ContentType = "text/css"
                Case "JS"
                    Response.ContentType = "application/javascript"
                Case "PNG"
                    Response.ContentType = "image/png"
                Case "GIF"
                    Response.ContentType = "image/gif"
                Case "TTF"
                    Response.ContentType = "application/x-font-ttf"
            End Select
            html = New HtmlFile(scSession, sFilename, Request.Url.Query, xResult)     ' pretending this is Text/XML

ReadHtml:
            html.Read()
            ' Processed pages are marked uncacheable, while static ones may be cached for seven
            ' days.
            If html.RequiresProcess Then
                html.Process(Response)
                Response.AddHeader("Cache-Control", "no-cache")
                Response.AddHeader("Expires", "-1")
                Response.AddHeader("Access-Control-Allow-Origin", "*")
            Else
                'NOTE: DO NOT USE CURRENT DATE IN THE Expires HEADER!!!
                'Any time matching the Last-Modified header will probably work, or go into the past.
                Response.AddHeader("Expires", Format(DateAdd("d", 7, Now.ToUniversalTime()), "ddd, dd MMM yyyy HH:mm:ss") & " GMT")
                ' Static files under "/V1/" are still processed with the extra flag and get the
                ' same CORS headers as preflight.
                If UCase(Left(sFilename, 4)) = "/V1/" Then
                    html.Process(Response, True)
                    Response.AddHeader("Access-Control-Allow-Origin", "*")
                    Response.AddHeader("Access-Control-Allow-Headers", "content-type, x-access-token, x-refresh-token, x-domain")
                    Response.AddHeader("Access-Control-Allow-Credentials", "true")
                End If
            End If
            ' If the page is not valid, the one-byte default buffer is sent.
            If html.Valid Then
                buffer = html.GetBytes
            End If
        End If

SendOutput:
        ' Overrides earlier content types, so ".XML" files and "/DB" replies always go out as XML.
        If UCase(Right("x" & sFilename, 4)) = ".XML" Or UCase(Right(sFilename, 3)) = "/DB" Then
            Response.ContentType = "application/xml"
        End If

        Response.ContentLength64 = buffer.Length
        Output = Response.OutputStream
        Output.Write(buffer, 0, buffer.Length)
        Output.Close()
    End Sub

    ''' <summary>
    ''' Returns a pooled, connected session for this address and user, or Nothing with sErrPage set
    ''' to the page to show. An empty user returns Nothing and leaves sErrPage unchanged.
    ''' </summary>
    Public Function GetDbSession(ByVal sSourceIp As String, ByVal sUser As String, ByVal sPassword As String, ByRef sErrPage As String) As Session
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  GetDbSession1")
        Resume Next
over:
        Dim xResult As dbResult
        Dim Session As Session = Nothing
        Dim bExist As Boolean
        Dim sKey As String

        sUser = UCase(sUser)
        If Len(sUser) = 0 Then Exit Function
        ' E.g. no address and user "$anon" give the key "-$ANON".
        sKey = sSourceIp & "-" & sUser
        SyncLock scPool
            bExist = scPool.ContainsKey(sKey)
            If bExist Then
                Session = scPool(sKey)
                ' Disconnected pooled sessions are dropped here, so the code below reconnects
                ' instead of returning a dead session.
                If Not Session.Connected Then
                    Session = Nothing
                    bExist = False
                    scPool.Remove(sKey)
                End If
            End If
        End SyncLock

        If bExist Then
            ' A pooled session is reused only if it accepts the supplied password.
            If Not Session.ValidatePassword(sPassword) Then GoTo NoPermission
            Return Session
        Else
            Session = New Session
            ' Anonymous sessions connect without credentials and are returned without entering the
            ' pool. A failed connect falls through to the error mapping below.
            If sUser = "$ANON" Then
                xResult = Session.Connect(UCServer)
                If xResult.Success Then
                    Return Session
                End If
            Else
                xResult = Session.AutoConnect(UCServer, "UCHttp", sUser, sPassword, "")
            End If
            If xResult.Success Then
                SyncLock scPool
                    ' Another request may have pooled the same key while this one was connecting;
                    ' the newer session is closed, and the pooled one wins.
                    If scPool.ContainsKey(sKey) Then
                        Session.Close()
                        Session.Dispose()
                        Session = scPool(sKey)
                        GoTo dbOk1
                    Else
                        scPool.Add(sKey, Session)
                    End If
                End SyncLock
dbOk1:
            Else
                Session.Close()
                Session.Dispose()
                ' Bad user or permission leads to the unauthorized page, "NOTAVAILABLE" to the
                ' licence page, and anything else to the no-database page.
                Select Case xResult.ErrorCode
                    Case "INVALIDUSER", "NOPERMISSION"
                        GoTo NoPermission
                    Case "NOTAVAILABLE"
                        sErrPage = "$NoLicense.htm"
                    Case Else
                        sErrPage = "$NoDatabase.htm"
                End Select
                Return Nothing
            End If
        End If
        Return Session

NoPermission:
        sErrPage = "$Unauthorized.htm"
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a pooled session by its Id with a linear scan; returns Nothing for an empty id, no
    ''' match, or a session that is no longer connected.
    ''' </summary>
    Public Function GetDbSession(ByVal sSessionId As String) As Session
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  GetDbSession2")
        Resume Next
over:
        Dim scResult As Session = Nothing
        Dim Session As Session = Nothing
        If Len(sSessionId) = 0 Then Exit Function

        SyncLock scPool
            For Each Session In scPool.Values()
                If Session Is Nothing Then Continue For
                ' Jumping out of the SyncLock block releases the lock, so the Connected check
                ' below runs unlocked.
                If Session.Id = sSessionId Then GoTo dbOk1
            Next
        End SyncLock
        Exit Function
dbOk1:
        If Not Session.Connected Then Exit Function
        scResult = Session
        Return scResult
    End Function

    ''' <summary>
    ''' Turns the POST body into a packet: URL-encoded forms go under "PostForm" as a tree of
    ''' sub-packets, JSON goes through ParseJson into "FormData", and any other body is converted by
    ''' StringToPacket and appended under "FormData".
    ''' </summary>
    Public Function ProcessHttpPost(ByVal scSess As Session, ByVal Request As HttpListenerRequest) As dbPacket
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  ProcessHttpRequest")
        Resume Next
over:
        Dim bAdd As Boolean
        Dim InStream As Stream = Request.InputStream
        Dim enc As System.Text.Encoding = Request.ContentEncoding
        Dim i As Integer
        Dim sPair() As String
        Dim j As Integer
        Dim sPath() As String, sFields() As String
        Dim xForm As dbPacket
        Dim xPacket As Object
        Dim Reader As New StreamReader(InStream, enc)
        xForm = New dbPacket("Packet")
        xPacket = New dbPacket
        Dim sName As String, sText As String, sAttrs As String
        Dim xNode As dbPacket = Nothing
        bAdd = False
        Dim xNew As dbPacket, xData As dbPacket

        If InStr(Request.ContentType, "APPLICATION/X-WWW-FORM-URLENCODED", CompareMethod.Text) > 0 Then
            sText = Reader.ReadToEnd()
            sFields = sText.Split("&"c)
            For i = 0 To sFields.Length - 1
                sPair = sFields(i).Split("="c)
                ' Fields without "=" are skipped.
                If UBound(sPair) <> 0 Then
                    Console.WriteLine(sPair(0) & "=" & HttpUtility.UrlDecode(sPair(1)))
                    sName = HttpUtility.UrlDecode(sPair(0))
                    ' Text after the first "__" holds attributes. For
                    ' "Contact_Phone__type_home=555", the path is Contact\Phone with text "555"
                    ' and the attribute type="home".
                    sAttrs = Mid(sName, InStr(sName & "__", "__") + 2)
                    sName = Left(sName, InStr(sName & "__", "__") - 1)
                    bAdd = False
                    ' An "ADD_" prefix appends a new last element on each occurrence instead of
                    ' overwriting, so repeated fields build a list.
                    If UCase(Left(sName, 4)) = "ADD_" Then
                        bAdd = True
                        sName = Mid(sName, 5)
                    End If
                    xNode = xForm
                    sPath = sName.Split("_"c)
                    ' A raw name ending in "_" carries an XML fragment, which replaces the
                    ' sub-packet named by the first path part.
                    If Right(sPair(0), 1) = "_" Then
                        xForm.SubPacket(sPath(0), False) = New dbPacket(XmlHelper.StringToElement(HttpUtility.UrlDecode(sPair(1))))
                    Else
                        For j = 0 To sPath.Length - 1
                            If j = sPath.Length - 1 Then
                                If bAdd Then
                                    xNew = New dbPacket(sPath(j))
                                    xNew.InnerText = HttpUtility.UrlDecode(sPair(1))
                                    xNode.XmlElement("").AppendChild(xNew.XmlElement(""))
                                    xNode = xNew
                                Else
                                    xNode = xNode.SubPacket(sPath(j), True)
                                    xNode.InnerText = HttpUtility.UrlDecode(sPair(1))
                                End If
                            Else
                                xNode = xNode.SubPacket(sPath(j), True)
                            End If
                        Next
                    End If
                    ' Each "__"-separated "name_value" pair becomes an attribute on the last node
                    ' reached; a pair with no "_" is ignored.
                    Do While Len(sAttrs) > 0
                        sPath = Left(sAttrs, InStr(sAttrs & "__", "__") - 1).Split("_"c)
                        If sPath.Length > 1 Then
                            xNode.Attribute(sPath(0), Nothing) = sPath(1)
                        End If
                        sAttrs = Mid(sAttrs, InStr(sAttrs & "__", "__") + 2)
                    Loop
                End If
            Next
            InStream.Close()
            Reader.Close()
            xPacket.subpacket("PostForm") = xForm
        ElseIf InStr(Request.ContentType, "APPLICATION/JSON", CompareMethod.Text) > 0 Then
            sText = Reader.ReadToEnd()
            xData = xPacket.subpacket("FormData", True)
            ParseJson(sText, "", xData)
        Else
            sText = Reader.ReadToEnd()
            xPacket.subpacket("FormData", True).append(UCDatabase.StringToPacket(sText))
        End If
        Return xPacket
    End Function

    ''' <summary>
    ''' Recursively flattens JSON text into backslash paths under xEvent without a full parser. For
    ''' {"a":1,"b":{"c":2}} it stores "\a"=1 and "\b\c"=2. Array items become key1, key2 and so on,
    ''' and repeated paths get numeric suffixes.
    ''' </summary>
    Public Sub ParseJson(ByVal sText As String, ByVal sParent As String, ByVal xEvent As dbPacket)
        Dim iLevel As Integer
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  ParseJson")
        Resume Next
over:
        If xEvent Is Nothing Then
            xEvent = New dbPacket
        End If
        Dim sSuffix As String = ""
        Do While Len(sText) > 0
            Dim sValue As String
            ' The first character (an opening brace, comma or quote) is skipped, and the text up
            ' to the next colon, with quotes removed, is the key.
            Dim sKey As String = Trim(Replace(Mid(sText, 2, InStr(sText & ":", ":") - 2), """", ""))
            sText = Mid(sText, InStr(sText & ":", ":") + 1)
            ' A nested object is cut out by counting braces, then parsed recursively under its own
            ' path.
            If Left(sText, 1) = "{" Then
                sValue = ""
                iLevel = 0
                Do While Len(sText) > 0
                    If Left(sText, 1) = "{" Then
                        iLevel += 1
                    ElseIf Left(sText, 1) = "}" Then
                        iLevel -= 1
                    End If
                    sValue &= Left(sText, 1)
                    sText = Mid(sText, 2)
                    If iLevel = 0 Then Exit Do
                Loop
                If Left(sText, 4) = " }, " Then
                    sText = Mid(sText, 5)
                End If
                iLevel = 1
                Dim sBase As String = sKey
                ' If the object path already exists, the key becomes key2, key3 and so on, up to
                ' key10.
                Do While iLevel <= 10
                    If Not xEvent.HasSubPacket(sParent & "\" & sKey) Then Exit Do
                    iLevel += 1
                    sKey = sBase & iLevel
                Loop
                xEvent.SubPacket(sParent & "\" & sKey, True) = New dbPacket
                ParseJson(sValue, sParent & "\" & sKey, xEvent)
            ElseIf Left(sText, 1) = "[" Then
                sValue = ""
                iLevel = 0
                Do While Len(sText) > 0
                    If Left(sText, 1) = "[" Then
                        iLevel += 1
                    ElseIf Left(sText, 1) = "]" Then
                        iLevel -= 1
                    End If
                    sValue &= Left(sText, 1)
                    sText = Mid(sText, 2)
                    If iLevel = 0 Then Exit Do
                Loop
                sValue = Trim(Mid(sValue, 2, Len(sValue) - 2))
                Dim iIndex As Integer = 1
                Dim sItem As String = ""
                Dim sOpen As String = Left(sValue, 1)
                ' Bare scalars are wrapped in quotes, so [1,2] becomes "1","2" and each item
                ' splits like a string.
                If Len(sValue) > 0 AndAlso sOpen <> "{" AndAlso sOpen <> """" Then
                    sValue = """" & Replace(sValue, ",", """,""") & """"
                    sOpen = """"
                End If
                Dim sClose As String = IIf(sOpen = "{", "}", """")
                Do While Len(sValue) > 0 And iIndex <= 500
                    If Left(sValue, 1) = sOpen Then
                        iLevel += 1
                        ' After an opening quote, sOpen is changed so the next quote matches only
                        ' sClose and ends the item.
                        If sOpen = """" Then
                            sOpen = "###"
                        End If
                    ElseIf Left(sValue, 1) = sClose Then
                        iLevel -= 1
                    End If
                    sItem &= Left(sValue, 1)
                    sValue = Mid(sValue, 2)
                    If iLevel = 0 Then
                        ParseJson(sItem, sParent & "\" & sKey & iIndex, xEvent)
                        sItem = ""
                        If sClose = """" Then sOpen = """"
                        If Left(sValue, 1) = "," Then
                            sValue = Mid(sValue, 2)
                        End If
                        iIndex += 1
                    End If
                Loop
            ElseIf Len(sKey) > 0 AndAlso Len(sText) = 0 AndAlso Len(sParent) > 0 Then
                If xEvent.HasValue(sParent & sSuffix) Then
                    sSuffix = IIf(Val(sSuffix) = 0, "2", Val(sSuffix) + 1 & "")
                End If
                xEvent.Value(sParent & sSuffix) = sKey
            Else
                ' For a quoted value, the search for the terminator starts at the closing quote,
                ' so "a,b" keeps its comma; an unquoted value ends at the first comma or brace.
                Dim iSkip As Integer = InStr(sText, """")
                If iSkip > 0 AndAlso Len(Trim(Left(sText, iSkip - 1))) = 0 Then
                    iSkip = InStr(iSkip + 1, sText & """", """")
                Else
                    iSkip = 1
                End If
                iLevel = Math.Min(InStr(iSkip, sText & ",", ","), InStr(iSkip, sText & "}", "}"))
                sValue = Trim(Replace(Left(sText, iLevel - 1), """", ""))
                sText = Mid(sText, InStr(iSkip, sText & ",", ",") + 1)
                ' A repeated path gets suffix 2, then 3 and so on; the suffix counter carries over
                ' within one call.
                If xEvent.HasValue(sParent & "\" & sKey & sSuffix) Then
                    sSuffix = IIf(Val(sSuffix) = 0, "2", Val(sSuffix) + 1 & "")
                End If
                xEvent.Value(sParent & "\" & sKey & sSuffix) = sValue
            End If
            iLevel = iLevel
        Loop
    End Sub

    ''' <summary>
    ''' On disk, existence is resolved case-insensitively through LocalFile. Without a folder,
    ''' "ReportFiles\" and "Files\" names are checked beside the executable, and anything else by a
    ''' parameterised lookup in the Files table.
    ''' </summary>
    Public Function HtmlExist(ByVal sFilename As String) As Boolean
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  HtmlExist")
        Resume Next
over:
        Dim cmd As OleDbCommand
        If Len(pathHTML) > 0 Then
            Return Len(LocalFile(pathHTML & sFilename)) > 0
        Else
            If UCase(Left(sFilename, 12)) = "REPORTFILES\" Then
                HtmlExist = Exist(CurrPath & sFilename)
                Exit Function
            End If
            If UCase(Left(sFilename, 6)) = "FILES\" Then
                Return Exist(CurrPath & sFilename)
            End If
        End If
        cmd = New OleDbCommand("select 1 from Files where Filename = ?", dbConn)
        cmd.Parameters.AddWithValue("@Filename", sFilename)
        HtmlExist = CBool(cmd.ExecuteScalar())
    End Function

    ''' <summary>
    ''' Only serves pages from the disk folder; without one, or when the file is not found, it
    ''' returns an empty string.
    ''' </summary>
    Public Function GetHtmlFile(ByVal sFilename As String) As String
        On Error GoTo eh
        GoTo over
eh:     DealError(Err.Description & "  @  GetHtmlFile")
        ' Unlike the other handlers, this one returns an empty string instead of resuming.
        Return ""
over:
        If Len(pathHTML) = 0 Then Return ""
        Dim sFile As String = LocalFile(pathHTML & sFilename)
        If Len(sFile) = 0 Then Return ""
        Return File.ReadAllText(sFile, encUtf8)
    End Function

    ' The file that a path with backslashes names, each part matched whatever its case (pages are asked for upper case).
    Public Function LocalFile(ByVal sPath As String) As String
        ' The exact path is tried first; otherwise the path is rebuilt one part at a time from "/"
        ' or from the current directory.
        If File.Exists(sPath) Then Return sPath
        Dim sFound As String = IIf(Left(sPath, 1) = "/", "/", ".")
        For Each sPart As String In sPath.Split("\"c, "/"c)
            If Len(sPart) = 0 Then Continue For
            Dim sNext As String = Path.Combine(sFound, sPart)
            ' When a part does not exist as written, the entries of the folder found so far are
            ' scanned for a case-insensitive name match.
            If Not Exist(sNext) AndAlso Directory.Exists(sFound) Then
                sNext = Array.Find(Directory.GetFileSystemEntries(sFound), Function(s) String.Equals(Path.GetFileName(s), sPart, StringComparison.OrdinalIgnoreCase))
            End If
            If sNext Is Nothing Then Return ""
            sFound = sNext
        Next
        ' A path that resolves to a folder rather than a file yields an empty string.
        Return IIf(File.Exists(sFound), sFound, "")
    End Function

End Module
