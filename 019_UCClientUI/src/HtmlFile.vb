Imports system.IO
Imports UCClient
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Net
''' <summary>
''' Loads a page template, expands the [[...]] blocks in it against a tree of values, and then
''' replaces {{...}} tokens with translated text. The tree, m_Packet, holds request parameters,
''' posted form data and database results, alongside the optional session. Process drives the flow:
''' Read fills m_Contents, GetParams merges form and query values into Params, ApplicationCheck may
''' answer with a redirect, PreProcess inlines $include files and runs $Db/$PageVars commands, and
''' ProcessHTML then Translate rewrite the text. ProcessHTML, ResolveExpression, ResolveDirective,
''' ResolveFunction, ResolveEquation and GetBlock call one another recursively, and all of them read
''' and write the shared m_Packet. GetText and GetBytes return m_Contents once these steps have run.
''' On any runtime error each method logs through Common.DealError and resumes at the next
''' statement.
''' </summary>
Public Class HtmlFile
  ''' <summary>
  ''' Nothing when the page is served without a session; session-dependent steps then skip their
  ''' work, or redirect to the login page.
  ''' </summary>
  Dim m_Session As UCClient.Session
  Dim m_Url As String = ""
  ''' <summary>
  ''' Upper-cased, backslash-separated and stripped of leading separators and any "$" prefix;
  ''' compared against "DB.XML" by Read.
  ''' </summary>
  Dim m_Filename As String = ""
  Dim m_Params As String = ""
  ''' <summary>
  ''' Text after the first dot of m_Filename; RequiresProcess uses it to decide whether the file is
  ''' templated at all.
  ''' </summary>
  Dim m_Filetype As String = ""
  ''' <summary>
  ''' Working text of the page; an empty value means Read has not loaded anything yet.
  ''' </summary>
  Dim m_Contents As String = ""
  ''' <summary>
  ''' Set by Process just before expansion; TranslateWord returns words unchanged while it is
  ''' Nothing.
  ''' </summary>
  Dim m_Translation As Translation
  ''' <summary>
  ''' Data tree that every expression resolves against and that directives write into; built from
  ''' pForm.Clone or created empty.
  ''' </summary>
  Dim m_Packet As dbPacket
  Dim m_Render As String = ""

  ''' <summary>
  ''' Builds a page without a session. Example: "/sub/$a$Page.htm" becomes "SUB\$A$PAGE.HTM", then
  ''' loses its leading "\" and everything up to the last "$", leaving "PAGE.HTM" with file type
  ''' "HTM".
  ''' </summary>
  Sub New(ByVal sFilename As String, ByVal sParams As String, ByVal pForm As dbPacket)
    On Error GoTo HandleForm
    m_Session = Nothing
    m_Url = sFilename & sParams
    m_Params = sParams
    m_Filename = Replace(UCase(sFilename), "/", "\")
    ' Strips every leading separator so the name is relative.
    While Left(m_Filename & "x", 1) = "\"
      m_Filename = Mid(m_Filename, 2)
    End While
    ' Keeps only the text after the last "$", because each pass cuts at the first "$" still
    ' present.
    While InStr(m_Filename, "$") <> 0
      m_Filename = Mid(m_Filename, InStr(m_Filename, "$") + 1)
    End While
    ' Takes everything after the first dot, so "A.B.HTM" gives the type "B.HTM", which
    ' RequiresProcess does not recognise.
    If InStr(m_Filename, ".") > 0 Then m_Filetype = UCase(Mid(m_Filename, InStr(m_Filename, ".") + 1))

    ' The page works on the packet returned by pForm.Clone rather than on pForm itself; with no
    ' form it starts from an empty packet.
    If pForm Is Nothing Then
      m_Packet = New dbPacket
    Else
      m_Packet = pForm.Clone
    End If
    Exit Sub
' Logs the error with the method tag and continues at the statement after the one that failed.
HandleForm:
    Common.DealError(Err.Description + "  @  HtmlFile.New2")
    Resume Next
  End Sub
  ''' <summary>
  ''' Same normalisation as the session-less constructor, but keeps the session so user data,
  ''' policy, translation and database commands are available.
  ''' </summary>
  Sub New(ByVal scSess As UCClient.Session, ByVal sFilename As String, ByVal sParams As String, ByVal pForm As dbPacket)
    On Error GoTo HandleForm
    m_Session = scSess
    m_Url = sFilename & sParams
    m_Params = sParams
    m_Filename = Replace(UCase(sFilename), "/", "\")
    While Left(m_Filename & "x", 1) = "\"
      m_Filename = Mid(m_Filename, 2)
    End While
    While InStr(m_Filename, "$") <> 0
      m_Filename = Mid(m_Filename, InStr(m_Filename, "$") + 1)
    End While
    If InStr(m_Filename, ".") > 0 Then m_Filetype = UCase(Mid(m_Filename, InStr(m_Filename, ".") + 1))
    If pForm Is Nothing Then
      m_Packet = New dbPacket
    Else
      m_Packet = pForm.Clone
    End If
    Exit Sub
HandleForm:
    Common.DealError(Err.Description + "  @  HtmlFile.New")
    Resume Next
  End Sub
  ''' <summary>
  ''' The type is wrapped as "." + type + "," so only whole entries match: "HTM" finds ".HTM," but
  ''' "HTML" does not, and an empty type looks for ".," and gives False.
  ''' </summary>
  ReadOnly Property RequiresProcess() As Boolean
    Get
      If InStr(".HTM,.DHTML,.HXML,.XML,.HTI,.HTC,.JSON,.DB,", "." + m_Filetype + ",") > 0 Then Return True
      Return False
    End Get
  End Property
  ''' <summary>
  ''' True only once Read has produced non-empty contents.
  ''' </summary>
  ReadOnly Property Valid() As Boolean
    Get
      If m_Contents Is Nothing Then Return False
      Return m_Contents.Length > 0
    End Get
  End Property
  ''' <summary>
  ''' Returns True after it has sent a 302 redirect, and Process stops on that. "[[$Application App
  ''' Resource]]" requires the session to be granted Resource. "[[$Login App Resource LoginUrl]]"
  ''' opens a new session and then redirects. Only the first 200 characters from the marker are
  ''' parsed.
  ''' </summary>
  Private Function ApplicationCheck(ByVal Response As HttpListenerResponse) As Boolean
    On Error GoTo HandleApp
    Dim BlockStart As Integer
    Dim sBlock As String
    Dim sArgs As String
    Dim App As String
    Dim Resource As String
    Dim URLReturn As String = ""
    Dim Application As UCClient.dbResult
    ' Case-insensitive search; an $Application marker takes priority, and $Login is checked only
    ' when it is absent.
    BlockStart = InStr(1, m_Contents, "[[$Application ", vbTextCompare)
    If BlockStart <> 0 Then
      ' GetBlock on "[[...]]" returns the inner text. For example, "[[$Application BI Reports]]"
      ' gives sArgs "BI Reports", App "BI" and Resource "Reports".
      sBlock = GetBlock(Mid(m_Contents, BlockStart, 200))
      sArgs = Trim(Mid(sBlock, InStr(sBlock & " ", " ") + 1))
      App = Trim(Left(sArgs, InStr(sArgs & " ", " ") - 1))
      Resource = Trim(Mid(sArgs, InStr(sArgs & " ", " ") + 1))
      ' A marker with no resource imposes no check and the page renders normally.
      If Len(Resource) > 0 Then
        ' No session yet: redirect to the login page, carrying the URL-encoded current URL so the
        ' user can come back.
        If m_Session Is Nothing Then
          URLReturn = "/Login.htm?return=" & System.Web.HttpUtility.UrlEncode(m_Url)
        Else
          Application = m_Session.RequestResource(Resource)
          If Not Application.Success Then
            URLReturn = "/NoLicense.htm?Application=BI"
          Else
            Exit Function
          End If
        End If
      Else
        Exit Function
      End If
    Else
      ' No $Application or $Login marker means no redirect and False is returned.
      BlockStart = InStr(1, m_Contents, "[[$Login ", vbTextCompare)
      If BlockStart = 0 Then Exit Function
      sBlock = GetBlock(Mid(m_Contents, BlockStart, 200))
      sArgs = Trim(Mid(sBlock, InStr(sBlock & " ", " ") + 1))
      App = Trim(Left(sArgs, InStr(sArgs & " ", " ") - 1))
      Resource = Trim(Mid(sArgs, InStr(sArgs & " ", " ") + 1))
      Dim sLogin As String
      ' The third and later words form the post-login destination, and the second word stays as
      ' the resource.
      sLogin = Trim(Mid(Resource, InStr(Resource & " ", " ") + 1))
      Resource = Trim(Left(Resource, InStr(Resource & " ", " ") - 1))
      ' Each argument may be an expression such as %Params\App, so all three are resolved before
      ' use.
      App = ResolveExpression(App)
      Resource = ResolveExpression(Resource)
      sLogin = ResolveExpression(sLogin)
      ' A Logout parameter ends and closes the existing session and blanks the SessionId cookie
      ' before any new login is tried.
      If m_Packet.HasValue("Params\Logout") Then
        If Not m_Session Is Nothing Then
          Dim sId As String = m_Session.Id
          m_Session.Logout()
          m_Session.Close()
          m_Session = Nothing
          Response.SetCookie(New System.Net.Cookie("SessionId", ""))
        End If
      End If
      ' Without an application name the marker does nothing beyond the logout above.
      If Len(App) > 0 Then
        Dim NewSession As UCClient.Session
        ' URLReturn is passed in empty; if it is still empty afterwards the session counts as
        ' created, and otherwise its value becomes the redirect target.
        NewSession = Help.GetDbSession(CStr(m_Packet.Value("RemoteIp")), App, Resource, URLReturn)
        If Len(URLReturn) = 0 Then
          Response.SetCookie(New System.Net.Cookie("SessionId", NewSession.Id))
          ' With no destination given, a successful login goes to "/index.htm".
          If Len(sLogin) = 0 Then
            sLogin = "/index.htm"
          End If
          URLReturn = sLogin
        End If
      Else
        Exit Function
      End If
    End If
    ' Both redirect paths end here; the early Exit Function lines are the only non-redirect exits.
    Response.StatusCode = "302"
    Response.Redirect(URLReturn)
    Return True
    Exit Function
HandleApp:
    Common.DealError(Err.Description + "  @  HtmlFile.ApplcationCheck")
    Resume Next
  End Function
  ''' <summary>
  ''' Runs two stages on m_Contents before expansion. First it inlines every [[$include file p1
  ''' p2]]. Then, only when a session exists, it executes each $Db and $PageVars block, stores the
  ''' result under the block's name in m_Packet and deletes the block. Without a session those
  ''' blocks stay in the text and ProcessHTML later drops them.
  ''' </summary>
  Private Sub PreProcess()
    On Error GoTo HandlePre
    Dim rcPacket As dbResult
    Dim nStart As Integer
    Dim sBlock As String
    Dim sFile As String
    Dim sParam1, sParam2, sParams As String
    Dim nEnd As Integer
    Dim xmlCommand As New XmlDocument
    ' No resolver is set, so command XML is parsed without fetching external resources.
    xmlCommand.XmlResolver = Nothing
    nStart = 1
    While nStart > 0
      ' Searches from the start on every pass because the previous replacement changed the text;
      ' an included file that contains its own $include is expanded on a later pass.
      nStart = InStr(1, m_Contents, "[[$include ", vbTextCompare)
      If nStart = 0 Then Exit While
      sBlock = GetBlock(Mid(m_Contents, nStart, 200))
      sParams = Trim(Mid(sBlock, InStr(sBlock & " ", " ") + 1))
      ' Example: params `"Menu.hti" %Title 3` yield the file Menu.hti with its quotes stripped,
      ' sParam1 "%Title" (a % token ends at the next space) and sParam2 "3".
      sFile = GetBlock(sParams, nEnd)
      sParams = Trim(Mid(sParams, nEnd + 1))
      sParam1 = GetBlock(sParams, nEnd)
      sParams = Trim(Mid(sParams, nEnd + 1))
      sParam2 = GetBlock(sParams, nEnd)
      If Left(sFile, 1) = """" Then sFile = ResolveExpression(sFile)
      ' Parameters are resolved in the including page's context, so "%Title" becomes the text of
      ' m_Packet's Title node.
      sParam1 = ResolveExpression(sParam1)
      sParam2 = ResolveExpression(sParam2)
      Dim sFileContents As String = ""

      sFileContents = GetHtmlFile(sFile)

      ' Placeholders in the included text are matched case-insensitively and replaced with the
      ' resolved parameter values.
      sFileContents = Replace(sFileContents, "[[%param1]]", sParam1, , , vbTextCompare)
      sFileContents = Replace(sFileContents, "[[%param2]]", sParam2, , , vbTextCompare)
      ' Every identical occurrence of the same include block is replaced at once.
      m_Contents = Replace(m_Contents, "[[" + sBlock + "]]", sFileContents)
    End While
    If InStr(m_Contents, "[[$Db ", vbTextCompare) = 0 And InStr(m_Contents, "[[$PageVars ", vbTextCompare) = 0 Then Exit Sub
    If m_Session Is Nothing Then Exit Sub
    While True
      ' All $Db blocks are handled before any $PageVars block, because a $PageVars is only looked
      ' for when no $Db remains.
      nStart = InStr(m_Contents, "[[$Db ", vbTextCompare)
      If nStart = 0 Then
        nStart = InStr(1, m_Contents, "[[$PageVars ", vbTextCompare)
        If nStart = 0 Then Exit While
      End If
      ' Reads up to 8000 characters from the marker, so a command block longer than that is cut
      ' short.
      sBlock = GetBlock(Mid(m_Contents, nStart, 8000))
      Dim sCommand As String = UCase(Left(sBlock, InStr(sBlock & " ", " ") - 1))
      sParams = Trim(Mid(sBlock, InStr(sBlock & " ", " ") + 1))
      ' The first word after the command names the subpacket that receives the result, and the
      ' rest is the command or type argument.
      sFile = Trim(Left(sParams, InStr(sParams & " ", " ") - 1))
      sParam1 = Trim(Mid(sParams, InStr(sParams & " ", " ") + 1))
      ' $PageVars fetches the current user's ExtraData of one type. "[[$PageVars Prefs]]" uses the
      ' type "Prefs" and stores the result under "Prefs"; a second argument, once resolved,
      ' replaces the type.
      If sCommand = "$PAGEVARS" Then
        If Len(sParam1) > 0 Then
          sParams = ResolveExpression(sParam1)
        Else
          sParams = sFile
        End If
        sParams = "<Packet type='Command'><Entity>ExtraData</Entity><Command>Get</Command><Filter><EntityType>US</EntityType><EntityId>" _
                  & m_Session.User.Value("Id") & "</EntityId><Type>" & sParams & "</Type></Filter><Fields><All/></Fields></Packet>"
      Else
        ' For $Db the argument is itself a template, expanded to produce the command XML.
        sParams = ProcessHTML(sParam1)
      End If
      If Len(Trim(sParams)) > 0 Then
        ' The root element only wraps the command; its inner XML is what gets sent through
        ' dbSynchCommand.
        xmlCommand.LoadXml(sParams)
        rcPacket = m_Session.dbSynchCommand(xmlCommand.DocumentElement.InnerXml)
        ' $PageVars keeps only the first returned entity, while $Db keeps the whole result packet.
        If sCommand = "$PAGEVARS" Then
          m_Packet.SubPacket(sFile) = rcPacket.FirstEntity
        Else
          m_Packet.SubPacket(sFile) = rcPacket.Packet
        End If
      End If
      ' The block is removed even when its command text expanded to nothing, so the loop always
      ' moves on.
      m_Contents = Replace(m_Contents, "[[" + sBlock + "]]", "")
    End While
    Exit Sub
HandlePre:
    Common.DealError(Err.Description + "  @  HtmlFile.PreProcess")
    Resume Next
  End Sub
  ''' <summary>
  ''' Entry point that renders the page in place. Pass bForceProcess to template a file whose type
  ''' RequiresProcess rejects. A Nothing Response skips the redirect checks, which is how $XML
  ''' renders nested files.
  ''' </summary>
  Public Sub Process(ByVal Response As HttpListenerResponse, Optional ByVal bForceProcess As Boolean = False)
    On Error GoTo HandleProcess
    Dim sDebug As String = ""
    If Not RequiresProcess And Not bForceProcess Then Exit Sub
    Read()
    If Len(m_Contents) = 0 Then Exit Sub
    ' A "<NoProcess" marker anywhere in the file makes it be served raw.
    If InStr(m_Contents, "<NoProcess", CompareMethod.Text) > 0 Then Exit Sub
    ' Parameters must be merged before ApplicationCheck, because $Login reads Params\Logout.
    GetParams()
    If Not Response Is Nothing Then
      If ApplicationCheck(Response) Then Exit Sub
    End If
    ' Data blocks must run before ProcessHTML so the subpackets they fill exist when expressions
    ' read them.
    PreProcess()
    If Not m_Session Is Nothing Then
      ' Falls back to an empty Translation when there is no session, so TranslateWord still has an
      ' object to call.
      m_Translation = m_Session.GetTranslation(My.Application.Info.ProductName)
    Else
      m_Translation = New UCClient.Translation
    End If
    m_Contents = ProcessHTML(m_Contents)
    ' Translation runs last so that {{...}} tokens produced by expansion, for example by @Format,
    ' are translated too.
    Translate()
    Exit Sub
HandleProcess:
    Common.DealError(Err.Description + "  @  HtmlFile.Process")
    Resume Next
  End Sub
  ''' <summary>
  ''' Returns an expanded copy of sHtml and never assigns sHtml or m_Contents. It copies literal
  ''' text and replaces each "[["-block with its value. $FOR and $SECTION consume everything up to
  ''' their matching $next or $end, and $Db/$PageVars blocks that remain are dropped.
  ''' </summary>
  Private Function ProcessHTML(ByRef sHtml As String) As String
    On Error GoTo HandleProcess
    Dim nStart, nLen, nBlock, nEnd As Integer
    Dim sCommand As String
    Dim sBlock As String
    Dim sDo As String
    Dim sParams As String
    Dim HtmlBuffer As New System.Text.StringBuilder
    nStart = 1
    nLen = Len(sHtml)
    nBlock = InStr(nStart, sHtml, "[[")
    While nBlock > 0
      HtmlBuffer.Append(Mid(sHtml, nStart, nBlock - nStart))
      ' With KeepSeps the block comes back with its brackets and nEnd is its length, counting
      ' nested [[ ]] pairs; only 4000 characters are examined.
      sBlock = GetBlock(Mid(sHtml, nBlock, 4000), nEnd, True)
      nStart = nBlock + nEnd
      ' The keyword is the block text up to the first space, brackets included, so "[[%Name]]"
      ' falls through to Case Else.
      Select Case UCase(Left(sBlock, InStr(sBlock & " ", " ") - 1))
        Case "[[$FOR"
          ' The loop name starts at character 8, after "[[$for ". For "[[$for Row in Rows]]" it is
          ' "Row", and the body runs to the "]]" that closes "[[$next Row".
          sParams = Trim(Mid(sBlock, 8, InStr(8, sBlock & " ", " ", CompareMethod.Text) - 8))
          nEnd = InStr(nStart, sHtml, "[[$next " + sParams, vbTextCompare)
          nEnd = InStr(nEnd, sHtml, "]]", vbTextCompare)
          ' A missing $next makes the loop body run to the end of the text.
          If nEnd = 0 Then nEnd = nLen
          ' The +2 keeps the closing "]]" of the $next marker inside the text handed to
          ' ResolveDirective.
          sDo = sBlock + Mid(sHtml, nStart, nEnd - nStart + 2)
          nStart = nEnd + 2
          sDo = ResolveDirective(sDo)
        ' Handles "[[$section Name cond]] A [[$else Name cond2]] B [[$end Name]]". Each pass tests
        ' the condition of the current block; a true one emits the text up to the next $else/$end,
        ' and a false one moves to the next $else.
        Case "[[$SECTION"
          sDo = ""
          While nStart < nLen
            sBlock = Left(sBlock, Len(sBlock) - 1)
            sParams = Trim(Mid(sBlock, InStr(5, sBlock & " ", " ", CompareMethod.Text)))
            sCommand = Trim(Mid(sParams, InStr(sParams & " ", " ") + 1))
            sParams = Left(sParams, InStr(sParams & " ", " ") - 1)
            ' A section or $else with no condition counts as true, so a bare $else acts as the
            ' default branch.
            If Len(sCommand) = 0 Then
              sCommand = "TRUE"
            Else
              sCommand = ResolveExpression(sCommand)
            End If
            ' $else and $end are matched by section name from the current position, and a missing
            ' one counts as the end of the text.
            nEnd = InStr(nStart, sHtml, "[[$else " + sParams, vbTextCompare)
            Dim nEnd2 As Integer = InStr(nStart, sHtml, "[[$end " + sParams, vbTextCompare)
            nEnd = IIf(nEnd = 0, nLen, nEnd)
            nEnd2 = IIf(nEnd2 = 0, nLen, nEnd2)
            ' Truth rule used throughout: a value is true unless it is empty, "0", "FALSE" or
            ' "OFF", with the words compared case-insensitively.
            If Len(sCommand) > 0 And sCommand <> "0" And UCase(sCommand) <> "FALSE" And UCase(sCommand) <> "OFF" Then
              ' The chosen branch is expanded recursively, then scanning resumes after the "]]" of
              ' the section's $end.
              sDo = ProcessHTML(Mid(sHtml, nStart, System.Math.Min(nEnd, nEnd2) - nStart))
              nStart = InStr(nEnd2, sHtml, "]]") + 2
              Exit While
            Else
              ' False with an $else still ahead: read that $else block and loop to test its
              ' condition.
              If nEnd < nEnd2 Then
                nStart = nEnd
                sBlock = Mid(sHtml, nStart, InStr(nStart, sHtml, "]]") - nStart + 2)
                nStart = nStart + Len(sBlock)
              Else
                ' False with no $else left: the whole section yields nothing.
                nStart = InStr(nEnd2, sHtml, "]]") + 2
                Exit While
              End If
            End If
          End While
          If nStart <= 1 Then nStart = nLen
        ' Reached only when PreProcess did not run them, for example without a session; they
        ' produce no output.
        Case "[[$DB", "[[$PAGEVARS"
          sDo = ""
        Case Else
          ' Any other block has its brackets stripped and is resolved as one expression.
          sDo = ResolveExpression(Mid(sBlock, 3, Len(sBlock) - 4))
      End Select
      HtmlBuffer.Append(sDo)
      nBlock = InStr(nStart, sHtml, "[[")
    End While
    HtmlBuffer.Append(Mid(sHtml, nStart))
    Return HtmlBuffer.ToString
    Exit Function
HandleProcess:
    Common.DealError(Err.Description + "  @  HtmlFile.ProcessHTML")
    Resume Next
  End Function
  ''' <summary>
  ''' Copies each PostForm child into Params, then parses the query string into Params as well. A
  ''' key may carry attributes after "__": "Filter_Id__Type_Number=5" creates node Filter\Id with
  ''' text "5" and attribute Type="Number". Underscores in the key become path levels.
  ''' </summary>
  Public Sub GetParams()

    On Error GoTo HandleParam
    Dim sKey As String
    Dim NewPacket As dbPacket
    Dim sLabel, sOldValue, sValue As String
    ' Params is created if missing and receives both the posted form and the query values.
    Dim PostForm As UCClient.dbPacket = m_Packet.SubPacket("Params", True)
    For Each scPacket As dbPacket In m_Packet.SubPacket("PostForm", True).SubPackets
      PostForm.Append(scPacket.Clone)
    Next
    m_Packet.Append(PostForm)
    ' Only text after the first "?" is parsed, so parameters without a "?" are ignored; any
    ' further "?" is treated as "&".
    Dim sParams As String = Mid(m_Params, InStr(m_Params & "?", "?") + 1)
    sParams = Replace(sParams, "?", "&")
    While Len(sParams) > 0
      sValue = Left(sParams, InStr(sParams & "&", "&") - 1)
      sKey = Left(sValue, InStr(sValue & "=", "=") - 1)
      sValue = Mid(sValue, InStr(sValue & "=", "=") + 1)
      ' Attribute pairs follow the first "__" and each pair is "name_value", for example
      ' "Type_Number".
      sLabel = Mid(sKey, InStr(sKey & "__", "__") + 2)
      sKey = Left(sKey, InStr(sKey & "__", "__") - 1)
      ' Only the value is URL-decoded, using UTF-8; the key is used as written.
      sOldValue = System.Web.HttpUtility.UrlDecode(sValue, System.Text.Encoding.UTF8)
      ' Encoded characters in keys are spelled out: "%2b" becomes "ADD_" and any other "%" becomes
      ' "_PERC_", and these underscores then turn into path levels.
      sKey = Replace(sKey, "%2b", "ADD_", , , CompareMethod.Text)
      sKey = Replace(sKey, "%", "_PERC_")
      NewPacket = PostForm.SubPacket(Replace(sKey, "_", "\"), True)
      NewPacket.InnerText = sOldValue
      While Len(sLabel) <> 0
        sKey = Left(sLabel, InStr(sLabel & "__", "__") - 1)
        sValue = Mid(sKey, InStr(sKey & "_", "_") + 1)
        sKey = Left(sKey, InStr(sKey & "_", "_") - 1)
        NewPacket.Attribute(sKey) = sValue
        sLabel = Mid(sLabel, InStr(sLabel & "__", "__") + 2)
      End While
      sParams = Mid(sParams, InStr(sParams & "&", "&") + 1)
    End While
    Exit Sub
HandleParam:
    Common.DealError(Err.Description + "  @  HtmlFile.GetParams")
    Resume Next
  End Sub
  ''' <summary>
  ''' Does nothing if contents are already loaded, so a page can be read ahead of Process.
  ''' </summary>
  Public Sub Read()
    On Error GoTo HandleRead
    If Len(m_Contents) > 0 Then Exit Sub
    ' "DB.XML" has no file behind it. A template is built instead that runs the request's Params
    ' XML as a $db command named Results and then outputs "%\Results.xml", the result packet's
    ' outer XML.
    If m_Filename = "DB.XML" Then
      m_Contents = "[[$db Results " + m_Packet.SubPacket("Params").OuterXml + "]][[%\Results.xml]]"
      Exit Sub
    End If

      m_Contents = GetHtmlFile(m_Filename)

    Exit Sub
HandleRead:
    Common.DealError(Err.Description + "  @  HtmlFile.Read")
    Resume Next
  End Sub
  ''' <summary>
  ''' Replaces each {{text}} with TranslateWord(text). For example, "Hi {{Today}}!" becomes "Hi " +
  ''' translation + "!". Tokens do not nest: each ends at the first "}}" after it.
  ''' </summary>
  Public Sub Translate()
    On Error GoTo HandleTrans
    Dim nExpr As Integer
    Dim nStart As Integer
    Dim nEnd As Integer
    Dim TransBuf As New System.Text.StringBuilder
    nStart = 1
    While True
      nExpr = InStr(nStart, m_Contents, "{{")
      If nExpr = 0 Then
        ' With no token at all, m_Contents is left untouched.
        If nStart = 1 Then
          ' No translatable entities
          Exit Sub
        End If
        TransBuf.Append(Mid(m_Contents, nStart))
        Exit While
      End If
      TransBuf.Append(Mid(m_Contents, nStart, nExpr - nStart))
      nEnd = InStr(nExpr, m_Contents, "}}")
      ' An unclosed "{{" yields an empty expression, so the two braces are dropped and scanning
      ' continues just after them.
      If nEnd = 0 Then nEnd = nExpr + 2
      Dim sExpression As String = Mid(m_Contents, nExpr + 2, nEnd - nExpr - 2)
      sExpression = TranslateWord(sExpression)
      TransBuf.Append(sExpression)
      nStart = nEnd + 2
    End While
    m_Contents = TransBuf.ToString
    Exit Sub
HandleTrans:
    Common.DealError(Err.Description + "  @  HtmlFile.Translate")
    Resume Next
  End Sub
  Public Function TranslateWord(ByVal sWord As String, Optional ByVal p1 As String = "", Optional ByVal p2 As String = "") As String
    On Error GoTo HandleTrans
    If m_Translation Is Nothing Then Return sWord
    ' Line breaks and tabs inside a token are removed so a token spread over lines still matches
    ' its translation key.
    sWord = sWord.Replace(vbCr, "")
    sWord = sWord.Replace(vbLf, "")
    sWord = sWord.Replace(vbTab, "")
    Return m_Translation.Translate(sWord, False, p1, p2)
    Exit Function
HandleTrans:
    Common.DealError(Err.Description + "  @  HtmlFile.TranslateWord")
    Resume Next
  End Function
  ''' <summary>
  ''' Reads one token from the start of sText, choosing its end by the first character: "(" runs to
  ''' the matching ")", "%" to the next space, "$" to "]]", a quote to the next quote, "[[" to the
  ''' matching "]]" and "{{" to "}}". Digits give their numeric prefix, and anything else is the
  ''' whole text. Length receives the characters consumed, and KeepSeps keeps the delimiters in the
  ''' result.
  ''' </summary>
  Public Function GetBlock(ByVal sText As String, Optional ByRef Length As Integer = 0, Optional ByVal KeepSeps As Boolean = False) As String
    On Error GoTo HandleGet
    Dim nLen As Integer
    Dim nFlag As Integer
    Dim ch As String
    Dim sTok As String
    Dim sBlock As String = ""
    ch = Left(sText & " ", 1)
    nFlag = 1
    Select Case ch
      Case "("
        sTok = ")"
      Case "%"
        sTok = " "
      Case "$"
        sTok = "]]"
      Case """"
        sTok = """"
      Case Else
        If Left(sText & "  ", 2) = "[[" Then
          ch = "[["
          sTok = "]]"
        ElseIf Left(sText & "  ", 2) = "{{" Then
          ch = "{{"
          sTok = "}}"
        Else
          ' A leading digit ends the token at the first space: "12 x" returns "12" with Length 2.
          If InStr("0123456789", Left(sText & " ", 1)) Then
            Dim iSp As Integer = InStr(sText & " ", " ") - 1
            sBlock = Val(Left(sText, iSp))
            Length = iSp
            Return sBlock
          Else
            sBlock = sText
            Length = Len(sText)
            Return sBlock
          End If
        End If
    End Select
    ' A one-character text, which can only be a lone opener, returns "".
    If Len(sText) < 2 Then Return sBlock
    Dim n1 As Integer = Len(ch)
    Dim n2 As Integer = Len(sTok)
    ' Depth counting: "(a (b) c) d" reaches depth 2 at the inner "(" and 0 at position 9, giving
    ' "a (b) c". The closer is tested first so a quote can close itself.
    For nLen = 2 To Len(sText)
      If Mid(sText, nLen, n2) = sTok Then
        nFlag = nFlag - 1
        If nFlag <= 0 Then Exit For
      ElseIf Mid(sText, nLen, n1) = ch Then
        nFlag = nFlag + 1
      End If
    Next
    ' If no closer is found the loop leaves nLen at Len+1, so the token takes the whole rest of
    ' the text.
    Length = nLen + n2 - 1
    ' A % token keeps its "%" and stops before the space: "%Name x" gives "%Name" with Length 6.
    If ch = "%" Then
      sBlock = Left(sText, nLen - 1)
      Return sBlock
    End If
    If KeepSeps Then
      ' For "$" the result keeps the "$" but not the "]]" that ended it.
      If ch = "$" Then sTok = ""
      sBlock = ch + Mid(sText, Len(ch) + 1, nLen - Len(ch) - 1) + sTok
      Return sBlock
    End If
    sBlock = Mid(sText, Len(ch) + 1, nLen - Len(ch) - 1)
    Return sBlock
    Exit Function
HandleGet:
    Common.DealError(Err.Description + "  @  HtmlFile.GetBlock")
    Resume Next
  End Function
  ''' <summary>
  ''' Evaluates one expression according to its first character: [[…]] is unwrapped, $ is a
  ''' directive, @ a function, ( an equation, { a translation, % a packet path and a quote a
  ''' literal. Anything else is returned as written. The result can be a string, a number or a
  ''' Boolean.
  ''' </summary>
  Public Function ResolveExpression(ByVal sExpr As String) As Object
    On Error GoTo HandleExpr
    Dim bRedo As Boolean = False
    Dim scPacket As dbPacket = Nothing
    Dim sProperty As String = ""
    Dim sResults As Object = ""
    If Len(sExpr) = 0 Then Return sResults
    Select Case Left(sExpr, 1)
      Case "["
        ' Only [[ followed by $, @, ( or % is unwrapped and evaluated; other bracketed text is
        ' returned literally.
        If Left(sExpr, 2) = "[[" AndAlso InStr("$@(%", Mid(sExpr, 3, 1)) > 0 Then
          sResults = ResolveExpression(GetBlock(sExpr))
        Else
          sResults = sExpr
        End If
      Case "$"
        sResults = ResolveDirective(sExpr)
      Case "@"
        sResults = ResolveFunction(sExpr)
      Case "("
        sResults = ResolveEquation(GetBlock(sExpr))
      Case "{"
        sResults = TranslateWord(GetBlock(sExpr))
      Case "%"
        ' Paths may be written with "/"; they are looked up with "\" and the result has "\" turned
        ' back into "/".
        If InStr(sExpr, "/") Then
          bRedo = True
          sExpr = Replace(sExpr, "/", "\")
        End If
        ' Nested blocks inside a path are expanded first, so "%Rows\[[%Index]]" picks a child by
        ' another value.
        If InStr(sExpr, "[[") > 0 Then
          sExpr = ProcessHTML(sExpr)
        End If
        sExpr = Mid(sExpr, 2)
        ' Text after the first dot selects a property: "%Contact\Phone.Type" reads the Type
        ' attribute of node Contact\Phone.
        sProperty = Mid(sExpr, InStr(sExpr & ".", ".") + 1)
        sExpr = Left(sExpr, InStr(sExpr & ".", ".") - 1)
        ' The first path segment can redirect the lookup to the session's User or Policy packet;
        ' SYSTEM and ENTERPRISE always give "", and any other path is looked up in m_Packet.
        Select Case UCase(Left(sExpr, InStr(sExpr + "\", "\") - 1))
          Case "USER"
            sExpr = Mid(sExpr, InStr(sExpr & "\", "\") + 1)
            If Not m_Session Is Nothing Then
              scPacket = m_Session.User.SubPacket(sExpr)
            End If
          Case "POLICY"
            sExpr = Mid(sExpr, InStr(sExpr & "\", "\") + 1)
            If Not m_Session Is Nothing Then
              scPacket = m_Session.Policy.SubPacket(sExpr)
            End If
          Case "SYSTEM"
            Return ""
          Case "ENTERPRISE"
            Return ""
          Case Else
            scPacket = m_Packet.SubPacket(sExpr)
        End Select
        If scPacket Is Nothing Then
          Return ""
        End If
        If Len(sProperty) = 0 Then
          ' A node marked Type="Number" yields a Double, which makes ResolveEquation compare it
          ' numerically rather than as text.
          If UCase(scPacket.Attribute("Type", "")) = "NUMBER" Then
            sResults = Val(scPacket.InnerText)
          Else
            sResults = scPacket.InnerText
          End If
        Else
          Select Case UCase(sProperty)
            Case "NAME"
              ' NAME prefers a Name attribute over the node's own name.
              sResults = scPacket.Attribute("Name", scPacket.Name)
            Case "XML"
              Return scPacket.OuterXml
            Case "INNERXML"
              Return scPacket.InnerXml
            Case "MERGE"
              ' MERGE is True when the node's text is exactly "*".
              sResults = (scPacket.InnerText = "*")
            Case Else
              sResults = scPacket.Attribute(sProperty)
          End Select
        End If
        If bRedo Then
          sResults = Replace(sResults, "\", "/")
          Return sResults
        End If
        If Len(sResults) = 0 Then
          Return ""
        ElseIf VarType(sResults) = VariantType.String Then
          Return (sResults)
        Else
          Return (sResults)
        End If
      ' A quoted literal comes back without its quotes.
      Case """"
        sResults = GetBlock(sExpr)
        Return sResults
      Case Else
        Return sExpr
    End Select
    Return sResults
    Exit Function
HandleExpr:
    Common.DealError(Err.Description + "  @  HtmlFile.ResolveExpression")
    Resume Next
  End Function
  ''' <summary>
  ''' Runs one "$command params" directive and returns its value. Most commands return text to
  ''' insert. SET, XML, TABULATE and FOR also write into m_Packet, and REM, NEXT and unknown
  ''' commands return "".
  ''' </summary>
  Public Function ResolveDirective(ByVal sExpr As String) As Object
    On Error GoTo HandleDirective
    Dim nStart, nBlocks As Integer
    Dim sCommand, sParams As String
    Dim sFile, sTrans, sTrans2 As String
    Dim bRedo As Boolean
    Dim LoopNum As Integer
    Dim scPacket As dbPacket
    Dim xmlCommand As XmlDocument
    Dim HtmlFile As HtmlFile
    ' The command is the word after the first "$", upper-cased; parameters are everything after
    ' the first space.
    sCommand = Mid(sExpr, InStr(sExpr & "$", "$") + 1)
    sCommand = UCase(Left(sCommand, InStr(sCommand & " ", " ") - 1))
    sParams = Mid(sExpr, InStr(sExpr & " ", " ") + 1)
    Dim sResults As Object = ""
    Select Case sCommand
      Case "XML"
        ' "$xml Target expr" renders the file named by expr as a separate page with the same
        ' session, parameters and packet, parses its output as XML and stores the root under
        ' Target.
        xmlCommand = New XmlDocument
        xmlCommand.XmlResolver = Nothing
        sFile = Left(sParams, InStr(sParams & " ", " ") - 1)
        sParams = Trim(Mid(sParams, Len(sFile) + 1))
        sTrans = ResolveExpression(sParams) & ""
        HtmlFile = New HtmlFile(m_Session, sTrans, m_Params, m_Packet)
        HtmlFile.PreProcess()
        HtmlFile.Process(Nothing)
        Dim sContents As String = HtmlFile.GetText
        xmlCommand.LoadXml(sContents)
        m_Packet.SubPacket(sFile) = New dbPacket(xmlCommand.DocumentElement)
      Case "IF"
        ' "$if cond a b" yields the resolved a when cond is true by the section truth rule, and
        ' otherwise the resolved remainder b.
        sFile = GetBlock(sParams, nStart, True)
        sParams = Trim(Mid(sParams, nStart + 1))
        sTrans = ResolveExpression(sFile) & ""
        sFile = GetBlock(sParams, nStart, True)
        sParams = Trim(Mid(sParams, nStart + 1))
        If Len(sTrans) > 0 And sTrans <> "0" And UCase(sTrans) <> "FALSE" And UCase(sTrans) <> "OFF" Then
          sResults = ResolveExpression(sFile)
        Else
          sResults = ResolveExpression(sParams)
        End If

      Case "FILEEXIST"
        sFile = GetBlock(sParams, nStart)
        sParams = Trim(Mid(sParams, nStart + IIf(Left(sParams & " ", 1) = "%", 1, 3)))
        sTrans = ResolveExpression(sFile)
        ' Yields the resolved first token when HtmlExist accepts it, and otherwise the resolved
        ' fallback expression.
        If Not HtmlExist(sTrans) Then
          sTrans = ResolveExpression(sParams)
        End If
        sResults = sTrans
      Case "XMLEXIST"
        sFile = GetBlock(sParams, nStart)
        sParams = Trim(Mid(sParams, nStart + IIf(Left(sParams & " ", 1) = "%", 1, 3)))
        sTrans = ResolveExpression(sFile)
        ' Wraps a non-empty value in an element named by the second argument, or by Common.FileEnd
        ' of the first token when none is given; an empty value yields "".
        If Len(sParams) = 0 Then sParams = Common.FileEnd(sFile)
        If Len(sTrans & "") > 0 Then
          sTrans = "<" + sParams + ">" + sTrans + "</" + sParams + ">"
        End If
        sResults = sTrans
      Case "EXIST"
        sFile = GetBlock(sParams, nStart)
        sParams = Trim(Mid(sParams, nStart + 1))
        sTrans = ResolveExpression(sFile)
        ' "$exist a b" yields a when it resolves to non-empty text, and otherwise b.
        If Len(sTrans) = 0 Then
          sTrans = ResolveExpression(sParams)
        End If
        sResults = sTrans
      Case "OPTIONAL"
        ' "$optional Tag expr" yields "<Tag>value</Tag>", or nothing when the value is empty.
        sFile = Left(sParams, InStr(sParams & " ", " ") - 1)
        sParams = Trim(Mid(sParams, Len(sFile) + 1))
        sTrans = ResolveExpression(sParams)
        If Len(sTrans) > 0 Then
          sResults = "<" + sFile + ">" + sTrans + "</" + sFile + ">"
        End If
      Case "DATE"
        If Len(sParams) > 0 Then
          sTrans = ResolveExpression(sParams)
          If Len(sTrans) > 0 Then
            ' A value written as "#YYYY-MM-DD...#" is split by fixed positions (year 2-5, month
            ' 7-8, day 10-11); anything else goes through CDate. Without parameters the result is
            ' today's short date.
            If Left(Left(sTrans + " ", 1) + Right(" " + sTrans, 1), 2) = "##" Then
              sResults = DateSerial(Val(Mid(sTrans, 2, 4)), Val(Mid(sTrans, 7, 2)), Val(Mid(sTrans, 10, 2)))
            Else
              sResults = CDate(sTrans)
            End If
          End If
          Return sResults
        Else
          Return Today.ToShortDateString
        End If
      Case "TIME"
        If Len(sParams) > 0 Then
          sTrans = ResolveExpression(sParams)
          If Len(sTrans) > 0 Then
            ' For a "#...#" value the text after the first space, with "#" removed, is the time;
            ' other values are formatted as hh:mm:ss.
            If Left(Left(sTrans + " ", 1) + Right(" " + sTrans, 1), 2) = "##" Then
              sTrans = Trim(Mid(sTrans, InStr(sTrans & " ", " ") + 1))
              sResults = Replace(sTrans, "#", "")
            Else
              sResults = Format(CDate(sTrans), "hh:mm:ss")
            End If
          End If
          Return sResults
        Else
          Return Now.ToShortTimeString
        End If
      Case "TABULATE"
        ' "$tabulate Target Source" turns Source's items into a cross table under Target: a
        ' Columns list of distinct Grouping2 values plus a leading "Axis" column, and one Row per
        ' distinct Grouping holding each item's DataValue in its column.
        sFile = Left(sParams, InStr(sParams & " ", " ") - 1)
        sParams = Trim(Mid(sParams, Len(sFile) + 1))
        sTrans = Mid(sParams, InStr(sParams & " ", " ") + 1)
        sParams = Left(sParams, InStr(sParams & " ", " ") - 1)

        Dim gPacket As UCClient.dbPacket = m_Packet.SubPacket(sParams, True)
        ' Source items may sit directly under Source or under its Entities child.
        If gPacket.HasSubPacket("Entities") Then gPacket = gPacket.SubPacket("Entities")
        Dim cPacket As UCClient.dbPacket = m_Packet.SubPacket(sFile, True)
        Dim hCol As UCClient.dbPacket = cPacket.SubPacket("Columns", True)
        Dim hRows As UCClient.dbPacket = cPacket.SubPacket("Rows", True)
        Dim sGroups As String = ""
        If gPacket.SubPacket("#1").Count > 0 Then
          sExpr = gPacket.SubPacket("#1").SubPacket("#1").Name
        Else
          sExpr = ""
        End If
        For Each scPacket In gPacket.SubPackets
          sExpr = scPacket.Value("Grouping2", "")
          ' Values are stored as ":::value;;;" so that a match is exact and case-insensitive;
          ' ":::A;;;" does not match inside ":::AB;;;".
          If InStr(sGroups, ":::" & sExpr & ";;;", CompareMethod.Text) = 0 Then
            sGroups = sGroups & ":::" & sExpr & ";;;"
          End If
        Next
        sExpr = sGroups
        While Len(sExpr) > 0
          Dim cCol2 As dbPacket = New dbPacket("col")
          cCol2.innerText = Mid(sExpr, 4, InStr(sExpr & ";;;", ";;;") - 4)
          sExpr = Mid(sExpr, InStr(sExpr & ";;;", ";;;") + 3)
          hCol.Append(cCol2)
        End While
        hCol.Sort("innernumber", True)
        ' Axis is inserted at position 0 after sorting, so cell "#1" of every row is its Grouping
        ' label and data cells start at "#2".
        hCol.Insert(0, New dbPacket("Col", "InnerText=Axis"))
        Dim cRows As UCClient.dbPacket = Nothing
        For Each scPacket In gPacket.SubPackets
          Dim sWord As String = scPacket.Value("Grouping")
          Dim sGroup2 As String = scPacket.Value("Grouping2")
          Dim dValue As Double = Val(scPacket.Value("DataValue"))
          bRedo = True
          ' Consecutive items with the same Grouping reuse the current row; otherwise existing
          ' rows are searched, and a new row gets its label plus one empty cell per data column.
          If cRows Is Nothing OrElse cRows.Value("#1") <> sWord Then
            bRedo = False
            For Each cRows In hRows.SubPackets
              If cRows.Value("#1") = sWord Then
                bRedo = True
                Exit For
              End If
            Next
            If Not bRedo Then
              LoopNum = LoopNum + 1
              cRows = New dbPacket("Row" & LoopNum)
              cRows.Value("col", True) = sWord
              For nCh As Integer = 1 To hCol.Count - 1
                Dim cCol2 As dbPacket = New dbPacket("col")
                cRows.Append(cCol2)
              Next
            End If
          End If
          nStart = 0
          ' The column's position n among Columns selects cell "#n" in the row; the Axis column is
          ' skipped so labels are never overwritten.
          For Each cCol1 As dbPacket In hCol.SubPackets
            nStart = nStart + 1
            If nStart <> 1 AndAlso cCol1.innerText = sGroup2 Then
              cRows.Value("#" & nStart) = CStr(dValue) & ""
              Exit For
            End If
          Next
          ' Found rows are written back by name, while new rows are appended.
          If bRedo Then
            hRows.SubPacket(cRows.Name) = cRows
          Else
            hRows.Append(cRows)
          End If
        Next
        bRedo = bRedo
      Case "REM", "REMARK"
      Case "COUNT"
        ' Number of direct children under the given path.
        Return m_Packet.SubPacket(sParams).SubPackets.Count
      Case "SET"
        ' The target name is upper-cased, so later lookups rely on m_Packet matching names
        ' case-insensitively.
        sFile = UCase(Left(sParams, InStr(sParams & " ", " ") - 1))
        sParams = Mid(sParams, InStr(sParams & " ", " ") + 1)
        ' A value starting with a quote, @, $, % or ( is a sequence of tokens concatenated in
        ' order: `$set Title "Call " %Id` stores "Call 42" when Id is 42. An empty value also
        ' takes this branch and stores "".
        If InStr("""@$%(", Left(sParams, 1)) > 0 Then
          sTrans = ""
          While Len(sParams) > 0
            nStart = 1
            ' Parenthesised tokens keep their brackets so ResolveExpression still sees them as
            ' equations.
            sTrans2 = GetBlock(sParams, nBlocks, Left(sParams, 1) = "(")
            sParams = Trim(Mid(sParams, nBlocks + 1))
            If InStr("""@$%(", Left(sTrans2, 1)) > 0 Then
              sTrans2 = ResolveExpression(sTrans2)
            End If
            sTrans = sTrans + sTrans2
          End While
          m_Packet.Value(sFile, True) = sTrans
        ElseIf InStr("[[", Left(sParams, 1)) > 0 Then
          sTrans = ProcessHTML(sParams)
          m_Packet.Value(sFile, True) = sTrans
        Else
          ' A bare path makes the target refer to the subpacket found at that path rather than
          ' store text.
          m_Packet.SubPacket(sFile) = m_Packet.SubPacket(sParams)
        End If
      Case "TRANSLATE"
        ' "$translate word p1 p2" translates the first token, passing the two resolved parameters
        ' to the translation.
        sFile = GetBlock(sParams, nStart)
        sParams = Trim(Mid(sParams, nStart + 1))
        sTrans = GetBlock(sParams, nStart, True)
        sParams = Trim(Mid(sParams, nStart + IIf(Left(sParams & " ", 1) = "%", 1, 3)))
        sTrans2 = GetBlock(sParams, , True)
        sResults = TranslateWord(sFile, ResolveExpression(sTrans) & "", ResolveExpression(sTrans2) & "")
      Case "FOR"
        ' "$for Var Counter in Path]]body[[$next Var]]": both names are upper-cased, and Counter
        ' is optional.
        sTrans = UCase(Left(sParams, InStr(1, sParams & " in ", " in ", CompareMethod.Text) - 1))
        sFile = Mid(sTrans, InStr(sTrans & " ", " ") + 1)
        sTrans = Left(sTrans, InStr(sTrans & " ", " ") - 1)
        sParams = Mid(sParams, InStr(1, sParams & " in ", " in ", CompareMethod.Text) + 4)
        sExpr = Mid(sParams, InStr(sParams & "]]", "]]") + 2)
        sParams = Left(sParams, InStr(sParams & "]]", "]]") - 1)
        sTrans2 = ""

        Dim fPacket As dbPacket = m_Packet.SubPacket(sParams)
        ' Each child that has an XML element is bound as subpacket Var, with its name copied to
        ' Var's Name attribute, and the body is expanded once per child. The $next marker left in
        ' the body resolves to nothing.
        For Each sPack As dbPacket In fPacket.SubPackets
          ' The counter is 1-based and also counts children skipped for lacking an element.
          nStart = nStart + 1
          If sPack.XmlElement IsNot Nothing Then
            m_Packet.SubPacket(sTrans) = sPack
            m_Packet.SubPacket(sTrans).Attribute("Name") = sPack.Name
            If Len(sFile) > 0 Then
              m_Packet.Value(sFile) = nStart
            End If
            sTrans2 = sTrans2 + ProcessHTML(sExpr)
          End If
        Next
        ' The loop variable and counter are cleared afterwards so they do not leak into the rest
        ' of the page.
        m_Packet.SubPacket(sTrans) = Nothing
        m_Packet.Value(sFile) = ""
        sResults = sTrans2
      Case "NEXT"
      Case Else
    End Select
    Return sResults
    Exit Function
HandleDirective:
    Common.DealError(Err.Description + "  @  HtmlFile.ResolveDirective")
    Resume Next
  End Function
  ''' <summary>
  ''' Evaluates "lhs op rhs" with the parentheses already removed. When lhs is numeric, rhs is
  ''' converted with Val so the comparison is numeric: with Count typed Number as 12, "%Count &gt;
  ''' 5" is True, while an untyped "12" compared as text is lower than "5".
  ''' </summary>
  Public Function ResolveEquation(ByVal sExpr As String) As Object
    On Error GoTo HandleEquation
    Dim nLen As Integer
    Dim sOp As String = GetBlock(sExpr, nLen, True)
    Dim lhs As Object = ResolveExpression(sOp)
    Dim rhs As Object
    sExpr = Trim(Mid(sExpr, nLen + 1))
    sOp = Trim(Left(sExpr, InStr(sExpr & " ", " ") - 1))
    sExpr = Trim(Mid(sExpr, InStr(sExpr & " ", " ") + 1))
    rhs = ResolveExpression(Me.GetBlock(sExpr, 0, True))
    Select Case VarType(lhs)
      Case VariantType.Decimal, VariantType.Double, VariantType.Integer, VariantType.Single, VariantType.Long
        rhs = Val(rhs)
    End Select
    Dim res As Object
    Select Case UCase(sOp)
      Case "="
        res = (lhs = rhs)
      Case "<"
        res = (lhs < rhs)
      Case ">"
        res = (lhs > rhs)
      Case "<="
        res = (lhs <= rhs)
      Case ">="
        res = (lhs >= rhs)
      Case "<>"
        res = (lhs <> rhs)
      Case "+"
        res = Val(lhs & "") + Val(rhs & "")
      Case "-"
        res = Val(lhs & "") - Val(rhs & "")
      Case "/"
        ' Division by zero yields 0 instead of failing.
        If Val(rhs) = 0 Then
          res = 0
        Else
          res = Val(lhs & "") / Val(rhs & "")
        End If
      Case "*"
        res = Val(lhs & "") * Val(rhs & "")
      Case "%", "MOD"
        res = Val(Val(lhs & "")) Mod Val(Val(rhs & ""))
      Case "^"
        res = Math.Pow(Val(lhs & ""), Val(rhs & ""))
      Case "&"
        res = lhs & rhs
      Case "AND"
        res = lhs And rhs
      Case "OR"
        ' Empty operands count as False before the Or.
        res = IIf(Len(lhs) <> 0, lhs, False) Or IIf(Len(rhs) <> 0, rhs, False)
      Case "IN", "INLIST"
        ' IN tests membership in a comma list case-insensitively: "(%Dir IN I,O)" is True when Dir
        ' is "i".
        res = (InStr(1, "," & rhs & ",", "," & lhs & ",", CompareMethod.Text) > 0)
      Case Else
        ' An unknown or missing operator returns lhs, so "(%X)" simply yields X's value.
        Return lhs
    End Select
    Return res
    Exit Function
HandleEquation:
    Common.DealError(Err.Description + "  @  HtmlFile.ResolveEquation")
    Resume Next
  End Function
  Public Function ResolveFunction(ByVal sExpr As String) As Object
    On Error GoTo HandleFunction
    Dim sCommand As String = UCase(Mid(sExpr, 2, InStr(sExpr & " ", " ") - 2))
    Dim sParams As String = Mid(sExpr, InStr(sExpr & " ", " ") + 1)
    Dim sTrans As String
    Dim sTrans2 As String
    Dim nStart As Long
    Dim sTrans3 As String
    Dim cPacket As UCClient.dbPacket
    Dim dPct As Double
    Dim sResults As Object = ""
    sTrans = GetBlock(sParams, nStart, True)
    sParams = Trim(Mid(sParams, nStart + 1))
    sTrans2 = GetBlock(sParams, nStart, True)
    sParams = Trim(Mid(sParams, nStart + 1))
    sTrans3 = GetBlock(sParams, nStart, True)
    sParams = Trim(Mid(sParams, nStart + 1))
    sExpr = GetBlock(sParams, nStart, True)
    Select Case sCommand

      Case "IMAGEPATH"
        sResults = "res://" + My.Application.Info.DirectoryPath + "\Images.dll/23/"
      Case "PAGENAME"
        sResults = UCase(Common.FileEnd(m_Filename))
      Case "APPLICATIONNAME"
        sResults = Common.GetSetting("Machine\ApplicationName", "UnifiedCommunications")
      Case "UCSERVER.IP"
        ' A loopback server address is replaced by the session's local IP so clients get a
        ' reachable address.
        If UCSERVER = "127.0.0.1" Then
          sResults = m_Session.LocalIP
        Else
          sResults = UCSERVER
        End If

      Case "SESSION.ID"
        sResults = m_Session.Id
      Case "SESSION.LANGUAGE"
        sResults = m_Session.Language
      Case "USER.ID"
        sResults = m_Session.User.Value("Id")
      Case "HTTPSERVER.PUBLICIP"
        sCommand = CStr(m_Packet.Value("Host"))
        ' Host value without any ":port" suffix.
        sResults = Left(sCommand, InStr(sCommand + ":", ":") - 1)
      Case "HOST"
        sResults = m_Packet.Value("Host")
      Case "CLIENT.IP"
        nStart = CLng(m_Packet.Value("HttpIndex", 0))
        sResults = m_Session.LocalIP
      Case "HTTPSERVER.LOCALIP"
      Case "AGGREGATEMAX", "AGGREGATEMIN", "AGGREGATESUM", "AGGREGATEAVE"
        ' The first token is split into a packet path and a field name.
        sTrans2 = Trim(Mid(sTrans, InStr(sTrans & " ", " ") + 1))
        sTrans = Trim(Left(sTrans, InStr(sTrans & " ", " ") - 1))
        cPacket = m_Packet.SubPacket(sTrans)
        sResults = Aggregate(sCommand, cPacket, sTrans2)
      Case "PHONEBOOKENTRY"
        ' The entry type is resolved; the second token is used as a raw path into m_Packet.
        sResults = PhoneBookEntry(ResolveExpression(sTrans), m_Packet.SubPacket(sTrans2))
      Case "COUNT"
        sResults = m_Packet.SubPacket(sParams).SubPackets.Count
      Case "MODIFYURL"
        sTrans = ResolveExpression(sTrans)
        sTrans2 = ResolveExpression(sTrans2)
        ' Sets one query parameter on the current URL. With m_Url "Page.htm?a=1&b=2", "@ModifyUrl
        ' b 5" cuts at "&b=", drops the old "b=2" and returns "Page.htm?a=1&b=5". A missing
        ' parameter is appended with "&", or with "?" when the URL has none.
        sExpr = m_Url
        If InStr(1, sExpr, "&" + sTrans + "=", CompareMethod.Text) > 0 Then
          sTrans3 = Left(sExpr, InStr(1, sExpr, "&" + sTrans + "=", CompareMethod.Text) - 1)
        Else
          sTrans3 = Left(sExpr, InStr(1, sExpr & "?" + sTrans + "=", "?" + sTrans + "=", CompareMethod.Text) - 1)
        End If
        sExpr = Mid(sExpr, Len(sTrans3) + 2)
        sExpr = Mid(sExpr, InStr(sExpr & "&", "&") + 1)
        sResults = sTrans3 & IIf(InStr(sTrans3, "?") > 0, "&", "?") & sTrans & "=" & sTrans2 & sExpr
      Case "PERCENT"
        ' Both operands are evaluated as equations. "@Percent 200 50 1" gives 50/200*100 = 25,
        ' rounded to 1 place: "25%". An empty or zero base yields "".
        sTrans = ResolveExpression("(" + sTrans + ")")
        sTrans2 = ResolveExpression("(" + sTrans2 + ")")
        If Len(sTrans) = 0 Or Len(sTrans2) = 0 Or Val(sTrans) = 0 Then Return sResults
        dPct = CDbl(sTrans2) / CDbl(sTrans) * 100#
        sResults = Math.Round(dPct, CInt(Val(sTrans3))) & "%"
      Case "COST"
        sTrans = ResolveExpression("(" + sTrans + ")")
        ' The value is in hundredths: 1234 becomes 12.34, formatted as local currency with 2
        ' decimals.
        sResults = FormatCurrency(CDbl(sTrans) / 100, 2, TriState.True, TriState.UseDefault, TriState.UseDefault)
      Case "LOOKUP"
        sTrans = ResolveExpression(sTrans)
        sTrans2 = ResolveExpression(sTrans2)
        ' The list has the form "key,value;key,value". The leading ";" makes only whole keys
        ' match: key "O" in "I,In;O,Out" gives "Out".
        nStart = InStr(1, ";" + sTrans2, ";" + sTrans + ",", CompareMethod.Text)
        sResults = sTrans
        ' A missing key yields the key in proper case, or the raw third token when the key is
        ' empty.
        If nStart = 0 Then
          If Len(sTrans) > 0 Then
            sResults = Common.Proper(sTrans)
          Else
            sResults = sTrans3
          End If
          Return sResults
        End If
        sTrans2 = Mid(sTrans2, nStart)
        sTrans2 = Mid(sTrans2, InStr(sTrans2 & ",", ",") + 1)
        sTrans2 = Left(sTrans2, InStr(sTrans2 & ";", ";") - 1)
        sResults = sTrans2
      Case "EVAL"
        sTrans = ResolveExpression("(" + sTrans + ")")
        ' The evaluated result is expanded again as a template.
        sResults = ProcessHTML(sTrans)
      Case "PROPER"
        sTrans = ResolveExpression(sTrans)
        sResults = Common.Proper(sTrans)
      Case "SENTENCE"
        sTrans = ResolveExpression(sTrans)
        ' A "#...#" value is read as a date by fixed positions; otherwise the text is put in
        ' sentence case through Common.Proper.
        If Left(sTrans, 1) + Right(sTrans, 1) = "##" Then
          sResults = DateSerial(Val(Mid(sTrans, 2, 4)), Val(Mid(sTrans, 7, 2)), Val(Mid(sTrans, 10, 2)))
        Else
          sResults = Common.Proper(sTrans, True)
        End If
      Case "LEFT"
        sResults = Left(ResolveExpression(sTrans), Val(sTrans2))
      Case "MID"
        sResults = Mid(ResolveExpression(sTrans), Val(sTrans2), Val(sTrans3))
      Case "RIGHT"
        sResults = Right(ResolveExpression(sTrans), Val(sTrans2))
      Case "INT"
        sTrans = Val(ResolveExpression("(" + sTrans + ")") & "")
        sTrans2 = Val(ResolveExpression("(" + sTrans2 + ")") & "")
        ' A non-zero second argument rounds up: "@Int 2.3 1" gives 3, and "@Int 2.3" gives 2.
        If sTrans2 <> 0 And Int(sTrans) <> sTrans Then sTrans = sTrans + 1
        sResults = Int(sTrans)
      Case "FIX"
        sTrans = ResolveExpression("(" + sTrans + ")") & ""
        If Len(sTrans) = 0 Then Return sResults
        dPct = Val(sTrans)
        sResults = Math.Round(dPct, CInt(Val(sTrans2)))
      Case "DIGITSONLY"
        sResults = Common.DigitsOnly(ResolveExpression(sTrans))
      Case "COLOR"
        ' Gives each name a stable colour: the first request for a name takes the next entry from
        ' a fixed list at ColorIndex, caches it as "Color"+name and advances the index.
        sTrans = "Color" + Replace(ResolveExpression(sTrans) & "", " ", "")
        If sTrans = "Color" Then
          sTrans2 = ""
        Else
          sTrans2 = CStr(m_Packet.Value(sTrans))
        End If
        If Len(sTrans2) = 0 Then
          sTrans3 = CStr(m_Packet.Value("ColorIndex", 1))
          ' Errors raised by the list pick are ignored, and normal error handling resumes
          ' afterwards.
          On Error Resume Next
          sTrans2 = Choose(CDbl(sTrans3), "aa6666", "33ff33", "ff3333", "3333ff", "ffff33", "666666", "66aa66", "6666aa", "66aaaa", "aa66aa", "663300", "336600", "00aa22", "006666", "660066", "aaaa00", "aa00aa", "336633")
          On Error GoTo HandleFunction
          m_Packet.Value(sTrans) = sTrans2
          m_Packet.Value("ColorIndex") = CDbl(sTrans3) + 1
        End If
        sResults = sTrans2
      Case "NOW"
        sTrans = ResolveExpression(sTrans)
        Select Case UCase(sTrans)
          Case "FULL DATE"
            sResults = Format(Now, "dddd, dd MMMM yyyy")
          Case Else
            sResults = Format(Now, sTrans)
        End Select
      Case "FORMAT"
        sTrans = ResolveExpression(sTrans)
        sTrans2 = ResolveExpression(sTrans2)
        ' Applies space-separated format words from left to right, each to the result of the one
        ' before. Many produce {{...}} tokens that Translate converts later, for example DIRECTION
        ' turns "I" into "{{In}}".
        While Len(sTrans2) > 0
          Select Case UCase(Left(sTrans2, InStr(sTrans2 + " ", " ") - 1))
            Case "PROPER"
              sTrans = Common.Proper(sTrans & "")
            Case "DOW"
              sTrans = Choose(Val(sTrans), "{{Sunday}}", "{{Monday}}", "{{Tuesday}}", "{{Wednesday}}", "{{Thursday}}", "{{Friday}}", "{{Saturday}}")
            Case "TIME"
              If Left(sTrans, 1) = "#" Then sTrans = Mid(sTrans, 2)
              ' Expects "YYYY-MM-DD hh:mm:ss" after an optional "#": hours at 12, minutes at 15
              ' and seconds at 18.
              sTrans = TimeSerial(Val(Mid(sTrans, 12, 2)), Val(Mid(sTrans, 15, 2)), Val(Mid(sTrans, 18, 2)))
            Case "DATE"
              If Len(sTrans) = 0 Then
                Return ""
              End If
              ' CONTAINS: # YYYY MM DD
              If Left(sTrans, 1) = "#" Then sTrans = Mid(sTrans, 2)
              sTrans = DateSerial(Val(Mid(sTrans, 1, 4)), Val(Mid(sTrans, 6, 2)), Val(Mid(sTrans, 9, 2)))
              sTrans = CStr(DateAndTime.Day(sTrans)) & " {{" & Choose(Month(sTrans), "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec") & "}} " & Year(sTrans)
            Case "DATE2"
              If Len(sTrans) = 0 Then
                Return ""
              End If
              ' CONTAINS: # YYYY MM DD
              If Left(sTrans, 1) = "#" Then sTrans = Mid(sTrans, 2)
              sTrans = DateSerial(Val(Mid(sTrans, 1, 4)), Val(Mid(sTrans, 6, 2)), Val(Mid(sTrans, 9, 2)))
              ' Dates become "{{Today}}", "{{Yesterday}}", a weekday name for two to seven days
              ' back, and otherwise "day {{Mon}} year".
              If CDate(sTrans) = Today Then
                sTrans = "{{Today}}"
              ElseIf CDate(sTrans) = DateAdd(DateInterval.Day, -1, Today) Then
                sTrans = "{{Yesterday}}"
              ElseIf CDate(sTrans) <= DateAdd(DateInterval.Day, -2, Today) And CDate(sTrans) >= DateAdd(DateInterval.Day, -7, Today) Then
                sTrans = Choose(Weekday(CDate(sTrans), FirstDayOfWeek.Sunday), "{{Sunday}}", "{{Monday}}", "{{Tuesday}}", "{{Wednesday}}", "{{Thursday}}", "{{Friday}}", "{{Saturday}}")
              Else
                sTrans = CStr(DateAndTime.Day(sTrans)) & " {{" & Choose(Month(sTrans), "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec") & "}} " & Year(sTrans)
              End If
            Case "DIRECTION"
              Select Case UCase(sTrans)
                Case "I"
                  sTrans = "{{In}}"
                Case "O"
                  sTrans = "{{Out}}"
                Case "N"
                  sTrans = "{{Internal}}"
                Case Else
                  sTrans = "{{Unknown}}"
              End Select
            Case "NAME"
              If Len(sTrans) = 0 Then
                sTrans = "({{Unknown}})"
              End If
            Case "NONE"
              If Len(sTrans) = 0 Then
                sTrans = "({{None}})"
              End If
            Case "UNKNOWN"
              If Len(sTrans) = 0 Then
                sTrans = "({{Unknown}})"
              End If
            Case "HOUR"
              ' An hour number 0-23 is shown in the local short time format.
              Dim miltime As DateTime = New DateTime(1, 1, 1, Val(sTrans), 0, 0)
              sTrans = Format(miltime, "t")
            Case "DURATION", "COST"
              ' Calls the function named by the current format word with the numeric value, so
              ' DURATION runs @Duration and COST runs @Cost.
              sTrans = ResolveFunction("@" + Left(sTrans2, InStr(sTrans2 + " ", " ") - 1) + " " + CStr(Val(sTrans)))
            Case "DURATION2"
              sTrans = ResolveFunction("@Duration2 " + CStr(Val(sTrans)))
            Case "MISSEDCLASS"
              If Common.IsTrue(sTrans) Then
                sTrans = "{{Missed}}"
              Else
                sTrans = "{{Answered}}"
              End If
            Case "EXTERNALCLASS"
              If Common.IsTrue(sTrans) Then
                sTrans = "{{External}}"
              Else
                sTrans = "{{Internal}}"
              End If
            Case "DURATIONCLASS"
              Select Case UCase(sTrans)
                Case "A"
                  sTrans = "{{Over one hour}}"
                Case "B"
                  sTrans = "{{Over thirty minutes}}"
                Case "C"
                  sTrans = "{{Over five minutes}}"
                Case "D"
                  sTrans = "{{Over one minute}}"
                Case "E"
                  sTrans = "{{Less than one minute}}"
                Case Else
                  sTrans = sTrans
              End Select
            Case "COSTCLASS"
              Select Case UCase(sTrans)
                Case "A"
                  sTrans = "{{More than}} " + FormatCurrency(10, 0, TriState.True, TriState.UseDefault, TriState.UseDefault)
                Case "B"
                  sTrans = "{{More than}} " + FormatCurrency(5, 0, TriState.True, TriState.UseDefault, TriState.UseDefault)
                Case "C"
                  sTrans = "{{More than}} " + FormatCurrency(1, 0, TriState.True, TriState.UseDefault, TriState.UseDefault)
                Case "D"
                  sTrans = "{{Less than}} " + FormatCurrency(1, 0, TriState.True, TriState.UseDefault, TriState.UseDefault)
                Case "E"
                  sTrans = "({{No cost}})"
                Case Else
                  sTrans = sTrans
              End Select
            Case "FLAG"
              Select Case UCase(sTrans)
                Case "A"
                  sTrans = "A - {{Green}}"
                Case "B"
                  sTrans = "B - {{Red}}"
                Case "C"
                  sTrans = "C - {{Blue}}"
                Case "D"
                  sTrans = "D - {{Yellow}}"
                Case Else
                  sTrans = "({{No flag}})"
              End Select
          End Select
          sTrans2 = Trim(Mid(sTrans2, InStr(sTrans2 & " ", " ") + 1))
        End While
        sResults = sTrans
      Case "DURATION"
        ' Seconds are split into up to N parts (hours, minutes, seconds; N defaults to 3). With
        ' 3725 seconds this gives 1 hour, then 125 mod 3600 gives 2 min, then 5 sec. The last
        ' allowed part is rounded instead of truncated. Exactly 3600 or 60 is not "greater" and
        ' falls to the smaller unit.
        nStart = Val(ResolveExpression(sTrans))
        sTrans2 = Val(sTrans2 & "")
        If sTrans2 = 0 Then sTrans2 = 3
        If nStart > 3600 Then
          ' The count goes to the translation as p1, so the translated "<1 hour>" pattern decides
          ' the wording.
          sExpr = TranslateWord("<1 hour>", IIf(sTrans2 = 1, Math.Round(nStart / 3600), Int(nStart / 3600))) + ", "
          nStart = nStart Mod 3600
          sTrans2 -= 1
        End If
        If nStart > 60 And sTrans2 > 0 Then
          sExpr += TranslateWord("<1 min>", IIf(sTrans2 = 1, Math.Round(nStart / 60), Int(nStart / 60))) + ", "
          nStart = nStart Mod 60
          sTrans2 -= 1
        End If
        If sTrans2 > 0 Then
          sExpr += TranslateWord("<1 sec>", CStr(nStart) + "") + ", "
        End If
        ' Removes the trailing ", ".
        sResults = Left(sExpr, Len(sExpr) - 2)
      Case "DURATION2"
        nStart = Val(ResolveExpression(sTrans))
        sTrans2 = Val(sTrans2 & "")
        If sTrans2 = 0 Then sTrans2 = 3
        If nStart > 3600 Then
          sExpr = TranslateWord("<1 h>", IIf(sTrans2 = 1, Math.Round(nStart / 3600), Int(nStart / 3600))) + ","
          nStart = nStart Mod 3600
          sTrans2 -= 1
        End If
        If nStart > 60 And sTrans2 > 0 Then
          sExpr += TranslateWord("<1 m>", IIf(sTrans2 = 1, Math.Round(nStart / 60), Int(nStart / 60))) + ","
          nStart = nStart Mod 60
          sTrans2 -= 1
        End If
        If sTrans2 > 0 Then
          sExpr += TranslateWord("<1 s>", CStr(nStart) + "") + ","
        End If
        ' The compact form removes all spaces from the translated parts, then turns the separating
        ' commas into single spaces.
        sResults = Trim(Replace(Replace(sExpr, " ", ""), ",", " "))
      Case "URLDECODE"
        sTrans = ResolveExpression(sTrans)
        sResults = System.Web.HttpUtility.UrlDecode(sTrans, System.Text.Encoding.UTF8)
      Case "URLENCODE"
        sTrans = ResolveExpression(sTrans)
        Return System.Web.HttpUtility.UrlEncode(sTrans, System.Text.Encoding.UTF8)
      Case "VBSTRING"
        sResults = Replace(ResolveExpression(sTrans), """", """""")
      Case "XMLFILTER"
        sTrans = ResolveExpression(sTrans)
        If InStr(sTrans, "[[") > 0 Then
          sTrans = ProcessHTML(sTrans)
        End If
        ' Chooses the record filter for a form. A Create parameter yields an empty Id filter and
        ' removes the posted one. Otherwise the first Filter found at the root, PostForm\Filter or
        ' Page\Filter is returned with "<MergeValues/>"; a Response CREATE gives its Id, and as a
        ' last resort the Id is the Params value named by the argument.
        Dim pPacket As dbPacket = m_Packet.SubPacket("Params")
        Dim fPacket As dbPacket = m_Packet.SubPacket("Filter")
        Dim rPacket As dbPacket = m_Packet.SubPacket("Response")
        If fPacket.XmlElement Is Nothing Then fPacket = m_Packet.SubPacket("PostForm\Filter")
        If fPacket.XmlElement Is Nothing Then fPacket = m_Packet.SubPacket("Page\Filter")
        ' After a DUPLICATE response the filter switches to the returned Id and is stored under
        ' PostForm\Filter for later expressions.
        If UCase(rPacket.Attribute("Command")) = "DUPLICATE" Then
          fPacket = New dbFilter("Id", rPacket.Value("Id"))
          m_Packet.SubPacket("PostForm", True).SubPacket("Filter", True) = fPacket
        End If
        If Val(pPacket.Value("Create", "0")) <> 0 Then
          m_Packet.SubPacket("PostForm").Remove(m_Packet.SubPacket("PostForm").SubPacket("Filter"))
          sResults = "<Filter><Id></Id></Filter>"
          Return sResults
        ElseIf fPacket.XmlElement IsNot Nothing Then
          sResults = fPacket.OuterXml + "<MergeValues/>"
          Return sResults
        ElseIf UCase(rPacket.Attribute("Command")) = "CREATE" Then
          sResults = "<Filter><Id>" & rPacket.Value("Id") & "</Id></Filter>"
        Else
          ' The parameter value is XML-escaped before it goes inside the Id element.
          sResults = "<Filter><Id>" & System.Security.SecurityElement.Escape(pPacket.Value(sTrans) & "") & "</Id></Filter>"
        End If
      Case "HTMLCHECKBOX"
        ' Renders a clickable checkbox image backed by a hidden "Values_name" input. "*" shows the
        ' MERGE image, values found in the list "OFF,FALSE,0,NO" (including an empty value) show
        ' OFF, and anything else shows ON.
        sTrans = ResolveExpression(sTrans)
        Dim pPacket As dbPacket = m_Packet.SubPacket("Params")
        sTrans2 = ResolveExpression(sTrans2)
        sResults = "<nobr>" & _
        "<input type='hidden' id='Values_" & sTrans & "' name='Values_" & sTrans & "' value='" & System.Web.HttpUtility.HtmlAttributeEncode(sTrans2) & "'>" & _
          "<a href='#' onClick=" + Chr(34) + "chkToggle ('Values_" + sTrans + "');" + Chr(34) + ">" + _
            "<img id='imgValues_" + sTrans + "' name='imgValues_" + sTrans + "'" + _
                " border=0" + _
                " style='margin-top: 2px'" + _
                " src='$Images/Check" & IIf(sTrans2 = "*", "MERGE", IIf(InStr(1, "OFF,FALSE,0,NO", sTrans2, CompareMethod.Text) <> 0, "OFF", "ON")) & ".gif'>" & _
          "</a>"
      Case Else
    End Select

    Return sResults
    Exit Function
HandleFunction:
    Common.DealError(Err.Description + "  @  HtmlFile.ResolveFunction")
    Resume Next
  End Function
  ''' <summary>
  ''' Builds one phone-directory XML fragment from a contact or device packet; the resolved type
  ''' selects the layout. nId is Static, so Personnel ids keep increasing across calls on the same
  ''' instance.
  ''' </summary>
  Public Function PhoneBookEntry(ByVal sType As String, ByVal xPacket As dbPacket)
    On Error GoTo HandleEntry
    Dim nEntries As Integer = 0
    Dim sResults As String = ""
    Static nId As Integer = 0
    Select Case UCase(sType)
      Case "PCOMPANY"
        For Each scNode As UCClient.dbPacket In xPacket.SubPacket("Telephone").SubPackets
          ' Only numbers with at least one digit are listed, each labelled by its order from a
          ' fixed list of type names.
          If Len(Common.DigitsOnly(scNode.ToString)) > 0 Then
            nEntries = nEntries + 1
            sResults = sResults + "<PhoneNum type=" & Chr(34) & Choose(nEntries, "ext", "company", "mobile", "home", "etc") & Chr(34) & ">" _
                + Common.DigitsOnly(scNode.ToString) + "</PhoneNum>"
          End If
        Next
        If Not xPacket.HasValue("DisplayName") Then
          ' The display name joins Name and CompanyName with ", ": both set gives "X, Y", and only
          ' Name gives "X". Mid(…, 3) removes the leading ", ". The result is written back into
          ' xPacket.
          xPacket.Value("DisplayName") = Mid(IIf(xPacket.HasValue("Name"), ", " & xPacket.Value("Name"), "") & IIf(xPacket.HasValue("CompanyName"), ", " & xPacket.Value("CompanyName"), ""), 3)
        End If
        If Len(sResults) > 0 Then
          nId = nId + 1
          sResults = "<Personnel id=" + Chr(34) + CStr(nId) + Chr(34) + ">" + _
                     "<Name>" + xPacket.SubPacket("DisplayName").InnerXml + "</Name>" + _
                     "<PhoneNums>" + sResults + "</PhoneNums>" + _
                     "</Personnel>"
        End If
      Case "PDEVICE"
        ' A device is listed only when ShortName consists entirely of digits; a missing ShortName
        ' compares against the default "x".
        If Common.DigitsOnly(CStr(xPacket.Value("ShortName"))) = xPacket.Value("ShortName", "x") Then
          nId = nId + 1
          sResults = "<PhoneNum type=" & Chr(34) & "ext" & Chr(34) & ">" + _
              Common.DigitsOnly(CStr(xPacket.Value("ShortName"))) + "</PhoneNum>"
          sResults = "<Personnel id=" + Chr(34) + CStr(nId) + Chr(34) + ">" + _
                     "<Name>" + xPacket.SubPacket("Name").InnerXml + "</Name>" + _
                     "<PhoneNums>" + sResults + "</PhoneNums>" + _
                     "</Personnel>"
        End If
      Case "SCOMPANY"

        If Not xPacket.HasValue("DisplayName") Then
          xPacket.Value("DisplayName") = Mid(IIf(xPacket.HasValue("Name"), ", " & xPacket.Value("Name"), "") & IIf(xPacket.HasValue("CompanyName"), ", " & xPacket.Value("CompanyName"), ""), 3) & IIf(xPacket.HasValue("Address\Business\Town"), " (" & xPacket.Value("Address\Business\Town") & ")", "")
        End If
        ' Produces a menu item whose URL points to AbEntry.xml on the request's Host. It carries
        ' AbName, the encoded display name and Phones as "label,number:label,number".
        Dim sHttp As String = "<MenuItem><Name>" + xPacket.SubPacket("DisplayName").InnerXml + "</Name><URL>http://" & m_Packet.Value("Host") & "/snom/AbEntry.xml?AbName=" & m_Packet.Value("AbName") & "&Name=" & System.Web.HttpUtility.UrlEncode(xPacket.SubPacket("DisplayName").InnerXml) & "&Phones="
        For Each scNode As UCClient.dbPacket In xPacket.SubPacket("Telephone").SubPackets
          If Len(Common.DigitsOnly(scNode.ToString)) > 0 Then
            ' Each phone with digits adds ":label,number", URL-encoded; the first ":" is removed
            ' below.
            sResults = sResults + ":" + System.Web.HttpUtility.UrlEncode(scNode.Name) + "," + System.Web.HttpUtility.UrlEncode(scNode.InnerText)
          End If
        Next
        If Len(sResults) > 0 Then
          sResults = sHttp + Mid(sResults, 2) + "</URL></MenuItem>"
        End If
      Case "SDEVICE"

        If Common.DigitsOnly(CStr(xPacket.Value("ShortName"))) = xPacket.Value("ShortName", "x") Then
          sResults = sResults + "<DirectoryEntry>" + _
            "<Name>" + xPacket.SubPacket("Name").InnerXml + "  [[" + Common.DigitsOnly(CStr(xPacket.Value("ShortName"))) + "]]" + "</Name>" + _
            "<Telephone>" + Common.DigitsOnly(CStr(xPacket.Value("ShortName"))) + "</Telephone>" + _
            "</DirectoryEntry>"
        End If
      Case "SDEVICE2"
        Dim sHttp As String
        sHttp = "<MenuItem><Name>" & xPacket.Value("DisplayName", xPacket.Value("Name")) & "</Name><URL>http://" _
              & m_Packet.Value("Host") & "/snom/AbEntry.xml?AbName=" & m_Packet.Value("AbName") & "&Name=" & System.Web.HttpUtility.UrlEncode(xPacket.SubPacket("DisplayName").InnerXml) & "&Phones="
        ' Devices always contribute one "Extension" pair, so the item is always produced.
        sResults = sResults + ":Extension," + Common.DigitsOnly(CStr(xPacket.Value("ShortName")))
        If Len(sResults) > 0 Then
          sResults = sHttp + Mid(sResults, 2) + "</URL></MenuItem>"
        End If
      Case "SENTRY"
        Dim nI As Integer
        ' Parses Params\Phones in the "label,number:label,number" form that SCOMPANY writes. Each
        ' item with exactly one comma becomes a DirectoryEntry, and empty or malformed items are
        ' skipped.
        Dim sC As String() = m_Packet.Value("Params\Phones").ToString.Split(":")
        For nI = 0 To sC.Length - 1
          Dim sD As String = sC(nI)
          Dim sE As String() = sD.Split(",")
          If Len(sD) Then
            If sE.Length = 2 Then
              sResults = sResults + "<DirectoryEntry>" + _
                    "<Name>" + sE(0) + ": " + sE(1) + "</Name>" + _
                    "<Telephone>" + sE(1) + "</Telephone>" + _
                    "</DirectoryEntry>"
            End If
          End If
        Next
    End Select
    Return sResults
    Exit Function
HandleEntry:
    Common.DealError(Err.Description + "  @  HtmlFile.GetBytes")
    Resume Next
  End Function
  ''' <summary>
  ''' Encodes the rendered contents as UTF-8 for the response body.
  ''' </summary>
  Public Function GetBytes() As Byte()
    On Error GoTo HandleBytes
    Return System.Text.Encoding.UTF8.GetBytes(m_Contents)
    Exit Function
HandleBytes:
    Common.DealError(Err.Description + "  @  HtmlFile.GetBytes")
    Resume Next
  End Function
  ''' <summary>
  ''' Rendered page text; this is the raw file until Process has run.
  ''' </summary>
  Public Function GetText() As String
    On Error GoTo HandleText
    Return m_Contents
    Exit Function
HandleText:
    Common.DealError(Err.Description + "  @  HtmlFile.GetText")
    Resume Next
  End Function
  Private Function Aggregate(ByVal sType As String, ByVal xNode As dbPacket, ByVal sNode As String) As Double
    On Error GoTo HandleAggregate
    Exit Function
HandleAggregate:
    Common.DealError(Err.Description + "  @  HtmlFile.Aggregate")
    Resume Next
  End Function

End Class
