Option Explicit On
Option Strict Off

Imports System.Threading

Partial Class defBase
    ''' <summary>
    ''' Upper-cased entity type set by Init. Besides choosing storage, it is the table name in SQL
    ''' for every type except GENERAL, and the Entity value in packets sent to hosts and monitors.
    ''' </summary>
    Public Name As String
    ''' <summary>
    ''' "LIVE", "DB" or "CDB", chosen by Init. LIVE and CDB definitions get a Cache; DB definitions
    ''' and names Init does not list (such as GENERAL) have none, so their reads go straight to the
    ''' database.
    ''' </summary>
    Public Storage As String
    Public RecordChanges As Boolean
    ''' <summary>
    ''' Comma-separated child entity names. ProcessDelete queues a Delete of each child for every Id
    ''' it removes, unless the message sets NoChildren.
    ''' </summary>
    Public DeleteChildren As String
    Public DuplicateChildren As String
    ''' <summary>
    ''' True when Name appears, ignoring case, inside the text Media,Survey,Task. For these types,
    ''' loads skip rows with deleted=1, and filters get Deleted=FALSE by default.
    ''' </summary>
    Public DeleteStore As Boolean
    Public DeleteNotUsed As String
    ''' <summary>
    ''' When true, PreProcessFilter adds the session's TenantId to the filter.
    ''' </summary>
    Public TenantFilter As Boolean

    ''' <summary>
    ''' Starts at Date.MinValue and is set to Now by a delete that removes at least one row.
    ''' ProcessCount reports it.
    ''' </summary>
    Public LastChanged As New Date


    ''' <summary>
    ''' Nothing for DB storage and for unlisted names; GetEntity, GetEntities, AddNew, ProcessHost
    ''' and RemoveHostSession all branch on this.
    ''' </summary>
    Friend Cache As dbEntityArray = Nothing


    ''' <summary>
    ''' Created signalled, so the first WaitOne on it returns at once and resets it.
    ''' </summary>
    Friend mrWriteWait As New AutoResetEvent(True)

    ''' <summary>
    ''' Holds the managed thread id of the thread inside the SyncLock on Cache.m_Dictionary
    ''' (RemoveHostSession, GetEntities), and 0 otherwise.
    ''' </summary>
    Friend SyncLockThread As Integer = 0
    ''' <summary>
    ''' Sets this definition up for one entity type. It upper-cases the type into Name and chooses
    ''' Storage and the child list from it. It then builds Cache and calls the overridable Init()
    ''' last, so subclasses find Storage and Cache already set. A RELOAD command calls this again
    ''' with Name, which replaces Cache with a freshly built one.
    ''' </summary>
    Public Sub Init(ByVal sType As String)
        ' Common pattern in this class: GoTo dstart jumps over the handler. Any later error is
        ' logged with DealErrorSvr, and Resume Next carries on with the next statement, so a
        ' method keeps running after a failure.
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  Init")
        Resume Next
dstart:

        Name = sType.ToUpper

        ' Example: Init("call") gives Name CALL, Storage LIVE and DeleteChildren CONNECTION.
        ' Select takes the first matching Case, so a name listed twice gets the first Case's
        ' settings.
        Select Case Name
            Case "CALL"
                Storage = "LIVE"
                DeleteChildren = "CONNECTION"
            Case "CONNECTION", "ACDSESSION", "SESSION", "MONITOR", "REGISTRATION", "LICENSEALLOCATION", "CERTIFICATE", "MEETING"
                Storage = "LIVE"

            Case "CALLHISTORY", "CONNECTIONHISTORY", "ACDSESSIONHISTORY", "SESSIONHISTORY", "EXTRADATA"
                Storage = "DB"

            Case "TENANT"
                Storage = "DB"
                DeleteChildren = "POLICY"
            Case "SITE"
                Storage = "DB"
                DeleteChildren = "EQUIPMENT"
            Case "FOLDER", "MESSAGE", "CHAT", "DIRECTORY", "CONTACT", "EXTRADATA", "QUESTIONNAIRE", "GROUP"
                Storage = "DB"
            Case "LINKGROUPENTITY",
                "LINKSKILLENTITY",
                "LINKPOLICYENTITY",
                "TASK",
                "SURVEY",
                "CAMPAIGNQUEUE"
                Storage = "DB"
            Case "COMPANY", "COMPANYWORD"
                Storage = "DB"
            Case "COMPUTER"
                Storage = "CDB"
            Case "EQUIPMENT"
                Storage = "CDB"
                DeleteChildren = "DEVICE"
            Case "PEER"
                Storage = "CDB"
            Case "DEVICE"
                Storage = "CDB"
            Case "ENTERPRISE",
            "ADDRESSBOOK",
            "COSTCODE",
            "USER",
            "CALLBACK",
            "MEDIA"
                Storage = "CDB"

            Case "SERVICE", "SKILL", "POLICY", "CAMPAIGN", "SYSTEMPAGE"
                Storage = "CDB"
            Case "STATISTIC"
                Storage = "CDB"
        End Select

        DeleteStore = InStr("Media,Survey,Task", Name, vbTextCompare) > 0
        ' Both the list and the name are wrapped in commas, so only whole entries match. ",CALL,"
        ' is found, while a name that is only part of an entry, such as ",CALLS,", is not.
        TenantFilter = InStr(",Call,Company,Contact,Connection,CallHistory,User,Session,User,Policy,Device,AddressBook,Computer,",
           "," & Name & ",", vbTextCompare) > 0

        ' CDB definitions load the whole table into the cache here. For DeleteStore types the
        ' query leaves out rows whose deleted value is 1.
        If Storage = "CDB" Then
            Dim dbComm As System.Data.Common.DbCommand = Database.NewSqlCommand("select * from [" & Name & "]" & IIf(DeleteStore, " where deleted<>1", ""), Database.dbConn)
            If Not (Database.gLocalDb Or Database.gUseCE) Then dbComm.CommandTimeout = Database.dbCommandTimeout

            ' From here on, errors are skipped. If ExecuteReader fails, dataReader stays Nothing
            ' and the cache is still built, from no reader.
            On Error Resume Next
            Dim dataReader As System.Data.Common.DbDataReader = dbComm.ExecuteReader
            Cache = New dbEntityArray(Name, dataReader)
            If dataReader IsNot Nothing Then dataReader.Close()
            dbComm.Dispose()
        ElseIf Storage = "LIVE" Then
            ' LIVE entities start with a cache built without a reader. Their entries come later
            ' through events.
            Cache = New dbEntityArray(Name, Nothing)
        End If

        ' Runs the subclass hook only after Storage, the flags and Cache are set.
        Init()
    End Sub


    ''' <summary>
    ''' Extension point for subclasses; it does nothing in this class.
    ''' </summary>
    Public Overridable Sub Init()

    End Sub

    ''' <summary>
    ''' Entry point for every queued message of this entity type. After the login check it
    ''' dispatches on Command, or on Event when no Command is given. ADD, UPDATE and REMOVE events
    ''' fall through to Return Nothing, so events get no response.
    ''' </summary>
    Public Function ProcessMessage(ByRef Msg As QueueMessage) As Response
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessMessage")
        Resume Next
dstart:
        Msg.Start = Now

        ' On an unsecured session, Computer and Session entities pass, as do commands in the list.
        ' For example, Login is found as ",LOGIN,", but Get on User returns NOTLOGGEDIN. Messages
        ' with no session skip this check.
        If gLoginSecurity Then
            If Msg.HasSession() AndAlso Not Msg.m_TcpSession.Secured Then
                If UCase(Msg("Entity")) = "COMPUTER" Then
                ElseIf UCase(Msg("Entity")) = "SESSION" Then
                ElseIf InStr(",GETID,LOGIN,LOGINNT,LOGINSERVICE,REQUESTRESOURCE,PING,TEXTINIT,TEXTCOMMAND,", "," & Msg("Command") & ",", vbTextCompare) = 0 Then
                    Return New Response("FAILURE", "NOTLOGGEDIN")
                End If
            End If
        End If

        ' The general definition reads the table that the client names: only a plain name goes into its SQL
        If Name = "GENERAL" AndAlso System.Text.RegularExpressions.Regex.IsMatch(Msg("Entity", "", False), "\W") Then Return New Response("FAILURE", "NOENTITY")

        Select Case Msg("Command", Msg("Event", "", True), True)
            Case "GET"
                Return ProcessGet(Msg)
            Case "SET"
                Return ProcessSet(Msg)
            Case "CREATE"
                Return ProcessCreate(Msg)
            Case "DELETE"
                Return ProcessDelete(Msg)
            Case "DUPLICATE"
                Return ProcessDuplicate(Msg)
            Case "MONITOR"
                Return ProcessMonitor(Msg)
            Case "COUNT"
                Return ProcessCount(Msg)
            ' For LIVE storage this replaces Cache with a new one built without a reader, so the
            ' earlier live entries are no longer in the cache.
            Case "RELOAD"
                Init(Name)
                Return New Response("SUCCESS")
            Case "HOST"
                Return ProcessHost(Msg)
            Case "GETSCHEMA"
                Return ProcessGetSchema(Msg)
            Case "ADD", "UPDATE"
                EventUpdate(Msg)
            Case "REMOVE"
                EventRemove(Msg)

            Case Else
                Return ProcessOther(Msg)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts matching entities. LIVE definitions filter the cache, while every other storage, CDB
    ''' included, runs count(*) against the table. The response also carries LastChange and
    ''' LastChangeSecs.
    ''' </summary>
    Overridable Function ProcessCount(ByRef Msg As QueueMessage) As Response
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessCount")
        Resume Next
dstart:
        ' Runs first so that the Id/All default, the tenant condition, DeviceId and Deleted are
        ' already in the filter being counted.
        PreProcessFilter(Msg)

        Dim nCount As Int64 = 0
        Dim oEnts As dbPacket
        Dim oPack As New dbPacket

        If Storage = "LIVE" Then
            oEnts = GetEntities(Msg.SubPacket("Filter", False))
            nCount = oEnts.Count
        Else
            Dim dbComm As System.Data.Common.DbCommand
            Dim oConn As System.Data.Common.DbConnection

            ' GENERAL takes the table name from the message's Entity value, defaulting to Session.
            ' ProcessMessage has already refused Entity values that contain non-word characters.
            Dim sTable As String = UCase(IIf(Name = "GENERAL", Msg("Entity", "Session", False), Name))
            Dim sSQL As String = Database.BuildSqlFilter(Msg.SubPacket("Filter", True), sTable, "")

            oConn = Nothing
            sSQL = Trim("Select count(*) from [" & sTable & "] " & sSQL)
            ServerDiagnostics("SQL", sSQL)

            ' A Database value opens a separate connection for this call, which is closed after
            ' the count. Otherwise the shared connection is used after DbCheck.
            Dim sDatabase As String = Msg("Database", "", False)
            If Len(sDatabase) > 0 Then
                oConn = Database.OpenConnection(sDatabase)
                dbComm = Database.NewSqlCommand(sSQL, oConn)
            Else
                Database.DbCheck()
                dbComm = Database.NewSqlCommand(sSQL, Database.dbConn)
            End If

            If Not (Database.gLocalDb Or Database.gUseCE) Then dbComm.CommandTimeout = Database.dbCommandTimeout
            nCount = CLng(dbComm.ExecuteScalar)
            dbComm.Dispose()
            If oConn IsNot Nothing Then oConn.Close()

        End If

        oPack.Value("Count", True) = nCount

        ' LastChangeSecs is 0 when nothing has changed yet. Otherwise it is the number of whole
        ' seconds from the base date in the code to LastChanged, so a change 90 seconds after that
        ' base reports 90.
        If LastChanged = Date.MinValue Then
            oPack.Value("LastChange", True) = LastChanged
            oPack.Value("LastChangeSecs", True) = 0
        Else
            oPack.Value("LastChange", True) = LastChanged
            oPack.Value("LastChangeSecs", True) = DateDiff(DateInterval.Second, #1/1/2000#, LastChanged)
        End If

        Return New Response("SUCCESS", oPack)
    End Function

    ''' <summary>
    ''' Extension point for subclasses; it does nothing in this class.
    ''' </summary>
    Overridable Sub PreProcessGet(ByVal Msg As QueueMessage)

    End Sub

    ''' <summary>
    ''' Completes the message's Filter in place before Count and Delete read it. It fills in a
    ''' default condition, adds the tenant, resolves device short names for connections, and hides
    ''' soft-deleted rows.
    ''' </summary>
    Overridable Sub PreProcessFilter(ByVal Msg As QueueMessage)
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  PreProcessFilter")
        Resume Next
dstart:

        Dim sId As String
        Dim xFilter As dbPacket = Msg.SubPacket("Filter", True)

        ' Only an empty filter gets a default. A top-level Id becomes the filter Id; otherwise GET
        ' or MONITOR (any command found inside that text) gets All. Other commands stay empty,
        ' which ProcessDelete rejects with MISSINGPARAMETER.
        If xFilter.Count = 0 Then
            sId = Msg("Id", "", False)
            If Len(sId) > 0 Then
                xFilter.Value("Id") = sId
            ElseIf InStr("GET,MONITOR", Msg("Command"), vbTextCompare) > 0 Then
                xFilter.Value("All", True) = ""
            End If
        End If

        If Not Msg.m_TcpSession Is Nothing Then
            ' The session's TenantId is added as a condition, and All is removed once that real
            ' condition is present.
            If TenantFilter Then
                If Len(Msg.m_TcpSession.TenantId) > 0 Then
                    xFilter.Value("TenantId") = Msg.m_TcpSession.TenantId
                    xFilter.Remove("All")
                End If
            End If
        End If
        ' Each pass replaces one Device.ShortName condition with DeviceId=<id> found through the
        ' device cache, for at most 100 passes. An unknown short name maps to Guids.BadId, so the
        ' filter keeps a DeviceId condition instead of losing the device restriction.
        If Name = "CONNECTION" Then
            Dim n As Integer
            For n = 1 To 100
                If Len(xFilter.Value("Device.ShortName")) > 0 Then
                    Dim oD As dbEntity = gDefDevice.Cache.GetItem(New dbFilter("ShortName", xFilter.Value("Device.ShortName")))
                    xFilter.Remove("Device.ShortName")
                    If oD Is Nothing Then
                        oD = New dbEntity("DEVICE")
                        oD("Id") = Guids.BadId
                    End If
                    xFilter.AppendValues("DeviceId=" & oD.Id)
                Else
                    Exit For
                End If
            Next n
        End If

        ' For DeleteStore types, Deleted=FALSE is added unless the caller already gave Deleted or
        ' an Id sub-packet.
        If DeleteStore Then
            If Not xFilter.HasValue("Deleted") Then
                If Not xFilter.HasSubPacket("Id") Then
                    xFilter.Value("Deleted") = "FALSE"
                End If
            End If
        End If


    End Sub


    ''' <summary>
    ''' Removes matching entities from the cache or database, notifying monitors for each one. It
    ''' then queues deletes for the children of every removed Id and runs the PREDELETE/DELETE
    ''' custom hooks around the work. The reply gives RowsAffected, or FAILURE with the text of an
    ''' error raised while reading the rows.
    ''' </summary>
    Overridable Function ProcessDelete(ByRef Msg As QueueMessage) As Response
        ' Filled only by the ederror handler. A non-empty value turns the final response into
        ' FAILURE even though the rest of the method still runs.
        Dim errdesc As String = ""
        Dim nCnt As Integer
        On Error GoTo derror
        GoTo edone
derror:
        DealErrorSvr(Err.Description & "  @  ProcessDelete: " & Msg.Packet.OuterXml)
        Resume Next
ederror:
        errdesc = Err.Description
        DealErrorSvr(errdesc & "  @  ProcessDelete: " & Msg.Packet.OuterXml)
        Resume Next
edone:


        Dim dbConn As Data.Common.DbConnection = Nothing
        Dim dbAdapter As Data.Common.DbDataAdapter = Nothing
        Dim dbBuilder As Data.Common.DbCommandBuilder = Nothing
        Dim ds As New DataSet
        Dim sTable As String = UCase(IIf(Name = "GENERAL", Msg("Entity", "Session", False), Name))
        Dim oEnt As dbEntity

        Dim sSQL As String
        Dim sChain As String
        Dim nRow As Integer
        Dim nCount As Integer
        Dim sDeleteNotUsed As String

        Dim sId As String
        Dim sChildId As String

        Dim oFilter As dbPacket
        Dim oAffectedRows As dbPacket

        oAffectedRows = New dbPacket("Packet")
        sChain = ""
        PreProcessFilter(Msg)

        ' An empty filter after preprocessing is refused, so a delete never runs with no condition
        ' at all.
        If Msg.SubPacket("Filter", False).Count = 0 Then
            Return New Response("FAILURE", "MISSINGPARAMETER")
        End If

        ProcessCustom("PREDELETE", Msg)
        oFilter = Msg.SubPacket("Filter", False)
        ' MaxRows caps how many entities one delete removes, defaulting to Defaults.MaxRows.
        nCount = Msg("MaxRows", Defaults.MaxRows)

        ' A filter holding only an Id removes that one entry directly, and counts it only if
        ' Cache.Remove reports success.
        If Storage = "LIVE" Then
            Dim bNoLock As Boolean = False
            sId = oFilter.Value("Id")
            If oFilter.Count = 1 And Len(sId) > 0 Then
                oEnt = Cache.GetItem(sId)
                Monitor.CheckMatch("REMOVE", sTable, oEnt, "", Nothing)
                sChain = sChain & sId & ","
                If Cache.Remove(sId) Then nCnt = 1
            Else
                ' Otherwise each pass takes the first entity that matches, notifies monitors, then
                ' removes it so that the next pass finds another. Example: 3 matches with MaxRows
                ' 100 gives 4 passes, the fourth gets Nothing and exits, and nCnt is 3.
                For nRow = 1 To nCount
                    oEnt = GetEntity(oFilter)
                    If oEnt Is Nothing Then Exit For
                    Monitor.CheckMatch("REMOVE", sTable, oEnt, "", Nothing)
                    sChain = sChain & oEnt.Id & ","
                    Cache.Remove(oEnt.Id)
                    nCnt = nCnt + 1
                Next
            End If
        Else

            sSQL = Database.BuildSqlFilter(oFilter, sTable, "")
            ' Selects at most nCount matching rows, so the DataAdapter deletes exactly the rows it
            ' has read.
            sSQL = "select top " & nCount & " * from [" & sTable & "] " & sSQL

            ' Collapses doubled brackets. For example, [[CALL]] becomes [CALL] when the filter
            ' text already bracketed a name.
            sSQL = Replace(Replace(sSQL, "[[", "["), "]]", "]")
            ServerDiagnostics("SQL", sSQL)
            Dim sDatabase As String = Msg("Database", "", False)

            If Len(sDatabase) > 0 Then
                dbConn = Database.OpenConnection(sDatabase)
                dbAdapter = Database.NewSqlDataAdapter(sSQL, dbConn)
            Else
                Database.DbCheck()
                dbAdapter = Database.NewSqlDataAdapter(sSQL, Database.dbConn)
            End If


            ' Only the Fill runs under ederror, so a failing read is kept in errdesc and returned
            ' to the caller rather than only logged.
            On Error GoTo ederror
            dbAdapter.Fill(ds)
            On Error GoTo derror

            With ds.Tables(0)
                If .Rows.Count > 0 Then
                    ' The command builder derives the DELETE statement from the select, and it is
                    ' created only when there are rows to delete.
                    dbBuilder = Database.NewSqlCommandBuilder(dbAdapter)
                    dbAdapter.DeleteCommand = dbBuilder.GetDeleteCommand
                    If Not (Database.gLocalDb Or Database.gUseCE) Then dbAdapter.DeleteCommand.CommandTimeout = Database.dbCommandTimeout

                    nCnt = 0
                    ' Each row is removed from the cache (if there is one) before monitors hear
                    ' REMOVE. Its Id is added to the chain, and the row is marked deleted for the
                    ' Update below.
                    For Each oRow As DataRow In .Rows
                        nCnt = nCnt + 1
                        oEnt = New dbEntity(sTable, oRow)
                        If Cache IsNot Nothing Then
                            Cache.Remove(oRow("Id").ToString & "")
                        End If

                        Monitor.CheckMatch("REMOVE", sTable, oEnt, "", Nothing)
                        sChain = sChain & oRow("Id").ToString & ","
                        oRow.Delete()
                    Next

                End If
            End With

            If ds.HasChanges Then
                dbAdapter.Update(ds)
            End If

            ds.Dispose()
            dbAdapter.Dispose()
            If Not (dbBuilder Is Nothing) Then dbBuilder.Dispose()
            If Not (dbConn Is Nothing) Then dbConn.Close()


        End If

        ' sChain holds the removed Ids, each followed by a comma, such as "a,b,". It is consumed
        ' one Id at a time.
        While Len(sChain) > 0

            sId = Left(sChain, InStr(sChain & ",", ",") - 1)
            sDeleteNotUsed = DeleteChildren
            If IsTrue(Msg("NoChildren")) Then sDeleteNotUsed = ""

            While Len(sDeleteNotUsed) > 0

                ' The field is <table>Id, or Parent<table>Id when the child type is the table
                ' itself. Example: deleting CALL 42 queues Delete of CONNECTION with the filter
                ' <CALLId>42</CALLId>.
                sChildId = IIf(Left(sDeleteNotUsed, InStr(sDeleteNotUsed & ",", ",") - 1) = sTable, "Parent", "") & sTable & "Id"
                Queue.QuickCommand("Delete", "<Entity>" & Left(sDeleteNotUsed, InStr(sDeleteNotUsed & ",", ",") - 1) & "</Entity><Filter><" & sChildId & ">" & sId & "</" & sChildId & "></Filter>", Nothing, Nothing)
                sDeleteNotUsed = Mid(sDeleteNotUsed, InStr(sDeleteNotUsed & ",", ",") + 1)
            End While

            ' The appended comma lets the InStr find the end even for the last item, so the chain
            ' always empties and the loop ends.
            sChain = Mid(sChain, InStr(sChain & ",", ",") + 1)
        End While


        ProcessCustom("DELETE", Msg)

        oAffectedRows.Value("RowsAffected", True) = nCnt

        If nCnt > 0 Then
            LastChanged = Now
        End If

        If Len(errdesc) > 0 Then
            Return New Response("FAILURE", errdesc)
        End If
        Return New Response("SUCCESS", oAffectedRows)

    End Function

    ''' <summary>
    ''' Copies an existing entity's values into the message's Values, blanks Id, ShortName, Name and
    ''' Password, and passes the message to ProcessCreate. The Id comes from the top level, falling
    ''' back to the filter Id.
    ''' </summary>
    Function ProcessDuplicate(ByRef Msg As QueueMessage) As Response
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessDuplicate")
        Resume Next
dstart:

        Dim sTable As String = UCase(IIf(Name = "GENERAL", Msg("Entity", "Session", False), Name))
        Dim oEnt As dbEntity
        Dim oResp As Response
        Dim sId As String
        Dim sNewId As String
        Dim oReturnAffectedRows As dbPacket
        Dim oSet As dbPacket


        oReturnAffectedRows = New dbPacket("Packet")

        sId = Msg.Packet.Value("Id", Msg.SubPacket("Filter", False).Value("Id"))
        If Len(sId) = 0 Then Return New Response("FAILURE", "MISSINGPARAMETER")

        oEnt = GetEntity(sId)
        oSet = CType(oEnt, dbPacket).Clone("Values")
        oSet.Value("Id") = ""
        oSet.Value("ShortName") = ""
        oSet.Value("ShortName") = ""
        oSet.Value("Name") = ""
        oSet.Value("Password") = ""
        ' Replaces any Values the caller sent with the copied ones.
        Msg.SubPacket("Values", False) = oSet

        oResp = ProcessCreate(Msg)

        If oResp.Result = "SUCCESS" Then
            sNewId = oResp.Packet.Value("Id")

        End If
        Return oResp

    End Function

    ''' <summary>
    ''' Registers the calling session as host for the entities listed in Hosts/Host, by Id or else
    ''' by ShortName. Entities that are not found are listed under Failed. The reply is SUCCESS,
    ''' with RowsAffected counting the entities found.
    ''' </summary>
    Function ProcessHost(ByRef Msg As QueueMessage) As Response
        Dim nCount As Integer
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessHost")
        Resume Next
dstart:

        If Cache Is Nothing Then Return New Response("FAILURE", "COMMANDNOTSUPPORTED")

        Dim oHosts As dbPacket = Msg.SubPacket("Hosts", False)
        Dim oHost As dbPacket
        Dim oDb As dbEntity
        Dim sHostId As String
        Dim sId As String
        Dim oFailed As dbPacket = Nothing
        Dim oOut As dbPacket
        Dim oErrs As dbPacket

        If oHosts Is Nothing Then Return New Response("FAILURE", "MISSINGPARAMETER")
        For Each oHost In oHosts.SubPackets
            If UCase(oHost.Name) = "HOST" Then
                ' "@@@" marks a value that was not supplied. When Id is absent, the lookup is
                ' repeated by ShortName.
                sId = oHost.Value("Id", "@@@")
                sHostId = oHost.Value("HostId", "")
                oDb = Cache.GetItem(sId)
                If sId = "@@@" Then
                    sId = oHost.Value("ShortName", "@@@")
                    If sId <> "@@@" Then
                        oDb = Cache.GetItem(New dbFilter("ShortName", sId))
                    End If
                End If

                ' An entry with neither Id nor ShortName is skipped, and is neither counted nor
                ' listed as failed.
                If sId = "@@@" Then
                ElseIf oDb Is Nothing Then

                    If oFailed Is Nothing Then oFailed = New dbPacket("Failed")
                    oErrs = New dbPacket("Id")
                    oErrs.InnerText = sId
                    oFailed.Append(oErrs)

                Else
                    nCount = nCount + 1
                    ' Delete clears both the normal and the priority host. Commands makes the
                    ' session priority host for just those commands. Anything else makes it the
                    ' normal host.
                    If IsTrue(oHost.Value("Delete")) Then
                        oDb.HostId = ""
                        oDb.HostSession = Nothing
                        oDb.PriorityHostId = ""
                        oDb.PriorityHostSession = Nothing
                        oDb.PriorityHostCommands = ""
                    ElseIf oHost.HasValue("Commands") Then
                        ' For one branding PartnerId, "MakeCall," is taken out of the list, so
                        ' "MakeCall,Answer," becomes "Answer,".
                        Dim sPartnerId As String = GetBrandingText("PartnerId", "")
                        If sPartnerId = "PANASONIC" Then
                            oHost.Value("Commands") = Replace(oHost.Value("Commands"), "MakeCall,", "",
                                                              Compare:=vbTextCompare)
                        End If

                        oDb.PriorityHostId = sHostId
                        oDb.PriorityHostSession = Msg.m_TcpSession
                        oDb.PriorityHostCommands = oHost.Value("Commands")
                    Else
                        oDb.HostId = sHostId
                        oDb.HostSession = Msg.m_TcpSession
                    End If

                    ' Hosted equipment and services are marked ONLINE, and monitors get a State
                    ' update.
                    If InStr("EQUIPMENT,SERVICE", Name) > 0 Then
                        oDb.State = "ONLINE"
                        Monitor.CheckMatch("UPDATE", Name, oDb, "State")
                    End If

                End If
            End If
        Next

        oOut = New dbPacket("Packet")
        If Not oFailed Is Nothing Then oOut.Append(oFailed)
        oOut.Value("RowsAffected", True) = nCount
        Return New Response("SUCCESS", oOut)


    End Function


    ''' <summary>
    ''' Handles any command not dispatched above. Hostable entity types forward it to their host
    ''' through ProcessCommandToHost, except RECORDSUSPEND/RECORDRESUME, which go to the connection
    ''' definition. COMPANY supports REINDEX. Everything else gets COMMANDNOTSUPPORTED.
    ''' </summary>
    Overridable Function ProcessOther(ByRef Msg As QueueMessage) As Response
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessOther")
        Resume Next
dstart:

        Dim oEnt As dbEntity
        Dim sId As String = Msg("Id")

        oEnt = Nothing
        If Len(sId) > 0 Then
            oEnt = GetEntity(sId)
        ElseIf Msg.HasValue("Filter") Then
            oEnt = GetEntity(Msg.SubPacket("Filter", False))
        End If
        ' True when Name appears inside the text; an entity that cannot be found gives NOTHOSTED.
        If InStr("EQUIPMENT,SERVICE,DEVICE,CONNECTION,ADDRESSBOOK,SYSTEMPAGE,", Name) > 0 Then
            If Not oEnt Is Nothing Then
                Select Case UCase(Msg("Command"))
                    Case "RECORDSUSPEND", "RECORDRESUME"
                        If gDefConnection.RecordSuspend(Msg, UCase(Msg("Command")) = "RECORDSUSPEND") Then
                            Return New Response("SUCCESS")
                        End If
                        Return New Response("FAILURE", "NODESTINATION")
                End Select
                Return ProcessCommandToHost(Msg("Command"), Msg, oEnt, "")
            End If
            Return New Response("FAILURE", "NOTHOSTED")
        ElseIf InStr("COMPANY", Name) > 0 Then
            Select Case UCase(Msg("Command"))
                Case "REINDEX"
                    Contacts.ProcessCustomCompany("REINDEX", Nothing)
                    Return New Response("SUCCESS")
            End Select
        End If
        Return New Response("FAILURE", "COMMANDNOTSUPPORTED")
    End Function

    ''' <summary>
    ''' Turns a host's ADD/UPDATE event into a set. The sender's HostId is added to the filter, and
    ''' CanCreate is set to 1 before ProcessSet runs.
    ''' </summary>
    Overridable Sub EventUpdate(ByRef Msg As QueueMessage)
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  EventUpdate")
        Resume Next
dstart:

        If Msg.Packet Is Nothing Then Return

        Dim sHostId As String
        Dim oFilter As dbPacket

        oFilter = Msg.SubPacket("Filter", True)
        sHostId = Msg("HostId")
        If Len(sHostId) <> 0 Then oFilter.Value("HostId") = sHostId
        Msg.Packet.Value("CanCreate") = "1"
        ProcessSet(Msg)
    End Sub
    ''' <summary>
    ''' Turns a host's REMOVE event into a delete narrowed by the sender's HostId. The delete still
    ''' needs a non-empty filter after PreProcessFilter.
    ''' </summary>
    Overridable Sub EventRemove(ByRef Msg As QueueMessage)
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  EventRemove")
        Resume Next
dstart:

        Dim sHostId As String
        Dim oFilter As dbPacket

        oFilter = Msg.SubPacket("Filter", True)
        sHostId = Msg("HostId")
        If Len(sHostId) > 0 Then oFilter.Value("HostId") = sHostId
        ProcessDelete(Msg)


    End Sub

    ''' <summary>
    ''' Forwards a command to the session hosting the entity. It picks the host, normalises
    ''' Destination (number rules, international form, device lookup, TPS check), rewrites the
    ''' packet as a command for the host, and returns PENDING, or Nothing when NoPending is set.
    ''' </summary>
    Function ProcessCommandToHost(ByVal sCommand As String, ByVal Msg As QueueMessage, ByVal Entity As dbEntity, ByVal sChanges As String) As Response
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessCommandToHost")
        Resume Next
dstart:

        Dim oP As dbPacket
        Dim oHostSession As ServerTcpSession = Nothing
        Dim sHostId As String

        ' The priority host is used when its command list contains the command (substring,
        ' ignoring case). If that host is the requester itself, the normal host is used instead.
        If Entity.PriorityHostSession IsNot Nothing AndAlso InStr(Entity.PriorityHostCommands, sCommand, vbTextCompare) > 0 Then
            oHostSession = Entity.PriorityHostSession
            sHostId = Entity.PriorityHostId
            If UCase(sCommand) = "MAKECALL" Then
                If Len(Msg.Packet.Value("NewConnectionId")) = 0 Then
                    Msg.Packet.Value("NewConnectionId") = GetGuid(False)
                End If
            End If
            If oHostSession.Equals(Msg.m_TcpSession) Then
                oHostSession = Entity.HostSession
                sHostId = Entity.HostId
            End If
        Else
            oHostSession = Entity.HostSession
            sHostId = Entity.HostId
        End If


        ' There must be a valid host session other than the requester's own; otherwise the reply
        ' is NOTHOSTED.
        If oHostSession Is Nothing Then Return New Response("FAILURE", "NOTHOSTED")
        If Not oHostSession.Valid Then Return New Response("FAILURE", "NOTHOSTED")
        If oHostSession.Equals(Msg.m_TcpSession) Then Return New Response("FAILURE", "NOTHOSTED")

        oP = Msg.Packet.Clone("")
        Dim sDest As String = oP.Value("Destination")
        ' Destinations without "@" have x replaced by ";", so "1234x56" becomes "1234;56".
        If InStr(sDest, "@") = 0 Then
            sDest = Replace(sDest, "x", ";", Compare:=vbTextCompare)
        End If
        If Len(sDest) > 0 Then
            If Not gNumberRules Is Nothing Then Call NumberRuleCheck(sDest, True, "DESTINATION")

            ' A destination that starts with "+" or "[" and has more digits than MaxExtLength goes
            ' through FixInternational unless that machine setting is off (it defaults to "1").
            If InStr("+[", Left(sDest, 1)) > 0 Then
                If Len(DigitsOnly(sDest, False)) > MaxExtLength Then
                    If IsTrue(Common.GetSetting("Machine\FixInternational", "1")) Then
                        sDest = Areas.FixInternational(sDest)
                    End If
                End If
            End If


            ' With more than one equipment, the destination is first looked up among devices on
            ' this entity's equipment, then on any equipment. A device found elsewhere either
            ' takes over a PICKUP (NewDestination becomes this entity's DDI or ShortName, and the
            ' host becomes that device's host) or turns the destination into that device's DDI.
            If gDefEquipment.Cache.Count > 1 Then
                Dim oDevice As Object = gDefDevice.GetEntity("ShortName", sDest, "EquipmentId", Entity("EquipmentId"))

                If oDevice Is Nothing Then
                    oDevice = gDefDevice.GetEntity("ShortName", sDest, "", "")
                    If oDevice IsNot Nothing Then
                        If UCase(sCommand) = "PICKUP" Then
                            oP.Value("NewDestination") = Entity("DDI", Entity("ShortName"))
                            Entity = oDevice
                            If Not Entity.PriorityHostSession Is Nothing Then
                                If InStr(Entity.PriorityHostCommands, sCommand) > 0 Then
                                    oHostSession = Entity.PriorityHostSession
                                    sHostId = Entity.PriorityHostId
                                Else
                                    oHostSession = Entity.HostSession
                                    sHostId = Entity.HostId
                                End If
                            Else
                                oHostSession = Entity.HostSession
                                sHostId = Entity.HostId
                            End If
                        Else
                            If Len(oDevice("DDI")) > 0 Then
                                sDest = oDevice("DDI")
                            End If
                        End If
                    End If
                End If
            End If

            If UCase(sCommand) = "MAKECALL" Then
                ' A destination that CheckTPS blocks gets a message sent to the entity's ShortName
                ' and a FAILURE reply, and nothing is sent to the host.
                If CheckTPS(sDest) Then
                    Queue.EnqueuePacket(UCDatabase.StringToPacket("<Packet><Entity>Message</Entity><Command>CreateAndSend</Command>" &
                                                       "<Values><Destination>" & Entity("ShortName") & "</Destination>" &
                                                       "<Body>" & QT("Calls to <1> are prevented", False, sDest, "") &
                                                       "</Body></Values></Packet>"), Nothing, Nothing)

                    Return New Response("FAILURE", "NODESTINATION", QT("Calls to <1> are prevented", False, sDest, ""))
                End If
            End If
            oP.Value("Destination") = sDest

        End If
        oP.Rename("Packet")
        oP.Value("SessionId") = ""
        oP.Value("HostSessionId") = ""
        oP.Attribute("Type") = "Command"
        oP.Value("Command") = sCommand
        oP.Value("Event") = ""
        oP.Value("Filter") = ""
        ' HostRequestId carries the requester's session and request ids, as in "HOSTED:S1:R7". It
        ' must be built before RequestId is cleared on the next lines.
        oP.Value("HostRequestId") = "HOSTED:" & Msg.SessionId & ":" & oP.Value("RequestId")
        oP.Value("Id") = Entity.Id
        oP.Value("HostId") = sHostId
        oP.Value("RequestId") = ""
        oP.Value("Changes") = sChanges
        oP.Value("Entity") = Name
        oHostSession.Send(oP.OuterXml)
        If Msg.HasValue("NoPending") Then Return Nothing
        Return New Response("PENDING")

    End Function


    ''' <summary>
    ''' Called when a session goes away. LIVE entities it hosted get a queued REMOVE event. Other
    ''' entities lose the host, go OFFLINE and have their state reset. Monitor updates are collected
    ''' under the dictionary lock and sent only after it is released.
    ''' </summary>
    Overridable Sub RemoveHostSession(ByRef Sess As ServerTcpSession)
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  RemoveHostSession")
        Resume Next
dstart:
        If Cache Is Nothing Or Sess Is Nothing Then Return

        Dim oEnt As dbEntity
        Dim oPacket As dbPacket
        Dim xSends As New List(Of tSendUpdate)
        Dim xSend As tSendUpdate

        SyncLock Cache.m_Dictionary
            SyncLockThread = Thread.CurrentThread.ManagedThreadId
            For Each oEnt In Cache.m_Dictionary.Values
                If Sess.Equals(oEnt.HostSession) Then
                    If Storage = "LIVE" Then
                        oPacket = New dbPacket("Packet")
                        oPacket.Value("Event") = "REMOVE"
                        oPacket.Attribute("Type") = "Event"
                        oPacket.Value("Entity") = Name
                        oPacket.Value("Id") = oEnt.Id
                        Queue.EnqueuePacket(oPacket, Nothing, Nothing)
                    Else
                        oEnt.HostSession = Nothing
                        oEnt.HostId = ""
                        oEnt.State = "OFFLINE"
                        oEnt("Text") = ""

                        xSend = New tSendUpdate
                        xSend._Event = "UPDATE"
                        xSend._Entity = oEnt
                        xSend._Changes = "State"
                        ' Devices also have DND, forward and message turned OFF and the contact
                        ' and direction states cleared, and these are added to the change list.
                        ' Entities with ClassType DA become LOGGEDOUT.
                        If Name = "DEVICE" Then
                            oEnt("DndState") = "OFF"
                            oEnt("ContactState", True) = ""
                            oEnt("DirectionState", True) = ""
                            oEnt("ForwardState") = "OFF"
                            oEnt("MessageState") = "OFF"
                            xSend._Changes = xSend._Changes & ",DndState,ContactState,ForwardState,MessageState"
                        End If

                        If oEnt("ClassType") = "DA" Then
                            oEnt("AgentState") = "LOGGEDOUT"
                            xSend._Changes = xSend._Changes & ",AgentState"
                        End If

                        xSends.Add(xSend)

                    End If
                End If

                ' A priority host is dropped on its own: the normal host and State stay as they
                ' are for non-LIVE entities.
                If Sess.Equals(oEnt.PriorityHostSession) Then
                    If Storage = "LIVE" Then
                        oPacket = New dbPacket("Packet")
                        oPacket.Value("Event") = "REMOVE"
                        oPacket.Attribute("Type") = "Event"
                        oPacket.Value("Entity") = Name
                        oPacket.Value("Id") = oEnt.Id
                        Queue.EnqueuePacket(oPacket, Nothing, Nothing)
                    Else
                        oEnt.PriorityHostSession = Nothing
                        oEnt.PriorityHostId = ""
                        oEnt.PriorityHostCommands = ""
                    End If
                End If

            Next
            SyncLockThread = 0
        End SyncLock

        For Each xSend In xSends
            Monitor.CheckMatch(xSend._Event, Name, xSend._Entity, xSend._Changes, Nothing)
        Next

    End Sub

    ''' <summary>
    ''' Looks up by Id in the cache, or with an Id filter against the table when there is no cache.
    ''' </summary>
    Function GetEntity(ByVal sId As String) As dbEntity
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  GetEntity")
        Resume Next
dstart:

        If Cache Is Nothing Then Return GetEntity("Id", sId, "", "")
        Return Cache.GetEntity(sId)


    End Function
    ''' <summary>
    ''' Builds a filter from one or two field/value pairs and runs it through the filter overload.
    ''' </summary>
    Function GetEntity(ByVal sFilter As String, ByVal sValue As String, Optional ByVal sFilter2 As String = "", Optional ByVal sValue2 As String = "") As dbEntity
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  GetEntity2")
        Resume Next
dstart:

        Dim oFilter As dbPacket = New dbPacket("Filter")
        oFilter.Value(sFilter) = sValue
        oFilter.Value(sFilter2) = sValue2
        Return GetEntity(oFilter)
    End Function
    ''' <summary>
    ''' Without a cache, only the first row read is returned. Its Settings column is parsed as XML
    ''' into the entity's settings, and every other column is copied as a field. With a local
    ''' database the row is read without checking HasRows.
    ''' </summary>
    Function GetEntity(ByVal xFilter As dbPacket) As dbEntity
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  GetEntity3")
        Resume Next
dstart:
        Dim dbComm As System.Data.Common.DbCommand
        Dim oEnt As dbEntity = Nothing
        Dim nCnt As Integer
        Dim dataReader As System.Data.Common.DbDataReader
        Dim sName As String
        Dim xSettings As dbPacket = Nothing

        If Cache Is Nothing Then

            dbComm = Database.NewSqlCommand("select * from [" & Name & "] " _
                & Database.BuildSqlFilter(xFilter, Name, ""), Database.dbConn)
            If Not (Database.gLocalDb Or Database.gUseCE) Then dbComm.CommandTimeout = Database.dbCommandTimeout
            dataReader = dbComm.ExecuteReader()
            If dataReader Is Nothing Then
            ElseIf Database.gLocalDb OrElse dataReader.HasRows = True Then
                If dataReader.Read = True Then
                    For nCnt = 0 To dataReader.FieldCount - 1
                        If UCase(dataReader.GetName(nCnt)) = "SETTINGS" Then
                            xSettings = New dbPacket(XmlHelper.StringToElement(dataReader.GetValue(nCnt).ToString))
                        End If
                    Next
                    oEnt = New dbEntity(Name, xSettings)

                    For nCnt = 0 To dataReader.FieldCount - 1
                        sName = dataReader.GetName(nCnt).ToUpper
                        If sName <> "SETTINGS" Then
                            oEnt(dataReader.GetName(nCnt)) = dataReader(nCnt)
                        End If
                    Next
                End If
            End If
            dataReader.Close()
            dbComm.Dispose()
            Return oEnt
        Else
            Return Cache.GetEntity(xFilter)
        End If


    End Function

    ''' <summary>
    ''' Returns an Entities packet of every match. Without a cache, each row is read from the table.
    ''' With a cache, matching entries are cloned while the dictionary is locked, and State is
    ''' written onto each clone.
    ''' </summary>
    Function GetEntities(ByVal xFilter As dbPacket) As dbPacket
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  GetEntities")
        Resume Next
dstart:
        Dim dbComm As System.Data.Common.DbCommand
        Dim oEnt As dbEntity = Nothing
        Dim nCnt As Integer
        Dim dataReader As System.Data.Common.DbDataReader
        Dim sName As String
        Dim xSettings As dbPacket = Nothing
        Dim oEnts As dbPacket = New dbPacket("Entities")
        Dim oEntP As dbPacket = Nothing

        If Cache Is Nothing Then

            dbComm = Database.NewSqlCommand("select * from [" & Name & "] " _
                & Database.BuildSqlFilter(xFilter, Name, ""), Database.dbConn)
            If Not (Database.gLocalDb Or Database.gUseCE) Then dbComm.CommandTimeout = Database.dbCommandTimeout
            dataReader = dbComm.ExecuteReader()
            If dataReader IsNot Nothing Then
                While dataReader.Read = True
                    For nCnt = 0 To dataReader.FieldCount - 1
                        If UCase(dataReader.GetName(nCnt)) = "SETTINGS" Then
                            xSettings = New dbPacket(XmlHelper.StringToElement(dataReader.GetValue(nCnt).ToString))
                        End If
                    Next
                    oEnt = New dbEntity(Name, xSettings)

                    For nCnt = 0 To dataReader.FieldCount - 1
                        sName = dataReader.GetName(nCnt).ToUpper
                        If sName <> "SETTINGS" Then
                            oEnt(dataReader.GetName(nCnt)) = dataReader(nCnt)
                        End If
                    Next
                    oEnts.Append(oEnt)

                End While
            End If
            dataReader.Close()
            dbComm.Dispose()
            Return oEnts
        Else

            SyncLock Cache.m_Dictionary
                SyncLockThread = Thread.CurrentThread.ManagedThreadId
                For Each oEnt In Cache.m_Dictionary.Values
                    If oEnt.TestFilter(xFilter, False) Then
                        oEntP = oEnt.Clone()
                        oEntP.Value("State") = oEnt.State
                        oEnts.Append(oEntP)
                    End If
                Next
                SyncLockThread = 0
            End SyncLock
            Return oEnts
        End If


    End Function

    ''' <summary>
    ''' Adds an entry to the cache; definitions without a cache get Nothing.
    ''' </summary>
    Function AddNew() As dbEntity
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  defBase.AddNew")
        Resume Next
dstart:
        If Cache Is Nothing Then Return Nothing
        Return Cache.AddNew("", Nothing)
    End Function

    ''' <summary>
    ''' Returns "" both when the entity is missing and when it lacks the field.
    ''' </summary>
    Function GetField(ByVal sId As String, ByVal sField As String) As Object
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  defBase.GetField")
        Resume Next
dstart:

        Dim oEnt As dbEntity = Me.GetEntity(sId)
        If oEnt Is Nothing Then Return ""
        Return oEnt(sField, "")
    End Function

End Class
