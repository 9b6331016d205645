''' <summary>
''' Keeps live connection entities, each a device's leg of a call, in step with the Calls they
''' belong to as host events add, update and remove them. EventUpdate puts a connection on a Call,
''' found by this host session's call key or newly created, pushes state and party numbers to that
''' Call, then hands on to the base handler. EventRemove and RemoveCallConnection detach a
''' connection; once no counted leg is left on the Call, they add the seconds spent in its last
''' state to that state's duration, commit the Call and delete it. ContactEquipment resolves a
''' telephone number to a device, user or Contact row, inserting rows as needed and offering new
''' numbers to address books. Every method reports a runtime error through DealErrorSvr with its own
''' name and resumes at the next statement, so one failing step does not stop the rest.
''' </summary>
Class defLiveConnection
	Inherits defLive
	Public Sub RemoveCallConnection(entConn As dbEntity, entCall As dbEntity)
		On Error GoTo DoError

		' The handler block sits above the body, so this jump keeps it from running on entry; it
		' is reached only when an error is raised.
		GoTo SkipError
DoError:
		DealErrorSvr(Err.Description & "  @  RemoveCallConnection")
		Resume Next
SkipError:


		' CallId is cleared before the lookup below, so this connection no longer counts as one
		' still holding the call.
		entConn("CallId") = ""

		If Cache.GetItem(New dbFilter("CallId", entCall.Id)) Is Nothing Then
			Dim StateTime As Date, sCurState As String

			sCurState = entCall.State
			' With no _StateTime the current time is used, so the state adds 0 seconds.
			StateTime = entCall.Value("_StateTime", Now.ToUniversalTime())

			If Len(sCurState) > 0 Then
				' Case-insensitive substring test against the list. Example: state "Connected"
				' entered at 10:00:00 and removed at 10:00:45 adds 45 to DurationConnected, on top
				' of its prior value or 0.
				If InStr(",RINGING,CONNECTED,OTHER,HELD", sCurState, CompareMethod.Text) > 0 Then
					entCall.Value("Duration" & sCurState, True) = DateDiff("s", CDate(StateTime), Now.ToUniversalTime(), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + entCall.Value("Duration" & sCurState, 0)
				End If
			End If

			' A call never marked _Valid is flagged Deleted before the commit, so the stored
			' record carries the flag.
			If Not entCall.HasValue("_Valid") Then
				entCall.Value("Deleted") = "1"
			End If

			entCall.Remove("AcdGroup")
			entCall.Value("HostRecordingId") = ""
			' The commit comes first so durations and flags are stored; the delete below then
			' drops the call by Id with NoChildren=1, on behalf of no session.
			gDefCall.Commit(entCall)

			Dim Msg = New QueueMessage
			Msg.m_TcpSession = Nothing
			Msg.Packet = New dbPacket("Packet", "NoChildren=1")
			Msg.SubPacket("Filter") = New dbFilter("Id", entCall.Id)
			gDefCall.ProcessDelete(Msg)
		End If

	End Sub

	''' <summary>
	''' A connection's Add or Update from its host. A connection without a CallId joins the Call that has its host
	''' call id (HostCallId, or else its parties) for that host session, or a new Call (Id NewCallId when given) that
	''' takes its equipment and direction; such a Call then takes each state its connections report, and the first
	''' parties they name.
	''' </summary>
	Public Overrides Sub EventUpdate(ByRef Msg As UCServer.QueueMessage)
		On Error GoTo DoError

		GoTo SkipError
DoError:
		DealErrorSvr(Err.Description & "  @  EventUpdate")
		Resume Next
SkipError:
		' "@@@" is the fallback used when the message has no Id.
		Dim entConn As dbEntity = Cache.GetItem(Msg("Id", "@@@"))
		Dim sCallId As String = Msg("Values\CallId", "")
		' A CallId in the message wins; otherwise the one already stored on the connection is
		' kept.
		If Len(sCallId) = 0 AndAlso entConn IsNot Nothing Then sCallId = entConn("CallId", "")
		' Each host session keys its calls in its own field: session "{ab-cd}" gives
		' "_HostCallabcd", so equal host call ids from two sessions never meet.
		Dim sHostCall As String = "_HostCall" & Replace(Replace(Replace(Msg.SessionId, "{", ""), "}", ""), "-", "")
		' Only a connection that names a device and has no call yet is placed on a Call here.
		If Len(sCallId) = 0 AndAlso Msg.HasValue("Values\DeviceId") Then
			Dim sHostCallId As String = Msg("Values\HostCallId", "")
			' Without a host call id the parties form the key, e.g. caller 201 and called 305 give
			' "201>305"; with the called party still unknown, "201>".
			If Len(sHostCallId) = 0 Then sHostCallId = Msg("Values\Caller\Tel", "") & ">" & Msg("Values\Called\Tel", "")
			Dim entCall As dbEntity = gDefCall.Cache.GetItem(New dbFilter(sHostCall, sHostCallId))
			' A call whose caller had not yet named the called party is keyed "Caller>": the called party's leg joins it.
			If entCall Is Nothing AndAlso Len(Msg("Values\HostCallId", "")) = 0 Then entCall = gDefCall.Cache.GetItem(New dbFilter(sHostCall, Msg("Values\Caller\Tel", "") & ">"))
			If entCall Is Nothing Then
				Dim sDirection As String = Left(Msg("Values\ForceDirection", ""), 1)
				' ForceDirection's first letter wins; otherwise a leg first seen RINGING is
				' incoming ("I") and any other is outgoing ("O").
				If Len(sDirection) = 0 Then sDirection = IIf(UCase(Msg("Values\State", "")) = "RINGING", "I", "O")
				Dim xCall As New QueueMessage(New dbPacket("Packet"), Msg.m_TcpSession)
				xCall.Packet.Value("Values\Id") = Msg("NewCallId", "")
				xCall.Packet.Value("Values\" & sHostCall) = sHostCallId
				xCall.Packet.Value("Values\EquipmentId") = QuickValue("DEVICE", Msg("Values\DeviceId", ""), "EquipmentId")
				xCall.Packet.Value("Values\Direction") = sDirection
				' The new Call's Id is read back from the packet ProcessCreate returns.
				sCallId = gDefCall.ProcessCreate(xCall).Packet.Value("Id")
			Else
				sCallId = entCall.Id
			End If
			' The CallId is written into the message, so the update passed to the base handler
			' carries it.
			Msg.Packet.Value("Values\CallId") = sCallId
		End If

		' Only a Call holding this session's host key is updated from connection events; any other
		' Call is left alone.
		If Len(QuickValue("CALL", sCallId, sHostCall)) > 0 Then
			Dim xSet As New QueueMessage(New dbPacket("Packet"), Msg.m_TcpSession)
			xSet.Packet.Value("Id") = sCallId
			' An empty state is not sent, so the Call keeps its current one.
			If Len(Msg("Values\State", "")) > 0 Then xSet.Packet.Value("Values\State") = Msg("Values\State", "")
			For Each sParty As String In {"Caller", "Called"}
				' A party number is copied only while the Call has none, so the first number
				' reported for each party stays.
				If Len(Msg("Values\" & sParty & "\Tel", "")) > 0 AndAlso Len(QuickValue("CALL", sCallId, sParty & "Contact\Tel")) = 0 Then
					xSet.Packet.Value("Values\" & sParty & "Contact\Tel") = Msg("Values\" & sParty & "\Tel", "")
					' The party's contact: that of a number no device holds is made and offered to the address books
					ContactEquipment(Msg("Values\" & sParty & "\Tel", ""), Msg("Values\" & sParty & "\Name", ""), gDefEquipment.Cache.GetItem(QuickValue("CALL", sCallId, "EquipmentId")), "", "", False)
				End If
			Next
			' A Call keyed by its parties before it had both is keyed by both once it has them, so that the called
			' party's leg finds it and the caller's next call starts a Call of its own.
			Dim sKey As String = QuickValue("CALL", sCallId, sHostCall)
			' Values set in this pass win over stored ones. Example: key "201>" and called party
			' 305 now known give "201>305"; neither end is ">", so the key is rewritten. A key
			' ">305" with no caller yet stays.
			Dim sParties As String = xSet.Packet.Value("Values\CallerContact\Tel", QuickValue("CALL", sCallId, "CallerContact\Tel")) & ">" & xSet.Packet.Value("Values\CalledContact\Tel", QuickValue("CALL", sCallId, "CalledContact\Tel"))
			If (Left(sKey, 1) = ">" Or Right(sKey, 1) = ">") AndAlso Left(sParties, 1) <> ">" AndAlso Right(sParties, 1) <> ">" Then xSet.Packet.Value("Values\" & sHostCall) = sParties
			gDefCall.ProcessSet(xSet)
		End If

		' The base handler runs last and receives the message with any CallId added above.
		MyBase.EventUpdate(Msg)
	End Sub

	Public Overrides Sub EventRemove(ByRef Msg As UCServer.QueueMessage)
		On Error GoTo DoError

		GoTo SkipError
DoError:
		DealErrorSvr(Err.Description & "  @  EventRemove")
		Resume Next

SkipError:

		Dim entCall As dbEntity, DeviceId As String
		Dim entConn As dbEntity, HostId As String

		Dim sCallId As String

		' "@@@" is the fallback for a missing Id; only a real Id is looked up directly.
		Dim vCid As String = Msg("Id", "@@@")

		entConn = Nothing

		If vCid <> "@@@" Then
			entConn = Cache.GetItem(vCid)
		End If

		' A miss by Id retries the same value as the host's own connection id, then, for a hosted
		' message, the device; with no match there is nothing to remove.
		If (entConn Is Nothing) Then
			HostId = Msg("Id", "@@@")

			entConn = Cache.GetItem(New dbFilter("HostId", HostId))

			If entConn Is Nothing AndAlso IsTrue(Msg("Hosted")) Then
				entConn = Cache.GetItem(New dbFilter("DeviceId", Msg("Values\DeviceId")))
			End If

			If (entConn Is Nothing) Then Return
		End If

		DeviceId = entConn("DeviceId")
		Dim entDevice As dbEntity = gDefDevice.Cache.GetItem(DeviceId)
		Dim sExtDeviceId As String

		If Not entDevice Is Nothing Then
			sExtDeviceId = entDevice.Value("_MappedId")
		End If

		' CallId is read before the reset below, since it finds the Call and becomes
		' CallHistoryId.
		sCallId = entConn("CallId")

		' Seconds since Start; a missing Start gives 0.
		entConn.Value("DurationTotal", True) = DateDiff("s", CDate(entConn.Value("Start", Now.ToUniversalTime())), Now.ToUniversalTime(), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
		entConn("TrunkId") = ""
		entConn("HostCallId") = ""
		entConn.Remove("AcdGroup")

		' A connection marked _Valid is kept, reset and committed with its call kept as
		' CallHistoryId; any other is deleted.
		If entConn.HasValue("_Valid") Then
			entConn("CallHistoryId") = sCallId
			entConn("CallId") = ""
			entConn("LastState") = ""
			entConn("Custom") = ""
			entConn("AccountCode") = ""
			Commit(entConn)
		Else
			Dim xMsg As QueueMessage
			xMsg = New QueueMessage
			xMsg.m_TcpSession = Msg.m_TcpSession
			xMsg.Packet = New dbPacket("Packet")
			xMsg.SubPacket("Filter") = New dbFilter("Id", entConn.Id)
			ProcessDelete(xMsg)
		End If

		Dim StateTime As Date, OldStateTime As Date

		entCall = gDefCall.Cache.GetItem(sCallId)
		If Not entCall Is Nothing Then
			StateTime = entCall.Value("Start", Now.ToUniversalTime())
			OldStateTime = entCall.Value("Finish", Now.ToUniversalTime())

			' Call length is Finish minus Start; a missing Finish uses now, so a call still open
			' measures up to now.
			entCall.Value("DurationTotal", True) = DateDiff("s", CDate(StateTime), CDate(OldStateTime), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

			Dim bOther As Boolean = False

			Dim xFilter As dbFilter = New dbFilter("CallId", sCallId)
			' Virtual-device legs ("DV") do not keep a call open; only other legs on the same
			' CallId count.
			xFilter.Add("_DeviceType", "DV", "NE")

			'for a normal call see if everone has left this call
			If Cache.GetItem(xFilter) Is Nothing Then
				Dim sCurState As String = entCall.State
				' With no _StateTime the state is timed from Finish, or from now when Finish is
				' also missing.
				OldStateTime = entCall.Value("_StateTime", OldStateTime)
				If Len(sCurState) > 0 Then
					If InStr(",RINGING,CONNECTED,OTHER,HELD", sCurState, CompareMethod.Text) > 0 Then
						entCall.Value("Duration" & sCurState, True) = DateDiff("s", CDate(OldStateTime), Now.ToUniversalTime(), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + entCall.Value("Duration" & sCurState, 0)
					End If
				End If

				' A call with no Direction, or one never marked _Valid, is flagged Deleted.
				If Len(entCall("Direction")) = 0 Then
					entCall("Deleted") = "1"
				End If
				If Not entCall.HasValue("_Valid") Then
					entCall("Deleted") = "1"
				End If

				entCall.Remove("AcdGroup")
				entCall("HostRecordingId") = ""
				' Virtual devices for both parties get Remove events before the Call is committed
				' and deleted.
				UpdateVirtualConnection(entCall("CallerContact\Tel"), entCall, "Remove", Msg)
				UpdateVirtualConnection(entCall("CalledContact\Tel"), entCall, "Remove", Msg)
				gDefCall.Commit(entCall)
				Dim xMsg As QueueMessage
				xMsg = New QueueMessage
				xMsg.m_TcpSession = Msg.m_TcpSession
				xMsg.Packet = New dbPacket("Packet", "NoChildren=1")
				xMsg.SubPacket("Filter") = New dbFilter("Id", entCall.Id)
				gDefCall.ProcessDelete(xMsg)
			Else
				entCall.Value("_UsedConn") = "1"

				' When the leaving leg is the trunk device named as the Call's Trunk, the Call
				' loses its trunk and this session's host key, so EventUpdate's lookup no longer
				' finds it for a new leg with the same host call id.
				If Not entDevice Is Nothing AndAlso entDevice.ClassType = "DT" AndAlso entCall.Value("Trunk") = entDevice("ShortName") Then
					Dim sConnection As String
					Dim xMsg As QueueMessage
					xMsg = New QueueMessage
					xMsg.m_TcpSession = Msg.m_TcpSession
					xMsg.Packet = New dbPacket("Packet")
					xMsg.Packet.Value("Id") = entCall.Id
					xMsg.Packet.Value("Values\Trunk", True) = ""
					sConnection = "_HostCall" & Replace(Replace(Replace(Msg.SessionId, "{", ""), "}", ""), "-", "")
					xMsg.Packet.Value("Values\" & sConnection, True) = ""
					gDefCall.ProcessSet(xMsg)

					' The same message is reused with a fresh packet to clear Trunk and HostCallId
					' on every connection whose CallId is this call.
					xMsg.Packet = New dbPacket("Packet")
					xMsg.Packet.Value("Filter\CallId") = entCall.Id
					xMsg.Packet.Value("Values\Trunk", True) = ""
					xMsg.Packet.Value("Values\HostCallId", True) = ""
					xMsg.Packet.Value("Id") = entCall.Id
					gDefConnection.ProcessSet(xMsg)
				End If
			End If
		End If

		If Not entDevice Is Nothing AndAlso Not entCall Is Nothing AndAlso Not entConn Is Nothing Then
			' On a DE device whose call has a recorder connection id, a Leave is sent to the host
			' only for a CONNECTED leg; a CONFERENCED leg passes the outer test but sends nothing.
			If entDevice("ClassType") = "DE" AndAlso Len(entCall.Value("_RecConnId")) > 0 Then
				If entConn("State") = "CONNECTED" OrElse entConn("State") = "CONFERENCED" Then
					Dim sConnectionId As String = entCall.Value("_RecConnId")

					If Not (entConn Is Nothing) AndAlso entConn("State") = "CONNECTED" Then
						Dim sRecCommand As String
						sRecCommand = "Leave"
						Dim xMsg = New QueueMessage
						xMsg.Packet = New dbPacket("Packet")
						xMsg.Packet.Value("ConnectionId") = sConnectionId
						xMsg.Packet.Value("DeviceId") = entConn("DeviceId")
						xMsg.Packet.Value("ConnectedTel") = entDevice("ShortName")
						gDefConnection.ProcessCommandToHost(sRecCommand, xMsg, entConn, "")
					End If
				End If
			End If
		End If

		' The device's state is recomputed once its connection is gone.
		If Len(DeviceId) > 0 Then
			If Not entDevice Is Nothing Then
				DeviceStateChanged(entDevice.Id)
			End If
		End If

	End Sub

	''' <summary>
	''' Acts only for a number whose device has ClassType "DV". It queues a CONNECTED Connection
	''' event using the Call's Id as the connection Id, then a Device Update: OFFHOOK for "Update",
	''' otherwise NOCALLS.
	''' </summary>
	Sub UpdateVirtualConnection(ByVal sTel As String, xCall As dbPacket, sCommand As String, Msg As QueueMessage)
		On Error GoTo DoError

		GoTo SkipError
DoError:
		DealErrorSvr(Err.Description & "  @  UpdateVirtualConnection")
		Resume Next
SkipError:
		If Len(sTel) = 0 Then Return

		Dim xDevice As dbEntity

		xDevice = gDefDevice.Cache.GetItem(New dbFilter("ShortName", sTel))
		If Not xDevice Is Nothing AndAlso xDevice("ClassType") = "DV" Then
			Dim xPacket As dbPacket

			xPacket = New dbPacket("Packet", "Entity=Connection")
			xPacket.Attribute("Type") = "Event"
			xPacket.Value("Event") = sCommand
			xPacket.Value("Id") = xCall.Id
			xPacket.Value("Values\CallId") = xCall.Id
			xPacket.Value("Values\DeviceId") = xDevice.Id
			xPacket.Value("Values\State") = "CONNECTED"
			xPacket.Value("Values\EquipmentId") = xCall.Value("EquipmentId")
			Queue.EnqueuePacket(xPacket, Msg.m_TcpSession, Nothing)

			xPacket = New dbPacket("Packet", "Entity=Device")
			xPacket.Attribute("Type") = "Event"
			xPacket.Value("Event") = "Update"
			xPacket.Value("Id") = xDevice.Id

			If sCommand = "Update" Then
				xPacket.Value("Values\State") = "OFFHOOK"
			Else
				Dim xFilter As dbFilter

				xFilter = New dbFilter("DeviceId", xDevice.Id)
				xFilter.Add("Id", xCall.Id, "NE")
				' If the device still holds a connection under another Id, no device event is
				' queued and its state is left as it is.
				If Not Cache.GetItem(xFilter) Is Nothing Then
					Exit Sub
				End If

				xPacket.Value("Values\State") = "NOCALLS"
			End If

			Queue.EnqueuePacket(xPacket, Msg.m_TcpSession, Nothing)
		End If
	End Sub

	Sub OfferToAddressBooks(sTel As String, xContact As dbPacket)
		On Error GoTo DoError

		GoTo SkipError
DoError:
		DealErrorSvr(Err.Description & "  @  OfferToAddressBooks")
		Resume Next
SkipError:

		' Offer the fact to address books that have unknwon contacts for this tel number.
		If gDefAddressBook.Cache.Count = 0 Then Return
		' One message, carrying the number and the contact Id, goes to every address book.
		Dim Msg = New QueueMessage()
		Msg.Packet.Value("Tel") = sTel
		Msg.Packet.Value("ContactId") = xContact.Id

		' The dictionary is locked for the whole loop so code locking the same object cannot
		' change Values while it is enumerated.
		SyncLock gDefAddressBook.Cache.m_Dictionary
			For Each entBook As dbEntity In gDefAddressBook.Cache.m_Dictionary.Values
				gDefAddressBook.ProcessCommandToHost("SearchTel", Msg, entBook, "")
			Next
		End SyncLock
	End Sub

	''' <summary>
	''' Returns a contact packet, or Nothing for a trunk device or when dbCommit is off. sTel is
	''' ByRef: a DDI match replaces the caller's number with the device's ShortName.
	''' </summary>
	Function ContactEquipment(ByRef sTel As String, sName As String, ByRef entEquip As dbEntity, ByRef sUserId As String, sTenantId As String, bExternalOnly As Boolean) As dbPacket
		On Error GoTo DoError

		GoTo SkipError
DoError:
		DealErrorSvr(Err.Description & "  @  ContactEquipment")
		Resume Next
SkipError:
		' The tenant becomes a filter suffix, e.g. "T1" gives ",TenantId=T1"; when empty, the
		' filters are unchanged.
		If Len(sTenantId) > 0 Then
			sTenantId = ",TenantId=" & sTenantId
		End If

		Dim entDevice As dbEntity
		Dim entUser As dbEntity = Nothing
		Dim sId As String

		' Order of search: DDI on this equipment, then ShortName on this equipment unless
		' bExternalOnly; with more than one equipment, the same two searches without the
		' equipment.
		entDevice = gDefDevice.Cache.GetItem(New dbFilter("DDI=" & sTel & ",EquipmentId=" & entEquip.Id & sTenantId))
		If Not entDevice Is Nothing Then
			sTel = entDevice("ShortName")
		ElseIf Not bExternalOnly Then
			entDevice = gDefDevice.Cache.GetItem(New dbFilter("ShortName=" & sTel & ",EquipmentId=" & entEquip.Id & sTenantId))
		End If

		If entDevice Is Nothing AndAlso gDefEquipment.Cache.Count > 1 Then
			entDevice = gDefDevice.Cache.GetItem(New dbFilter("DDI=" & sTel))
			If Not entDevice Is Nothing Then
				sTel = entDevice("ShortName")
			ElseIf Not bExternalOnly Then
				entDevice = gDefDevice.Cache.GetItem(New dbFilter("ShortName=" & sTel & sTenantId))
			End If
		End If

		If Not entDevice Is Nothing Then
			If entDevice("ClassType") = "DT" Then Return Nothing
			' A device's current user is looked up only when UseUserNames is off.
			If Not UseUserNames Then
				entUser = gDefUser.Cache.GetItem(New dbFilter("CurrentDeviceId=" & entDevice.Id))
				If Not entUser Is Nothing Then
					sUserId = entUser.Id
				End If
			End If
		ElseIf Not bExternalOnly Then
			sUserId = ""
			' An unknown number on EP equipment with AutoDevices on gets a new DU device named
			' Unknown, which is then treated like any found device.
			If entEquip.ClassType = "EP" AndAlso IsTrue(entEquip.Value("AutoDevices", "0")) Then
				Dim xCreate As QueueMessage = New QueueMessage("<Packet><Values><ClassType>DU</ClassType><ShortName>" & sTel & "</ShortName><EquipmentId>" & entEquip.Id & "</EquipmentId><Name>" & QT("Unknown") & "</Name></Values></Packet>")
				sId = gDefDevice.ProcessCreate(xCreate).Packet.Value("Id")
				entDevice = gDefDevice.Cache.GetItem(sId)
			End If
		End If

		sId = ""
		Dim xPacket As dbPacket, xNum As String

		If Not entUser Is Nothing Then
			If Not dbCommit Then Return Nothing

			' A user's contact is keyed by ForeignId = user Id in the LocalEnterpriseId directory;
			' it is inserted and read back when missing, otherwise its name is brought in line
			' with the user's.
			xPacket = dbQuickSql("select * from Contact where ForeignId='" & entUser.Id & "' and DirectoryId='" & LocalEnterpriseId & "'")
			If xPacket Is Nothing Then
				sId = GetGuid()
				xNum = "insert into Contact(Id, Tel, Name, ClassType, ForeignId, DirectoryId) VALUES ('" & sId & "',N'" & dbSafe(sTel) & "','" & dbSafe(Left(entUser.Value("Name"), 255)) & "',"
				xNum = xNum & "'CU','" & entUser.Id & "','" & LocalEnterpriseId & "')"
				xPacket = dbQuickSql(xNum)
				xPacket = dbQuickSql("select * from Contact where ForeignId='" & entUser.Id & "' and DirectoryId='" & LocalEnterpriseId & "'")
			Else
				sId = xPacket.Value("Id")
				If xPacket.Value("Name") <> entUser.Value("Name") Then
					dbQuickSql("update Contact set Name = N'" & dbSafe(entUser.Value("Name")) & "' where Id=cast('" & sId & "' as uniqueidentifier)")
					xPacket.Value("Name") = entUser.Value("Name")
				End If
			End If

			xPacket.Value("Tel") = sTel
			xPacket.Value("DisplayTel") = sTel
			xPacket.Value("DisplayName") = xPacket.Value("Name")
			' The device's Department is set first and replaced by the user's when the user has
			' one.
			xPacket.Value("Department") = entDevice.Value("Department")
			xPacket.Value("Photo") = entUser.Value("Photo")

			If entUser.HasValue("Department") Then
				xPacket.Value("Department") = entUser.Value("Department")
			End If

			If entUser.HasValue("Location") Then
				xPacket.Append(CType(entUser, dbPacket)("Location", False).Clone(""))
			End If
			Return xPacket
		End If

		If Not dbCommit Then Return Nothing

		' The directory is the equipment's Id; this fixed Id is used only when no equipment is
		' given.
		Dim sEnterpriseId As String = "10000000-1000-1000-1000-100000000c03"
		Dim sSql As String

		If Not (entEquip Is Nothing) Then
			sEnterpriseId = entEquip.Id
		End If

		If entDevice Is Nothing Then
			' A number with no device is keyed by Tel in the directory; a new row is named sName
			' or "(Unknown)", class CI, and offered to the address books.
			xPacket = dbQuickSql("select * from Contact where Tel='" & Replace(sTel, "'", "") & "' and DirectoryId='" & sEnterpriseId & "'")
			If xPacket Is Nothing Then
				sId = GetGuid()

				If Len(sName) = 0 Then sName = "(" & QT("Unknown") & ")"

				xNum = "insert into Contact(Id, Name, ClassType, Tel, DirectoryId) VALUES ('" & sId & "',N'" & dbSafe(sName) & "',"
				xNum = xNum & "'CI','" & dbSafe(sTel) & "','" & sEnterpriseId & "')"
				xPacket = dbQuickSql(xNum)
				xPacket = New dbPacket("Contact")
				xPacket.Value("Id") = sId
				xPacket.Value("Tel") = sTel
				xPacket.Value("ClassType") = "CI"
				xPacket.Value("Name") = sName
				OfferToAddressBooks(sTel, xPacket)
			Else
				sId = xPacket.Value("Id")

				If xPacket.Value("Name") <> sName Then
					dbQuickSql("update Contact set Name = N'" & dbSafe(sName) & "' where Id=cast('" & sId & "' as uniqueidentifier)")
					xPacket.Value("Name") = sName
				End If
			End If
		Else
			' A device's contact is keyed by ForeignId = device Id; its name follows the device's.
			sSql = "select * from Contact where ForeignId='" & entDevice.Id & "' and DirectoryId='" & sEnterpriseId & "'"
			xPacket = dbQuickSql(sSql)

			If xPacket Is Nothing Then
				sId = GetGuid()
				xNum = "insert into Contact(Id, Name, ClassType, Tel, ForeignId, DirectoryId) VALUES ('" & sId & "',N'" & dbSafe(entDevice.Value("Name")) & "',"
				xNum = xNum & "'CI','" & dbSafe(sTel) & "','" & entDevice.Id & "','" & sEnterpriseId & "')"
				xPacket = dbQuickSql(xNum)
				xPacket = New dbPacket("Contact")
				xPacket.Value("Id") = sId
				xPacket.Value("Tel") = sTel
				xPacket.Value("ClassType") = "CI"
				xPacket.Value("Name") = entDevice.Value("Name")
				xPacket.Value("ForeignId") = entDevice.Id
				xPacket.Value("DirectoryId") = sEnterpriseId
			Else
				sId = xPacket.Value("Id")
				If xPacket.Value("Name") <> entDevice.Value("Name") Then
					dbQuickSql("update Contact set Name = N'" & dbSafe(entDevice.Value("Name")) & "' where Id=cast('" & sId & "' as uniqueidentifier)")
					xPacket.Value("Name") = entDevice.Value("Name")
				End If
			End If

			If entDevice.HasValue("Location") Then
				xPacket.Append(CType(entDevice, dbPacket)("Location", False).Clone(""))
			End If
			xPacket.Value("Department") = entDevice.Value("Department")
		End If

		' Display fields use the final number, e.g. DDI "+441234" matching device 201 shows "201".
		xPacket.Value("DisplayTel") = sTel
		xPacket.Value("DisplayName") = xPacket.Value("Name")
		Return xPacket
	End Function

	Public Sub RemoveDevice(sDeviceId As String)
		On Error GoTo DoError

		GoTo SkipError
DoError:
		DealErrorSvr(Err.Description & "  @  RemoveDevice")
		Resume Next
SkipError:

		If Len(sDeviceId) = 0 Then Return
		Dim xConnection As dbEntity

		Dim Msg As QueueMessage = New QueueMessage()
		Dim xFilter As dbFilter = New dbFilter("DeviceId", sDeviceId)
		Dim nScan As Integer

		' One message is reused, each pass pointing it at the next connection still found on the
		' device; the loop stops when none is found or after 100 passes.
		For nScan = 1 To 100
			xConnection = gDefConnection.Cache.GetEntity(xFilter)
			If xConnection Is Nothing Then Return
			Msg.Packet.Value("Id") = xConnection.Id
			EventRemove(Msg)
		Next
	End Sub

	Function RecordSuspend(Msg As QueueMessage, bSuspend As Boolean) As Boolean
		On Error GoTo DoError

		GoTo SkipError
DoError:
		DealErrorSvr(Err.Description & "  @  RecordSuspend")
		Resume Next
SkipError:
		Dim xConnection As dbPacket
		xConnection = GetEntity(Msg("Id"))

		If xConnection Is Nothing Then Return False
		' Mute is set on the connection whichever path sends the command.
		xConnection.Value("Mute") = IIf(bSuspend, "1", "0")

		DiagnosticsOutput("RecordSuspend: " & Msg.Packet.DebugOutput())

		' When a mute-on tone string is set, the incoming message is rewritten into a SendDtmf
		' command carrying the on or off tones for this connection's device, and no recorder is
		' contacted.
		If Len(gRecMuteOn) > 0 Then
			DiagnosticsOutput("SendDtmf: " & xConnection.Id)

			Msg.Packet.Value("Command") = "SendDtmf"
			Msg.Packet.Value("DeviceId") = xConnection.Value("DeviceId")
			Msg.Packet.Value("Dtmf") = IIf(bSuspend, gRecMuteOn, gRecMuteOff)

			ProcessCommandToHost(Msg("Command"), Msg, xConnection, "")
			Return True
		End If

		Dim xCall As dbPacket
		Dim xThis As QueueMessage
		' Otherwise the recorder's leg is the connection on the same call with _DeviceType "DC";
		' without one the result is False.
		xCall = GetEntity("CallId", xConnection.Value("CallId"), "_DeviceType", "DC")

		If xCall Is Nothing Then
			DiagnosticsOutput("Could not find recorder call: " & xConnection.Value("CallId"))
			xCall = GetEntity("_DeviceType", "DC")
			xCall = GetEntity("CallId", xConnection.Value("CallId"))
			Return False
		End If

		' The Mute or Unmute command names the recorder leg's device, host call id and file name.
		xThis = New QueueMessage
		xThis.Packet.Value("Command") = IIf(bSuspend, "Mute", "Unmute")
		xThis.Packet.Value("Id") = xCall.Id
		xThis.Packet.Value("DeviceId") = xCall.Value("DeviceId")
		xThis.Packet.Value("HostCallId") = xCall.Value("HostCallId")
		xThis.Packet.Value("Filename") = xCall.Value("Filename")

		DiagnosticsOutput("SendToRecorder: " & Msg.Packet.DebugOutput())
		ProcessCommandToHost(xThis("Command"), xThis, xCall, "")
		Return True

	End Function
End Class
