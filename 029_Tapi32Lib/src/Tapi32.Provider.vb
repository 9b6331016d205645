' The class bridges a telephony provider interface to a UCClient server session. The provider
' entry points record the completion callback and line device ID base, answer version,
' device-count and location queries, and set an install flag in the registry. Init reads settings
' from the registry, may start the UCServer service, connects the session, loads device entities
' into m_DeviceList and the location list, and then queues MainLoop on the thread pool. MainLoop
' reconnects a dropped session every 30 seconds and re-creates the monitors for each tracked
' object. TapiObjects is a slot array shared by AddObject, FetchObject, RemoveObject and MainLoop
' under m_TapiObjectsLock, and each method passes runtime errors to HandleError and resumes at the
' next statement.
Imports Tapi32Lib.TapiDef
Imports UCClient
Imports System.Threading
Imports System.Text
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.ServiceProcess

Partial Public Class Tapi32
	Private WithEvents m_Session As New UCClient.Session

	Private gLocations As New UCClient.dbPacket

	''' <summary>
	''' Line handles are incremented before use, so the first is &amp;H1001; reaching &amp;H5FFF
	''' wraps to &amp;H1000, keeping line handles within &amp;H1000 to &amp;H5FFE.
	''' </summary>
	Private m_NextLineHandle As Integer = &H1000
	''' <summary>
	''' Call handles wrap from &amp;HFFFF back to &amp;H6000, so they stay within &amp;H6000 to
	''' &amp;HFFFE and never overlap the line handle range.
	''' </summary>
	Private m_NextCallHandle As Integer = &H6000
	Private m_NextRequestId As Integer = 1
	Private m_UseWindow As Integer = 0
	Private m_UseEvent As Boolean = False
	Private m_Event As New System.Threading.ManualResetEvent(False)
	Private m_Instance As Integer = 0

	Private m_LineApp As Integer = 0
	''' <summary>
	''' Set by providerInit and subtracted from incoming device IDs, turning them into zero-based
	''' indexes; for example, a base of 5 and device ID 7 give index 2.
	''' </summary>
	Private m_LineDeviceIDBase As Integer = 0

	Private m_Special As String = ""
	Private m_SpecialNumberName As Boolean = False
	Private m_SpecialRepresentTransfer As Boolean = True
	Private m_SpecialOptions As String = ""

	Private m_Messages As New Queue

	''' <summary>
	''' Setting this event ends MainLoop at its next wait; Init creates a fresh, unset instance
	''' before queuing the loop.
	''' </summary>
	Private m_Quit As New System.Threading.ManualResetEvent(False)

	Private m_LicenseReq As Integer = 0
	Private m_LicenseRes As Integer = 0

	Private m_StartServer As Boolean = False
	Private m_Port As Integer = 21050

	''' <summary>
	''' Replaced by the registry "Server" value in Init, where "LOCAL" in any case is mapped back to
	''' the loopback address.
	''' </summary>
	Private gServer As String = "127.0.0.1"

	Private gDeviceId As String = ""
	Private gUcPath As String = ""

	Private mrSync As Object = New Object
	''' <summary>
	''' Init loads this from the registry value "NextCallId", falling back to &amp;H10000001 when
	''' the value is absent.
	''' </summary>
	Private gNextCallId As Long = &H10000001L
	Private gCallIds(0) As CallId
	''' <summary>
	''' Guards every read and write of TapiObjects, because MainLoop walks the array on a
	''' thread-pool thread while the other methods change it.
	''' </summary>
	Private m_TapiObjectsLock As New Object

	Public Function lineNegotiateTSPIVersion(ByVal dwDeviceID As Integer, ByVal dwLowVersion As Integer, ByVal dwHighVersion As Integer, ByVal lpdwTSPIVersion As Long) As Integer
		On Error GoTo ErrorHandler

		dwDeviceID = dwDeviceID - m_LineDeviceIDBase
		DebugOutput(1, "lineNegotiateTSPIVersion: {0}", dwDeviceID & "," & dwLowVersion & "," & dwHighVersion & "," & lpdwTSPIVersion.ToString)
		' The fixed version &H20001 is written whatever the requested low and high bounds are; the
		' pointer arrives as a Long and is cast to IntPtr for the write.
		Marshal.WriteInt32(CType(lpdwTSPIVersion, IntPtr), &H20001)
		Return 0

ErrorHandler:
		HandleError("Tapi32.lineNegotiateTSPIVersion", Err)
		Resume Next
	End Function

	Public Function providerEnumDevices(ByVal dwPermanentProviderID As Integer, ByVal lpdwNumLines As Long, ByVal lpdwNumPhones As Long, ByVal hProvider As Integer, ByVal lpfnLineCreateProc As Long, ByVal lpfnPhoneCreateProc As Long) As Integer
		On Error GoTo ErrorHandler

		' Phones are never reported; the line count pointer goes to lineInitialize together with
		' the line-create callback, and that call's result becomes the return value.
		Marshal.WriteInt32(CType(lpdwNumPhones, IntPtr), 0)
		Return lineInitialize(0L, 0, lpfnLineCreateProc, "FullTsp", lpdwNumLines, False)

ErrorHandler:
		HandleError("Tapi32.providerEnumDevices", Err)
		Resume Next
	End Function

	Public Function providerInit(ByVal dwTSPIVersion As Integer, ByVal dwPermanentProviderID As Integer, ByVal dwLineDeviceIDBase As Integer, ByVal dwPhoneDeviceIDBase As Integer, ByVal dwNumLines As Integer, ByVal dwNumPhones As Integer, ByVal lpfnCompletionProc As Long, ByVal lpdwTSPIOptions As Long) As Integer
		On Error GoTo ErrorHandler

		' A zero pointer clears the completion delegate; any other value is wrapped as an
		' AsyncCompletion_Delegate so that later completions can call back into the host.
		If lpfnCompletionProc = 0L Then
			m_AsyncProc = Nothing
		Else
			m_AsyncProc = CType(Marshal.GetDelegateForFunctionPointer(CType(lpfnCompletionProc, IntPtr), GetType(UCClient.Interfaces.AsyncCompletion_Delegate)), UCClient.Interfaces.AsyncCompletion_Delegate)
		End If
		m_LineDeviceIDBase = dwLineDeviceIDBase
		Return 0

ErrorHandler:
		HandleError("Tapi32.providerInit", Err)
		Resume Next
	End Function

	Public Function providerShutdown(ByVal dwTSPIVersion As Integer, ByVal dwPermanentProviderID As Integer) As Integer
		On Error GoTo ErrorHandler

		' Shutdown passes 0 to lineShutdown and reports success.
		lineShutdown(0)
		Return 0

ErrorHandler:
		HandleError("Tapi32.providerShutdown", Err)
		Resume Next
	End Function

	Public Function tapiGetLocationInfo(ByVal bWide As Boolean, ByVal lpszCountryCode As Long, ByVal lpszCityCode As Long) As Integer
		On Error GoTo ErrorHandler

		Dim iLocationArea As Integer
		Dim sCityCode As String
		Dim sCountryCode As String
		Dim xDevice As dbPacket
		Dim xLocation As dbPacket = Nothing

		' The location comes from the first device entity's LocationAreaId, used as the sub-packet
		' key "Loc<id>"; when no entity or location is found, an empty packet makes both codes
		' empty strings.
		xDevice = m_Entities(0)
		If xDevice IsNot Nothing Then
			iLocationArea = CInt(xDevice.Value("Equipment\LocationAreaId", 0))
			xLocation = gLocations.SubPacket("Loc" & iLocationArea, False)
		End If
		If xLocation Is Nothing Then
			xLocation = New dbPacket
		End If
		sCountryCode = CStr(xLocation.Value("Country\Code", ""))
		' The city code is the area code with the country code's length cut from its front; for
		' example, country "44" and area "4420" give Mid("4420", 3) = "20".
		sCityCode = Mid(CStr(xLocation.Value("Area\Code", "")), Len(sCountryCode) + 1)
		If m_Special = specialMirage AndAlso Not xLocation.Valid() Then
			sCountryCode = "999"
			sCityCode = "999"
		End If
		If bWide Then
			' Copies two bytes per character, followed by a terminating null.
			Marshal.Copy(Encoding.Unicode.GetBytes(sCountryCode & vbNullChar), 0, CType(lpszCountryCode, IntPtr), (Len(sCountryCode) + 1) * 2)
			' The caller's buffers must hold the string plus its terminator: (length + 1) * 2
			' bytes in the wide branch and length + 1 bytes in the ASCII branch.
			Marshal.Copy(Encoding.Unicode.GetBytes(sCityCode & vbNullChar), 0, CType(lpszCityCode, IntPtr), (Len(sCityCode) + 1) * 2)
		Else
			Marshal.Copy(Encoding.ASCII.GetBytes(sCountryCode & vbNullChar), 0, CType(lpszCountryCode, IntPtr), Len(sCountryCode) + 1)
			Marshal.Copy(Encoding.ASCII.GetBytes(sCityCode & vbNullChar), 0, CType(lpszCityCode, IntPtr), Len(sCityCode) + 1)
		End If
		Return 0

ErrorHandler:
		HandleError("Tapi32.tapiGetLocationInfo", Err)
		Resume Next
	End Function

	Public Function TUISPI_providerInstall(ByVal lpfnUIDLLCallback As Long, ByVal hwndOwner As Integer, ByVal dwPermanentProviderID As Integer) As Integer
		On Error GoTo ErrorHandler

		DebugOutput(1, "TUISPI_providerInstall: {0}", dwPermanentProviderID)
		' A true "UcInstalled" flag makes a second install return the nonzero code &H80000056
		' without writing anything; providerRemove resets the flag to 0, which allows a later
		' install.
		If IsTrue(CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "UcInstalled", 0))) Then
			Return &H80000056
		End If
		My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "UcInstalled", 1)
		Return 0

ErrorHandler:
		HandleError("Tapi32.TUISPI_providerInstall", Err)
		Resume Next
	End Function

	Public Function TUISPI_providerRemove(ByVal lpfnUIDLLCallback As Long, ByVal hwndOwner As Integer, ByVal dwPermanentProviderID As Integer) As Integer
		On Error GoTo ErrorHandler

		My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "UcInstalled", 0)
		DebugOutput(1, "TUISPI_providerRemove: {0}", dwPermanentProviderID)
		Return 0

ErrorHandler:
		HandleError("Tapi32.TUISPI_providerRemove", Err)
		Resume Next
	End Function

	Public Sub New()
		On Error GoTo ErrorHandler
		' Each array starts with one empty slot. Loops over TapiObjects run only to UBound - 1,
		' and AddObject always grows the array one past the slot it fills, so the last element
		' stays an unused spare.
		ReDim TapiObjects(0)
		ReDim m_DeviceList(0)
		Exit Sub

ErrorHandler:
		HandleError("Tapi32.New", Err)
		Resume Next
	End Sub

	Public Sub Init()
		On Error GoTo ErrorHandler

		Dim sFilter As New UCClient.dbFilter
		Dim xResult As UCClient.dbResult
		Dim xPacket As dbPacket
		Dim i As Integer

		' Open registry
		m_RegKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", False)
		On Error Resume Next
		' Opening the key for writing may fail without write access; Resume Next lets Init go on,
		' leaving m_RegKeyW as Nothing.
		m_RegKeyW = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", True)
		gNextCallId = CLng(m_RegKeyW.GetValue("NextCallId", &H10000001))
		On Error GoTo NoWriteAccess
		' This write also probes write access: on failure, NoWriteAccess clears m_RegKeyW, and the
		' code below then falls back to a per-user key under CurrentUser.
		m_RegKeyW.SetValue("NextCallId", gNextCallId, RegistryValueKind.DWord)
		On Error GoTo ErrorHandler
		If m_RegKeyW Is Nothing Then
			m_RegKeyW = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony")
		End If
		' The value is read again from whichever writable key survived, so a per-user key can hold
		' its own counter.
		gNextCallId = CLng(m_RegKeyW.GetValue("NextCallId", &H10000001))

		gServer = "127.0.0.1"
		gServer = CStr(m_RegKey.GetValue("Server", gServer))
		gDeviceId = CStr(m_RegKeyW.GetValue("DeviceId", ""))
		gDebug = CInt(Val(m_RegKey.GetValue("Debug", "0")))
		m_Special = CStr(m_RegKey.GetValue("AppName", m_Special))

		gUcPath = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "UcPath", ""))
		' A configured UcPath means the local UCServer service is used. The path gets a trailing
		' backslash, and a service that is stopped or stopping is started: the code waits up to 30
		' seconds for a full stop, then sleeps 5 seconds after Start.
		If Len(gUcPath) > 0 Then
			m_StartServer = True
			If Right(gUcPath, 1) <> "\" Then gUcPath += "\"
			Dim sc As New ServiceController("UCServer")
			If sc.Status = ServiceControllerStatus.Stopped OrElse sc.Status = ServiceControllerStatus.StopPending Then
				If sc.Status = ServiceControllerStatus.StopPending Then sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
				sc.Start()
				System.Threading.Thread.Sleep(5000)
			End If
			sc.Dispose()
		End If

		DebugOutput(1, "a5:" + gUcPath)
		DebugOutput(1, "b5:" + CStr(m_StartServer))
		DebugOutput(1, "Version: {0}, Special {1}", My.Application.Info.Version.ToString, m_Special)

		If UCase(gServer) = "LOCAL" Then gServer = "127.0.0.1"
		m_Messages = New Queue
		m_Session = New UCClient.Session
		xResult = m_Session.AutoConnect(gServer, "Tapi client", "", "", "TAPI")
		If xResult.Success Then
			m_LicenseReq = 0
			m_LicenseRes = 1

			' A configured DeviceId limits the session to that one device. Otherwise all "DE"
			' devices are loaded, plus "DA" devices unless the ADP special applies.
			If Len(gDeviceId) > 0 Then
				sFilter = New dbFilter("Id", gDeviceId)
			Else
				sFilter = New dbFilter("ClassType", "DE")
				If m_Special <> specialADP Then
					sFilter.Add("ClassType", "DA") 'Add softphones (ADP doesn't like this)
				End If
			End If

			m_Entities = m_Session.dbGetEntities("DEVICE", sFilter, _
				New UCClient.dbFields("Id,ShortName,Name,Department,DndState,ForwardState,AgentState,Equipment\Name,Equipment\PBXFullType,Equipment\LocationAreaId"), True)
		Else
			' A failed connection still yields one placeholder entity, whose Name holds the error
			' text, so the device list is never empty.
			m_Entities = New Entities
			xPacket = New dbPacket("Entity")

			xPacket = New dbPacket("Entity")
			xPacket.Value("Id", Nothing) = "ffffffff-ffff-ffff-ffff-ffffffffffff"
			xPacket.Value("ShortName", Nothing) = "###"
			xPacket.Value("Name", Nothing) = xResult.ErrorText
			m_Entities.Add(xPacket)
		End If

		If m_Entities IsNot Nothing Then
			' Sorting before filling means m_DeviceList indexes follow ShortName order; a count of
			' zero gives ReDim(-1), an empty array.
			m_Entities.Sort("ShortName", True)
			ReDim m_DeviceList(m_Entities.Count - 1)
			For i = 0 To m_Entities.Count - 1
				m_DeviceList(i).Index = i
				m_DeviceList(i).Id = m_Entities(i).Id
				m_DeviceList(i).ShortName = CStr(m_Entities(i).Value("ShortName", Nothing))
				m_DeviceList(i).Name = CStr(m_Entities(i).Value("Name", Nothing))
			Next i
		End If

		' Retrieve location list
		xResult = m_Session.dbCommand("SESSION", "GetLocations", Nothing)
		gLocations = xResult.Packet.SubPacket("Locations", False)

		' A fresh event is needed so that a quit signal left over from an earlier run cannot stop
		' the new loop at once.
		m_Quit = New ManualResetEvent(False)
		ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf MainLoop))
		Exit Sub

ErrorHandler:
		HandleError("Tapi32.Init", Err)
		Resume Next
NoWriteAccess:
		m_RegKeyW = Nothing
		Resume Next
	End Sub

	'# Ensure connection is re-established and monitoring is intact
	Public Sub MainLoop(ByVal state As Object)
		On Error GoTo ErrorHandler

		Dim xResult As dbResult

		Do
			' WaitOne returns True only when m_Quit is set, so the check runs every 30 seconds
			' until shutdown.
			If Me.m_Quit.WaitOne(30000) Then Exit Sub

			If Not m_Session.Connected Then
				' A disconnected session is disposed and replaced rather than reused, and each
				' monitor is then issued again on the new session.
				m_Session.Dispose()
				m_Session = New Session
				xResult = m_Session.AutoConnect(gServer, "Tapi client", "", "", "TAPI")
				If xResult.Success Then
					DebugOutput(1, "Reconnected")

					' Re-establish monitoring

					Dim iTapiObject As Integer
					Dim objConnectionId As Integer
					Dim objEntity As dbPacket
					SyncLock m_TapiObjectsLock
						For iTapiObject = 0 To UBound(Me.TapiObjects) - 1
							If Me.TapiObjects(iTapiObject) Is Nothing Then
								Continue For
							End If

							' Monitor names carry the object handle, such as "UC-CONN-24577" for
							' handle &H6001. AM asks for no initial values, Oak adds a device
							' "State" monitor, and all others monitor connections with initial
							' values.
							objConnectionId = Me.TapiObjects(iTapiObject).Handle
							objEntity = Me.TapiObjects(iTapiObject).oObject
							If m_Special = specialAM Then
								xResult = m_Session.dbMonitor("CONNECTION", "UC-CONN-" & objConnectionId, New UCClient.dbFilter("DeviceId", objEntity.Id), Nothing, New UCClient.dbFields("All,Call\All"), Nothing, "IGNORE", Nothing)
							ElseIf m_Special = specialOak Then
								xResult = m_Session.dbMonitor("DEVICE", "UC-DEV-" & objConnectionId, New UCClient.dbFilter("Id", objEntity.Id), Nothing, New UCClient.dbFields("State"), New dbOptions("InitialValues"), "IGNORE", Nothing)
								xResult = m_Session.dbMonitor("CONNECTION", "UC-CONN-" & objConnectionId, New UCClient.dbFilter("DeviceId", objEntity.Id), Nothing, New UCClient.dbFields("All,Call\All"), New dbOptions("InitialValues"), "IGNORE", Nothing)
							Else
								xResult = m_Session.dbMonitor("CONNECTION", "UC-CONN-" & objConnectionId, New UCClient.dbFilter("DeviceId", objEntity.Id), Nothing, New UCClient.dbFields("All,Call\All"), New dbOptions("InitialValues"), "IGNORE", Nothing)
							End If
						Next iTapiObject
					End SyncLock

				Else
					DebugOutput(2, "Reconnect failed")
				End If
			End If
		Loop
		Exit Sub

ErrorHandler:
		HandleError("Tapi32.MainLoop", Err)
		Resume Next
	End Sub

	Public Function AddObject(ByVal sType As String, ByVal xPacket As dbPacket, ByVal iLineHandle As Integer, _
		ByVal iLineIndex As Integer, ByVal iLineInstance As Integer, _
		Optional ByVal EventProc As UCClient.Interfaces.LineEvent_Delegate64 = Nothing _
		) As Integer
		On Error GoTo ErrorHandler

		Dim iEntity As Integer
		Dim iOverwrite As Integer
		Dim oObject As TapiObject
		Dim sId As String

		sId = xPacket.Id
		iOverwrite = -1
		SyncLock m_TapiObjectsLock
			' Check if already in list
			If sType <> "Line" Then
				For iEntity = 0 To UBound(Me.TapiObjects) - 1
					If Me.TapiObjects(iEntity) Is Nothing Then
						If iOverwrite = -1 Then iOverwrite = iEntity
						Continue For
					ElseIf Me.TapiObjects(iEntity).Id = sId AndAlso Me.TapiObjects(iEntity).oObject.Value("State", Nothing) <> "COMPLETED" Then
						Me.TapiObjects(iEntity).LineHandle = iLineHandle
						Me.TapiObjects(iEntity).LineIndex = iLineIndex
						Me.TapiObjects(iEntity).LineInstance = iLineInstance
						Me.TapiObjects(iEntity).EventProc = EventProc
						AddObject = Me.TapiObjects(iEntity).Handle
						Exit Function
					End If
				Next
			End If

			' With no free slot, the spare at the upper bound is filled and the array grows by
			' one; for example, UBound 3 fills slot 3 and grows to UBound 4.
			If iOverwrite = -1 Then
				iOverwrite = UBound(Me.TapiObjects)
				ReDim Preserve Me.TapiObjects(iOverwrite + 1)
			End If

			oObject = New TapiObject
			' Line objects skip the scan, so they never reuse an entry or a freed slot and always
			' take the spare slot at the end.
			If sType = "Line" Then
				Me.m_NextLineHandle = Me.m_NextLineHandle + 1
				If Me.m_NextLineHandle >= &H5FFF Then Me.m_NextLineHandle = &H1000
				oObject.Handle = Me.m_NextLineHandle
			Else
				Me.m_NextCallHandle = Me.m_NextCallHandle + 1
				If Me.m_NextCallHandle >= &HFFFF Then Me.m_NextCallHandle = &H6000
				oObject.Handle = Me.m_NextCallHandle
			End If
			oObject.Type = sType
			oObject.Id = sId
			oObject.LineHandle = iLineHandle
			oObject.LineIndex = iLineIndex
			oObject.LineInstance = iLineInstance
			oObject.oObject = xPacket
			oObject.EventProc = EventProc

			Me.TapiObjects(iOverwrite) = oObject
			AddObject = oObject.Handle
			Exit Function
		End SyncLock

		AddObject = -1
		Exit Function

ErrorHandler:
		HandleError("Tapi32.AddObject", Err)
		Resume Next
	End Function

	Public Function FetchObject(ByVal iHandle As Integer) As TapiObject
		On Error GoTo ErrorHandler

		Dim iEntity As Integer

		SyncLock m_TapiObjectsLock
			' A linear scan by handle returns Nothing when no slot holds that handle.
			For iEntity = 0 To UBound(Me.TapiObjects) - 1
				If Me.TapiObjects(iEntity) Is Nothing Then
					Continue For
				ElseIf Me.TapiObjects(iEntity).Handle = iHandle Then
					FetchObject = Me.TapiObjects(iEntity)
					Exit Function
				End If
			Next
			FetchObject = Nothing
		End SyncLock
		Exit Function

ErrorHandler:
		HandleError("Tapi32.FetchObject", Err)
		Resume Next
	End Function

	Public Function FetchObject(ByVal sId As String) As TapiObject
		On Error GoTo ErrorHandler

		Dim iEntity As Integer

		SyncLock m_TapiObjectsLock
			For iEntity = 0 To UBound(Me.TapiObjects) - 1
				If Me.TapiObjects(iEntity) Is Nothing Then
					Continue For
				ElseIf Me.TapiObjects(iEntity).Id = sId AndAlso Me.TapiObjects(iEntity).oObject.Value("State", Nothing) <> "COMPLETED" Then
					FetchObject = Me.TapiObjects(iEntity)
					Exit Function
				End If
			Next
			FetchObject = Nothing
		End SyncLock
		Exit Function

ErrorHandler:
		HandleError("Tapi32.FetchObject", Err)
		Resume Next
	End Function

	Public Function RemoveObject(ByVal iHandle As Integer) As Boolean
		On Error GoTo ErrorHandler

		Dim iEntity As Integer
		SyncLock m_TapiObjectsLock
			For iEntity = 0 To UBound(Me.TapiObjects) - 1
				If Me.TapiObjects(iEntity) Is Nothing Then
					Continue For
				ElseIf Me.TapiObjects(iEntity).Handle = iHandle Then
					' Clearing the slot lets a later non-Line AddObject reuse it; the array itself
					' never shrinks.
					Me.TapiObjects(iEntity) = Nothing
					RemoveObject = True
					Exit Function
				End If
			Next
			RemoveObject = False
		End SyncLock
		Exit Function

ErrorHandler:
		HandleError("Tapi32.RemoveObject", Err)
		Resume Next
	End Function

	Public Function RemoveObject(ByVal sId As String) As Boolean
		On Error GoTo ErrorHandler

		Dim iEntity As Integer
		SyncLock m_TapiObjectsLock
			For iEntity = 0 To UBound(Me.TapiObjects) - 1
				If Me.TapiObjects(iEntity) Is Nothing Then
					Continue For
				ElseIf Me.TapiObjects(iEntity).Id = sId Then
					Me.TapiObjects(iEntity) = Nothing
					RemoveObject = True
					Exit Function
				End If
			Next
			RemoveObject = False
		End SyncLock
		Exit Function

ErrorHandler:
		HandleError("Tapi32.RemoveObject", Err)
		Resume Next
	End Function

	Public Function AddNextDataW_notused(ByRef mem() As Int16, ByRef iOffset As Integer, ByVal sText As String) As Integer
		On Error GoTo ErrorHandler

		Dim i As Integer

		AddNextDataW_notused = iOffset
		For i = 1 To Len(sText)
			mem(iOffset) = CType(AscW(Mid$(sText, i, 1)), Int16)
			iOffset = iOffset + 1
		Next i
		mem(iOffset) = 0
		iOffset = iOffset + 2

		Exit Function

ErrorHandler:
		HandleError("Tapi32.AddNextData", Err)
		Resume Next
	End Function

End Class
