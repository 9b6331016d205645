' Binds managed code to the native call-control library libMitai2.dll and decodes the event
' records it returns. The library fills an mtEvent, either through mtGetEvent or by calling an
' EventProc_Delegate callback. Callers then read values out of its raw Data buffer with
' GetInteger, GetInteger72, GetNumber and GetParty, at the offsets defined by the off… constants.
' GetCallText turns numeric codes into labels, some from fixed tables here and the rest through
' the native mtGetText, using one of the SX_ category constants. The only mutable state is the
' public module field miIncident.
Imports System.Runtime.InteropServices

Public Module Mitai

	Public miIncident As Integer

    Sub New()

    End Sub

#Region "Structs"

	''' <summary>
	''' Marshalled as a sequential block: eight 4-byte header fields (32 bytes), 48 bytes of
	''' PrivateData and 5000 bytes of Data, 5080 bytes in all. Field order and sizes must match the
	''' native record, so reordering or resizing any field corrupts every later field.
	''' </summary>
	Public Structure mtEvent
		Public Type As Integer
		Public IncidentNo As UInteger
		Public Time As Integer
		Public TimeMs As Integer
		Public MonitorId As UInteger
		Public icpId As Integer
		Public objId As Integer
		Public DataLost As UInteger
		''' <summary>
		''' Twelve Integers inlined as 48 bytes. On a plain New mtEvent this array is Nothing until
		''' the marshaller fills the record.
		''' </summary>
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)> Public PrivateData() As Integer
		''' <summary>
		''' Raw payload that every helper in this module indexes by byte offset. Valid indices are 0
		''' to 4999, and any read past 4999 throws IndexOutOfRangeException.
		''' </summary>
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=5000)> Public Data() As Byte
	End Structure

	''' <summary>
	''' Uses the same nine leading fields as mtEvent, so the header bytes line up. Call-specific
	''' fields follow in place of the 5000-byte Data buffer.
	''' </summary>
	Public Structure mtCallEvent
		Public Type As Integer
		Public IncidentNo As UInteger
		Public Time As Integer
		Public TimeMs As Integer
		Public MonitorId As UInteger
		Public icpId As Integer
		Public objId As Integer
		Public DataLost As UInteger
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)> Public PrivateData() As Integer
		Public CallId As UInteger
		Public State As Integer
		''' <summary>
		''' A Short takes two bytes. Under default sequential packing, two padding bytes then follow
		''' so that PrivateData2 starts on a 4-byte boundary.
		''' </summary>
		Public Cause As Short
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> Public PrivateData2() As Integer
		Public WorkTimerActive As Integer
	End Structure

	''' <summary>
	''' Shares the mtEvent header layout and then adds feature fields, including a whole mtDevice
	''' stored inline rather than as a pointer.
	''' </summary>
	Public Structure mtFeatureEvent
		Public Type As Integer			'mtEventType
		Public IncidentNo As UInteger
		Public Time As Integer
		Public TimeMs As Integer
		Public MonitorId As UInteger
		Public icpId As Integer
		Public objId As Integer
		Public DataLost As UInteger
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)> Public PrivateData() As Integer
		Public State As Integer
		''' <summary>
		''' Embedded by value, so every byte of mtDevice sits inside this structure and changes to
		''' mtDevice shift Feature.
		''' </summary>
		Public DeviceNo As mtDevice
		Public Feature As Integer
	End Structure

	''' <summary>
	''' Both ByValTStr strings are fixed 30-character inline buffers, the same width as
	''' SX_SIZEOF_DN. Longer managed strings are truncated when marshalled, and the terminator takes
	''' one of the 30 places.
	''' </summary>
	Public Structure mtDevice
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=30)> Public Number As String
		Public DataType As UInteger
		Public TrunkNumber As UInteger
		Public NumberType As UInteger
		Public SoMainDn As Short
		Public EoMainDn As Short
		Public SoSubDn As Short
		Public EoSubDn As Short
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=30)> Public NetworkNumber As String
	End Structure

#End Region

#Region "Integer functions"

	''' <summary>
	''' Reads a little-endian value from Data starting at iOffset. An iSize of 2 reads two bytes,
	''' giving 0 to 65535. Any other iSize reads four bytes.
	''' </summary>
	Public Function GetInteger(ByRef mte As mtEvent, ByVal iOffset As Integer, Optional ByVal iSize As Integer = 4) As Integer
		If iSize = 2 Then Return CInt(mte.Data(iOffset)) + CInt(mte.Data(iOffset + 1)) * 256
		' The top bit of the fourth byte is masked off, so the result is never negative and stays
		' between 0 and 2147483647. Example: bytes 01 02 03 84 give 1 + 2*256 + 3*65536 + (132 And
		' 127 = 4)*16777216 = 67305985.
		Return CInt(mte.Data(iOffset)) + CInt(mte.Data(iOffset + 1)) * 256 + CInt(mte.Data(iOffset + 2)) * 65536 + (CInt(mte.Data(iOffset + 3)) And 127) * 16777216
	End Function

	''' <summary>
	''' Works like GetInteger, but the offset the caller passes is 72 higher than the index into
	''' Data.
	''' </summary>
	Public Function GetInteger72(ByRef mte As mtEvent, ByVal iOffset As Integer, Optional ByVal iSize As Integer = 4) As Integer
        ' After subtracting 72, an offset of 80 reads Data(8), and any offset below 72 gives a
        ' negative index, which throws.
        iOffset -= 72
        If iSize = 2 Then Return CInt(mte.Data(iOffset)) + CInt(mte.Data(iOffset + 1)) * 256
        Return CInt(mte.Data(iOffset)) + CInt(mte.Data(iOffset + 1)) * 256 + CInt(mte.Data(iOffset + 2)) * 65536 + (CInt(mte.Data(iOffset + 3)) And 127) * 16777216
    End Function

	''' <summary>
	''' Maps a category name and a numeric code to a label. DeviceState and Relative use fixed
	''' tables here, Cause has three hard-coded codes, and the other known categories call mtGetText
	''' with the matching SX_ constant.
	''' </summary>
	Public Function GetCallText(ByVal sName As String, ByVal iValue As Integer) As String
		Select Case sName
			Case "DeviceState"
				Select Case iValue
					' Several native states share one label, for example 1, 2, 4, 7 and 14 all
					' become OFFHOOK. Any code not listed falls to UNKNOWN.
					Case 9, 10 : Return "RINGING"
					Case 1, 2, 4, 7, 14 : Return "OFFHOOK"
					Case 5 : Return "HELD"
					Case 6 : Return "ONHOOK"
					Case 8 : Return "OFFLINE"
                    Case 11 : Return "FAILED"
                    Case Else : Return "UNKNOWN"
				End Select
			Case "Relative"
				' Only the low two bits count, so any value maps to 0–3. For example, 6 And 3 = 2
				' gives "L", and only a remainder of 3 gives "X".
				iValue = iValue And &H3S
				Select Case iValue	'UINT32N_RELATIVE, UINT32N_RELATIVE_OLD, UINT32N_RELATIVE_LSC
					Case 0 : Return "N"
					Case 1 : Return "O"
					Case 2 : Return "L"
					Case Else : Return "X"
				End Select
			Case "Attribute" : Return mtGetText(SX_ATTRIBUTE, iValue)
			' Takes the native error text, turns underscores into spaces and strips "SXERR", then
			' hands the result to Common.Proper with False.
			Case "Error" : Return Common.Proper(Replace(Replace(mtGetText(SX_ERROR_CODE, iValue), "_", " "), "SXERR", ""), False)
			Case "Cause"
				' Codes 169, 201 and 185 are answered here, before mtGetText is reached. Every
				' other cause code goes to the native lookup.
				If iValue = 169 Then
					Return "CALLISWAITING"
				ElseIf iValue = 201 Then
					Return "RECALLHELDPARTY"
				ElseIf iValue = 185 Then
					Return "DIVERTEDALWAYSFROM"
				Else
					Return mtGetText(SX_CALL_CAUSE, iValue)
				End If
			Case "Event" : Return mtGetText(SX_EVENT, iValue)
			Case "Feature" : Return mtGetText(SX_FEATURE, iValue)
			Case "Service" : Return mtGetText(SX_SERVICE, iValue)
			Case "DeviceType" : Return mtGetText(SX_DEVICE_TYPE, iValue)
			Case "TrunkType" : Return mtGetText(SX_TRUNK_TYPE, iValue)
		End Select
		' Reached for any category name not matched above, case-sensitively. The name and number
		' are simply joined, so "Foo" with 7 returns "Foo7".
		Return sName & iValue
	End Function

	''' <summary>
	''' Reads the code straight out of the event buffer and then applies the name-based GetCallText
	''' lookup.
	''' </summary>
	Public Function GetCallText(ByRef mte As mtEvent, ByVal sName As String, ByVal iOffset As Integer) As String
		' Always reads exactly two little-endian bytes, so the code is 0 to 65535 whatever width
		' the field has natively. It needs iOffset + 1 to be at most 4999.
		Dim iValue As Integer = mte.Data(iOffset) + CInt(mte.Data(iOffset + 1)) * 256
		Return GetCallText(sName, iValue)
	End Function

	''' <summary>
	''' Decodes SX_SIZEOF_DN (30) bytes from iOffset as UTF-8, then passes the result through
	''' Common.ZTrim. iOffset + 30 must not exceed the 5000-byte buffer, or GetString throws
	''' ArgumentOutOfRangeException.
	''' </summary>
	Public Function GetNumber(ByRef mte As mtEvent, ByVal iOffset As Integer) As String
		Dim s As String = System.Text.Encoding.UTF8.GetString(mte.Data, iOffset, SX_SIZEOF_DN)
		Return Common.ZTrim(s)
	End Function

	''' <summary>
	''' Has the same body as GetNumber, so both return identical text for the same offset.
	''' </summary>
	Public Function GetParty(ByRef mte As mtEvent, ByVal iOffset As Integer) As String
		Dim s As String = System.Text.Encoding.UTF8.GetString(mte.Data, iOffset, SX_SIZEOF_DN)
		Return Common.ZTrim(s)
	End Function

#End Region

#Region "Delegates"

	''' <summary>
	''' Cdecl matches how the native side calls back. The library receives a function pointer, so
	''' the managed delegate instance must stay referenced for as long as it is registered, or the
	''' garbage collector may free it while native code still holds the pointer.
	''' </summary>
	<UnmanagedFunctionPointer(CallingConvention.Cdecl)>
	Public Delegate Sub EventProc_Delegate(ByRef pEvent As mtEvent, ByVal iNotUsed As Integer)

	''' <summary>
	''' Signature for the error callback handed to mtOpenPBX. It has the same lifetime rule as
	''' EventProc_Delegate.
	''' </summary>
	<UnmanagedFunctionPointer(CallingConvention.Cdecl)>
	Public Delegate Sub CommsErrorProc_Delegate(hPBX As Integer, iReason As Integer)

#End Region


#Region "Constants"

	''' <summary>
	''' Width of every number field in Data, used by GetNumber and GetParty and matching the
	''' mtDevice string buffers.
	''' </summary>
	Public Const SX_SIZEOF_DN As Integer = 30

#Region "Event offsets"

  	''' <summary>
  	''' Byte offsets into mtEvent.Data for GetInteger, GetCallText, GetNumber and GetParty. The
  	''' numeric suffix in each name repeats its value.
  	''' </summary>
  	Public Const off144 As Integer = 144
  	Public Const offDevice1_28 As Integer = 28
  	Public Const offDevice2_696 As Integer = 696
  	Public Const noffDevice3_1364 As Integer = 1364
	Public Const offDigits_1788 As Integer = 1788

	Public Const offAccountCode_2121 As Integer = 2121

	''' <summary>
	''' offRelative8 and offCause8 both point at byte 8. The same two bytes give different labels
	''' depending on the category name passed to GetCallText, and "Relative" keeps only the low two
	''' bits.
	''' </summary>
	Public Const offDevState4 As Integer = 4
  	Public Const offRelative8 As Integer = 8
  	Public Const offCause8 As Integer = 8
  	Public Const offWorkTimerActive24 As Integer = 24
	''' <summary>
	''' offConfParties798 and offOverflow798 share offset 798, so the same bytes are read under both
	''' names.
	''' </summary>
	Public Const offConfParty208 As Integer = 208
	Public Const offConfParties798 As Integer = 798
	Public Const offConfPartiesCount2460 As Integer = 2460
	Public Const offConn216 As Integer = 216
	Public Const offQueuePos796 As Integer = 796
	Public Const offOverflow798 As Integer = 798	'Not offTrunk560, because this is is actually offAdditionalCause
	Public Const offTrunk560 As Integer = 560	'Trunk number
	Public Const offCallId2032 As Integer = 2032
	'Relative 8, Cause 8, page 195

#End Region

#Region "mtEventType"

	''' <summary>
	''' Typed Long, unlike the Integer device-type constants below. Narrowing a Long constant to
	''' Integer is allowed here only because every value fits in Integer.
	''' </summary>
	Public Const SX_INTERNAL_EVENT As Long = 1401
	Public Const SX_NO_EVENT As Long = 1206
	Public Const SX_OK As Long = 0
	'
	' Device types
	'
	Public Const SX_PRIVATE_TRUNK As Integer = 9206
	''' <summary>
	''' Values run 9206 to 9221 with gaps. SX_DEVICE_TYPE is the category passed to mtGetText to
	''' turn these into text.
	''' </summary>
	Public Const SX_PUBLIC_TRUNK As Integer = 9207
	Public Const SX_MULTICALL_GROUP As Integer = 9208
	Public Const SX_HUNT_GROUP As Integer = 9210      ' Linear or Circular
	Public Const SX_KEYLINE As Integer = 9211
	Public Const SX_VOICE_SET As Integer = 9212       ' Voice instruments
	Public Const SX_LINE_APPEARANCE As Integer = 9219
	Public Const SX_DATA_EXTENSION As Integer = 9220
	Public Const SX_ACD2_PATH As Integer = 9214
	Public Const SX_ACD2_AGENT As Integer = 9215
	Public Const SX_ACD2_GROUP As Integer = 9216
	Public Const SX_ROUTING_DEVICE As Integer = 9218
	Public Const SX_ACD2_REMOTE_SUBGROUP As Integer = 9221

#End Region

#Region "mtErrorCode"

	''' <summary>
	''' Status codes, mostly in the 1001–1455 range. GetCallText's "Error" case turns one of these
	''' into a label. Some numbers repeat in other groups, for example 1205 is also
	''' SXFORWARD_CFNoAnswerBusy, so a bare number is only meaningful together with the field it
	''' came from.
	''' </summary>
	Public Const SXERR_AGENT_PRESENT As Long = 1257
	Public Const SXERR_AGENT_ABSENT As Long = 1259
	Public Const SXERR_ALREADY_OPEN As Long = 1261
	Public Const SXERR_ALREADY_INITIALIZED As Long = 1404
	Public Const SXERR_ATTRIBUTE_NOT_SUPPORTED As Long = 1209
	Public Const SXERR_ATTRIBUTE_DUPLICATED As Long = 1295
	Public Const SXERR_ATTRIB_UNSUPPORTED_BY_PBX As Long = 1422
	Public Const SXERR_CALLBACK_ALREADY_PRESENT As Long = 1277
	Public Const SXERR_CALLBACK_NOT_PRESENT As Long = 1278
	Public Const SXERR_CANNOT_GET_SHARED_MEMORY As Long = 1289
	Public Const SXERR_CANNOT_CONNECT_SERVICE As Long = 1360
	Public Const SXERR_CANNOT_CREATE_MUTEX As Long = 1405
	Public Const SXERR_CANT_CREATE_EVENT As Long = 1410
	Public Const SXERR_COMMAND_REJECTED As Long = 1299
	Public Const SXERR_CONGESTION As Long = 1217
	Public Const SXERR_DATA_LOST As Long = 1213
	Public Const SXERR_DEVICE_ALREADY_MONITORED As Long = 1283
	Public Const SXERR_DEVICE_NOT_MONITORABLE As Long = 1287
	Public Const SXERR_DN_REQUIRED As Long = 1407
	Public Const SXERR_FAIL As Long = 1001
	Public Const SXERR_FEATURE_NOT_ALLOWED As Long = 1245
	Public Const SXERR_HCI_SERVER_TIMEOUT_ERROR As Long = 1430
	Public Const SXERR_HCI_SERVICE_NOT_FOUND As Long = 1434
	Public Const SXERR_INVALID_DEVICE As Long = 1221
	Public Const SXERR_INVALID_CALL_ID As Long = 1223
	Public Const SXERR_INVALID_PBX_HANDLE As Long = 1225
	Public Const SXERR_INVALID_MONITOR_HANDLE As Long = 1227
	Public Const SXERR_INVALID_CALLED_DEVICE As Long = 1229
	Public Const SXERR_INVALID_ATTRIBUTE_VALUE As Long = 1279
	Public Const SXERR_INVALID_DN As Long = 1291
	Public Const SXERR_INVALID_LAN_MSG As Long = 1353
	Public Const SXERR_LAN_ENCODER_FAILED As Long = 1362
	Public Const SXERR_LAN_FAILING As Long = 1350
	Public Const SXERR_LAN_PARSER_FAILED As Long = 1361
	Public Const SXERR_LAN_TIMEOUT As Long = 1351
	Public Const SXERR_MAX_DN_LENGTH_EXCEEDED As Long = 1292
	Public Const SXERR_MISSING_REQD_ATTRIBUTE As Long = 1207
	Public Const SXERR_MITAI_SERVER_TIMEOUT_ERROR As Long = 1431
	Public Const SXERR_MITAI_APPS_ACK_TIMEOUT As Long = 1432
	Public Const SXERR_MITAI_APPS_TIMEOUT As Long = 1433
	Public Const SXERR_MTAI_ENVIRONMENT_ABSENT As Long = 1265
	Public Const SXERR_MITAI_INTERNAL As Long = 1450
	Public Const SXERR_MUTEX_PROBLEM As Long = 1408
	Public Const SXERR_NESTED_PBX_OPENS As Long = 1425
	Public Const SXERR_NONTERMINAL_COMMS_ERROR As Long = 1105
	Public Const SXERR_NOT_INITIALIZED As Long = 1103
	Public Const SXERR_NOT_AN_ACD2_PATH As Long = 1294
	Public Const SXERR_NOT_AN_ACD2_GROUP As Long = 1296
	Public Const SXERR_NO_ACTIVE_CALL As Long = 1235
	Public Const SXERR_NO_CALL_TO_CLEAR As Long = 1233
	Public Const SXERR_NO_CALL_TO_HOLD As Long = 1239
	Public Const SXERR_NO_CALL_TO_ANSWER As Long = 1241
	Public Const SXERR_NO_CALL_TO_COMPLETE As Long = 1243
	Public Const SXERR_NO_CALL_TO_DIVERT As Long = 1247
	Public Const SXERR_NO_ERROR_PROC_IF_RESILIENT As Long = 1452
	Public Const SXERR_INVALID_PASSWORD As Long = 1453
	Public Const SXERR_NO_HELD_CALL As Long = 1237
	Public Const SXERR_OUT_OF_MEMORY As Long = 1205
	Public Const SXERR_PBX_NOT_OPEN As Long = 1273
	Public Const SXERR_PRIVILEGE_VIOLATION As Long = 1219
	Public Const SXERR_SERVER_UNAVAILABLE As Long = 1104
	Public Const SXERR_SERVICE_FULL As Long = 1354
	Public Const SXERR_SERVER_NOT_READY As Long = 1421
	Public Const SXERR_SPLIT_NOT_POSSIBLE As Long = 1267
	Public Const SXERR_TOO_MANY_MONITORS As Long = 1251
	Public Const SXERR_TOO_MANY_BLOCKING_CMDS As Long = 1403
	Public Const SXERR_TRANSLATE_FAILED As Long = 1451
	Public Const SXERR_UNABLE_TO_ORIGINATE_CALL As Long = 1231
	Public Const SXERR_UNKNOWN_ATTRIBUTE As Long = 1211
	Public Const SXERR_UNKNOWN_SERVICE As Long = 1269
	Public Const SXERR_UNKNOWN_EVENT As Long = 1275
	Public Const SXERR_UNSPECIFIED As Long = 1215
	Public Const SXERR_UNSUPPORTED_BY_PBX As Long = 1420
	Public Const SXERR_INVALID_LOG_PATH As Long = 1454
	Public Const SXERR_INVALID_CACHE_PATH As Long = 1455

#End Region

#Region "mtDeviceFeatureType"
	'
	' Device features
	'
	Public Const SXFEATURE_AutoAnswerFeature As Integer = 1000
	Public Const SXFEATURE_DoNotDisturbFeature As Integer = 1001
	Public Const SXFEATURE_DoNotDisturbAll As Integer = 1005
	Public Const SXFEATURE_InServiceFeature As Integer = 1003
	Public Const SXFEATURE_MakeBusyFeature As Integer = 1004
	 'New as of Release 2.1.1
	Public Const SXFEATURE_MakeBusyStateFeature As Integer = 1010
	Public Const SXFEATURE_MsgWaitingIndAll As Integer = 1006
	Public Const SXFEATURE_MsgWaitingIndicator As Integer = 1002


#End Region

#Region "mtEventType for DEVICE_FEATURE events"
	'
	' Event Generating features activated as resilient event generating features
	' Informs the Platform of status changes.  
	'
	Public Const SXEVENT_ACDAgentFeature As Integer = 1100

	''' <summary>
	''' This group's values start at 1100 and 1300, clear of the 1000–1010 feature values above.
	''' </summary>
	Public Const SXEVENT_ACDAgentBlockedFeature As Integer = 1101

	'
	' Event Generating features activated as resilient event generating features
	' Informs the Platform of status changes.  
	'
	Public Const SXEVENT_HotDeskUserFeature As Integer = 1300

#End Region

#Region "mtEventType for FEATURE_FORWARD events"

	'
	' Feature forward states, passed in the State field of an MD_FEATURE_FORWARD 
	' (FEATURE_FORWARD) event. 
	'
	Public Const SXFORWARD_CFAlways As Integer = 1200
	''' <summary>
	''' Values 1200–1206 overlap other groups, for example 1206 is also SX_NO_EVENT.
	''' </summary>
	Public Const SXFORWARD_CFBusyExternal As Integer = 1201

	Public Const SXFORWARD_CFBusyInternal As Integer = 1202
	Public Const SXFORWARD_CFNoAnswerInternal As Integer = 1203
	Public Const SXFORWARD_CFNoAnswerExternal As Integer = 1204
	Public Const SXFORWARD_CFNoAnswerBusy As Integer = 1205
	Public Const SXFORWARD_CFAllModes As Integer = 1206

	''' <summary>
	''' Attribute and category identifiers in the 2000–2133 range. GetCallText passes several of
	''' these (SX_ATTRIBUTE, SX_ERROR_CODE, SX_CALL_CAUSE, SX_EVENT, SX_FEATURE, SX_SERVICE,
	''' SX_DEVICE_TYPE, SX_TRUNK_TYPE) as the iType argument of mtGetText.
	''' </summary>
	Public Const SX_ABORT As Long = 2001
	Public Const SX_ACCOUNT_CODE As Long = 2030
	Public Const SX_ACD2_PATH_DN As Long = 2069
	Public Const SX_ACD2_GROUP_DN As Long = 2070
	Public Const SX_ADAPTER_IPADDRESS As Long = 2113
	Public Const SX_ALL_ACD_DEVICES As Long = 2006
	Public Const SX_ALL_TRUNKS As Long = 2007
	''' <summary>
	''' Hex form of 2020. Likewise SX_DN, &amp;H7ED, is 2029, so both fall inside the same decimal
	''' sequence as their neighbours.
	''' </summary>
	Public Const SX_ATTRIBUTE As Long = &H7E4
	Public Const SX_BLOCKING_TIME As Long = 2078
	Public Const SX_CALL_CAUSE As Long = 2017
	Public Const SX_CALL_ID As Long = 2023
	Public Const SX_CALLER_MAIN_DN As Long = 2036&
	Public Const SX_CALLER_SUB_DN As Long = 2037&
	Public Const SX_CALLER_NAME As Long = 2038&
	Public Const SX_CALLER_FIRST_NAME As Long = 2039&
	Public Const SX_CALLER_MIDDLE_NAME As Long = 2040&
	Public Const SX_CALLER_LAST_NAME As Long = 2041&
	Public Const SX_CALLBACK_DATA_PTR As Long = 2043
	Public Const SX_CALLS_WAITING_PTR As Long = 2058
	Public Const SX_CALLBACK_PROC As Long = 2065
	Public Const SX_CALLING_LINE_CATEGORY As Long = 2119
	Public Const SX_CLOSE As Long = 2000
	Public Const SX_CMD_RESPONSE_PROC As Long = 2081
	Public Const SX_COMMS_ERROR_DATA_PTR As Long = 2044
	Public Const SX_COMMS_ERROR_PROC As Long = 2063
	Public Const SX_COMPACT_MESSAGING As Long = 2108
	Public Const SX_DEVICE_TYPE As Long = 2072
	Public Const SX_DN As Long = &H7ED
	Public Const SX_DTMF_STRING As Long = 2047
	Public Const SX_ERROR_CODE As Long = 2012
	Public Const SX_EVENT As Long = 2013
	Public Const SX_EVENT_MASK As Long = 2022
	Public Const SX_EXIT As Long = 2011
	Public Const SX_FEAT_ACD_LOGIN As Long = 2031&
	Public Const SX_FEAT_ACD_LOGIN_PTR As Long = 2050
	Public Const SX_FEAT_ACD_MAKE_BUSY As Long = 2003
	Public Const SX_FEAT_ACD_MAKE_BUSY_PTR As Long = 2051
	Public Const SX_FEAT_ACD_MKBSY_CODE As Long = 2114
	Public Const SX_FEAT_ACD_WORK_TIMER As Long = 2005
	Public Const SX_FEAT_AUTO_ANSWER As Long = 2004
	Public Const SX_FEAT_AUTO_ANSWER_PTR As Long = 2052
	Public Const SX_FEAT_CFALWAYS As Long = 2090
	Public Const SX_FEAT_CFALWAYS_PTR As Long = 2096
	Public Const SX_FEAT_CFBUSYEXT As Long = 2088
	Public Const SX_FEAT_CFBUSYINT As Long = 2089
	Public Const SX_FEAT_CFBUSYEXT_PTR As Long = 2094
	Public Const SX_FEAT_CFBUSYINT_PTR As Long = 2095
	Public Const SX_FEAT_CFNAEXT As Long = 2086
	Public Const SX_FEAT_CFNAINT As Long = 2087
	Public Const SX_FEAT_CFNABUSY As Long = 2091&
	Public Const SX_FEAT_CFNAEXT_PTR As Long = 2092
	Public Const SX_FEAT_CFNAINT_PTR As Long = 2093
	Public Const SX_FEAT_DND As Long = 2015
	Public Const SX_FEAT_DND_PTR As Long = 2049
	Public Const SX_FEAT_MSGWAITIND As Long = 2097
	Public Const SX_FEAT_MSGWAITIND_PTR As Long = 2098
	Public Const SX_FEAT_HOTDESK_USER_LOGIN As Long = 2128
	Public Const SX_FEAT_HOTDESK_USER_LOGIN_PTR As Long = 2129
	Public Const SX_FEAT_HOTDESK_PIN_TEST As Long = 2130
	Public Const SX_FEAT_HOTDESK_PIN_TEST_PTR As Long = 2131
	Public Const SX_FEAT_TRUNK_MAKE_BUSY As Long = 2067
	Public Const SX_FEAT_TRUNK_MAKE_BUSY_PTR As Long = 2068
	Public Const SX_FEATURE As Long = 2014
	Public Const SX_GROUP_MEMBER As Long = 2035
	Public Const SX_HELD_CALL_ID As Long = 2025
	Public Const SX_INTERSECT_DN As Long = 2034
	Public Const SX_KEEPALIVE_INTERVAL As Long = 2110
	Public Const SX_LINE_INFO_PTR As Long = 2105
	Public Const SX_LINE_TYPE_PTR As Long = 2106
	Public Const SX_LINE_NAME_PTR As Long = 2107
	Public Const SX_MEMBERS_BUSY_PTR As Long = 2057
	Public Const SX_MEMBERS_DND_PTR As Long = 2059
	Public Const SX_MEMBERS_IDLE_PTR As Long = 2060
	Public Const SX_MEMBERS_LOGGED_IN_PTR As Long = 2056
	Public Const SX_MONITOR_HANDLE As Long = 2042
	Public Const SX_MSG_CALL_ME_BACK As Long = 2102
	Public Const SX_NON_BLK_CMD_ID_PTR As Long = 2079
	Public Const SX_NUMBER_OF_MEMBERS_PTR As Long = 2055
	Public Const SX_NUMBER_OF_LINES_PTR As Long = 2104
	Public Const SX_PBX_ID As Long = 2028
	Public Const SX_PBX_HANDLE As Long = 2048
	Public Const SX_PBX_HANDLE_PTR As Long = 2061
	Public Const SX_PBX_IPADDRESS As Long = 2111
	Public Const SX_RECONNECT_CALL_ID As Long = 2026
	Public Const SX_RESILIENT_MONITORS As Long = 2120
	Public Const SX_SERVICE As Long = 2019
	Public Const SX_SOURCE_DN As Long = 2045
	Public Const SX_SOURCE_INTERSECT_DN As Long = 2046
	Public Const SX_STANDARD_CMD_RESPONSE_EVENT As Long = 2100
	Public Const SX_STATE As Long = 2018
	Public Const SX_TRUNK_NUMBER As Long = 2016
	Public Const SX_TRUNK_TYPE As Long = 2071
	Public Const SX_LOG_DIR As Long = 2132&
	Public Const SX_RESILIENT_CACHE_DIR As Long = 2133&

	''' <summary>
	''' Event-type numbers, 3001 to 3034 with gaps, ordered by name rather than by value.
	''' </summary>
	Public Const AccountCodeSetEvent As Long = 3022
	Public Const ACD2PathEvent As Long = 3030
	Public Const ACD2GroupEvent As Long = 3031
	Public Const ACDAgentFeatureEvent As Long = 3028
	Public Const ActivateFeatureEvent As Long = 3027
	Public Const CallClearedEvent As Long = 3001
	Public Const CallConferencedEvent As Long = 3002
	Public Const CallDeliveredEvent As Long = 3003
	Public Const CallDivertedEvent As Long = 3004
	Public Const CallEstablishedEvent As Long = 3005
	Public Const CallFailedEvent As Long = 3006
	Public Const CallHeldEvent As Long = 3007
	Public Const CallOriginatedEvent As Long = 3008
	Public Const CallQueuedEvent As Long = 3009
	Public Const CallReceivedEvent As Long = 3010
	Public Const CallRetrievedEvent As Long = 3011
	Public Const CallTransferredEvent As Long = 3012
	Public Const TrunkDigitsOutpulsedEvent As Long = 3034
	Public Const CmdResponseEvent As Long = 3021
	Public Const ConferenceHeldEvent As Long = 3020
	Public Const ConferenceFeatureEvent As Long = 3024
	Public Const DeviceDroppedEvent As Long = 3013
	Public Const ExtensionInUseEvent As Long = 3014
	Public Const ForwardFeatureEvent As Long = 3029
	Public Const InServiceEvent As Long = 3015
	Public Const MonitorSetEvent As Long = 3016
	Public Const OutOfServiceEvent As Long = 3017
	Public Const RemotePartyUpdateEvent As Long = 3025

	Public Const ResilientDeviceEvent As Long = 3026

	Public Const RoutingDeviceEvent As Long = 3023
	Public Const WorkTimerExpiredEvent As Long = 3018
	Public Const UserIdFeatureEvent As Long = 3019

#End Region

#End Region

#Region "Functions"

	''' <summary>
	''' Each Declare binds a native export by name. The Integer return value is a status code,
	''' comparable with SX_OK (0) and the SXERR_ constants.
	''' </summary>
	Public Declare Function mtActivateCallbacks Lib "libMitai2.dll" (ByVal hPBX As Integer) As Integer

	''' <summary>
	''' The string is marshalled as an ANSI, null-terminated copy, so characters outside the ANSI
	''' code page do not reach the native side unchanged.
	''' </summary>
	Public Declare Function mtAlterDeviceFeature Lib "libMitai2.dll" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDest As String, ByVal iFeature As Integer, ByVal iMode As Integer) As Integer

	Public Declare Function mtAlterDeviceFeatureInteger Lib "libMitai2.dll" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDest As String, ByVal iFeature As Integer, ByVal iMode As Integer, ByVal iValue As Integer) As Integer

	Public Declare Function mtAlterDeviceFeatureString Lib "libMitai2.dll" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDest As String, ByVal iFeature As Integer, ByVal iMode As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sString As String) As Integer

	''' <summary>
	''' Call-control entry points take a monitor and a connection. ByRef iAsyncRef marshals as a
	''' pointer, so the native side can write a reference back into the caller's variable.
	''' </summary>
	Public Declare Function mtAnswerCall Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

	Public Declare Function mtCancelConsCall Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

	''' <summary>
	''' Takes the same delegate type as mtSetCallback, so the instance that was registered is the
	''' one to keep alive until this is called.
	''' </summary>
	Public Declare Function mtClearCallback Lib "libMitai2.dll" (ByVal hPBX As Integer, ByVal pEventProc As EventProc_Delegate) As Integer

	Public Declare Function mtClearCall Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

	Public Declare Function mtClosePBX Lib "libMitai2.dll" (ByVal hPBX As Integer) As Integer

	Public Declare Function mtCommsError Lib "libMitai2.dll" () As Integer

	Public Declare Function mtConferenceCall Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

	Public Declare Function mtConferenceMonitor Lib "libMitai2.dll" (ByVal hMonitor As IntPtr) As Integer

	Public Declare Function mtConsultationCall Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDestination As String, ByRef iAsyncRef As Integer) As Integer

	Public Declare Function mtDeactivateCallbacks Lib "libMitai2.dll" (ByVal hPBX As Integer) As Integer

	Public Declare Function mtFeatureMonitor Lib "libMitai2.dll" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, ByVal iType As Integer) As Integer

	''' <summary>
	''' The event is passed by reference, so the marshaller copies the whole 5080-byte record out
	''' and back. After a successful call, Data and PrivateData hold freshly filled arrays.
	''' iBlockingTime limits how long the call may wait.
	''' </summary>
	Public Declare Function mtGetEvent Lib "libMitai2.dll" (ByVal hPBX As Integer, ByRef pEvent As mtEvent, ByVal iBlockingTime As Integer) As Integer

	''' <summary>
	''' The BStr return is copied into a managed String, and the marshaller then releases the native
	''' BSTR. GetCallText relies on this for its category lookups.
	''' </summary>
	Public Declare Function mtGetText Lib "libMitai2.dll" (ByVal iType As Integer, ByVal iValue As Integer) As <MarshalAs(UnmanagedType.BStr)> String

	Public Declare Function mtHoldCall Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

	Public Declare Function mtICPCommunicationUp Lib "libMitai2.dll" (ByVal hPBX As Integer) As Integer

	Public Declare Function mtInit Lib "libMitai2.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal szDir As String) As Integer

	''' <summary>
	''' ByRef String with LPStr marshals as a pointer to a string pointer, so the native side can
	''' hand back a new string in sName.
	''' </summary>
	Public Declare Function mtLineInformation Lib "libMitai2.dll" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String, ByRef iLineType As Integer, ByRef iMembers As Integer, <MarshalAs(UnmanagedType.LPStr)> ByRef sName As String) As Integer

	Public Declare Function mtMakeCall Lib "libMitai2.dll" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDevice As String, <MarshalAs(UnmanagedType.LPStr)> ByVal sDestination As String) As Integer

	''' <summary>
	''' hMonitor is returned as a pointer-sized IntPtr, while mtStopMonitor and the call-control
	''' functions take an Integer monitor.
	''' </summary>
	Public Declare Function mtMonitor Lib "libMitai2.dll" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String) As Integer

	Public Declare Function mtMonitorIntersect Lib "libMitai2.dll" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn2 As String) As Integer

	Public Declare Function mtMonitorMember Lib "libMitai2.dll" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String, ByVal iMember As Integer) As Integer

	Public Declare Function mtMonitorPeer Lib "libMitai2.dll" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String) As Integer

	Public Declare Function mtMonitorTrunk Lib "libMitai2.dll" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, ByVal iDn As Integer) As Integer

	Public Declare Function mtMonitorDeviceFeatures Lib "libMitai2.dll" (ByVal hPBX As Integer, ByVal iMonitor As Integer) As Integer

	''' <summary>
	''' Fills hPBX with the handle used by most other calls. The error delegate passed here has to
	''' stay referenced for as long as the connection is open.
	''' </summary>
	Public Declare Function mtOpenPBX Lib "libMitai2.dll" (ByRef hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sIP As String, ByVal pCommsErrorProc As CommsErrorProc_Delegate) As Integer

	Public Declare Function mtOutpulseDigits Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDigits As String, ByRef iAsyncRef As Integer) As Integer

	Public Declare Function mtPickupCall Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDestination As String, ByRef iAsyncRef As Integer) As Integer

	Public Declare Function mtRedirectCall Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDestination As String, ByRef iAsyncRef As Integer) As Integer

	''' <summary>
	''' sAgent and sForwardAll are ByRef LPStr outputs, so the native side can hand back new strings
	''' in them alongside the ByRef integer results.
	''' </summary>
	Public Declare Function mtQueryDeviceFeature Lib "libMitai2.dll" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDevice As String, <MarshalAs(UnmanagedType.LPStr)> ByRef sAgent As String, ByRef iAgentMode As Integer, ByRef iDnd As Integer, ByRef iMessage As Integer, <MarshalAs(UnmanagedType.LPStr)> ByRef sForwardAll As String) As Integer

	Public Declare Function mtRetrieveCall Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

	Public Declare Function mtSetAccountCode Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sAccount As String, ByRef iAsyncRef As Integer) As Integer

	''' <summary>
	''' Registers the event callback for one PBX handle. Keep a managed reference to the same
	''' delegate until mtClearCallback is called.
	''' </summary>
	Public Declare Function mtSetCallback Lib "libMitai2.dll" (ByVal hPBX As Integer, ByVal pEventProc As EventProc_Delegate) As Integer

	Public Declare Function mtShutdown Lib "libMitai2.dll" () As Integer

	Public Declare Function mtStopMonitor Lib "libMitai2.dll" (ByVal hMonitor As Integer) As Integer

	Public Declare Function mtStopMonitorDeviceFeatures Lib "libMitai2.dll" (ByVal hMonitor As Integer) As Integer

	''' <summary>
	''' sLineInfo is a ByRef LPStr output, returned together with the iNumLines count.
	''' </summary>
	Public Declare Function mtTranslateAll Lib "libMitai2.dll" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String, ByRef iNumLines As Integer, <MarshalAs(UnmanagedType.LPStr)> ByRef sLineInfo As String) As Integer

	Public Declare Function mtTransferCall Lib "libMitai2.dll" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

	''' <summary>
	''' The library's version text is returned through the same BStr marshalling as mtGetText.
	''' </summary>
	Public Declare Function mtVersion Lib "libMitai2.dll" () As <MarshalAs(UnmanagedType.BStr)> String

	Public Declare Function mtTradeCall Lib "libMitai2.dll" () As Integer

#End Region

End Module
