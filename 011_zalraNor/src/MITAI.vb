' Wraps the native libMitai.dll telephony library for managed code: the callback delegates, the
' fixed-layout event structures, the exported functions and their numeric codes. Events arrive as
' an mtEvent whose 10000-byte Data block holds fields at fixed byte offsets. GetInteger,
' GetInteger72, GetNumber and GetParty read those fields, and GetCallText turns the numbers into
' display text, partly from its own tables and partly through the library's mtGetText. Everything
' is Public in one module, so every constant and the miIncident field are shared by all code that
' uses the module.
Option Strict On
Imports System.Runtime.InteropServices
Imports System.Text

Public Module Mitai
    ''' <summary>
    ''' Callback shape passed to mtSetCallback and mtClearCallback: the library calls it with the
    ''' Cdecl convention and hands over the event by reference. The delegate instance passed to
    ''' native code must stay referenced on the managed side for as long as the library may call it,
    ''' because marshaling a delegate does not keep it from being garbage-collected.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub EventProc_Delegate(ByRef pEvent As mtEvent, ByVal iNotUsed As Integer) 'SetCallBack FunktionsDelegate definieren
	''' <summary>
	''' Callback shape passed to mtOpenPBX for communication errors, called with the platform's
	''' default convention and given the PBX handle and a reason code. The same lifetime rule
	''' applies: keep the delegate instance referenced while the PBX is open.
	''' </summary>
	<UnmanagedFunctionPointer(CallingConvention.Winapi)> Public Delegate Sub CommsErrorProc_Delegate(ByVal hPBX As Integer, ByVal iReason As Integer)

''' <summary>
''' Raw event as filled by mtGetEvent or passed to an EventProc_Delegate. The two fixed-size arrays
''' give the structure a set size, so the native side can write into it directly. All field readers
''' in this module index into Data.
''' </summary>
Public Structure mtEvent
		Dim Type As Integer
		Dim IncidentNo As UInteger
		Dim Time As Integer
		Dim MonitorId As UInteger
		Dim DataLost As UInteger
		''' <summary>
		''' Exactly 12 Integers inline in the native layout. Changing SizeConst shifts where Data
		''' starts and so breaks every offset below.
		''' </summary>
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)> Dim PrivateData() As Integer
		''' <summary>
		''' The 10000-byte payload that the off... constants index into. Any read at offset plus
		''' width beyond 9999 raises an index or argument exception rather than returning a value.
		''' </summary>
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=10000)> Dim Data() As Byte
	End Structure
	
''' <summary>
''' Call-event view that begins with the same field names as mtEvent and then holds call fields
''' directly, where mtEvent would keep them inside Data. Its field order and the inline array sizes
''' fix its layout, so fields must not be reordered.
''' </summary>
Public Structure mtCallEvent
		Dim Type As Integer
		Dim IncidentNo As UInteger
		Dim Time As Date
		Dim MonitorId As UInteger
		Dim DataLost As UInteger
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)> Dim PrivateData() As Integer
		Dim CallId As UInteger
		Dim State As Integer
		Dim Cause As Short
		''' <summary>
		''' Seven Integers held inline between Cause and WorkTimerActive, keeping WorkTimerActive at
		''' its fixed position after them.
		''' </summary>
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=7)> Dim PrivateData2() As Integer
		Dim WorkTimerActive As Integer
	End Structure

''' <summary>
''' Feature-event view with the same leading fields as mtEvent, followed by a state, an embedded
''' device record and a feature code.
''' </summary>
Public Structure mtFeatureEvent

    Dim Type As Integer
    Dim IncidentNo As UInteger
    Dim Time As Date
    Dim MonitorId As UInteger
    Dim DataLost As UInteger
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)> Dim PrivateData() As Integer
    Dim State As Integer
    ''' <summary>
    ''' Embedded by value, so the whole mtDevice layout sits inline here and any change to mtDevice
    ''' also moves Feature.
    ''' </summary>
    Dim DeviceNo As mtDevice
    Dim Feature As Integer

End Structure
    ''' <summary>
    ''' Public module-level field, so any code that uses the module can read or overwrite it and all
    ''' of them share one value.
    ''' </summary>
    Public miIncident As Integer
	
''' <summary>
''' Device record whose two number fields are each declared with SX_SIZEOF_DN as their inline size.
''' Changing that constant resizes this record and also the 30-byte reads done by GetNumber and
''' GetParty.
''' </summary>
Public Structure mtDevice
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=SX_SIZEOF_DN)> Dim Number As String
		Dim DataType As UInteger
		Dim TrunkNumber As UInteger
		Dim NumberType As UInteger
		Dim SoMainDn As Short
		Dim EoMainDn As Short
		Dim SoSubDn As Short
		Dim EoSubDn As Short
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=SX_SIZEOF_DN)> Dim NetworkNumber As String
	End Structure
	
''' <summary>
''' Width in bytes of one directory-number field. GetNumber and GetParty decode exactly this many
''' bytes, and mtDevice sizes both of its number fields with it.
''' </summary>
Public Const SX_SIZEOF_DN As Integer = 30

''' <summary>
''' Byte offsets into mtEvent.Data, each name ending in its own value. Widths that fit the reads
''' stay in range: offDigits_1788 + 30 = 1818 and offCallId2068 + 4 = 2072 are both well inside
''' 10000.
''' </summary>
Public Const off144 As Integer = 144
Public Const offDevice1_28 As Integer = 28
Public Const offDevice2_708 As Integer = 708
Public Const offDevice3_1388 As Integer = 1388
Public Const offDigits_1788 As Integer = 1788


''' <summary>
''' Offsets of fields inside a record rather than absolute positions. A caller would add them to a
''' record start such as offDevice1_28 before reading.
''' </summary>
Public Const offDevState4 As Integer = 4
Public Const offRelative8 As Integer = 8
Public Const offCause8 As Integer = 8
Public Const offWorkTimerActive24 As Integer = 24
Public Const offConfParty208 As Integer = 208

''' <summary>
''' Several names share a value (offConfParties798 and offOverflow798 are both 798, offRelative8 and
''' offCause8 are both 8). The name, not the number, tells which field is meant.
''' </summary>
Public Const offConfParties798 As Integer = 798
Public Const offConfPartiesCount2460 As Integer = 2460


Public Const offConn216 As Integer = 216

Public Const offQueuePos796 As Integer = 796
Public Const offOverflow798 As Integer = 798

Public Const offTrunk560 As Integer = 560

Public Const offCallId2068 As Integer = 2068

''' <summary>
''' Reads a little-endian integer from Data at iOffset. An iSize of 2 reads two bytes, and any other
''' size reads four. In the four-byte case the top byte is masked with &amp;H7F, so the result is
''' never negative and cannot overflow Integer. For example, bytes FF FF FF FF give 255 + 65280 +
''' 16711680 + 127*16777216 = 2147483647. Bytes 10 27 00 00 give 16 + 39*256 = 10000.
''' </summary>
Public Function GetInteger(ByRef mte As mtEvent, ByVal iOffset As Integer, Optional ByVal iSize As Integer = 4) As Integer
		Dim iValue As Integer
		' The two-byte form is never sign-extended: bytes FF FF give 65535, not -1.
		If iSize = 2 Then
			iValue = CInt(mte.Data(iOffset) + mte.Data(iOffset + 1) * 256)
		Else
			' Byte values widen to Integer through the Integer multipliers, and the sum stays
			' within Integer range because of the &H7F mask.
			iValue = CInt(mte.Data(iOffset) + mte.Data(iOffset + 1) * 256 + mte.Data(iOffset + 2) * 65536 + (mte.Data(iOffset + 3) And &H7F) * 16777216)
		End If
		GetInteger = iValue
End Function

    ''' <summary>
    ''' Same little-endian read as GetInteger, but iOffset is taken as counting from 72 bytes before
    ''' Data. Callers can therefore pass offsets on that other scale, and offsets below 72 fall
    ''' outside Data.
    ''' </summary>
    Public Function GetInteger72(ByRef mte As mtEvent, ByVal iOffset As Integer, Optional ByVal iSize As Integer = 4) As Integer
        Dim iValue As Integer
        ' Rebase step: off144 becomes Data index 72, which reads bytes 72 to 75.
        iOffset = iOffset - 72
        If iSize = 2 Then
            iValue = CInt(mte.Data(iOffset) + mte.Data(iOffset + 1) * 256)
        Else
            iValue = CInt(mte.Data(iOffset) + mte.Data(iOffset + 1) * 256 + mte.Data(iOffset + 2) * 65536 + (mte.Data(iOffset + 3) And &H7F) * 16777216)
        End If
        GetInteger72 = iValue
    End Function


''' <summary>
''' Maps a numeric code to display text, with sName choosing the table. Some names use local Select
''' tables, some call mtGetText with the matching SX_ type selector, and an unknown name returns the
''' name followed by the number. For example, "Foo" with 7 gives "Foo7".
''' </summary>
Public Function GetCallText(ByVal sName As String, ByVal iValue As Integer) As String
        Select Case sName
            ' Several codes share one label here, and any code not listed (including 0, 3, 12, 13)
            ' yields "UNKNOWN", so an unrecognized state never raises.
            Case "DeviceState"
                Select Case iValue
                    Case 9, 10
                        GetCallText = "RINGING"
                    Case 1, 2, 4, 7, 14
                        GetCallText = "OFFHOOK"
                    Case 5
                        GetCallText = "HELD"
                    Case 6
                        GetCallText = "ONHOOK"
                    Case 8
                        GetCallText = "OFFLINE"
                    Case 11
                        GetCallText = "FAILED"
                    Case Else
                        GetCallText = "UNKNOWN"
                End Select

            ' Only the low two bits count. For example, 6 And 3 = 2 gives "L", and 7 And 3 = 3
            ' gives "X", so all inputs map to one of four letters.
            Case "Relative"
                iValue = (iValue And 3)
                If iValue = 0 Then
                    GetCallText = "N"
                ElseIf iValue = 1 Then
                    GetCallText = "O"
                ElseIf iValue = 2 Then
                    GetCallText = "L"
                Else
                    GetCallText = "X"
                End If
            Case "Attribute"
                GetCallText = mtGetText(SX_ATTRIBUTE, iValue)
            Case "Error"
                ' The library text is turned into a readable phrase before Proper gets it:
                ' underscores become spaces and every "SXERR" is removed.
                GetCallText = Proper(Replace(Replace(mtGetText(SX_ERROR_CODE, iValue), "_", " "), "SXERR", ""), False)
            Case "Cause"
                ' These three cause codes get fixed labels and never reach mtGetText. Every other
                ' cause is looked up through the library.
                If iValue = 169 Then
                    GetCallText = "CALLISWAITING"
                ElseIf iValue = 201 Then
                    GetCallText = "RECALLHELDPARTY"
                ElseIf iValue = 185 Then
                    GetCallText = "DIVERTEDALWAYSFROM"
                Else
                    GetCallText = mtGetText(SX_CALL_CAUSE, iValue)
                End If
            Case "Event"
                GetCallText = mtGetText(SX_EVENT, iValue)
            Case "Feature"
                GetCallText = mtGetText(SX_FEATURE, iValue)
            Case "Service"
                GetCallText = mtGetText(SX_SERVICE, iValue)
            Case "DeviceType"
                GetCallText = mtGetText(SX_DEVICE_TYPE, iValue)
            Case "TrunkType"
                GetCallText = mtGetText(SX_TRUNK_TYPE, iValue)
            ' Fallback for any name not handled above.
            Case Else
                GetCallText = sName & CStr(iValue)
        End Select
    End Function

    ''' <summary>
    ''' Overload that first reads a two-byte little-endian code from Data at iOffset, the same as
    ''' GetInteger with iSize 2, and then hands it to the name-based GetCallText.
    ''' </summary>
    Public Function GetCallText(ByRef mte As mtEvent, ByVal sName As String, ByVal iOffset As Integer) As String
        Dim iValue As Integer

        ' Only two bytes are read, so codes above 65535 cannot come through this overload.
        iValue = CInt(mte.Data(iOffset) + mte.Data(iOffset + 1) * 256)
        GetCallText = GetCallText(sName, iValue)
    End Function

    ''' <summary>
    ''' Decodes the SX_SIZEOF_DN bytes starting at iOffset as UTF-8 and trims them with ZTrim.
    ''' Encoding.GetString throws ArgumentOutOfRangeException when iOffset + 30 passes the end of
    ''' Data.
    ''' </summary>
    Public Function GetNumber(ByRef mte As mtEvent, ByVal iOffset As Integer) As String

        ' The full fixed width is always decoded, so any padding bytes after the number are part
        ' of the string until ZTrim runs.
        GetNumber = ZTrim(Encoding.UTF8.GetString(mte.Data, iOffset, SX_SIZEOF_DN))
    End Function

    ''' <summary>
    ''' Same decoding as GetNumber: 30 bytes from iOffset as UTF-8, then ZTrim. The two return the
    ''' same string for the same offset.
    ''' </summary>
    Public Function GetParty(ByRef mte As mtEvent, ByVal iOffset As Integer) As String

        GetParty = ZTrim(Encoding.UTF8.GetString(mte.Data, iOffset, SX_SIZEOF_DN))
    End Function

#Region "Mitai Function Prototypes"

''' <summary>
''' Declare statements bind to the named exports of libMitai.dll. Strings marked LPStr cross as
''' single-byte, null-terminated text, and each function returns a status code that can be compared
''' with SX_OK or the SXERR_ constants.
''' </summary>
Public Declare Function mtActivateCallbacks Lib "libMitai.dll"  Alias "mtActivateCallbacks" (ByVal hPBX As Integer) As Integer

Public Declare Function mtAlterDeviceFeature Lib "libMitai.dll"  Alias "mtAlterDeviceFeature" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDest As String, ByVal iFeature As Integer, ByVal iMode As Integer) As Integer

    Public Declare Function mtAlterDeviceFeatureInteger Lib "libMitai.dll" Alias "mtAlterDeviceFeatureInteger" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDest As String, ByVal iFeature As Integer, ByVal iMode As Integer, ByVal iValue As Integer) As Integer

    Public Declare Function mtAlterDeviceFeatureString Lib "libMitai.dll" Alias "mtAlterDeviceFeatureString" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDest As String, ByVal iFeature As Integer, ByVal iMode As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sString As String) As Integer


''' <summary>
''' Call-control commands take a monitor handle and a connection number, and the library writes a
''' reference for the asynchronous request into iAsyncRef.
''' </summary>
Public Declare Function mtAnswerCall Lib "libMitai.dll"  Alias "mtAnswerCall" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

Public Declare Function mtCancelConsCall Lib "libMitai.dll"  Alias "mtCancelConsCall" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

Public Declare Function mtClearCallback Lib "libMitai.dll"  Alias "mtClearCallback" (ByVal hPBX As Integer, ByVal pEventProc As EventProc_Delegate) As Integer

Public Declare Function mtClearCall Lib "libMitai.dll"  Alias "mtClearCall" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

Public Declare Function mtClosePBX Lib "libMitai.dll"  Alias "mtClosePBX" (ByVal hPBX As Integer) As Integer

Public Declare Function mtCommsError Lib "libMitai.dll"  Alias "mtCommsError" () As Integer

Public Declare Function mtConferenceCall Lib "libMitai.dll"  Alias "mtConferenceCall" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

Public Declare Function mtConferenceMonitor Lib "libMitai.dll"  Alias "mtConferenceMonitor" (ByVal hMonitor As IntPtr) As Integer

Public Declare Function mtConsultationCall Lib "libMitai.dll"  Alias "mtConsultationCall" (ByVal iMonitor As Integer, ByVal iConn As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDestination As String, ByRef iAsyncRef As Integer) As Integer

Public Declare Function mtDeactivateCallbacks Lib "libMitai.dll"  Alias "mtDeactivateCallbacks" (ByVal hPBX As Integer) As Integer

Public Declare Function mtFeatureMonitor Lib "libMitai.dll"  Alias "mtFeatureMonitor" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, ByVal iType As Integer) As Integer

''' <summary>
''' Fills the caller's mtEvent in place. The structure's inline array sizes must therefore match
''' what the library writes, or Data offsets read the wrong bytes.
''' </summary>
Public Declare Function mtGetEvent Lib "libMitai.dll"  Alias "mtGetEvent" (ByVal hPBX As Integer, ByRef pEvent As mtEvent, ByVal iBlockingTime As Integer) As Integer

''' <summary>
''' Returns the library's text for a value within the table chosen by iType. GetCallText passes the
''' SX_ selectors such as SX_ERROR_CODE, SX_CALL_CAUSE and SX_EVENT here.
''' </summary>
Public Declare Function mtGetText Lib "libMitai.dll"  Alias "mtGetText" (ByVal iType As Integer, ByVal iValue As Integer) As String

Public Declare Function mtHoldCall Lib "libMitai.dll"  Alias "mtHoldCall" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

Public Declare Function mtICPCommunicationUp Lib "libMitai.dll"  Alias "mtICPCommunicationUp" (ByVal hPBX As Integer) As Integer

''' <summary>
''' Takes a directory path as single-byte text and returns a status code.
''' </summary>
Public Declare Function mtInit Lib "libMitai.dll"  Alias "mtInit" (<MarshalAs(UnmanagedType.LPStr)> ByVal szDir As String) As Integer

Public Declare Function mtLineInformation Lib "libMitai.dll"  Alias "mtLineInformation" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String, ByRef iLineType As Integer, ByRef iMembers As Integer, <MarshalAs(UnmanagedType.LPStr)> ByRef sName As String) As Integer

Public Declare Function mtMakeCall Lib "libMitai.dll"  Alias "mtMakeCall" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDevice As String, <MarshalAs(UnmanagedType.LPStr)> ByVal sDestination As String) As Integer

''' <summary>
''' Monitor-creating calls write the new monitor handle into the ByRef hMonitor argument.
''' </summary>
Public Declare Function mtMonitor Lib "libMitai.dll"  Alias "mtMonitor" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String) As Integer

Public Declare Function mtMonitorIntersect Lib "libMitai.dll"  Alias "mtMonitorIntersect" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn2 As String) As Integer

Public Declare Function mtMonitorMember Lib "libMitai.dll"  Alias "mtMonitorMember" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String, ByVal iMember As Integer) As Integer

Public Declare Function mtMonitorPeer Lib "libMitai.dll"  Alias "mtMonitorPeer" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String) As Integer

Public Declare Function mtMonitorTrunk Lib "libMitai.dll"  Alias "mtMonitorTrunk" (ByVal hPBX As Integer, ByRef hMonitor As IntPtr, ByVal iDn As Integer) As Integer

Public Declare Function mtMonitorDeviceFeatures Lib "libMitai.dll"  Alias "mtMonitorDeviceFeatures" (ByVal hPBX As Integer, ByVal iMonitor As Integer) As Integer

''' <summary>
''' Writes the PBX handle into hPBX. That Integer is the hPBX argument that the other declarations
''' take. The comms-error delegate given here must stay referenced while the PBX is open.
''' </summary>
Public Declare Function mtOpenPBX Lib "libMitai.dll"  Alias "mtOpenPBX" (ByRef hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sIP As String, ByVal pCommsErrorProc As CommsErrorProc_Delegate) As Integer

Public Declare Function mtOutpulseDigits Lib "libMitai.dll"  Alias "mtOutpulseDigits" (ByVal iMonitor As Integer, ByVal iConn As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDigits As String, ByRef iAsyncRef As Integer) As Integer

Public Declare Function mtPickupCall Lib "libMitai.dll"  Alias "mtPickupCall" (ByVal iMonitor As Integer, ByVal iConn As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDestination As String, ByRef iAsyncRef As Integer) As Integer

Public Declare Function mtRedirectCall Lib "libMitai.dll"  Alias "mtRedirectCall" (ByVal iMonitor As Integer, ByVal iConn As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDestination As String, ByRef iAsyncRef As Integer) As Integer

Public Declare Function mtQueryDeviceFeature Lib "libMitai.dll"  Alias "mtQueryDeviceFeature" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDevice As String, <MarshalAs(UnmanagedType.LPStr)> ByRef sAgent As String, ByRef iAgentMode As Integer, ByRef iDnd As Integer, ByRef iMessage As Integer, <MarshalAs(UnmanagedType.LPStr)> ByRef sForwardAll As String) As Integer

Public Declare Function mtRetrieveCall Lib "libMitai.dll"  Alias "mtRetrieveCall" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

Public Declare Function mtSetAccountCode Lib "libMitai.dll"  Alias "mtSetAccountCode" (ByVal iMonitor As Integer, ByVal iConn As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sAccount As String, ByRef iAsyncRef As Integer) As Integer

''' <summary>
''' Registers a managed callback for a PBX handle. mtClearCallback takes the same handle and
''' delegate type to remove it.
''' </summary>
Public Declare Function mtSetCallback Lib "libMitai.dll"  Alias "mtSetCallback" (ByVal hPBX As Integer, ByVal pEventProc As EventProc_Delegate) As Integer

Public Declare Function mtShutdown Lib "libMitai.dll"  Alias "mtShutdown" () As Integer

''' <summary>
''' Takes the monitor handle as an Integer.
''' </summary>
Public Declare Function mtStopMonitor Lib "libMitai.dll"  Alias "mtStopMonitor" (ByVal hMonitor As Integer) As Integer

Public Declare Function mtStopMonitorDeviceFeatures Lib "libMitai.dll"  Alias "mtStopMonitorDeviceFeatures" (ByVal hMonitor As Integer) As Integer

Public Declare Function mtTranslateAll Lib "libMitai.dll"  Alias "mtTranslateAll" (ByVal hPBX As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sDn As String, ByRef iNumLines As Integer, <MarshalAs(UnmanagedType.LPStr)> ByRef sLineInfo As String) As Integer

Public Declare Function mtTransferCall Lib "libMitai.dll"  Alias "mtTransferCall" (ByVal iMonitor As Integer, ByVal iConn As Integer, ByRef iAsyncRef As Integer) As Integer

Public Declare Function mtVersion Lib "libMitai.dll"  Alias "mtVersion" () As String

Public Declare Function mtTradeCall Lib "libMitai.dll"  Alias "mtTradeCall" () As Integer

#End Region

#Region "Structures"


#End Region

#Region "Constants"

	'Event Types
'************

Public Const SX_INTERNAL_EVENT As Long = 1401
''' <summary>
''' SX_NO_EVENT and SX_INTERNAL_EVENT are codes in the same numeric range as the SXERR_ values. They
''' are distinguished from real events by value, not by their type.
''' </summary>
Public Const SX_NO_EVENT As Long = 1206

'********************************************************
'UNIVERSAL RETURN CODES
'Some return codes apply to mtClosePBX, mtGetEvent,
' others mtInit, and others to all other Mitai functions.
'********************************************************
Public Const SX_OK As Long = 0

'*****************
'DEVICE TYPES
'*****************

Public Const SX_PRIVATE_TRUNK As Integer = 9206
''' <summary>
''' Device-type codes. GetCallText turns such values into text through mtGetText with SX_DEVICE_TYPE
''' rather than with these names.
''' </summary>
Public Const SX_PUBLIC_TRUNK As Integer = 9207
Public Const SX_MULTICALL_GROUP As Integer = 9208
Public Const SX_HUNT_GROUP As Integer = 9210
Public Const SX_KEYLINE As Integer = 9211
Public Const SX_VOICE_SET As Integer = 9212
'PBX line appearance - "shared button"
Public Const SX_LINE_APPEARANCE As Integer = 9219
Public Const SX_DATA_EXTENSION As Integer = 9220
Public Const SX_ACD2_PATH As Integer = 9214
Public Const SX_ACD2_AGENT As Integer = 9215
Public Const SX_ACD2_GROUP As Integer = 9216
Public Const SX_ROUTING_DEVICE As Integer = 9218
Public Const SX_ACD2_REMOTE_SUBGROUP As Integer = 9221


'*****************
'ERRORS
'*****************

Public Const SXERR_AGENT_PRESENT As Long = 1257
''' <summary>
''' Error codes, declared as Long. GetCallText with "Error" turns a code into text through mtGetText
''' and SX_ERROR_CODE rather than through these names.
''' </summary>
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


'*****************
'FEATURES
'*****************

Public Const SXFEATURE_AutoAnswerFeature As Integer = 1000
''' <summary>
''' Feature codes for the device-feature functions such as mtAlterDeviceFeature and
''' mtQueryDeviceFeature.
''' </summary>
Public Const SXFEATURE_DoNotDisturbFeature As Integer = 1001
Public Const SXFEATURE_DoNotDisturbAll As Integer = 1005
Public Const SXFEATURE_InServiceFeature As Integer = 1003
Public Const SXFEATURE_MakeBusyFeature As Integer = 1004
Public Const SXFEATURE_MakeBusyStateFeature As Integer = 1010
Public Const SXFEATURE_MsgWaitingIndAll As Integer = 1006
Public Const SXFEATURE_MsgWaitingIndicator As Integer = 1002


'*****************
'EVENTS
'*****************

Public Const SXEVENT_ACDAgentFeature As Integer = 1100
''' <summary>
''' Event codes numbered in the 1100 and 1300 ranges, separate from the 3000-range event masks
''' below.
''' </summary>
Public Const SXEVENT_ACDAgentBlockedFeature As Integer = 1101
Public Const SXEVENT_HotDeskUserFeature As Integer = 1300

''' <summary>
''' Forwarding-mode codes. SXFORWARD_CFAllModes has the same value as SX_NO_EVENT, so a bare 1206
''' cannot tell the two apart without context.
''' </summary>
Public Const SXFORWARD_CFAlways As Integer = 1200
Public Const SXFORWARD_CFBusyExternal As Integer = 1201
Public Const SXFORWARD_CFBusyInternal As Integer = 1202
Public Const SXFORWARD_CFNoAnswerInternal As Integer = 1203
Public Const SXFORWARD_CFNoAnswerExternal As Integer = 1204
Public Const SXFORWARD_CFNoAnswerBusy As Integer = 1205
Public Const SXFORWARD_CFAllModes As Integer = 1206


'*****************
'ATTRIBUTES
'*****************

Public Const SX_ABORT As Long = 2001
''' <summary>
''' Attribute codes. Several of them are the type selectors passed to mtGetText.
''' </summary>
Public Const SX_ACCOUNT_CODE As Long = 2030
Public Const SX_ACD2_PATH_DN As Long = 2069
Public Const SX_ACD2_GROUP_DN As Long = 2070
Public Const SX_ADAPTER_IPADDRESS As Long = 2113
Public Const SX_ALL_ACD_DEVICES As Long = 2006
Public Const SX_ALL_TRUNKS As Long = 2007
''' <summary>
''' GetCallText passes SX_ATTRIBUTE, SX_CALL_CAUSE, SX_ERROR_CODE, SX_EVENT, SX_FEATURE, SX_SERVICE,
''' SX_DEVICE_TYPE and SX_TRUNK_TYPE to mtGetText as table selectors. Changing their values changes
''' which library table is read.
''' </summary>
Public Const SX_ATTRIBUTE As Long = 2020
Public Const SX_BLOCKING_TIME As Long = 2078
Public Const SX_CALL_CAUSE As Long = 2017
Public Const SX_CALL_ID As Long = 2023
Public Const SX_CALLER_MAIN_DN As Long = 2036
Public Const SX_CALLER_SUB_DN As Long = 2037
Public Const SX_CALLER_NAME As Long = 2038
Public Const SX_CALLER_FIRST_NAME As Long = 2039
Public Const SX_CALLER_MIDDLE_NAME As Long = 2040
Public Const SX_CALLER_LAST_NAME As Long = 2041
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
Public Const SX_DN As Long = 2029
Public Const SX_DTMF_STRING As Long = 2047
Public Const SX_ERROR_CODE As Long = 2012
Public Const SX_EVENT As Long = 2013
Public Const SX_EVENT_MASK As Long = 2022
Public Const SX_EXIT As Long = 2011
Public Const SX_FEAT_ACD_LOGIN As Long = 2031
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
Public Const SX_FEAT_CFNABUSY As Long = 2091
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
Public Const SX_LOG_DIR As Long = 2132
Public Const SX_RESILIENT_CACHE_DIR As Long = 2133

'************
'Event Masks
'************

Public Const AccountCodeSetEvent As Long = 3022
''' <summary>
''' Event-mask codes in the 3000 range, one per event kind. GetCallText can render such event values
''' with "Event" through SX_EVENT.
''' </summary>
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

End Module
