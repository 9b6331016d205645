' Connects the host's equipment interface to a call-control switch over a single TCP session. Host
' requests (monitor, snapshot, feature and connection commands) become nested Csta.csPack
' messages, each sent with a two-byte length header by S5Send. Bytes from the session are
' reassembled into frames in m_Session_AsyncData, parsed by Csta.ParseCsta and mapped by
' ProcessCsta to equipment, device and connection events raised through EquipmentEvent. Invoke ids
' in Requests pair each reply with the request that caused it, Monitors maps switch monitor ids to
' devices, and the Connections array keeps per-leg state that PostConnectionEvent updates.
' Initialize must supply the configuration before Connect reads it.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Code here runs on host threads, session callback threads and thread-pool workers, so the
''' dictionaries and the send path are guarded by SyncLock on the objects declared below.
''' </summary>
Public Class Equipment
    Implements UCClient.Interfaces.IEquipment

    ''' <summary>
    ''' Maps the switch's monitor id to the monitored device. Entries are added only when a reply
    ''' reports a successful monitor start, read by ProcessCsta to attribute events, and searched by
    ''' value in Unmonitor. Always lock the dictionary itself.
    ''' </summary>
    Dim Monitors As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Maps an invoke id to the text that produced it, either "Kind:Device" or the host's request
    ''' id. NextInvokeId adds entries and ProcessResponse removes each one when its reply arrives.
    ''' </summary>
    Public Requests As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Created in Connect; its AsyncEvent and AsyncData handlers below drive connection state and
    ''' incoming data.
    ''' </summary>
    Dim WithEvents m_Session As UCClient.ClientTcpSession
    ''' <summary>
    ''' Host address read from the "Ip" setting in Connect and shown in the status text.
    ''' </summary>
    Dim m_Ip As String = ""
    ''' <summary>
    ''' Port read from the "Port" setting in Connect, 6001 when absent; Val turns a non-numeric
    ''' value into 0.
    ''' </summary>
    Dim m_Port As Integer
    ''' <summary>
    ''' Once Connect sees RemoveTrunkIn set, this stays True for the life of the instance and makes
    ''' ProcessCsta strip m_Trunk from caller numbers.
    ''' </summary>
    Dim m_RemoveTrunkIn As Boolean = False

    ''' <summary>
    ''' Count of valid bytes at the front of m_Buffer; it can be smaller than the array, which keeps
    ''' one spare element.
    ''' </summary>
    Dim m_BufferLen As Integer = 0
    ''' <summary>
    ''' Receive buffer holding any partial frame between AsyncData calls.
    ''' </summary>
    Dim m_Buffer(0) As Byte
    ''' <summary>
    ''' Trunk access prefix from the TrunkAccess setting, stripped from caller numbers (when
    ''' m_RemoveTrunkIn) and from called numbers on DIALING events.
    ''' </summary>
    Public m_Trunk As String = ""
    ''' <summary>
    ''' Held around ProcessCsta so two packets are never turned into events at the same time.
    ''' </summary>
    Dim EventSynch As New Object()
    ''' <summary>
    ''' Held while a framed message is written so header and body from two threads cannot
    ''' interleave.
    ''' </summary>
    Dim mrSend As New Object()

    ''' <summary>
    ''' Call legs tracked by PostConnectionEvent. Slot 0 is never used; every loop starts at 1. A
    ''' cleared slot is replaced with a new empty Connection and reused before the array grows.
    ''' </summary>
    Public Connections(0) As Connection
    ''' <summary>
    ''' Sequence number stamped on every posted event; it wraps from 100000 back to 1 and is shared
    ''' by all three Post methods.
    ''' </summary>
    Private EventNo As Integer = 0

    ''' <summary>
    ''' Kept empty here; nothing in this class reads or assigns it.
    ''' </summary>
    Protected m_Id As String = ""
    ''' <summary>
    ''' Trace level: above 0 status lines go to diagnostics, 3 and up enable per-device log files
    ''' and hex dumps, and above 4 adds per-connection files.
    ''' </summary>
    Public m_Debug As Integer = 0
    ''' <summary>
    ''' Log folder set by the DebugMode setter; until then it is empty and log paths are relative to
    ''' the current directory.
    ''' </summary>
    Public m_DebugDir As String = ""
    ''' <summary>
    ''' Configuration read by Connect and returned by GetProperty; Initialize replaces it.
    ''' </summary>
    Friend m_Config As New UCClient.dbPacket

    ' Wait
    Dim MonitorWait As Boolean = False
    ''' <summary>
    ''' Queue used by MonitorWaitCheck, entries written as "device,class;".
    ''' </summary>
    Dim MonitorTodo As String = ""

    ''' <summary>
    ''' True while a snapshot batch is in progress; see SnapshotWaitCheck.
    ''' </summary>
    Dim SnapshotWait As Boolean = False
    ''' <summary>
    ''' Queue used by SnapshotWaitCheck, entries written as "device;".
    ''' </summary>
    Dim SnapshotTodo As String = ""

    Dim m_Disconnect As Boolean = False
    ''' <summary>
    ''' Chooses how PostConnectionEvent raises events: when False the event is raised on the calling
    ''' thread, so an event coming from ProcessCsta is raised while EventSynch is still held.
    ''' </summary>
    Dim m_EventPool As Boolean = False

    ''' <summary>
    ''' Passes the configuration to the form through ConfigTemp, shows it modally, and returns
    ''' whatever ConfigTemp holds after the form closes. The form reads and edits that shared value.
    ''' </summary>
    Public Function Configure(Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Configure
        On Error GoTo ErrorHandler

        Dim Form As New frmConfig

        ConfigTemp = Config

        ' Blocks until the dialog closes, so the result reflects the user's edits.
        Form.ShowDialog()
        Form.Dispose()

        Return New UCClient.dbResult("SUCCESS", ConfigTemp)

ErrorExit:
        Exit Function

ErrorHandler:
        ' DealError reports the error and Resume Next continues with the statement after the
        ' failing one, the same pattern used by every method below.
        DealError(Err.Description & " @ Configure")
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the address settings and starts the TCP session. It returns PENDING at once; the real
    ''' outcome arrives later through m_Session_AsyncEvent as CONNECTED or DISCONNECTED. Requires
    ''' Initialize to have set m_Config first.
    ''' </summary>
    Public Function Connect() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Connect
        On Error GoTo ErrorHandler

        Dim Packet As New UCClient.dbPacket

        m_Ip = m_Config.Value("Ip", "")
        m_Port = Val(m_Config.Value("Port", "6001"))
        ' The session starts connecting on its own; its callbacks start arriving after this line,
        ' so the trunk settings below may be read a moment after the first data.
        m_Session = New UCClient.ClientTcpSession(m_Ip, m_Port, "Connect",
                                                  UCClient.TcpSession.ClientSessionType.SingleBuf, False)

        m_Trunk = m_Config.Value("TrunkAccess")
        If IsTrue(m_Config.Value("RemoveTrunkIn", "0")) Then m_RemoveTrunkIn = True

        PostEquipmentInformation("Connecting to " & m_Ip & ":" & CStr(m_Port))


        Return New UCClient.dbResult("PENDING")

ErrorExit:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ Connect")
        Resume Next
    End Function

    ''' <summary>
    ''' Closes the session and reports SUCCESS. The DISCONNECTED state comes later from the
    ''' session's AsyncEvent. If Connect never ran, the Close call fails, the handler reports it,
    ''' and SUCCESS is still returned.
    ''' </summary>
    Public Function Disconnect() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Disconnect
        On Error GoTo ErrorHandler

        Dim Packet As New UCClient.dbPacket

        PostEquipmentInformation("Disconnecting")

        m_Session.Close()

        Return New UCClient.dbResult("SUCCESS")

ErrorExit:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ Disconnect")
        Resume Next
    End Function

    ''' <summary>
    ''' Builds a switch message for the DND and FORWARD features of one device and returns PENDING;
    ''' any other feature is refused. The host's RequestId is registered under the new invoke id so
    ''' the reply can be looked up in ProcessResponse.
    ''' </summary>
    Public Function FeatureCommand(Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.FeatureCommand
        On Error GoTo ErrorHandler

        '  <Request Entity="Equipment" RequestId="1000" Object="Equipment1" Command="FeatureCommand">
        '      <Parameters Feature="FORWARD" State="OFF" Device="2001"/>
        '  </Request>>

        Dim sCsta As String
        ' Accumulates the DND message from its inner pieces outward.
        Dim sDND As String
        ' Accumulates the FORWARD message from its inner pieces outward.
        Dim sForward As String
        Dim sDevice As String
        Dim sId As String
        Dim sState As String
        Dim sTarget As String

        ' Kept as text: NextInvokeId stores it in Requests against the generated invoke id.
        sId = Packet.Value("RequestId", "")

        ' The feature name is matched case-insensitively; both features use operation value 15 in
        ' the invoke part.
        Select Case UCase(Packet.Value("Feature"))
            Case "DND"
                ' Build device
                sDevice = Packet.Value("Device")

                ' Build state byte
                sState = Packet.Value("State")

                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId))

                ' Build function part
                sCsta = sCsta & Csta.csPack(2, 15)

                ' Build argument
                sTarget = Csta.csPack(128, Packet.Value("Device"))
                ' Any true-looking State becomes 255 and anything else 0; for example State="1"
                ' packs 129 with 255.
                sDND = Csta.csPack(129, IIf(IsTrue(sState), 255, 0))

                ' Wrap it all together
                sDND = Csta.csPack(48, sTarget & sDND)
                ' Each message has the same outer shape: csPack 161 around the invoke id, the
                ' operation value and the argument block.
                sDND = Csta.csPack(161, sCsta & sDND)

                ' Send it
                S5Send(sDND)

            ' FORWARD treats State as the forwarding destination rather than an on/off flag.
            Case "FORWARD"
                ' Build device
                sDevice = Packet.Value("Device")

                ' Build state byte
                sState = Packet.Value("State")

                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId))

                ' Build function part
                sCsta = sCsta & Csta.csPack(2, 15)

                ' Build argument
                sTarget = Csta.csPack(128, Packet.Value("Device"))

                ' An empty State or "OFF" turns forwarding off: value 1 with an empty destination.
                ' Any other State, e.g. "2005", packs value 0 with "2005" as the destination.
                If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                    sForward = Csta.csPack(10, 1)
                    sForward = sForward & Csta.csPack(22, "")
                Else
                    sForward = Csta.csPack(10, 0)
                    sForward = sForward & Csta.csPack(22, sState)
                End If

                ' The forwarding pair is wrapped in 162 before being joined to the device part.
                sForward = Csta.csPack(162, sForward)

                ' Wrap it all together
                sForward = Csta.csPack(48, sTarget & sForward)
                sForward = Csta.csPack(161, sCsta & sForward)

                ' Send it
                S5Send(sForward)

            Case Else
                ' Returned before anything is sent, so no invoke id is used for unknown features.
                Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End Select


        ' The switch's answer is handled asynchronously via CstaReceived and ProcessResponse.
        Return New UCClient.dbResult("PENDING")

ErrorExit:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ FeatureCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Answers two property names case-insensitively: the live configuration packet, and a fixed
    ''' capability list. Any other name returns Nothing.
    ''' </summary>
    Public Function GetProperty(sProperty As String) As Object Implements UCClient.Interfaces.IEquipment.GetProperty
        On Error GoTo ErrorHandler

        Select Case UCase(sProperty)
            Case "CONFIGURATION"
                ' Returns the same object held in m_Config, so a caller's edits change this
                ' instance's configuration.
                Return m_Config
            Case "CAPABILITIES"
                Return New UCClient.dbPacket("Capabilities", "Agent=Yes,BlindTransfer=Yes,ClearHold=Yes,Conference=Yes,Deflect=Yes,Pickup=Yes,VoiceMail=Yes,Volume=No")
        End Select

        Return Nothing

ErrorExit:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Function

    ''' <summary>
    ''' Accepts any property and ignores it; nothing is stored.
    ''' </summary>
    Public Sub SetProperty(sProperty As String, oValue As Object) Implements UCClient.Interfaces.IEquipment.SetProperty
        On Error GoTo ErrorHandler

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Sub

    ''' <summary>
    ''' Stores the host's configuration by reference for Connect and GetProperty to read; it sends
    ''' nothing to the switch.
    ''' </summary>
    Public Function Initialize(Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Initialize
        On Error GoTo ErrorHandler

        m_Config = Config

        Return New UCClient.dbResult("SUCCESS")

ErrorExit:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ Initialize")
        Resume Next
    End Function

    ''' <summary>
    ''' Queues the directory request to a pool thread and reports FAILURE/COMMANDNOTSUPPORTED
    ''' straight away; any directory that arrives later is posted as a Directory equipment event by
    ''' ProcessDirectory.
    ''' </summary>
    Public Function GetDirectory() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.GetDirectory
        On Error GoTo ErrorHandler

        PostEquipmentInformation("Fetching directory")

        System.Threading.ThreadPool.QueueUserWorkItem(
            New System.Threading.WaitCallback(AddressOf GetDirectory_Worker))

        Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")

ErrorExit:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ GetDirectory")
        Resume Next
    End Function

    ''' <summary>
    ''' Sends the directory request with operation value 51. NextInvokeId is called with no request
    ''' text, so no Requests entry is made; the reply is recognised by its DIRECTORY event rather
    ''' than by invoke id.
    ''' </summary>
    Public Sub GetDirectory_Worker(state As Object)
        On Error GoTo ErrorHandler

        Dim sCsta As String

        sCsta = Csta.csPack(2, NextInvokeId) & Csta.csPack(2, 51)

        ' Fixed six-character payload, wrapped below in 4, then 161, then 48.
        Dim sSDirectoryInfo As String = Chr(1) & Chr(0)
        sSDirectoryInfo += Chr(0) & Chr(2)
        sSDirectoryInfo += Chr(0) & Chr(0)

        sSDirectoryInfo = Csta.csPack(48, Csta.csPack(161, Csta.csPack(4, sSDirectoryInfo)))
        sSDirectoryInfo = Csta.csPack(161, sCsta & sSDirectoryInfo)

        S5Send(sSDirectoryInfo)

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ GetDirectoryWorker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Starts monitoring a device. Class "DA" is answered locally with an ONHOOK update and nothing
    ''' is sent. Otherwise operation 71 is sent with "Monitor:&lt;device&gt;" registered, and the
    ''' device is added to Monitors only when ProcessResponse sees a successful MONITORSTART reply.
    ''' </summary>
    Public Function Monitor(sDevice As String, sClassType As String, sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Monitor
        On Error GoTo ErrorHandler

        Dim sCsta As String

        ' The comparison is case-sensitive, so "da" goes to the switch like any other class.
        If sClassType = "DA" Then

            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=ONHOOK"))
            Return New UCClient.dbResult("SUCCESS")
        End If

        ' Invoke ID
        sCsta = Csta.csPack(2, NextInvokeId("Monitor:" & sDevice)) & Csta.csPack(2, 71)

        ' Put together Arguments
        Dim sArguments As String
        ' The device is packed under 128 and the argument block is wrapped in 48.
        sArguments = Csta.csPack(48, Csta.csPack(128, sDevice))

        ' Wrap entire squence
        sArguments = Csta.csPack(161, sCsta & sArguments)

        ' ProcessResponse splits "Monitor:2001" into request "Monitor" and device "2001" to decide
        ' which device update to post.
        S5Send(sArguments)

        Return New UCClient.dbResult("PENDING")

ErrorExit:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ Monitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Requests the current state of one device with operation 74. The reply produces ONHOOK when
    ''' it carries no connection id, otherwise OFFHOOK with a "device-connid" connection. Unlike
    ''' Monitor, the device is packed directly with no 48 wrapper.
    ''' </summary>
    Public Function Snapshot(sDevice As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Snapshot
        On Error GoTo ErrorHandler

        ' Invoke ID
        Dim sCsta As String = Csta.csPack(2, NextInvokeId("Snapshot:" & sDevice)) & Csta.csPack(2, 74)

        ' Build arguments
        Dim sArguments As String = Csta.csPack(128, sDevice)
        ' Build package
        sArguments = Csta.csPack(161, sCsta & sArguments)
        ' Send data
        S5Send(sArguments)

        ' The device state is posted later by ProcessResponse's SNAPSHOT or FAILURE branch.
        Return New UCClient.dbResult("PENDING")

ErrorExit:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ Snapshot")
        Resume Next
    End Function

    ''' <summary>
    ''' Stops monitoring by finding the monitor id whose device matches (the first match wins),
    ''' removing it from Monitors, and sending operation 73 with that id. Events still arriving for
    ''' that id are no longer attributed to the device.
    ''' </summary>
    Public Function Unmonitor(sDevice As String, sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Unmonitor
        On Error GoTo ErrorHandler

        Dim MyId As Long = -1

        SyncLock Monitors
            For Each kvPair In Monitors
                If kvPair.Value = sDevice Then
                    MyId = kvPair.Key
                    Exit For
                End If
            Next

            ' Runs even when no match was found; removing -1 then does nothing unless -1 is a key.
            Monitors.Remove(MyId)
        End SyncLock

        ' An unmonitored device gets NODESTINATION and no message is sent.
        If MyId = -1 Then Return New UCClient.dbResult("FAILURE", "NODESTINATION")

        Dim sCsta As String = Csta.csPack(2, NextInvokeId("Unmonitor:" & sDevice)) & Csta.csPack(2, 73)

        ' The monitor id is packed under 85; the third argument 4 is passed through to csPack as
        ' is.
        Dim sArguments As String = Csta.csPack(85, MyId, 4)

        sArguments = Csta.csPack(161, sCsta & sArguments)

        S5Send(sArguments)

        Return New UCClient.dbResult("PENDING")
ErrorExit:
        Exit Function

ErrorHandler:
        DealError(Err.Description & " @ Unmonitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Translates one host connection command into a switch message and returns PENDING; RESET is
    ''' handled locally. Connection ids arrive as "device-handle", the form ProcessCsta creates, and
    ''' each leg is referenced by csPack 130 with the handle (third argument 6) followed by 128 with
    ''' the device, usually wrapped in 107. Commands that match no case also end at ErrorExit and
    ''' return PENDING with nothing sent.
    ''' </summary>
    Public Function ConnectionCommand(Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.ConnectionCommand
        On Error GoTo ErrorHandler

        ' Keeps only 0-9, * and #; for example "+1 (555) 010-2000" becomes "15550102000".
        Dim sDestination As String = DigitsOnly(Packet.Value("Destination"))

        ' The request id is reduced to its digits too, so "Req-12" is stored as "12" and an id
        ' with no digits counts as absent.
        Dim sId As String = DigitsOnly(Packet.Value("RequestId"))

        Dim pConnection As Long
        Dim sConnection As String
        Dim pConsultationConnection As Long
        Dim sConsultationConnection As String

        Dim sConnState As String

        Dim sCsta As String
        Dim sArguments As String
        Dim csDevice As String

        ' Break apart true connection id
        sConnection = Packet.Value("Connection", "")
        ' Handle part after the first dash: "2001-57" gives 57. With no dash, InStr returns one
        ' past the end, Mid returns "" and Val gives 0.
        pConnection = Val(Mid(sConnection, InStr(sConnection & "-", "-") + 1))
        ' Device part before the first dash: "2001-57" gives "2001"; an id with no dash is kept
        ' whole.
        sConnection = Left(sConnection, InStr(sConnection & "-", "-") - 1)

        ' Break apart true consultation connection id
        sConsultationConnection = Packet.Value("Consultation", "")
        ' The consultation leg is split the same way; an absent value yields handle 0 and an empty
        ' device.
        pConsultationConnection = Val(Mid(sConsultationConnection, InStr(sConsultationConnection & "-", "-") + 1))
        sConsultationConnection = Left(sConsultationConnection, InStr(sConsultationConnection & "-", "-") - 1)

        ' Process request
        Select Case UCase(Packet.Value("Command"))
            Case "RESET"
                ' Sends nothing: connection id "*" makes PostConnectionEvent clear every tracked
                ' leg of this device, or of all devices when Device is "*".
                PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED")
                Return New UCClient.dbResult("PENDING")
            ' Operation value 2 on the primary leg.
            Case "ANSWER"
                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId)) & Csta.csPack(2, 2)

                ' Build argument
                csDevice = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                sArguments = Csta.csPack(107, csDevice)

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            ' Operation 6; the consultation leg is packed first, then the primary, both inside
            ' 162.
            Case "CONFERENCECOMPLETE"
                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId)) & Csta.csPack(2, 6)

                ' Build argument
                sConnState = Csta.csPack(130, pConsultationConnection, 6) & Csta.csPack(128, sConsultationConnection)

                csDevice = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                sArguments = Csta.csPack(107, sConnState) & Csta.csPack(107, csDevice)

                sArguments = Csta.csPack(162, sArguments)

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            ' Operation 8 with the destination under 98 and 128; the argument block is wrapped in
            ' 160 and then 48.
            Case "DEFLECT"
                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId)) & Csta.csPack(2, 8)

                ' Build argument
                csDevice = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                sArguments = Csta.csPack(107, csDevice) & Csta.csPack(98, Csta.csPack(128, sDestination))

                sArguments = Csta.csPack(48, Csta.csPack(160, sArguments))

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)
                Return New UCClient.dbResult("PENDING")

            Case "HANGUP"
                ' With no host id, "HANGUP:<connection>" is registered so a failed reply still
                ' clears the leg: ProcessResponse takes "2001" before the dash as the device and
                ' posts CLEARED for "2001-57".
                If Len(sId) = 0 Then sId = "HANGUP:" & Packet.Value("Connection")

                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId)) & Csta.csPack(2, 5)

                ' Build argument
                csDevice = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                sArguments = Csta.csPack(107, csDevice)

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            ' Operation 9; the single leg is wrapped in 107 and then 48.
            Case "HOLD"

                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId)) & Csta.csPack(2, 9)

                ' Send argument
                csDevice = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                sArguments = Csta.csPack(48, Csta.csPack(107, csDevice))

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            ' FEATURE is sent exactly like MAKECALL: operation 10 from Device to the digits-only
            ' Destination.
            Case "MAKECALL", "FEATURE"

                ' With no host id, "MakeCall:<device>" lets a failed reply post a FAILED leg
                ' followed by a delayed CLEARED for "<device>-Failed".
                If Len(sId) = 0 Then sId = "MakeCall:" & Packet.Value("Device")


                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId)) & Csta.csPack(2, 10)

                ' Send argument
                sConnState = Csta.csPack(128, Packet.Value("Device"))

                csDevice = Csta.csPack(128, sDestination)

                csDevice = Csta.csPack(98, csDevice)

                sArguments = Csta.csPack(48, sConnState & csDevice)

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            ' Refused without sending anything.
            Case "PICKUP"
                Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")

            ' Operation 13 with the primary leg first, the reverse order of CONFERENCECOMPLETE.
            Case "TRANSFERCANCEL"
                ' Consult has not completed (Single Step)
                If pConnection = pConsultationConnection Then
                    ' When both handles are equal (including both absent, 0 = 0), the command is
                    ' rewritten to Unhold in the caller's own packet and run again through this
                    ' method.
                    Packet.Value("Command") = "Unhold"
                    Return ConnectionCommand(Packet)
                End If

                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId)) & Csta.csPack(2, 13)

                ' Get connections joined
                sConnState = Csta.csPack(130, pConsultationConnection, 6) & Csta.csPack(128, sConsultationConnection)

                csDevice = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                sArguments = Csta.csPack(107, csDevice) & Csta.csPack(107, sConnState)

                sArguments = Csta.csPack(162, sArguments)

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            ' Operation 7: the held leg plus the new destination, wrapped in 48.
            Case "SETUPTRANSFER"
                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId)) & Csta.csPack(2, 7)

                ' Build argument
                csDevice = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                sArguments = Csta.csPack(107, csDevice) & Csta.csPack(98, Csta.csPack(128, sDestination))

                sArguments = Csta.csPack(48, sArguments)

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            ' Operation 274 carrying the device under 128 and the free text under 4, wrapped in
            ' 48.
            Case "SENDMESSAGE"
                ' <Request RequestId="1" Object="Connection1" Command="SendMessage" Type="DeviceMang" Text="LoadCall:CALL_ROUTING"/>

                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId)) & Csta.csPack(2, 274)

                ' Build argument
                csDevice = Csta.csPack(128, Packet.Value("Device")) & Csta.csPack(4, Packet.Value("Text"))

                sArguments = Csta.csPack(48, csDevice)

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            ' Uses the fixed invoke value 1 and registers nothing in Requests, and so do the two
            ' TRANSFER cases that follow.
            Case "SENDDTMF"

                ' Build invoke part
                sCsta = Csta.csPack(2, 1) & Csta.csPack(2, 19)

                ' Get connections joined
                csDevice = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                ' The digits are sent as typed in the DTMF value, not passed through DigitsOnly.
                sArguments = Csta.csPack(107, csDevice) & Csta.csPack(22, Packet.Value("DTMF"))

                sArguments = Csta.csPack(48, sArguments)

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            ' Operation 50: the leg plus the digits-only destination, with no 98 wrapper unlike
            ' DEFLECT and SETUPTRANSFER.
            Case "TRANSFERBLIND"
                ' Build invoke part
                sCsta = Csta.csPack(2, 1) & Csta.csPack(2, 50)

                ' Build argument
                csDevice = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                sArguments = Csta.csPack(107, csDevice) & Csta.csPack(128, sDestination)

                sArguments = Csta.csPack(48, sArguments)

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            Case "TRANSFERVM"
                ' Build invoke part
                sCsta = Csta.csPack(2, 1) & Csta.csPack(2, 50)

                ' Build argument
                csDevice = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                ' Same as TRANSFERBLIND except "*87" is put before the destination, e.g. "2005" is
                ' sent as "*872005".
                sArguments = Csta.csPack(107, csDevice) & Csta.csPack(128, "*87" & sDestination)

                sArguments = Csta.csPack(48, sArguments)

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            ' Operation 16 with the primary leg first and then the consultation leg, inside 162.
            Case "TRANSFERCOMPLETE"
                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId)) & Csta.csPack(2, 16)

                ' Get connections joined
                sConnState = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                csDevice = Csta.csPack(130, pConsultationConnection, 6) & Csta.csPack(128, sConsultationConnection)

                sArguments = Csta.csPack(107, sConnState) & Csta.csPack(107, csDevice)

                sArguments = Csta.csPack(162, sArguments)


                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

            ' Operation 14 on the single leg; this is also the target of TRANSFERCANCEL's
            ' shortcut.
            Case "UNHOLD"
                ' Build invoke part
                sCsta = Csta.csPack(2, NextInvokeId(sId)) & Csta.csPack(2, 14)

                ' Build argument
                csDevice = Csta.csPack(130, pConnection, 6) & Csta.csPack(128, sConnection)

                sArguments = Csta.csPack(107, csDevice)

                sCsta = Csta.csPack(161, sCsta & sArguments)

                S5Send(sCsta)

                Return New UCClient.dbResult("PENDING")

        End Select

ErrorExit:
        ' Reached when no case matched or after an error, so callers see PENDING.
        Return New UCClient.dbResult("PENDING")

ErrorHandler:
        DealError(Err.Description & " @ ConnectionCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Turns the session's connection notifications into equipment information and state events;
    ''' other session events are ignored.
    ''' </summary>
    Private Sub m_Session_AsyncEvent(sEventCategory As String, sEvent As String, xPacket As UCClient.dbPacket) _
        Handles m_Session.AsyncEvent
        On Error GoTo ErrorHandler

        Select Case UCase(sEvent)
            ' Compared case-insensitively through UCase above.
            Case "CONNECTED"
                PostEquipmentInformation("Connected")
                PostEquipmentState("CONNECTED")
            Case "CONNECTIONFAILED"
                PostEquipmentInformation("Connection failed")
                PostEquipmentState("DISCONNECTED")
            Case "DISCONNECTED"
                PostEquipmentInformation("Disconnected")
                PostEquipmentState("DISCONNECTED")
        End Select

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ m_Session_AsyncEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Replies from the session's own request mechanism are ignored; switch replies come through
    ''' AsyncData instead.
    ''' </summary>
    Private Sub m_Session_AsyncResponse(sRequestId As String, xResult As UCClient.dbResult) Handles m_Session.AsyncResponse
        On Error GoTo ErrorHandler

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ m_Session_AsyncResponse")
        Resume Next
    End Sub

    ''' <summary>
    ''' Appends received bytes to m_Buffer and cuts out complete frames. Each frame has a two-byte
    ''' header whose first byte's low four bits and second byte give the body length: header 0x01
    ''' 0x2C means (1 And 15)*256 + 44 = 300 bytes. Up to 500 frames are handled per call; an
    ''' incomplete tail waits for the next call.
    ''' </summary>
    Private Sub m_Session_AsyncData(Bytes() As Byte) Handles m_Session.AsyncData
        On Error GoTo ErrorHandler

        Dim i As Integer
        Dim SaveBuf() As Byte
        Dim Packet() As Byte

        Dim sCsta As String = ""

        ' Add received chars to buffer
        ReDim Preserve m_Buffer(UBound(Bytes) + m_BufferLen)
        Bytes.CopyTo(m_Buffer, m_BufferLen)
        m_BufferLen += Bytes.Length

        ' Caps the work done per callback; anything left after 500 frames stays buffered.
        For i = 1 To 500

            ' Exit when buffer empties or message is incomplete
            If m_Buffer(0) > 15 Then
                ' A first byte above 15 cannot start a header, so all buffered data is discarded.
                ReDim m_Buffer(0)
                Return
            End If
            ' For this case, if no packet size, no packet
            If m_BufferLen <= 2 Then Return

            ' Identify length of packet
            Dim PacketLen As Integer = (m_Buffer(0) And 15) * 256 + m_Buffer(1)
            ' Has no effect; the frame length is left as read from the header.
            If m_BufferLen - 2 < PacketLen Then
                PacketLen = PacketLen
            End If

            ' Isolate packet and resize remaining bytes to buffer
            ReDim Packet(0 To PacketLen - 1)
            ' Copies the body only; the two header bytes are skipped.
            System.Array.Copy(m_Buffer, 2, Packet, 0, Math.Min(m_Buffer.Length - 2, PacketLen))

            ' If insufficient buffer for next packet
            If m_BufferLen - PacketLen - 2 < 0 Then Return

            ' Process all but last portion of the buffer
            If m_BufferLen <= 0 Or PacketLen = 0 Then
                ' A zero-length header resets the buffer, dropping any bytes after it.
                ReDim SaveBuf(0)
                m_BufferLen = 0
            Else
                ' Remaining bytes move to the front: 310 buffered with a 300-byte body leaves 310
                ' - 302 = 8 bytes, copied from index 302.
                m_BufferLen -= PacketLen + 2
                ' One spare element is kept so m_Buffer(0) can always be read on the next pass.
                ReDim SaveBuf(0 To Math.Max(0, m_BufferLen))
                System.Array.Copy(m_Buffer, PacketLen + 2, SaveBuf, 0, m_BufferLen)

            End If

            ' Fix buffer
            m_Buffer = SaveBuf

            ' Deal with packet
            CstaReceived(Packet)
        Next

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ m_Session_AsyncData")
        Resume Next
    End Sub


    ''' <summary>
    ''' Frames one outgoing message with a two-byte length header, high part first: 300 characters
    ''' give ChrW(1) &amp; ChrW(44). Every sender in this class goes through here.
    ''' </summary>
    Public Sub S5Send(s7 As String)
        On Error GoTo ErrorHandler

        Dim iLen As Integer = Len(s7)
        s7 = ChrW(Int(iLen / 256)) _
           & ChrW(iLen Mod 256) _
           & s7

        SyncLock mrSend
            If m_Debug > 2 Then DiagnosticsOutput("DataOut", GetHex(s7), "", "")

            ' Header and body go out in one Send call inside the lock, so trace order matches send
            ' order.
            m_Session.Send(s7)
        End SyncLock

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ S5Send")
        Resume Next
    End Sub

    ''' <summary>
    ''' Turns one frame body into a parsed packet and processes it under EventSynch. The first byte
    ''' selects the service type for Csta.ParseCsta.
    ''' </summary>
    Public Sub CstaReceived(Bytes() As Byte)
        On Error GoTo ErrorHandler

        Dim iService As Integer
        Dim Packet As UCClient.dbPacket
        Dim sCsta As New System.Text.StringBuilder  ' Avoid underlying multi-byte characters from becoming single

        ' Zero-length frames from the receive loop stop here.
        If Bytes.Length = 0 Then Exit Sub

        If m_Debug > 2 Then DiagnosticsOutput("DataIn", GetHex(Bytes, 0, 0), "", "")

        For i As Integer = 0 To Bytes.Length - 1
            ' ChrW keeps each byte as one character with the same code (0-255), so multi-byte
            ' sequences are not merged before parsing.
            sCsta.Append(ChrW(Bytes(i)))
        Next i

        ' Process type code
        iService = Bytes(0)

        ' Trace level above 1 dumps the parsed packet; above 2 the raw hex was already written.
        Packet = Csta.ParseCsta(iService, sCsta.ToString)
        If m_Debug > 1 Then DiagnosticsOutput("PacketIn", Packet.DebugOutput(""), "", "")

        SyncLock EventSynch
            ProcessCsta(Packet)
        End SyncLock

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  Bytes")
        Resume Next
    End Sub

    ''' <summary>
    ''' Maps one parsed switch packet to host events. It cleans the caller and called numbers, turns
    ''' the monitor id into a device through Monitors, and then either handles the event fully
    ''' (responses, login, directory, transfers) or falls through to a generic step that posts a
    ''' connection event "device-connid" or a device update.
    ''' </summary>
    Public Sub ProcessCsta(Packet As UCClient.dbPacket)
        On Error GoTo ErrorHandler

        Dim Accepted As Boolean
        Dim iMon As Long
        Dim sConnId As String
        Dim sMon As String
        Dim sEvent As String
        Dim sCallerTel As String
        Dim sDevice As String

        Dim vValues As New UCClient.dbPacket("Packet")

        ' Set by cases that must be posted even when SubjectTel names another device.
        Accepted = False

        ' Retrieve tags
        sConnId = Packet.Value("ConnectionId")
        sMon = ""
        sEvent = UCase(Packet.Value("Event"))
        sCallerTel = Packet.Value("CallerTel")

        ' Pre-process
        ' Remove Trunk Access in Tel
        If m_RemoveTrunkIn Then
            If Len(m_Trunk) > 0 Then
                ' With m_Trunk "9", caller "95551234" becomes "5551234"; numbers without the
                ' prefix are kept.
                If Left(sCallerTel, Len(m_Trunk)) = m_Trunk Then sCallerTel = Mid(sCallerTel, Len(m_Trunk) + 1)
            End If
        End If
        ' Any caller value containing "anonymous" is posted as empty.
        If InStr(sCallerTel, "anonymous") > 0 Then sCallerTel = ""
        vValues.Value("CallerTel") = sCallerTel

        ' The same variable is reused for the called number.
        sCallerTel = Packet.Value("CalledTel")

        ' Remove Trunk Access out Tel if outbound line is present
        If sEvent = "DIALING" Then
            If Len(m_Trunk) > 0 Then
                If Left(sCallerTel, Len(m_Trunk)) = m_Trunk Then sCallerTel = Mid(sCallerTel, Len(m_Trunk) + 1)
            End If
        End If

        vValues.Value("CalledTel") = sCallerTel

        ' Set monitor ID to some logical value
        iMon = Packet.Value("Monitor", -1)
        ' The all-ones 32-bit value is folded into -1, the same "no monitor" value as the default.
        If iMon = 4294967295 Then iMon = -1

        ' Retrieve monitor ID
        SyncLock Monitors
            ' sMon stays empty for unknown monitor ids, which blocks the connection and device
            ' steps below.
            If Monitors.ContainsKey(iMon) Then sMon = Monitors.Item(iMon)
        End SyncLock

        ' Deal with event based on type received
        Select Case sEvent
            Case "RESPONSE"
                ' After the reply is handled, the packet still goes through the generic steps
                ' below.
                ProcessResponse(Packet)
            Case "SYSTEMLOGIN"
                PostEquipmentInformation("Connected")
                PostEquipmentState("CONNECTED")
                ' Login and logout end processing here; they never reach the connection logic.
                Exit Sub
            Case "SYSTEMLOGOUT"
                PostEquipmentInformation("Disconnected")
                PostEquipmentState("DISCONNECTED")
                PostEquipmentEvent("Update", vValues)
                Exit Sub
            Case "DIRECTORY"
                ' The Directory value is read by fixed character offsets in ProcessDirectory.
                ProcessDirectory(Packet.Value("Directory"))
            ' Passed on unchanged to the generic step, which still requires a matching SubjectTel.
            Case "CONFERENCED", "CLEARED"
                ' Just bypass
            Case "RINGING"
                ' Look for call alerting
                If UCase(Packet.Value("ConnectionState")) = "CONNECTED" Then
                    ' This is really a ring back so cheat a little
                    sEvent = "RINGBACK"
                    ' Ringing on a leg already in CONNECTED state is posted as RINGBACK and skips
                    ' the SubjectTel check.
                    Accepted = True
                End If
                ' Any cause other than NEWCALL is passed on as the reason.
                If UCase(Packet.Value("Cause")) <> "NEWCALL" Then
                    vValues.Value("Reason") = Packet.Value("Cause")
                    vValues.Value("ReasonDevice") = vValues.Value("RedirectingTel")
                End If

            Case "DIVERTED"
                ' A diverted call is cleared from this device and skips the SubjectTel check.
                sEvent = "CLEARED"
                Accepted = True

            Case "CONNECTED"
                ' Just pass it through
                Accepted = True
                ' Trace of the monitored device and the full packet for connected events.
                DiagnosticsOutput("1", sMon, Packet.DebugOutput(""), "")

            Case "DISCONNECTED"
                ' Just pass it through
                Accepted = True

            Case "HELD"

            Case "NETWORK"
                ' Tag network params for this connection
                Packet.Value("SubjectTel") = sMon

            Case "DIALING"

            Case "QUEUED"
                ' Queued calls are shown as ringing with cause "Queued".
                sEvent = "RINGING"
                vValues.Value("Cause") = "Queued"
            Case "RETRIEVED"
                ' Retrieved calls are shown as connected with cause "Retrieved".
                sEvent = "CONNECTED"
                vValues.Value("Cause") = "Retrieved"

            Case "DIALTONE"

            ' Handles all three parties of a transfer and always returns from inside this case.
            Case "TRANSFERRED"
                ' Singlestep Transfer?
                If Packet.Value("Cause") = "SingleStepTransfer" Then
                    ' Sort aside the connection destinations
                    If Packet.HasSubPacket("SubjectTel2") = False Then
                        ' For a single-step transfer with no second subject, the subject moves to
                        ' SubjectTel2 and the connected party becomes SubjectTel, so the branches
                        ' below apply.
                        Packet.Value("SubjectTel2") = Packet.Value("SubjectTel")
                        Packet.Value("SubjectTel") = Packet.Value("ConnectionTel")
                    End If
                End If

                ' The "x" default keeps an empty sMon from matching a missing SubjectTel.
                If sMon = Packet.Value("SubjectTel", "x") Then

                    vValues.Value("Call") = Packet.Value("ConnectionId")

                    ' The transferring device loses both legs: the ConnectionId2 leg (its event
                    ' carrying Call) and the current leg.
                    PostConnectionEvent(sMon, sMon & "-" & Packet.Value("ConnectionId2"), "CLEARED", vValues)
                    PostConnectionEvent(sMon, sMon & "-" & sConnId, "CLEARED")
                    Exit Sub

                ElseIf sMon = Packet.Value("SubjectTel2", "x") Then
                    vValues.Value("Call") = sConnId

                    PostConnectionEvent(sMon, sMon & "-" & sConnId, "CLEARED")
                    sEvent = UCase(Packet.Value("ConnectionState", "CONNECTED"))

                    vValues.Value("Call") = Packet.Value("Calls.ConnectionId")
                    vValues.Value("CallerTel") = Packet.Value("Calls.Tel")
                    vValues.Value("CalledTel") = Packet.Value("Calls.Tel2")

                    PostConnectionEvent(sMon, sMon & "-" & Packet.Value("Calls.ConnectionId"), sEvent, vValues)
                    Exit Sub

                Else
                    ' Any other monitored party: the Calls leg is posted CONNECTED with
                    ' PreviousConnection set, so PostConnectionEvent renames the existing slot
                    ' instead of creating a new one.
                    vValues.Value("Call") = Packet.Value("Calls.ConnectionId")
                    vValues.Value("PreviousConnection") = sMon & "-" & sConnId


                    PostConnectionEvent(sMon, sMon & "-" & Packet.Value("Calls.ConnectionId"), "CONNECTED", vValues)
                    Exit Sub

                End If

            Case "CALLINFO"
                ' Call information packets produce no event.
                Exit Sub

        End Select

        ' Look for extension activity
        If sMon <> Packet.Value("SubjectTel", sMon) And Accepted = False Then Exit Sub

        ' For example sMon "2001", ConnectionId "57" and event CONNECTED post leg "2001-57", the
        ' id form ConnectionCommand splits back apart.
        If Len(sMon) > 0 And Len(sConnId) > 0 And Len(sEvent) > 0 Then
            vValues.Value("Call") = sConnId
            DiagnosticsOutput("2", sMon, sMon & "-" & sConnId, sEvent)
            PostConnectionEvent(sMon, sMon & "-" & sConnId, sEvent, vValues)
            Exit Sub
        End If
        ' Look for device activity
        If Len(sMon) > 0 Then
            ' Matches on the packet's original event name, not on sEvent after the remapping
            ' above.
            Select Case UCase(Packet.Value("Event"))
                Case "DND" ' Do not disturb
                    PostDeviceEvent("Update", sMon, New UCClient.dbValues(
                               "DndState=" & UCase(Packet.Value("State"))))
                Case "MESSAGE" ' Message
                    PostDeviceEvent("Update", sMon, New UCClient.dbValues(
                               "MessageState=" & UCase(Packet.Value("State"))))
                Case "FORWARD" ' Call Forwarding
                    ' A missing Cause counts as "ALL"; forwarding changes for other causes are
                    ' ignored.
                    If UCase(Packet.Value("Cause", "ALL")) = "ACTIVEMONITOR" Or
                       UCase(Packet.Value("Cause", "ALL")) = "ALL" Then
                        ' Forwarding on is reported as the destination number, forwarding off as
                        ' "OFF".
                        If Len(Packet.Value("ForwardTo")) > 0 Then
                            PostDeviceEvent("Update", sMon, New UCClient.dbValues(
                                       "ForwardState=" & Packet.Value("ForwardTo")))
                        Else
                            PostDeviceEvent("Update", sMon, New UCClient.dbValues(
                                       "ForwardState=OFF"))
                        End If
                    End If
                Case "INSERVICE" ' Inservice
                    PostDeviceEvent("Update", sMon, New UCClient.dbValues(
                               "State=ONLINE"))
                Case "OUTSERVICE" ' Out of service
                    PostDeviceEvent("Update", sMon, New UCClient.dbValues(
                               "State=OFFLINE"))
                    ' Special handler
                Case "AGENTSTATE"
                    ' Agent state goes to the device named by the Agent field, not to the
                    ' monitored device.
                    sDevice = Packet.Value("Agent")
                    vValues.Value("AgentState") = Packet.Value("State")
                    PostDeviceEvent("Update", sDevice, vValues)
                Case Else

            End Select
            Exit Sub
        End If

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  ProcessCsta")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reads the directory reply by fixed character positions, one character per byte. The entry
    ''' count is the big-endian pair at characters 9 and 10; entries start at character 11 and take
    ''' 66 characters each. The list is posted as one Directory equipment event.
    ''' </summary>
    Public Sub ProcessDirectory(sDir As String)
        On Error GoTo ErrorHandler

        Dim lPtr As Integer, lPtr2 As Integer
        Dim lNumberOfEntries As Integer

        lPtr2 = AscW(Mid(sDir, 5, 1)) * 256 + AscW(Mid(sDir, 6, 1))
        lPtr = AscW(Mid(sDir, 7, 1)) * 256 + AscW(Mid(sDir, 8, 1))

        ' For example characters 0 and 3 give 0 * 256 + 3 = 3 entries.
        lNumberOfEntries = AscW(Mid(sDir, 9, 1)) * 256 + AscW(Mid(sDir, 10, 1))
        ' Whatever was read from positions 7-8, entries are always read from character 11.
        lPtr = 11

        Dim vDir As New UCClient.dbPacket("Directory")
        Dim Ext As UCClient.dbPacket
        Dim vExtensions As UCClient.dbPacket = vDir.SubPacket("Extensions", True)

        Dim sName As String
        Dim sNameBytes() As Byte

        For p = 1 To lNumberOfEntries
            ' Stops early when the text is shorter than the count promises.
            If lPtr > Len(sDir) Then Exit For

            Ext = New UCClient.dbPacket("Extension")
            ' Short name in the first 20 characters of the entry.
            Ext.Value("ShortName") = ZTrim(Mid(sDir, lPtr, 20))

            ' Long name in 40 characters starting 22 characters into the entry; the second entry
            ' starts at 77, so its name is read from 99.
            sName = ZTrim(Mid(sDir, lPtr + 22, 40))

            ' The characters go back to bytes through the default encoding, and those bytes are
            ' then read as UTF-8.
            sNameBytes = System.Text.Encoding.Default.GetBytes(sName)
            sNameBytes = System.Text.Encoding.Convert(System.Text.Encoding.UTF8, System.Text.Encoding.Unicode, sNameBytes)
            Ext.Value("Name") = System.Text.Encoding.Unicode.GetString(sNameBytes)


            vExtensions.Append(Ext)

            ' Moves to the next fixed-size entry.
            lPtr = lPtr + 66
        Next

        PostEquipmentEvent("Directory", vDir)

ErrorExit:
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  ProcessResponse")
        Resume Next
    End Sub

    ''' <summary>
    ''' Matches a switch reply to its request through Requests and posts the resulting events. The
    ''' stored text is split at the first colon: "Monitor:2001" gives request "Monitor" and device
    ''' "2001", and a bare host id such as "12" gives request "12" and an empty device. The branch
    ''' is chosen by the reply's Function, or by Outcome when Function is absent.
    ''' </summary>
    Public Sub ProcessResponse(Packet As UCClient.dbPacket)
        On Error GoTo ErrorHandler

        Dim vValues As UCClient.dbPacket
        Dim iMon As Long
        Dim sRequest As String = ""
        Dim sDevice As String
        Dim sId As Long = Packet.Value("InvokeId")

        SyncLock Requests
            ' Each entry is used once; a second reply with the same invoke id is ignored.
            If Requests.ContainsKey(sId) Then
                sRequest = Requests.Item(sId)
                Requests.Remove(sId)
            End If
        End SyncLock

        ' Replies to sends that registered nothing (directory, DTMF, blind transfer) stop here.
        If Len(sRequest) = 0 Then Exit Sub

        sDevice = Mid(sRequest, InStr(sRequest & ":", ":") + 1)
        sRequest = Left(sRequest, InStr(sRequest & ":", ":") - 1)

        Select Case UCase(Packet.Value("Function", Packet.Value("Outcome")))
            Case "FAILURE"
                Select Case UCase(sRequest)
                    Case "MAKECALL"
                        ' A failed call posts a FAILED leg "<device>-Failed" and then a CLEARED
                        ' for it, which RaiseDelayEvent holds back for 1500 ms.
                        vValues = New UCClient.dbPacket("Packet", "CallerTel=" & sDevice)
                        PostConnectionEvent(sDevice, sDevice & "-Failed", "FAILED", vValues)
                        vValues = New UCClient.dbPacket("Packet", "Delay=1500")
                        PostConnectionEvent(sDevice, sDevice & "-Failed", "CLEARED", vValues)
                    Case "MONITOR"
                        PostEquipmentInformation("Monitor failed: " & sDevice)
                        ' A monitor that the switch refused marks the device MISSING.
                        PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=MISSING"))

                    Case "SNAPSHOT"
                        PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=MISSING"))
                    Case "HANGUP"
                        ' The leg id, e.g. "2001-57", is cleared locally for device "2001".
                        PostConnectionEvent(Left(sDevice, InStr(sDevice & "-", "-") - 1), sDevice, "CLEARED")
                End Select
            Case "MONITORSTART"
                If UCase(Packet.Value("Outcome")) = "SUCCESS" Then
                    PostEquipmentInformation("Monitor success: " & sDevice)
                    iMon = Packet.Value("Monitor", -1)
                    ' A success reply without a monitor id does not create an entry.
                    If iMon = -1 Then Exit Sub

                    ' Unmark as we have already updated it
                    SyncLock Monitors
                        ' A reused monitor id is remapped to the newest device.
                        If Monitors.ContainsKey(iMon) Then Monitors.Remove(iMon)
                        Monitors.Add(iMon, sDevice)
                    End SyncLock

                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=ONLINE"))
                Else
                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                End If

            ' Removes the id named in the reply and reports the device from the request text
            ' offline.
            Case "MONITORSTOP"
                iMon = Packet.Value("Monitor", -1)
                If iMon = -1 Then Exit Sub

                SyncLock Monitors
                    If Monitors.ContainsKey(iMon) Then
                        Monitors.Remove(iMon)
                    End If
                End SyncLock

                PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))

            Case "SNAPSHOT"
                ' An empty connection id means no call is present on the device.
                If Len(Packet.Value("ConnectionId")) = 0 Then
                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=ONHOOK"))
                Else
                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFHOOK,Connection=" &
                                                                             sDevice & "-" &
                                                                             Packet.Value("ConnectionId")))
                End If

        End Select

ErrorExit:
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  ProcessResponse")
        Resume Next
    End Sub

    ''' <summary>
    ''' Hands out invoke ids 2 to 999 and then wraps back to 1, and optionally records the request
    ''' text under that id for ProcessResponse. The Static counter keeps its value between calls on
    ''' this instance.
    ''' </summary>
    Public Function NextInvokeId(Optional sRequestId As String = "") As Integer
        On Error GoTo ErrorHandler

        ' Generate service id
        Static InvokeD As Integer = 1

        InvokeD += 1
        ' Ids repeat every 999 requests; a reply that never arrives leaves its entry in Requests.
        If InvokeD > 999 Then InvokeD = 1
        If Len(sRequestId) > 0 Then
            SyncLock Requests
                ' If the id still has an entry, Add fails, the handler reports it and the old
                ' entry is kept, but the id is still returned.
                Requests.Add(InvokeD, sRequestId)
            End SyncLock
        End If

        Return InvokeD

ErrorExit:
        Exit Function
ErrorHandler:
        DealError(Err.Description & "  @  NextInvokeId")
        Resume Next
    End Function

    ' Optional routine to handle any agent related commands
    Public Function AgentCommand(Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.AgentCommand
        ' AGENTLOGIN and AGENTLOGOUT are accepted without sending anything and return PENDING
        ' through ErrorExit; every other command gets COMMANDNOTSUPPORTED.
        On Error GoTo ErrorHandler

        Dim sDevice As String = Packet.Value("Device")
        Dim sAgent As String = Packet.Value("Agent")
        Dim sDest As String = Packet.Value("AcdGroup")
        Dim sId As String = Packet.Value("RequestId", "")

        Dim vValue As New UCClient.dbPacket

        Select Case UCase(Packet.Value("Command"))
            Case "AGENTLOGIN"

            Case "AGENTLOGOUT"

            Case Else
                Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")

        End Select

ErrorExit:
        Return New UCClient.dbResult("PENDING")

ErrorHandler:
        DealError(Err.Description & " @ AgentCommand")
        Resume Next
    End Function

    ' Post an equipment event on the interface
    Public Event EquipmentEvent(Values As UCClient.dbPacket) Implements UCClient.Interfaces.IEquipment.EquipmentEvent
    ''' <summary>
    ''' Posts a text line as an Information event and traces it; DebugOutput itself writes only at
    ''' trace level 3 and above.
    ''' </summary>
    Public Sub PostEquipmentInformation(sText As String)
        On Error GoTo ErrorHandler

        Dim vData As New UCClient.dbPacket
        vData.Value("Values\Text") = sText

        If m_Debug > 0 Then DiagnosticsOutput(sText, "", "", "")
        DebugOutput("All", "Info: " & sText)
        PostEquipmentEvent("Information", vData)

ErrorExit:
        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ PostEquipmentInformation")
        Resume Next
    End Sub
    ''' <summary>
    ''' Like PostEquipmentInformation but as an Error event with Translate set to "1".
    ''' </summary>
    Public Sub PostEquipmentError(sText As String)
        On Error GoTo ErrorHandler

        Dim vData As New UCClient.dbPacket
        vData.Value("Values\Text") = sText
        vData.Value("Translate") = "1"

        DebugOutput("Error", sText)
        PostEquipmentEvent("Error", vData)

ErrorExit:
        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ PostEquipmentError")
        Resume Next
    End Sub
    ''' <summary>
    ''' Reports the link state to the host as an Update event with Values\State.
    ''' </summary>
    Public Sub PostEquipmentState(sState As String)
        On Error GoTo ErrorHandler

        Dim vData As New UCClient.dbPacket
        vData.Value("Values\State") = sState

        DebugOutput("All", "State: " & sState)
        PostEquipmentEvent("Update", vData)

ErrorExit:
        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ PostEquipmentState")
        Resume Next
    End Sub
    ''' <summary>
    ''' Stamps a copy of the caller's packet with the event number, event name and entity, then
    ''' raises it on a pool thread, so the caller returns before handlers run and events queued
    ''' close together may be raised in a different order.
    ''' </summary>
    Public Sub PostEquipmentEvent(sEvent As String, Optional Vars As UCClient.dbPacket = Nothing)
        On Error GoTo ErrorHandler

        If Vars Is Nothing Then
            Vars = New UCClient.dbPacket
        Else
            ' Working on a clone leaves the caller's packet without the added fields.
            Vars = Vars.Clone("")
        End If

        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "EQUIPMENT"

        ' Trace equipment event
        DebugOutput("Event", sEvent & ": " & Vars.OuterXml)

        Threading.ThreadPool.QueueUserWorkItem(
            New Threading.WaitCallback(AddressOf RaisePoolEvent), Vars)

ErrorExit:
        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ PostEquipmentEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Raises a device event on a pool thread. Unlike the equipment and connection posts, it writes
    ''' its fields into the caller's own packet; an empty device posts nothing.
    ''' </summary>
    Public Sub PostDeviceEvent(sEvent As String, sDevice As String, Optional Vars As UCClient.dbPacket = Nothing)
        On Error GoTo ErrorHandler


        If Vars Is Nothing Then Vars = New UCClient.dbPacket
        If Len(sDevice) = 0 Then Exit Sub

        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice

        ' Trace device event
        DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)

        Threading.ThreadPool.QueueUserWorkItem(
                    New Threading.WaitCallback(AddressOf RaisePoolEvent), Vars)


ErrorExit:
        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ PostDeviceEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps the Connections table in step with a leg event and posts it to the host. It finds the
    ''' leg by id, renames it when PreviousConnection points to an older id, clears every leg of a
    ''' device when the id is "*", creates legs as needed, merges the new values, and raises a
    ''' Remove, Private or Update event. It calls itself for derived legs, and ProcessCsta,
    ''' ProcessResponse, ConnectionCommand and SendDialedDigit all post through it.
    ''' </summary>
    Public Sub PostConnectionEvent(sDevice As String, ConnId As String, sState As String, Optional Vars As UCClient.dbPacket = Nothing)
        On Error GoTo ErrorHandler

        Dim iConn As Integer
        Dim iFree As Integer
        Dim sDestination As String
        Dim sPreConnId As String
        Dim Conn As Connection

        ' Both the device and the leg id are required; otherwise nothing changes.
        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub

        ' Create new update packet
        If Vars Is Nothing OrElse Not Vars.Valid Then
            Vars = New UCClient.dbPacket
        Else
            Vars = Vars.Clone("")
        End If

        ' Handle various states
        Select Case UCase(sState)
            Case "CLEARED"
                ' A clear is sent to the host as a Remove event.
                Vars.Value("Event") = "Remove"
            Case Else
                If Left(sState, 1) = "_" Then
                    ' A state such as "_HOLDREQ" becomes a Private event with Private\State
                    ' "HOLDREQ".
                    Vars.Value("Event") = "Private"
                    Vars.Value("Private\State") = Mid(sState, 2)
                Else
                    Vars.Value("Event") = "Update"
                    ' UPDATE changes other values but keeps the stored state.
                    If UCase(sState) <> "UPDATE" Then
                        Vars.Value("State") = sState
                    End If
                End If
        End Select

        ' Fill out basic call information
        Vars.Value("Device") = sDevice

        ' Set by ProcessCsta for transfers, for example "2001-57" when leg "2001-60" replaces it.
        sPreConnId = Vars.Value("PreviousConnection")

        ' Connection ID specific
        If Len(ConnId) > 0 Then
            ' 0 means no free slot seen yet, a positive value is the first free slot, and -1 marks
            ' a "*" clear.
            iFree = 0  'No Connection Array Slot Free

            ' look for the connection
            For iConn = 1 To UBound(Connections)
                ' An exact id match ends the search with iConn on that slot.
                If Connections(iConn).Id = ConnId Then
                    ' Found the connection
                    Exit For
                Else
                    ' Look for connection ID update
                    If Len(sPreConnId) > 0 Then

                        ' A slot holding the previous id takes over the new id.
                        If Connections(iConn).Id = sPreConnId Then
                            ' Found it
                        ElseIf Left(sPreConnId, 1) = "#" Then
                            ' "#HELD" as the previous id picks the first slot of this device whose
                            ' state is HELD.
                            If Connections(iConn).Value("Device") = sDevice And
                               Connections(iConn).Value("State") = Mid(sPreConnId, 2) Then
                                ' Found it
                            Else
                                GoTo NextConnection
                            End If
                        Else
                            GoTo NextConnection
                        End If

                        ' Swap source of pre update id
                        Connections(iConn).Value("Id") = ConnId
                        ' The renamed slot is then updated like a matched one.
                        Exit For

                    End If
NextConnection:
                End If

                ' Handle derived leg clear events
                If UCase(sState) = "CLEARED" Then

                    ' A "*" clear posts a separate CLEARED for each live slot of this device, or
                    ' of every device when the device is "*".
                    If ConnId = "*" And Len(Connections(iConn).Id) > 0 Then
                        If sDevice = "*" Or Connections(iConn).Value("Device") = sDevice Then
                            PostConnectionEvent(Connections(iConn).Value("Device"), Connections(iConn).Id, "CLEARED")
                            iFree = -1 ' Just ignore all further criteria, keep reducing active connections
                        End If
                    End If
                End If

                ' The first empty slot is remembered so a new leg can reuse it instead of growing
                ' the array.
                If iFree = 0 AndAlso Len(Connections(iConn).Id) = 0 Then iFree = iConn  ' A  possibility, remember first
            Next

            ' After a "*" clear the per-leg posts already did the work, so no event is posted for
            ' "*" itself.
            If iFree = -1 Then Exit Sub

            ' Is this a create of new connection
            If (iConn > UBound(Connections)) Then

                ' Block creation or forwarding on a "no create" request
                If IsTrue(Vars.Value("_NoCreate")) Then
                    ' "_NoCreate" lets a caller update only legs that already exist.
                    Exit Sub
                End If

                ' Differentiate between updates and creating
                If UCase(sState) = "UPDATE" Then
                    ' An UPDATE for an unknown leg is dropped unless it names a previous
                    ' connection, in which case the leg is created with state CREATED.
                    If Len(sPreConnId) = 0 Then
                        ' No creation from a update with no pre connection
                        Exit Sub
                    Else
                        sState = "CREATED"
                    End If
                End If

                ' Add new connection entry
                If iFree > 0 Then
                    iConn = iFree
                Else
                    'Create queue position for this yet
                    ReDim Preserve Connections(iConn)
                    Connections(iConn) = New Connection
                End If

                ' A new slot records the DynamicId, id, device and start time once.
                Connections(iConn).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(iConn).Value("Id") = ConnId
                Connections(iConn).Value("Start") = Now
                Connections(iConn).Value("Device") = sDevice

                Connections(iConn).Created = Now
            End If
        End If

        ' A HIDDEN leg ignores everything except its clear.
        If sState <> "CLEARED" AndAlso
           Connections(iConn).Value("State") = "HIDDEN" Then Exit Sub

        ' Dialed digits are collected on the slot while the leg is not connected, or always with
        ' Force, and reported later by SendDialedDigit rather than sent now.
        If UCase(sState) = "DIALEDDIGIT" Then
            If IsTrue(Vars.Value("Force")) Or UCase(Connections(iConn).Value("State")) <> "CONNECTED" Then
                ' Retain final state in connection info
                Connections(iConn).Value("DialedDigits") = Connections(iConn).Value("DialedDigits") & Vars.Value("Digit")
                Connections(iConn).Value("_DigitXfer") = "1"
            End If

            ' Asychronously send dialed digit
            System.Threading.ThreadPool.QueueUserWorkItem(
                New Threading.WaitCallback(AddressOf SendDialedDigit), Connections(iConn))

            ' No event is posted for the digit itself.
            Exit Sub
        End If

        ' Look for other connections to deactivate if going active
        Select Case UCase(sState)
            ' ACTIVE is stored as UPDATE; other connected legs of the same device are put into
            ' HELDXFER through recursive calls.
            Case "ACTIVE"
                sState = "UPDATE"

                Vars.Value("State") = sState

                For Each Conn In Connections
                    If Conn Is Nothing Then
                        ' No event
                    ElseIf Conn.Value("Device") = sDevice And
                            Conn.Value("State") = "CONNECTED" And
                            Conn.Id <> ConnId Then
                        ' Attempt to make line active that is already in a call
                        PostConnectionEvent(sDevice, Conn.Id, "HELDXFER")
                    ElseIf Conn.Value("Device") = sDevice And
                            (Conn.Value("State") = "HELD" Or Conn.Value("State") = "HELDXFER") And
                            Conn.Id = ConnId Then

                        ' A held leg being made active is posted as CONNECTED.
                        Vars.Value("State") = "CONNECTED"
                    End If
                Next

            Case "CONNECTED"
                ' Digits collected before connecting, e.g. "2005", replace CalledTel on the
                ' connected event and are then cleared.
                sDestination = Connections(iConn).Value("DialedDigits")
                If Len(sDestination) > 0 Then
                    ' Repair called number from off hook dial transfer
                    Vars.Value("CalledTel") = sDestination
                    Connections(iConn).Value("DialedDigits") = ""
                End If
        End Select

        ' Vars is given the slot's own DynamicId and device and a blank Id before the merge.
        Vars.Value("Id") = ""
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(iConn).Value("DynamicId")
        Connections(iConn).Merge(Vars, False)
        ' A real state is stored on the slot; UPDATE or an empty state instead reports the slot's
        ' current state, so an UPDATE on a HELD leg posts State HELD.
        If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
            Connections(iConn).Value("State") = sState
        Else
            Vars.Value("State") = Connections(iConn).Value("State")
        End If

        ' If we place this after the trace, we still keep info for debugging
        If UCase(sState) = "CLEARED" Then
            ' Deactivate the connection
            Connections(iConn) = New Connection
        ElseIf UCase(sState) = "HIDDEN" Then
            ' A hidden leg is removed from the host's view but keeps its slot, so later events for
            ' it stop at the HIDDEN check.
            Vars.Value("Event") = "Remove"
        End If

        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId

        ' Trace connection update
        If m_Debug > 4 And Not ConnId = "*" Then
            ' Above trace level 4, each leg gets a file named after its id with / : * < > replaced
            ' by "_".
            My.Computer.FileSystem.WriteAllText(m_DebugDir & "Conn" & _
                Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt",
                Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXml & vbCrLf, True)
        End If


        ' Check for dontsend
        If Not IsTrue(Vars.Value("DontSend")) Then
            ' A Delay value in milliseconds, like MakeCall's 1500, sends the event from a pool
            ' thread after sleeping.
            If Val(Vars.Value("Delay")) > 0 Then
                Threading.ThreadPool.QueueUserWorkItem(
                    New Threading.WaitCallback(AddressOf RaiseDelayEvent), Vars)
            Else
                If m_EventPool Then
                    Threading.ThreadPool.QueueUserWorkItem(
                    New Threading.WaitCallback(AddressOf RaisePoolEvent), Vars)
                Else
                    ' Raised on this thread; when called from ProcessCsta, host handlers run while
                    ' EventSynch is held.
                    RaisePoolEvent(Vars)
                End If
            End If
        End If

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ PostConnectionEvent")
        Resume Next

    End Sub

    ''' <summary>
    ''' Finds a tracked leg of a device either by exact id or, with "#STATE", by its state; for
    ''' example ("2001", "#HELD") returns the first HELD leg of "2001". Returns Nothing when nothing
    ''' matches or either argument is empty.
    ''' </summary>
    Public Function GetConnection(sDevice As String, ConnId As String) As Connection
        On Error GoTo ErrorHandler

        Dim iLook As Integer

        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Return Nothing 'Empty

        For iLook = 1 To UBound(Connections)
            If Connections(iLook) Is Nothing Then Continue For

            If Len(Connections(iLook).Id) = 0 Then Continue For
            If Connections(iLook).Value("Device") <> sDevice Then Continue For

            ' Check ID let "#" denote handle on State
            If Left(ConnId, 1) = "#" And Left(sDevice, 1) <> "#" Then
                ' Check state
                If Connections(iLook).Value("State") = Mid(ConnId, 2) Then
                    Return Connections(iLook)
                End If
            Else
                ' Check Id
                If Connections(iLook).Id = ConnId Then
                    Return Connections(iLook)
                End If

            End If
        Next

ErrorExit:
        Return Nothing

ErrorHandler:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function


    ''' <summary>
    ''' Finds a device's leg whose id starts with the given number. Val reads digits only up to the
    ''' first non-digit, so id "57" matches 57 but "2001-57" matches 2001.
    ''' </summary>
    Public Function GetConnection(sDevice As String, hDevice As UInteger) As Connection
        On Error GoTo ErrorHandler

        Dim iLook As Integer

        If Len(sDevice) = 0 OrElse hDevice = 0 Then Return Nothing 'Empty

        For iLook = 1 To UBound(Connections)
            If Connections(iLook) Is Nothing Then Continue For

            If Len(Connections(iLook).Id) = 0 Then Continue For
            If Connections(iLook).Value("Device") <> sDevice Then Continue For

            ' Extract connection handle from ID
            If Val(Connections(iLook).Id & "") = hDevice Then
                Return Connections(iLook)
            End If
        Next

ErrorExit:
        Return Nothing
ErrorHandler:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Pool-thread entry point that raises EquipmentEvent with the queued packet.
    ''' </summary>
    Public Sub RaisePoolEvent(state As Object)
        On Error GoTo ErrorHandler

        Dim Packet As UCClient.dbPacket = DirectCast(state, UCClient.dbPacket)
        RaiseEvent EquipmentEvent(Packet)

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sleeps for the packet's Delay in milliseconds (1500 means 1.5 s) on the pool thread and then
    ''' raises the event.
    ''' </summary>
    Public Sub RaiseDelayEvent(state As Object)
        On Error GoTo ErrorHandler

        Dim Vars As UCClient.dbPacket = DirectCast(state, UCClient.dbPacket)

        Threading.Thread.Sleep(Vars.Value("Delay"))

        RaiseEvent EquipmentEvent(Vars)

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  RaiseDelayEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sleeps for the packet's Delay in milliseconds and then runs ConnectionCommand on the pool
    ''' thread; its returned result is discarded.
    ''' </summary>
    Public Sub RaiseDelayCommand(state As Object)
        On Error GoTo ErrorHandler

        Dim Packet As UCClient.dbPacket = DirectCast(state, UCClient.dbPacket)

        Threading.Thread.Sleep(Packet.Value("Delay"))

        ConnectionCommand(Packet)

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  RaiseDelayCommand")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reports dialed digits once dialing pauses. Each digit queues one call; each call waits 3 s
    ''' and posts only if the digit string has not grown in the meantime. Digits "2", "20", "200" a
    ''' second apart leave only the last call to post CalledTel "200", three seconds after the last
    ''' digit.
    ''' </summary>
    Public Sub SendDialedDigit(state As Object)
        On Error GoTo ErrorHandler

        Dim Conn As Connection = DirectCast(state, Connection)
        Dim TimeOut As Threading.ManualResetEvent
        Dim sDest As String = Conn.Value("DialedDigits")

        If Len(sDest) = 0 Then Exit Sub

        ' Brief wait for modification
        TimeOut = New Threading.ManualResetEvent(False)
        ' Nothing else can signal this local event, so the wait always lasts the full 3000 ms.
        TimeOut.WaitOne(3000, False)

        ' Already connected
        If UCase(Conn.Value("Values\State")) = "CONNECTED" Then Exit Sub

        ' Cleared
        If Len(sDest) <> Len(Conn.Value("DialedDigits")) Then Exit Sub

        ' Posts the leg's current state with CalledTel, through the normal connection path.
        PostConnectionEvent(Conn.Value("Device"), Conn.Id, Conn.Value("State"),
                            New UCClient.dbValues("CalledTel=" & sDest))

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  SendDialedDigit")
        Resume Next
    End Sub


    ''' <summary>
    ''' Keeps digits, * and #. With AllowSpace it also keeps . ( ) + when the next non-space
    ''' character is a digit, and it collapses runs of spaces to one, never at the start. For "(02)
    ''' 555-12" it returns "(02) 55512", or "0255512" without AllowSpace.
    ''' </summary>
    Protected Function DigitsOnly(Txt As String, Optional AllowSpace As Boolean = False) As String
        On Error GoTo ErrorHandler

        Dim Txt2 As String = ""

        Do While Len(Txt) <> 0
            If InStr("0123456789*#", Left(Txt, 1)) Then
                Txt2 = Txt2 & Left(Txt, 1)
            End If

            ' Appending "x" means a symbol at the end of the text is never kept.
            If AllowSpace And InStr(".()+", Left(Txt, 1)) And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then
                Txt2 = Txt2 & Left(Txt, 1)
            End If
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & Txt2, 1) <> " " Then
                Txt2 = Txt2 & " "
            End If

            Txt = Mid(Txt, 2)
        Loop

ErrorExit:
        Return Txt2

ErrorHandler:
        DealError(Err.Description & "  @  basGlobal.DigitsOnly")
        Resume Next
    End Function

    ''' <summary>
    ''' Keeps letters a-z in either case (CompareMethod.Text) and, with AllowSpace, single spaces
    ''' never at the start; "Ab 1c" with AllowSpace gives "Ab c".
    ''' </summary>
    Protected Function AlphaOnly(Txt As String, Optional AllowSpace As Boolean = False) As String
        On Error GoTo ErrorHandler

        Dim Txt2 As String = ""

        Do While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) Then
                Txt2 = Txt2 & Left(Txt, 1)
            End If

            If AllowSpace And Left(Txt, 1) = " " And Right(" " & Txt2, 1) <> " " Then
                Txt2 = Txt2 & " "
            End If

            Txt = Mid(Txt, 2)
        Loop

ErrorExit:
        Return Txt2

ErrorHandler:
        DealError(Err.Description & "  @  basGlobal.AlphaOnly")
        Resume Next
    End Function


    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> ' The host's calls and the event thread's "#Next" share the queue
    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        On Error GoTo ErrorHandler
        ' Monitor devices one batch at a time, "#Next" continues with the queue

        If sDevice = "#Next" Then

            sDevice = Left(MonitorTodo, InStr(MonitorTodo & ";", ";") - 1)
            MonitorTodo = Mid(MonitorTodo, InStr(MonitorTodo & ";", ";") + 1)

            ' An entry without a comma leaves the class empty.
            sClassType = Mid(sDevice, InStr(sDevice & ",", ",") + 1)
            sDevice = Left(sDevice, InStr(sDevice & ",", ",") - 1)

            If Len(sDevice) = 0 Then
                MonitorWait = False
                Return True
            End If
        ElseIf MonitorWait Then
            MonitorTodo = MonitorTodo & sDevice & "," & sClassType & ";"
            Return True
        End If

        ' Reached for the first request and for each popped entry, marking the batch as still
        ' running.
        MonitorWait = True

ErrorExit:
        Return False
ErrorHandler:
        DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
        Resume Next
    End Function

    ''' <summary>
    ''' Snapshot version of MonitorWaitCheck with no class type: False means snapshot the device
    ''' now, True means it was queued or the queue ran out.
    ''' </summary>
    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
        On Error GoTo ErrorHandler
        ' Snapshot devices one batch at a time, "#Next" continues with the queue

        If sDevice = "#Next" Then

            sDevice = Left(SnapshotTodo, InStr(SnapshotTodo & ";", ";") - 1)
            SnapshotTodo = Mid(SnapshotTodo, InStr(SnapshotTodo & ";", ";") + 1)

            If Len(sDevice) = 0 Then
                SnapshotWait = False
                Return True
            End If
        ElseIf SnapshotWait Then
            SnapshotTodo = SnapshotTodo & sDevice & ";"
            Return True
        End If

        SnapshotWait = True

ErrorExit:
        Return False
ErrorHandler:
        DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
        Resume Next
    End Function

    ' Diagnostics for console and log file
    Public Sub DebugOutput(sDevice As String, sText As String)
        On Error GoTo ErrorHandler

        Dim MyFile As String

        ' Below trace level 3 nothing is written.
        If m_Debug < 3 Then Exit Sub

        ' From here on, file errors are skipped silently instead of being reported.
        On Error Resume Next

        ' One file per device: "/" becomes "_", "*" becomes "-", and "@" is replaced below.
        MyFile = m_DebugDir & "Dev" & Replace(Replace(sDevice, "/", "_"), "*", "-") & ".txt"
        MyFile = Replace(MyFile, "@", "_")

        If System.IO.File.Exists(MyFile) Then
            ' A file above 10,000,000 bytes is deleted before appending, so each log starts over
            ' at about that size.
            If FileLen(MyFile) > 10000000 Then Kill(MyFile)
        End If

        My.Computer.FileSystem.WriteAllText(MyFile, _
            Now.ToString & "  " & sText & vbCrLf, True)

ErrorExit:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ Equipment.DebugOutput")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sets the trace level and points logging at a Log folder beside the application, creating it
    ''' if needed; errors while creating the folder are ignored.
    ''' </summary>
    Public Property DebugMode() As Integer Implements UCClient.Interfaces.IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(value As Integer)
            m_Debug = value
            ' This setter is the only place that gives m_DebugDir a value.
            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"
            On Error Resume Next
            If Not My.Computer.FileSystem.DirectoryExists(m_DebugDir) Then
                MkDir(m_DebugDir)
            End If
        End Set
    End Property
End Class
