Option Explicit On
Option Strict Off

Imports System.Threading

''' <summary>
''' The other half of defBase: Get, Set, Create and Monitor on the cached entities (CDB, LIVE) and on the stored
''' ones (DB), Commit of a live Call or Connection to its history table, and Reload of ExtraData kept in memory.
''' </summary>
Partial Class defBase

    ''' <summary>Get: Filter, Fields, Sort, MaxRows (default 1000) and PageNo (from 1). The rows come under Entities.</summary>
    Public Overridable Function ProcessGet(ByRef Msg As QueueMessage) As Response
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessGet: " & Msg.Packet.OuterXml)
        Return New Response("FAILURE", "DATAERROR", Err.Description)
dstart:
        PreProcessFilter(Msg)
        PreProcessGet(Msg)

        Dim sTable As String = UCase(IIf(Name = "GENERAL", Msg("Entity", "Session", False), Name))
        Dim oFilter As dbPacket = Msg.SubPacket("Filter", True)
        Dim oFields As dbPacket = Msg.SubPacket("Fields", False)
        Dim oSort As dbPacket = Msg.SubPacket("Sort", False)
        Dim iMax As Integer = Msg("MaxRows", Defaults.MaxRows)
        Dim iPage As Integer = Math.Max(Msg("PageNo", 1), 1)
        Dim oEntities As dbPacket
        Dim oOut As New dbPacket("Packet")

        If Cache IsNot Nothing Then
            Dim sSorts As String = ""
            If oSort IsNot Nothing Then
                For Each oS As dbPacket In oSort.SubPackets
                    sSorts &= oS.Name & IIf(UCase(Left(oS.Attribute("Order", "") & " ", 1)) = "D", " desc", "") & ","
                Next
            End If
            oEntities = Cache.GetEntities(oFilter, FieldList(oFields), sSorts, (iPage - 1) * iMax + 1, iMax)
            For Each oEnt As dbPacket In oEntities.SubPackets
                AddRelated(oEnt, oFields)
            Next
        Else
            Dim sJoins As String = ""
            Dim sFields As String = Database.BuildSqlFields(oFields, sTable, sJoins)
            Dim sWhere As String = Database.BuildSqlFilter(oFilter, sTable, sJoins)
            Dim sSql As String = "select top " & iMax * iPage & " " & sFields & " from [" & sTable & "] " & sJoins & sWhere & Msg("Exists", "") & Database.BuildSqlSort(oSort, sTable)
            sSql = Replace(Replace(sSql, "[[", "["), "]]", "]")
            ServerDiagnostics("SQL", sSql)
            Database.DbCheck()
            oEntities = New dbPacket("Entities")
            Dim dbComm As System.Data.Common.DbCommand = Database.NewSqlCommand(sSql, Database.dbConn)
            If Not (Database.gLocalDb Or Database.gUseCE) Then dbComm.CommandTimeout = Database.dbCommandTimeout
            Dim dataReader As System.Data.Common.DbDataReader = dbComm.ExecuteReader()
            Dim nRow As Integer = 0
            While dataReader.Read()
                nRow += 1
                If nRow > (iPage - 1) * iMax Then oEntities.Append(New dbEntity(sTable, dataReader))
            End While
            dataReader.Close()
            dbComm.Dispose()
        End If

        oOut.Append(oEntities)
        oOut.Value("Count", True) = oEntities.Count
        Return New Response("SUCCESS", oOut)
    End Function

    ''' <summary>The field names of a Fields packet as a comma list; All (or none) gives "".</summary>
    Private Shared Function FieldList(ByVal oFields As dbPacket) As String
        If oFields Is Nothing Then Return ""
        Dim sList As String = ""
        For Each oFld As dbPacket In oFields.SubPackets
            If UCase(oFld.Name) = "ALL" Then Return ""
            ' A field with sub-fields names a related entity: its key (XId) is kept for AddRelated
            sList &= oFld.Name & IIf(oFld.Count = 0, ",", "Id,")
        Next
        Return sList
    End Function

    ''' <summary>A field with sub-fields, such as Call with All under Connection, adds the entity its XId names.</summary>
    Friend Shared Sub AddRelated(ByVal oEnt As dbPacket, ByVal oFields As dbPacket)
        If oFields Is Nothing Then Exit Sub
        For Each oFld As dbPacket In oFields.SubPackets
            If oFld.Count = 0 Then Continue For
            Dim oRel As dbEntity = GetEntityDef(oFld.Name).GetEntity(oEnt.Value(oFld.Name & "Id", "") & "")
            If oRel IsNot Nothing Then
                Dim oCopy As dbPacket = oRel.Clone()
                oCopy.Value("State") = oRel.State
                oEnt.SubPacket(oFld.Name, True) = oCopy
            End If
        Next
    End Sub

    ''' <summary>
    ''' Set: Values on every entity the Filter (or Id) picks. With CanCreate an entity that is missing is created
    ''' (events from hosts come this way). Changes go to the monitors, to the table for stored entities, and to the
    ''' host of a hosted entity unless NoSendToHost.
    ''' </summary>
    Public Overridable Function ProcessSet(ByRef Msg As QueueMessage) As Response
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessSet: " & Msg.Packet.OuterXml)
        Resume Next
dstart:
        PreProcessFilter(Msg)
        ProcessCustom("PRESET", Msg)

        Dim oFilter As dbPacket = Msg.SubPacket("Filter", True)
        Dim oValues As dbPacket = Msg.SubPacket("Values", True)
        Dim oOut As New dbPacket("Packet")
        Dim nCount As Integer = 0

        If Cache Is Nothing Then
            nCount = SetStored(Msg, oFilter, oValues)
        Else
            Dim aMatches As New List(Of dbEntity)
            Dim sId As String = oFilter.Value("Id", "")
            If oFilter.Count = 1 AndAlso Len(sId) > 0 Then
                Dim oOne As dbEntity = Cache.GetItem(sId)
                If oOne IsNot Nothing Then aMatches.Add(oOne)
            Else
                SyncLock Cache.m_Dictionary
                    For Each oEnt As dbEntity In Cache.m_Dictionary.Values
                        If oEnt.TestFilter(oFilter, False) Then aMatches.Add(oEnt)
                    Next
                End SyncLock
            End If

            If aMatches.Count = 0 AndAlso Msg.HasValue("CanCreate") AndAlso (Len(Msg("CanCreate")) = 0 OrElse IsTrue(Msg("CanCreate"))) Then
                If Len(oValues.Value("Id", "")) = 0 Then oValues.Value("Id") = Msg("Id", sId)
                If Len(oValues.Value("HostId", "")) = 0 Then oValues.Value("HostId", False) = Msg("HostId", "")
                Return ProcessCreate(Msg)
            End If

            For Each oEnt As dbEntity In aMatches
                Dim oOld As dbEntity = oEnt.Clone()
                Dim sChanges As String = ApplyValues(oEnt, oValues)
                If Len(sChanges) = 0 Then Continue For
                nCount += 1
                If Storage <> "LIVE" Then WriteStored(oEnt, False)
                Monitor.CheckMatch("UPDATE", Name, oEnt, sChanges, oOld)
                ProcessCustom("SET", CustomMessage(oEnt, sChanges, Msg))
                If oEnt.HostSession IsNot Nothing AndAlso Not Msg.HasValue("NoSendToHost") AndAlso Len(Msg("Event", "")) = 0 _
                   AndAlso InStr(",EQUIPMENT,SERVICE,DEVICE,CONNECTION,ADDRESSBOOK,SYSTEMPAGE,", "," & Name & ",") > 0 Then
                    Msg.Packet.Value("NoPending") = "1"
                    ProcessCommandToHost("Set", Msg, oEnt, sChanges)
                End If
                If Name = "CONNECTION" AndAlso InStr("," & sChanges & ",", ",State,", CompareMethod.Text) > 0 Then DeviceStateChanged(oEnt("DeviceId", "") & "")
            Next
        End If

        If nCount > 0 Then LastChanged = Now
        oOut.Value("RowsAffected", True) = nCount
        Return New Response("SUCCESS", oOut)
    End Function

    ''' <summary>
    ''' Writes the values into the entity and returns the changed field names, each followed by a comma. A live
    ''' entity keeps the time of its state (_StateTime), adds each state's seconds to Duration&lt;State&gt;, and is
    ''' _Valid once it has reached a call state.
    ''' </summary>
    Friend Function ApplyValues(ByVal oEnt As dbEntity, ByVal oValues As dbPacket) As String
        Dim sChanges As String = ""
        For Each oV As dbPacket In oValues.SubPackets
            Dim sField As String = oV.Name
            If UCase(sField) = "ID" Then Continue For
            If oV.Count > 0 Then
                If oEnt.HasSubPacket(sField) AndAlso oEnt.SubPacket(sField).OuterXml = oV.OuterXml Then Continue For
                oEnt.SubPacket(sField, True) = oV
            Else
                Dim sNew As String = oV.InnerText
                If CStr(oEnt(sField, "")) = sNew Then Continue For
                If UCase(sField) = "STATE" AndAlso Storage = "LIVE" Then
                    Dim sOld As String = oEnt.State
                    Dim dNow As Date = Now.ToUniversalTime()
                    If InStr(",RINGING,CONNECTED,OTHER,HELD,", "," & sOld & ",", CompareMethod.Text) > 0 Then
                        oEnt.Value("Duration" & sOld, True) = DateDiff(DateInterval.Second, CDate(oEnt.Value("_StateTime", dNow)), dNow) + Val(oEnt.Value("Duration" & sOld, 0))
                    End If
                    oEnt.Value("_StateTime", True) = dNow
                    If InStr(",,UNKNOWN,IDLE,NULL,", "," & UCase(sNew) & ",") = 0 Then oEnt.Value("_Valid", True) = "1"
                End If
                oEnt(sField) = sNew
                If UCase(sField) = "DEVICEID" AndAlso Name = "CONNECTION" Then oEnt.Value("_DeviceType", True) = QuickValue("DEVICE", sNew, "ClassType")
            End If
            sChanges &= sField & ","
        Next
        Return Left(sChanges, Math.Max(Len(sChanges) - 1, 0))
    End Function

    ''' <summary>Create: Values (Id optional) become a new entity, in the cache and, unless live, in the table.</summary>
    Public Overridable Function ProcessCreate(ByRef Msg As QueueMessage) As Response
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessCreate: " & Msg.Packet.OuterXml)
        Return New Response("FAILURE", "DATAERROR", Err.Description)
dstart:
        ProcessCustom("PRECREATE", Msg)
        Dim sTable As String = UCase(IIf(Name = "GENERAL", Msg("Entity", "Session", False), Name))
        Dim oValues As dbPacket = Msg.SubPacket("Values", True)
        Dim sId As String = oValues.Value("Id", "")
        If Len(sId) = 0 Then sId = GetGuid(False)

        Dim oEnt As New dbEntity(sTable)
        oEnt("Id") = sId
        If Storage = "LIVE" Then oEnt.Value("Start", True) = Now.ToUniversalTime()
        If Len(Msg.m_TcpSession?.TenantId) > 0 AndAlso TenantFilter AndAlso Len(oValues.Value("TenantId", "")) = 0 Then oEnt("TenantId") = Msg.m_TcpSession.TenantId
        ApplyValues(oEnt, oValues)
        If Len(oValues.Value("HostId", "")) > 0 Then oEnt.HostId = oValues.Value("HostId", "")
        ' A live entity that its host's event adds is hosted by that session before others can find it in the cache.
        If Storage = "LIVE" AndAlso Len(Msg("Event", "")) > 0 Then oEnt.HostSession = Msg.m_TcpSession

        If Storage <> "LIVE" Then
            If Not WriteStored(oEnt, True) Then Return New Response("FAILURE", "DATAERROR", Database.DbError)
        End If
        If Cache IsNot Nothing Then Cache.Add(oEnt)

        Msg.Packet.Value("Id") = sId
        LastChanged = Now
        Monitor.CheckMatch("ADD", sTable, oEnt, "*", Nothing)
        If Not Msg.HasValue("NoCustom") Then ProcessCustom("CREATE", CustomMessage(oEnt, "*", Msg))

        Dim oOut As dbPacket = oEnt.Clone()
        oOut.Rename("Packet")
        Return New Response("SUCCESS", oOut)
    End Function

    ''' <summary>
    ''' Writes one entity to its table: the columns the table has take their values, and every other value (but
    ''' the run-time ones in SpecialFields) goes into the Settings XML. Commands come from the command builder.
    ''' </summary>
    Friend Function WriteStored(ByVal oEnt As dbEntity, ByVal bInsert As Boolean, Optional ByVal sTable As String = "") As Boolean
        On Error GoTo derror
        GoTo dstart
derror:
        Database.DbError = Err.Description
        DealErrorSvr(Err.Description & "  @  WriteStored")
        Return False
dstart:
        If Len(sTable) = 0 Then sTable = UCase(oEnt.Name)
        Dim ds As New DataSet
        Dim sSql As String = "select * from [" & sTable & "] where " & IIf(bInsert, "1=0", "Id = '" & Database.dbSafe(oEnt.Id) & "'")
        Database.DbCheck()
        Dim dbAdapter As System.Data.Common.DbDataAdapter = Database.NewSqlDataAdapter(sSql, Database.dbConn)
        Dim dbBuilder As System.Data.Common.DbCommandBuilder = Database.NewSqlCommandBuilder(dbAdapter)
        dbAdapter.Fill(ds)
        Dim oTable As DataTable = ds.Tables(0)
        Dim oRow As DataRow
        If bInsert Then
            oRow = oTable.NewRow()
            dbAdapter.InsertCommand = dbBuilder.GetInsertCommand()
        ElseIf oTable.Rows.Count = 0 Then
            Return False
        Else
            oRow = oTable.Rows(0)
            dbAdapter.UpdateCommand = dbBuilder.GetUpdateCommand()
        End If

        Dim oSettings As New dbPacket("Settings")
        For Each oV As dbPacket In oEnt.SubPackets
            If InStr(Database.SpecialFields, "," & UCase(oV.Name) & ",") > 0 Then Continue For
            If oTable.Columns.Contains(oV.Name) AndAlso oV.Count = 0 AndAlso UCase(oV.Name) <> "SETTINGS" Then
                Dim oCol As DataColumn = oTable.Columns(oV.Name)
                Dim sValue As String = oV.InnerText
                If Len(sValue) = 0 AndAlso oCol.DataType IsNot GetType(String) Then
                    oRow(oCol) = DBNull.Value
                ElseIf oCol.DataType Is GetType(DateTime) Then
                    oRow(oCol) = CDate(sValue)
                ElseIf oCol.DataType Is GetType(Boolean) Then
                    oRow(oCol) = IsTrue(sValue)
                ElseIf oCol.DataType Is GetType(String) Then
                    oRow(oCol) = sValue
                Else
                    oRow(oCol) = Convert.ChangeType(Val(sValue), oCol.DataType)
                End If
            ElseIf UCase(oV.Name) <> "SETTINGS" Then
                oSettings.Append(oV.Clone(""))
            End If
        Next
        If oTable.Columns.Contains("Settings") Then oRow("Settings") = oSettings.OuterXml
        If bInsert Then oTable.Rows.Add(oRow)
        dbAdapter.Update(ds)
        dbBuilder.Dispose()
        dbAdapter.Dispose()
        Return True
    End Function

    ''' <summary>Set on a stored (DB) table: each row the filter picks, read, changed and written back.</summary>
    Private Function SetStored(ByVal Msg As QueueMessage, ByVal oFilter As dbPacket, ByVal oValues As dbPacket) As Integer
        Dim sTable As String = UCase(IIf(Name = "GENERAL", Msg("Entity", "Session", False), Name))
        Dim nCount As Integer = 0
        Dim oRows As dbPacket = New dbPacket("Entities")
        If oFilter.Count > 0 Then
            Dim oGet As New QueueMessage(Msg.Packet.Clone(""), Msg.m_TcpSession)
            oGet.Packet.Remove("Fields")
            oRows = ProcessGet(oGet).Packet.SubPacket("Entities", True)
        End If
        If oRows.Count = 0 AndAlso Msg.HasValue("CanCreate") Then
            If Len(oValues.Value("Id", "")) = 0 Then oValues.Value("Id", False) = oFilter.Value("Id", "")
            ProcessCreate(Msg)
            Return 1
        End If
        For Each oRow As dbPacket In oRows.SubPackets
            Dim oEnt As New dbEntity(sTable, oRow)
            Dim oOld As dbEntity = oEnt.Clone()
            Dim sChanges As String = ApplyValues(oEnt, oValues)
            If Len(sChanges) = 0 Then Continue For
            If WriteStored(oEnt, False, sTable) Then nCount += 1
            Monitor.CheckMatch("UPDATE", sTable, oEnt, sChanges, oOld)
            ProcessCustom("SET", CustomMessage(oEnt, sChanges, Msg))
        Next
        Return nCount
    End Function

    ''' <summary>The CREATE and SET hooks take the entity's values, with the changed fields under Changes (NoCustom: no CREATE hook).</summary>
    Private Shared Function CustomMessage(ByVal oEnt As dbEntity, ByVal sChanges As String, ByVal Msg As QueueMessage) As QueueMessage
        Dim oCustom As New QueueMessage(CType(oEnt, dbPacket).Clone("Packet"), Msg.m_TcpSession)
        oCustom.Packet.Value("Changes") = sChanges
        Return oCustom
    End Function

    ''' <summary>
    ''' Monitor: MonitorId, Filter, Events (names; none or All for all), Fields, ChangesOnly; InitialValues sends an
    ''' INITIAL event for each entity that matches now, SendValues puts them in the reply.
    ''' </summary>
    Public Overridable Function ProcessMonitor(ByRef Msg As QueueMessage) As Response
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessMonitor")
        Resume Next
dstart:
        PreProcessFilter(Msg)
        Dim oMon As New Monitor
        oMon.Id = Msg("MonitorId", "")
        If Len(oMon.Id) = 0 Then oMon.Id = GetGuid(False)
        oMon.EntityType = UCase(IIf(Name = "GENERAL", Msg("Entity", "Session", False), Name))
        oMon.HostSession = Msg.m_TcpSession
        oMon.Filter = Msg.SubPacket("Filter", True).Clone("")
        oMon.Events = ""
        Dim oEvents As dbPacket = Msg.SubPacket("Events", False)
        If oEvents IsNot Nothing Then
            For Each oE As dbPacket In oEvents.SubPackets
                oMon.Events &= oE.Name & ","
            Next
        End If
        If InStr("," & oMon.Events, ",All,", CompareMethod.Text) > 0 Then oMon.Events = ""
        oMon.Events = IIf(Len(oMon.Events) = 0, "*", oMon.Events)
        oMon.Fields = FieldList(Msg.SubPacket("Fields", False))
        oMon.FieldPacket = Msg.SubPacket("Fields", False)
        oMon.ChangesOnly = Msg.HasValue("ChangesOnly") AndAlso (Len(Msg("ChangesOnly")) = 0 OrElse IsTrue(Msg("ChangesOnly")))

        SyncLock Monitors
            For i As Integer = Monitors.Count - 1 To 0 Step -1
                If Monitors(i).Id = oMon.Id AndAlso Monitors(i).HostSession Is oMon.HostSession Then Monitors.RemoveAt(i)
            Next
            Monitors.Add(oMon)
        End SyncLock

        Dim oOut As New dbPacket("Packet")
        oOut.Value("MonitorId") = oMon.Id
        If Cache IsNot Nothing AndAlso (Msg.HasValue("InitialValues") OrElse Msg.HasValue("SendValues")) Then
            Dim oNow As New List(Of dbEntity)
            SyncLock Cache.m_Dictionary
                For Each oEnt As dbEntity In Cache.m_Dictionary.Values
                    If oEnt.TestFilter(oMon.Filter) Then oNow.Add(oEnt)
                Next
            End SyncLock
            If Msg.HasValue("SendValues") Then
                Dim oEntities As dbPacket = oOut("Entities", True)
                For Each oEnt As dbEntity In oNow
                    oEntities.Append(oMon.EventValues(oEnt, "*"))
                Next
            End If
            If Msg.HasValue("InitialValues") Then
                For Each oEnt As dbEntity In oNow
                    oMon.SendUpdate(EventName.Initial, oEnt, "*", "*")
                Next
            End If
        End If
        Return New Response("SUCCESS", oOut)
    End Function

    ''' <summary>GetSchema: the entity's columns, one Field each under Schema; a live entity has those of its history table.</summary>
    Public Function ProcessGetSchema(ByRef Msg As QueueMessage) As Response
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessGetSchema")
        Return New Response("FAILURE", "DATAERROR", Err.Description)
dstart:
        Dim sTable As String = UCase(IIf(Name = "GENERAL", Msg("Entity", "Session", False), Name)) & IIf(Storage = "LIVE", "HISTORY", "")
        Database.DbCheck()
        Dim dbComm As System.Data.Common.DbCommand = Database.NewSqlCommand("select * from [" & sTable & "] where 1=0", Database.dbConn)
        Dim dataReader As System.Data.Common.DbDataReader = dbComm.ExecuteReader()
        Dim oOut As New dbPacket("Packet")
        Dim oSchema As dbPacket = oOut("Schema", True)
        For i As Integer = 0 To dataReader.FieldCount - 1
            Dim oField As New dbPacket("Field")
            oField.InnerText = dataReader.GetName(i)
            oSchema.Append(oField)
        Next
        dataReader.Close()
        dbComm.Dispose()
        Return New Response("SUCCESS", oOut)
    End Function

    Public Overridable Sub ProcessCustom(ByVal sCommand As String, ByRef Msg As QueueMessage)
    End Sub

    ''' <summary>
    ''' A live Call or Connection that has ended: written to CallHistory or ConnectionHistory (unless the Commit
    ''' setting is off or it is marked Deleted), then it leaves the live entities.
    ''' </summary>
    Public Sub Commit(ByVal Entity As dbEntity)
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  Commit")
        Resume Next
dstart:
        If Entity Is Nothing Then Exit Sub
        If Database.dbCommit AndAlso Not IsTrue(Entity("Deleted", "")) Then
            Dim oHistory As New QueueMessage("<Packet/>")
            Dim oValues As dbPacket = Entity.Clone()
            oValues.Value("LastState") = Entity.State
            oValues.Value("Finish", True) = Now.ToUniversalTime()
            If Name = "CALL" Then
                ' The history row keeps the parties' numbers and whether the call was ever connected
                oValues.Value("CallerTel") = Entity("CallerContact\Tel", "")
                oValues.Value("CalledTel") = Entity("CalledContact\Tel", "")
                oValues.Value("Missed") = IIf(Entity.HasValue("DurationConnected"), "0", "1")
            End If
            For Each oV As dbPacket In oValues.SubPackets.Cast(Of dbPacket)().ToList()
                If Left(oV.Name, 1) = "_" Then oValues.Remove(oV)
            Next
            oHistory.SubPacket("Values") = oValues
            GetEntityDef(Name & "HISTORY").ProcessCreate(oHistory)
        End If
        If Cache IsNot Nothing AndAlso Cache.Remove(Entity.Id) Then
            Monitor.CheckMatch("REMOVE", Name, Entity, "", Nothing)
        End If
    End Sub

    ''' <summary>ExtraData that the server keeps in memory is read again after a change: the number rules (RU) and federations (FD).</summary>
    Public Sub Reload(ByVal sType As String)
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  Reload")
        Resume Next
dstart:
        Select Case UCase(sType)
            Case "RU", "RULE", "RULES"
                gNumberRules = GetEntityDef("EXTRADATA").GetEntities(New dbFilter("EntityType", "RU"))
            Case "FD", "FEDERATION", "FEDERATIONS"
                ReloadFederations()
        End Select
    End Sub

End Class
