' Drives a telephone switch for the UCClient host through the IEquipment interface. Host calls
' build CSTA requests with Csta.csPack and send them over a ClientTcpSession, while SNMP handles
' the model query, the directory download and do-not-disturb. Incoming bytes are split into frames
' in m_Session_AsyncData, parsed by CstaReceived and routed by ProcessCsta, which passes each
' reply to ProcessResponse using the tag that NextInvokeId stored in Requests when the request
' went out. Monitors maps monitor ids back to device names, and Connections holds per-call state
' that PostConnectionEvent creates, updates and clears before raising EquipmentEvent. Initialize
' must store the configuration before Connect reads it, and monitor starts are serialized through
' MonitorWaitCheck.
Imports UCClient
Imports UCClient.Interfaces
Imports System.IO

Public Class Equipment
    Implements IEquipment

    ''' <summary>
    ''' Maps the monitor id that the switch returns for a successful monitor start to the monitored
    ''' device. ProcessCsta uses it to name the device an event belongs to, and Unmonitor looks the
    ''' id up by device name.
    ''' </summary>
    Private Monitors As New Dictionary(Of Long, String)
    ''' <summary>
    ''' Maps each outstanding invoke id to the tag text given to NextInvokeId, such as "Monitor:201"
    ''' or "Query:201,&lt;feature&gt;". ProcessResponse removes the entry and splits the tag at its
    ''' first colon to decide what the reply means.
    ''' </summary>
    Public Requests As New Dictionary(Of Long, String)
    ''' <summary>
    ''' Declared WithEvents so the AsyncEvent and AsyncData handlers below receive session state
    ''' changes and raw received bytes.
    ''' </summary>
    Private WithEvents m_Session As ClientTcpSession
    Private m_Ip As String = ""
    Private m_Port As Integer
    Private m_Quit As Boolean = False
    ''' <summary>
    ''' Copied into the Delay value of CLEARED and DIVERTED events, so PostConnectionEvent raises
    ''' those events later on a pool thread.
    ''' </summary>
    Private m_ClearDelay As Integer = 1000       ' Interoffice delay because CSTATA can only determine talk time!
    Private m_Community As String = ""
    ''' <summary>
    ''' Receive buffer indexed from 1. Element 0 is a placeholder that every rebuild in
    ''' m_Session_AsyncData keeps, so a buffer of length 1 holds no data.
    ''' </summary>
    Private m_Buffer(0) As Byte
    ''' <summary>
    ''' Holds the last known forward target for each device, under the key "E" plus the device, or
    ''' "OFF". FeatureCommand reads it to refuse cancelling a forward that is not set.
    ''' </summary>
    Private m_Forwards As New dbPacket
    ''' <summary>
    ''' Comma-separated devices with blanks removed, used round-robin by FASTCALL and guarded by
    ''' FastDialSynch.
    ''' </summary>
    Private m_FastDialDevs As String = ""
    ''' <summary>
    ''' Dial prefix that a FASTCALL destination must start with; when empty, FASTCALL fails.
    ''' </summary>
    Private TrunkAccess As String = ""
    ''' <summary>
    ''' Held while ProcessCsta runs, so frames passed through CstaReceived are handled one at a
    ''' time.
    ''' </summary>
    Private EventSynch As New Object
    Private FastDialSynch As New Object
    ''' <summary>
    ''' Call slots indexed from 1; slot 0 stays Nothing. A cleared slot is replaced by a new
    ''' Connection with an empty Id, and PostConnectionEvent reuses it.
    ''' </summary>
    Public Connections(0) As Connection
    ''' <summary>
    ''' Sequence number stamped on every posted event, wrapping from 100000 back to 1.
    ''' </summary>
    Private EventNo As Integer = 0
    Protected m_Id As String = ""                'Unique equipment Id
    Public m_Debug As Integer = 0                '0 = None, 1 = Backup, 2 = 1 + Csta, 3 = 2 + Each device, 4 = 3 + Timing, 5 = 4 + ???
    Public m_DebugDir As String = ""
    Friend m_Config As New dbPacket
    ''' <summary>
    ''' True while a monitor start is outstanding; further monitor requests queue in MonitorTodo as
    ''' "device,class;" entries.
    ''' </summary>
    Private MonitorWait As Boolean = False
    Private MonitorTodo As String = ""
    ''' <summary>
    ''' Same queueing pattern for snapshots, used by SnapshotWaitCheck.
    ''' </summary>
    Private SnapshotWait As Boolean = False
    Private SnapshotTodo As String = ""
    Private m_Disconnect As Boolean = False
    Private m_EventPool As Boolean = False  'Send events on pool thread?

#Region "IEquipment Interface"

    ''' <summary>
    ''' Hands Config over in ConfigTemp before the modal dialog and returns whatever ConfigTemp
    ''' holds after the dialog closes, so edits made in the form come back in the SUCCESS result.
    ''' </summary>
    Public Function Configure(ByVal Config As dbPacket) As dbResult Implements IEquipment.Configure
        On Error GoTo vbErrorHandler
        'Allow user to edit or specify configuration values
        Dim ConfigFrm As New frmConfig
        ConfigTemp = Config
        ConfigFrm.ShowDialog()
        ConfigFrm.Dispose()
        Return New dbResult("SUCCESS", ConfigTemp)

vbErrorHandler:
        DealError(Err.Description & " @ Configure")
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the connection settings from m_Config and opens a session that keeps itself connected.
    ''' It then queries the switch over SNMP on the standard port 161 to report model, version and
    ''' revision. The result is PENDING on every path; the CONNECTED state is posted later from the
    ''' session event or from a SYSTEMLOGIN event.
    ''' </summary>
    Public Function Connect() As UCClient.dbResult Implements IEquipment.Connect
        On Error GoTo vbErrorHandler
        Dim snmp As SnmpQuery, queryOut As dbPacket
        Dim x As New dbPacket, sPacket As String

        'Create a session for communication
        m_Ip = m_Config.Value("Ip", "192.168.0.1")
        m_Port = Val(m_Config.Value("Port", "1102"))
        m_Session = New ClientTcpSession(m_Ip, m_Port, "Connect", TcpSession.ClientSessionType.KeepConnected, False)
        m_Community = m_Config.Value("Password", "communityName")
        ' ClearDelay is in milliseconds, because RaiseDelayEvent later hands it to Thread.Sleep.
        m_ClearDelay = m_Config.Value("ClearDelay", 1000)
        ' Blanks are stripped so that FASTCALL can split the list on bare commas.
        m_FastDialDevs = Replace(Trim(m_Config.Value("FastCallDevices")), " ", "")
        TrunkAccess = m_Config.Value("TrunkAccess")

        PostEquipmentInformation("Connecting to " & m_Ip & ":" & m_Port)

        snmp = New SnmpQuery(m_Ip, 161, m_Community)
        queryOut = snmp.Request("43.6.1.4.1.186.1.22.7.2.1.0", False)
        ' A failed query still returns PENDING; the session opened above keeps running without the
        ' model report.
        If queryOut Is Nothing Then
            PostEquipmentInformation("Could not download directory. Check SNMP configuration.")
            Return New dbResult("PENDING")
        End If

        sPacket = queryOut.Value("snmpValue", Nothing)

        ' Only the first character selects the model name; an unknown letter is reported as it is.
        Select Case UCase(Left(sPacket, 1))
            Case "L"
                PostEquipmentInformation("Model: CIX 40")
            Case "C"
                PostEquipmentInformation("Model: CIX 200")
            Case "N", "A"
                PostEquipmentInformation("Model: CIX 670")
            Case "G"
                PostEquipmentInformation("Model: IPedge")
            Case "?"
                PostEquipmentInformation("Model: IPedge EC")
            Case "?"
                PostEquipmentInformation("Model: IPedge EM")
            Case Else
                PostEquipmentInformation("Model: " & Left(sPacket, 1))
        End Select

        ' Fixed positions: character 3 and characters 4–5 form the version, so a value whose
        ' characters 3 to 5 are "123" reports "Version: 1.23". Characters 6–7 and 8–12 form the
        ' revision.
        PostEquipmentInformation("Version: " & Mid(sPacket, 3, 1) & "." & Mid(sPacket, 4, 2))
        PostEquipmentInformation("Revision: " & Mid(sPacket, 6, 2) & " " & Mid(sPacket, 8, 5))

        Return New dbResult("PENDING")

vbErrorHandler:
        DealError(Err.Description & " @ Connect")
        Resume Next

    End Function

    ''' <summary>
    ''' Keep-alive loop run on a pool thread from the CONNECTED session event. It snapshots
    ''' pseudo-device "00" every 30 seconds until m_Quit is set. ProcessResponse ignores a failed
    ''' snapshot of "00", so a failed probe posts no device event.
    ''' </summary>
    Public Sub KeepAlive_Worker(ByVal state As Object)
        On Error GoTo vbErrorHandler
        Dim sPad As String = Space(100)

        While Not (m_Quit)
            Snapshot("00")
            System.Threading.Thread.Sleep(30000)
        End While

        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ KeepAlive_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Only closes the session. Posting DISCONNECTED and stopping the keep-alive loop are left to
    ''' the session's AsyncEvent handler below.
    ''' </summary>
    Public Function Disconnect() As dbResult Implements IEquipment.Disconnect
        On Error GoTo vbErrorHandler
        Dim x As New dbPacket

        PostEquipmentInformation("Disconnecting")
        m_Session.Close()

        Return New dbResult("SUCCESS")

vbErrorHandler:
        DealError(Err.Description & " @ Disconnect")
        Resume Next

    End Function

    ''' <summary>
    ''' Handles DND with a direct SNMP set and FORWARD/FORWARDEXT with a CSTA request. Both return
    ''' PENDING, and the new state arrives later as a DND or FORWARD event or as a QUERY reply.
    ''' </summary>
    Public Function FeatureCommand(ByVal Packet As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.FeatureCommand
        On Error GoTo vbErrorHandler
        Dim sData As String, sPacket As String, sDevice As String
        Dim sRequestId As String = Packet.Value("RequestId", "")
        Dim sState As String, sTarget As String, sFeature As String, sOid As String, sCurrent As String

        Select Case UCase(Packet.Value("Feature"))
            Case "DND"
                sDevice = Packet.Value("Device")
                sState = Packet.Value("State")

                ' The OID ends with the device length followed by the code of each character, so
                ' device "201" appends ".3.50.48.49".
                sOid = "43.6.1.4.1.186.1.22.3.4.4.1.1.2." & Len(sDevice)
                While Len(sDevice)
                    sOid = sOid & "." & AscW(sDevice)
                    sDevice = Mid(sDevice, 2)
                End While

                ' Writes 1 for an empty or OFF state and 2 for anything else.
                Call Snmp.snmpSetData(m_Ip, m_Community, sOid, Microsoft.VisualBasic.IIf(Len(sState) = 0 Or UCase(sState) = "OFF", 1, 2))

            Case "FORWARD", "FORWARDEXT"
                sDevice = Packet.Value("Device")
                sState = Packet.Value("State")

                ' Current forward target cached from earlier FORWARD events or QUERY replies;
                ' empty if none has been seen.
                sCurrent = m_Forwards.Value("E" & sDevice, "")
                sData = Csta.csPack(2, NextInvokeId(sRequestId))                    'Request Id
                sData = sData & Csta.csPack(2, CstaRequest.DeviceAppearanceKeyCmd)  'Function code
                sTarget = Csta.csPack(128, Packet.Value("Device"))

                ' Cancelling is refused with WRONGSTATE unless a forward is known to be set. Any
                ' other State text is taken as the forward destination.
                If Len(sState) = 0 Or UCase(sState) = "OFF" Then
                    If Len(sCurrent) = 0 Or sCurrent = "OFF" Then
                        'Not forwarded.
                        Return New dbResult("FAILURE", "WRONGSTATE")
                    End If
                    sFeature = Csta.csPack(10, 1)
                Else
                    sFeature = Csta.csPack(10, 0)
                    sFeature = sFeature & Csta.csPack(22, sState)
                End If

                ' Packs from the inside out: first the option values, then the device plus options
                ' under tag 48, then the invoke id and function code under tag 161.
                sFeature = Csta.csPack(162, sFeature)
                sPacket = Csta.csPack(48, sTarget & sFeature)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            Case Else
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End Select

        Return New dbResult("PENDING")

vbErrorHandler:
        DealError(Err.Description & " @ FeatureCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Answers only "configuration" and "capabilities", ignoring case; any other name returns
    ''' Nothing.
    ''' </summary>
    Public Function GetProperty(ByVal sProperty As String) As Object Implements IEquipment.GetProperty
        On Error GoTo vbErrorHandler
        'Return information about the equipment entity
        Select Case LCase(sProperty)
            Case "configuration"
                Return m_Config

            Case "capabilities"
                Return New dbPacket("Capabilities", "Agent=No,BlindTransfer=Yes,ClearHold=Yes,Conference=Yes,Deflect=Yes,Pickup=Yes,VoiceMail=Yes,Volume=No")

        End Select

        Return Nothing

vbErrorHandler:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Function

    ''' <summary>
    ''' Accepts and ignores every property.
    ''' </summary>
    Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements IEquipment.SetProperty
        On Error GoTo vbErrorHandler
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Sub
    ''' <summary>
    ''' Must run before Connect, which reads its Ip, Port, Password, ClearDelay, FastCallDevices and
    ''' TrunkAccess values from the packet stored here.
    ''' </summary>
    Public Function Initialize(ByVal Config As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.Initialize
        On Error GoTo vbErrorHandler
        m_Config = Config

        'Initialization completed
        Return New dbResult("SUCCESS")

vbErrorHandler:
        DealError(Err.Description & " @ Initialize")
        Resume Next
    End Function

    ''' <summary>
    ''' Returns PENDING at once. The directory is fetched over SNMP on a pool thread and delivered
    ''' as a "Directory" equipment event.
    ''' </summary>
    Public Function GetDirectory() As dbResult Implements IEquipment.GetDirectory
        On Error GoTo vbErrorHandler
        Dim dbPacket As New dbPacket()

        PostEquipmentInformation("Fetching directory")
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf GetDirectory_Worker, Nothing)

        Return New dbResult("PENDING")

vbErrorHandler:
        DealError(Err.Description & " @ GetDirectory")
        Resume Next
    End Function

    Public Sub GetDirectory_Worker(ByVal state As Object)
        On Error GoTo vbErrorHandler
        Dim x As dbPacket

        x = Snmp.GetSnmpDirectory(m_Ip, m_Community)
        ' The extension count comes from the Extensions sub-packet of the SNMP result.
        PostEquipmentInformation("Directory complete: " & x.SubPacket("Extensions", False).Count & " extensions")
        PostEquipmentEvent("Directory", x)
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ GetDirectoryWorker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Starts a CSTA monitor for one device, with only one start in flight at a time.
    ''' MonitorWaitCheck queues later calls, and ProcessResponse calls Monitor("#Next") after each
    ''' reply, which swaps the next queued device into the ByRef arguments.
    ''' </summary>
    Public Function Monitor(ByVal sDevice As String, _
                            ByVal sClassType As String, _
                            ByVal sUserId As String) As UCClient.dbResult Implements IEquipment.Monitor
        On Error GoTo vbErrorHandler
        'Monitor the device
        Dim sData As String
        Dim sPacket As String

        If MonitorWaitCheck(sDevice, sClassType) Then
            Return New dbResult("PENDING")
        End If

        PostEquipmentInformation("Monitor start: " & sDevice)

        ' The tag "Monitor:<device>" lets ProcessResponse add the returned monitor id to Monitors
        ' and post ONLINE or FAILED.
        sData = Csta.csPack(2, NextInvokeId("Monitor:" & sDevice))
        sData = sData & Csta.csPack(2, CstaRequest.MonitorStartCmd)         'Function code
        sPacket = Csta.csPack(48, Csta.csPack(128, sDevice))
        sPacket = Csta.csPack(161, sData & sPacket)
        S5Send(sPacket)
        Return New dbResult("PENDING")

vbErrorHandler:
        DealError(Err.Description & " @ Monitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Requests a device snapshot. The "Snapshot:&lt;device&gt;" tag makes ProcessResponse post
    ''' ONHOOK, or OFFHOOK with the active connection, for that device.
    ''' </summary>
    Public Function Snapshot(ByVal sDevice As String) As dbResult Implements UCClient.Interfaces.IEquipment.Snapshot
        On Error GoTo vbErrorHandler
        Dim sData As String, sPacket As String

        sData = Csta.csPack(2, NextInvokeId("Snapshot:" & sDevice))
        sData = sData & Csta.csPack(2, CstaRequest.SnapshotDeviceReq)
        sPacket = Csta.csPack(128, sDevice)
        sPacket = Csta.csPack(161, sData & sPacket)
        S5Send(sPacket)
        Return New dbResult("PENDING")

vbErrorHandler:
        DealError(Err.Description & " @ Snapshot")
        Resume Next
    End Function

    ''' <summary>
    ''' Asks for the state of one feature of a device. ProcessResponse splits the tag
    ''' "Query:&lt;device&gt;,&lt;feature&gt;" at the comma to choose forward or DND handling.
    ''' </summary>
    Private Sub QueryDevice(ByVal sDevice As String, ByVal iFeature As Integer)
        On Error GoTo vbErrorHandler
        'Get device status
        Dim sData As String, sPacket As String

        sData = Csta.csPack(2, NextInvokeId("Query:" & sDevice & "," & iFeature))
        sData = sData & Csta.csPack(2, CstaRequest.DeviceAppearanceKeyReq)  'Function code
        sPacket = Csta.csPack(128, sDevice) & Csta.csPack(10, iFeature)
        sPacket = Csta.csPack(48, sPacket)
        sPacket = Csta.csPack(161, sData & sPacket)
        S5Send(sPacket)
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ QueryDevice")
        Resume Next
    End Sub

    ''' <summary>
    ''' Looks up the monitor id by device name and removes it from Monitors before the stop is sent,
    ''' so later events for that id no longer map to the device. It then posts OFFLINE without
    ''' waiting for the reply. A device with no monitor fails with NODESTINATION.
    ''' </summary>
    Public Function Unmonitor(ByVal sDevice As String, _
                              ByVal sUserId As String) As dbResult Implements IEquipment.Unmonitor
        'Cancel monitor on the device
        On Error GoTo vbErrorHandler
        Dim x As Long = -1
        Dim sData As String, sPacket As String

        SyncLock (Monitors)
            ' The removal inside For Each is followed at once by Exit For, so the enumeration does
            ' not continue after the dictionary changes.
            For Each de As KeyValuePair(Of Long, String) In Monitors
                If de.Value = sDevice Then
                    x = de.Key
                    Monitors.Remove(x)
                    Exit For
                End If
            Next de
        End SyncLock

        If x = -1 Then Return New dbResult("FAILURE", "NODESTINATION")

        sData = Csta.csPack(2, NextInvokeId("Unmonitor:" & sDevice))
        sData = sData + Csta.csPack(2, CstaRequest.MonitorStopCmd)      'Function code
        ' Packs the monitor id found above with tag 85 and width 4.
        sPacket = Csta.csPack(85, x, 4)
        sPacket = Csta.csPack(161, sData & sPacket)

        S5Send(sPacket)
        PostDeviceEvent("Update", sDevice, New dbValues("State=OFFLINE"))

        Return New dbResult("PENDING")

vbErrorHandler:
        DealError(Err.Description & " @ Unmonitor")
        Resume Next
    End Function

    ''' <summary>
    ''' No agent commands are supported.
    ''' </summary>
    Public Function AgentCommand(ByVal Packet As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.AgentCommand
        On Error GoTo vbErrorHandler
        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

vbErrorHandler:
        DealError(Err.Description & " @ AgentCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Turns a host call-control command into one CSTA request. "Connection" and "Consultation"
    ''' take the form "&lt;device&gt;-&lt;call&gt;": the text before the first dash is the device
    ''' and the rest is the call number. So "201-5" gives device "201" and call 5, and a value
    ''' without a dash gives call 0. Unknown commands send nothing and still return PENDING.
    ''' </summary>
    Public Function ConnectionCommand(ByVal Packet As dbPacket) As dbResult Implements UCClient.Interfaces.IEquipment.ConnectionCommand
        On Error GoTo vbErrorHandler
        Dim sTransferred As String
        Dim sTransferredConn As String
        Dim iTransferredCall As Long
        Dim sConnDev As String
        Dim iConnCall As Long
        Dim oConnection As Connection
        Dim sData As String
        Dim sPacket As String
        ' Destination keeps only digits, * and #, so "9-123#" becomes "9123#".
        Dim sDestination As String = DigitsOnly(Packet.Value("Destination"))
        Dim sRequestId As String = Packet.Value("RequestId", "")

        sTransferredConn = Packet.Value("Connection", "")
        iTransferredCall = Val(Mid$(sTransferredConn, InStr(sTransferredConn & "-", "-") + 1))
        sTransferredConn = Microsoft.VisualBasic.Left(sTransferredConn, InStr(sTransferredConn & "-", "-") - 1)

        sTransferred = Packet.Value("Consultation", "")
        iConnCall = Val(Mid$(sTransferred, InStr(sTransferred & "-", "-") + 1))
        sConnDev = Microsoft.VisualBasic.Left(sTransferred, InStr(sTransferred & "-", "-") - 1)

        ' If the call is tracked, its stored Address replaces the bare device. ProcessCsta stores
        ' the full "device:..." text as Address for interoffice calls, so later commands address
        ' the call the same way.
        oConnection = GetConnection(sTransferredConn, Packet.Value("Connection", ""))
        If Not oConnection Is Nothing Then sTransferredConn = oConnection.Value("Address", sTransferredConn)

        Select Case UCase(Packet.Value("Command"))
            Case "RESET"
                ' Posts a wildcard CLEARED, which PostConnectionEvent expands into a CLEARED for
                ' every tracked call of this device. Nothing is sent to the switch.
                PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED")
            Case "ANSWER"
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId(sRequestId))
                sData = sData & Csta.csPack(2, CstaRequest.AnswerCallCmd)

                'Csta Function Data
                sTransferred = (Csta.csPack(130, iTransferredCall)) & _
                               (Csta.csPack(128, sTransferredConn))

                'Csta Packet
                sPacket = Csta.csPack(107, sTransferred)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            ' Both connections are packed, the consultation call first and the held call second,
            ' and wrapped together under tag 162.
            Case "CONFERENCECOMPLETE"
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId(sRequestId))
                sData = sData & Csta.csPack(2, CstaRequest.CompleteConferenceCmd)

                'Csta Function Data
                sConnDev = Csta.csPack(130, iConnCall) & _
                           Csta.csPack(128, sConnDev)
                sTransferred = Csta.csPack(130, iTransferredCall) & _
                               Csta.csPack(128, sTransferredConn)

                'Csta Packet
                sPacket = Csta.csPack(107, sConnDev) & _
                          Csta.csPack(107, sTransferred)
                sPacket = Csta.csPack(162, sPacket)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            ' Deflect sends the ringing call on to the digit-only Destination.
            Case "DEFLECT"
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId(sRequestId))
                sData = sData & Csta.csPack(2, CstaRequest.DeflectCallCmd)

                'Csta Function Data
                sTransferred = Csta.csPack(130, iTransferredCall) & _
                               Csta.csPack(128, sTransferredConn)

                'Csta Packet
                sPacket = Csta.csPack(107, sTransferred) & _
                          Csta.csPack(98, Csta.csPack(128, sDestination))
                sPacket = Csta.csPack(48, Csta.csPack(160, sPacket))
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            Case "HANGUP"
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId(sRequestId))
                sData = sData & Csta.csPack(2, CstaRequest.ClearCallCmd)

                'Csta Function Data
                sTransferred = Csta.csPack(130, iTransferredCall) & _
                               Csta.csPack(128, sTransferredConn)

                'Csta Packet
                sPacket = Csta.csPack(107, sTransferred)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            Case "HOLD"
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId(sRequestId))
                sData = sData & Csta.csPack(2, CstaRequest.HoldCallCmd)

                'Csta Function Data
                sTransferred = Csta.csPack(130, iTransferredCall) & _
                               Csta.csPack(128, sTransferredConn)

                'Csta Packet
                sPacket = Csta.csPack(48, Csta.csPack(107, sTransferred))
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            ' MAKECALL and FEATURE share one request: the calling device comes from "Device" and
            ' the dialed digits from Destination.
            Case "MAKECALL", "FEATURE"
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId(sRequestId))
                sData = sData & Csta.csPack(2, CstaRequest.MakeCallCmd)

                'Csta Function Data
                sConnDev = Csta.csPack(128, Packet.Value("Device"))
                sTransferred = Csta.csPack(128, sDestination)
                sTransferred = Csta.csPack(98, sTransferred)

                'Csta Packet
                sPacket = Csta.csPack(48, sConnDev & sTransferred)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            ' Hands the call to the next device in the fast-dial list. That device is forwarded to
            ' the destination, its number is returned in NewDestination, and CancelForward turns
            ' the forward off 20 seconds later. Fails with NODESTINATION when no devices are
            ' configured and with ABORTED when the destination lacks the trunk access prefix.
            Case "FASTCALL"
                If Len(m_FastDialDevs) = 0 Then Return New dbResult("FAILURE", "NODESTINATION")
                If Len(TrunkAccess) = 0 OrElse Left(sDestination, Len(TrunkAccess)) <> TrunkAccess Then Return New dbResult("FAILURE", "ABORTED")

                Dim X As New dbPacket, sDevice As String
                sDevice = ""
                SyncLock FastDialSynch
                    ' Takes the first device and moves it to the end, so "301,302,303" yields
                    ' "301" and leaves "302,303,301". The lock keeps two concurrent FASTCALLs from
                    ' reading and rewriting the list at the same time.
                    sDevice = Left(m_FastDialDevs, InStr(m_FastDialDevs & ",", ",") - 1)
                    m_FastDialDevs = Replace(Mid(m_FastDialDevs, InStr(m_FastDialDevs & ",", ",") + 1) & "," & sDevice, ",,", ",")
                End SyncLock

                Dim xPacket As New dbPacket
                xPacket.Value("Feature") = "FORWARDEXT"
                xPacket.Value("Device") = sDevice
                xPacket.Value("State") = Packet.Value("Destination")
                ' Goes through FeatureCommand so the forward uses the same packing as a host
                ' FORWARDEXT request; its result is not checked.
                FeatureCommand(xPacket)

                X.Value("NewDestination") = ",," & sDevice
                System.Threading.ThreadPool.QueueUserWorkItem(AddressOf CancelForward, sDevice)
                Return New dbResult("SUCCESS", X)

            Case "PICKUP"
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

            ' When both connections name the same call there is no separate consultation to drop,
            ' so the code jumps to the retrieve request. Otherwise the consultation call iConnCall
            ' is cleared on the transferring device.
            Case "TRANSFERCANCEL"
                If iTransferredCall = iConnCall Then GoTo RETRIEVE
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId(sRequestId))
                sData = sData & Csta.csPack(2, CstaRequest.ClearCallCmd)

                'Csta Function Data
                sTransferred = Csta.csPack(130, iConnCall) & _
                               Csta.csPack(128, sTransferredConn)

                'Csta Packet
                sPacket = Csta.csPack(107, sTransferred)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            ' The tag "CONSULT:<device>:<device>-<call>" lets ProcessResponse mark the original
            ' call HELDXFER once the switch accepts the consultation.
            Case "SETUPTRANSFER"
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId("CONSULT:" & sTransferredConn & ":" & sTransferredConn & "-" & iTransferredCall))
                sData = sData & Csta.csPack(2, CstaRequest.ConsultationCallCmd)

                'Csta Function Data
                sTransferred = Csta.csPack(130, iTransferredCall) & _
                               Csta.csPack(128, sTransferredConn)

                'Csta Packet
                sPacket = Csta.csPack(107, sTransferred) & _
                          Csta.csPack(98, Csta.csPack(128, sDestination))
                sPacket = Csta.csPack(48, sPacket)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            Case "TRANSFERVM"
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId(sRequestId))
                sData = sData & Csta.csPack(2, CstaRequest.ConsultationCallCmd)

                'Csta Function Data
                sTransferred = Csta.csPack(130, iTransferredCall) & _
                               Csta.csPack(128, sTransferredConn)
                sPacket = Csta.csPack(107, sTransferred) & _
                          Csta.csPack(98, Csta.csPack(128, "#407" & sDestination & "#"))
                sPacket = Csta.csPack(48, sPacket)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            ' Blind transfer is a consultation call tagged "BLIND:<device>-<call>". When the reply
            ' arrives, ProcessResponse issues TRANSFERCOMPLETE itself, using the new call from the
            ' reply.
            Case "TRANSFERBLIND"
                'Csta Header
                sRequestId = NextInvokeId("BLIND:" & sTransferredConn & "-" & iTransferredCall)
                ' NextInvokeId returns an Integer that was stored in the String variable, so it is
                ' converted back before packing.
                sData = Csta.csPack(2, CInt(sRequestId))
                sData = sData & Csta.csPack(2, CstaRequest.ConsultationCallCmd)

                'Csta Function Data
                sTransferred = Csta.csPack(130, iTransferredCall) & _
                               Csta.csPack(128, sTransferredConn)

                'Csta Packet
                sPacket = Csta.csPack(107, sTransferred) & _
                          Csta.csPack(98, Csta.csPack(128, sDestination))
                sPacket = Csta.csPack(48, sPacket)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            Case "UNHOLD" 'RETRIEVE
' Label reached both from the UNHOLD case and from TRANSFERCANCEL when the two connections are the
' same call.
RETRIEVE:
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId(sRequestId))
                sData = sData + Csta.csPack(2, CstaRequest.RetrieveCallCmd)  'Function code

                'Csta Function Data
                sTransferred = Csta.csPack(130, iTransferredCall) & _
                               Csta.csPack(128, sTransferredConn)

                'Csta Packet
                sPacket = Csta.csPack(107, sTransferred)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            Case "SENDMESSAGE"
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId(sRequestId))
                ' Function code 274 is given as a number rather than a CstaRequest member; the
                ' device and Text are packed under tag 48.
                sData = sData + Csta.csPack(2, 274)

                'Csta Function Data
                sTransferred = Csta.csPack(128, Packet.Value("Device")) & _
                               Csta.csPack(4, Packet.Value("Text"))

                'Csta Packet
                sPacket = Csta.csPack(48, sTransferred)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

            ' Uses fixed invoke id 1 and registers no tag in Requests, unlike the other commands.
            ' The call number is packed with width 2.
            Case "SENDDTMF"
                'Csta Header
                sData = Csta.csPack(2, 1)
                sData = sData + Csta.csPack(2, CstaRequest.SendDtmfToneCmd)

                'Csta Function Data
                sTransferred = Csta.csPack(130, iTransferredCall, 2) & _
                               Csta.csPack(128, sTransferredConn)
                sPacket = Csta.csPack(107, sTransferred) & _
                          Csta.csPack(128, Packet.Value("DTMF"))

                'Csta Packet
                sPacket = "¿" & Csta.csPack(66, Csta.csPack(161, sPacket))
                sPacket = Csta.csPack(48, Csta.csPack(161, sPacket))
                sPacket = Csta.csPack(161, sData & sPacket)

                S5Send(sPacket)

            ' The held call is packed first and the consultation call second, the reverse of
            ' CONFERENCECOMPLETE.
            Case "TRANSFERCOMPLETE"
                'Csta Header
                sData = Csta.csPack(2, NextInvokeId(sRequestId))
                sData = sData + Csta.csPack(2, CstaRequest.CompleteTransferCmd)

                'Csta Function Data
                sTransferred = Csta.csPack(130, iTransferredCall) & _
                               Csta.csPack(128, sTransferredConn)

                sConnDev = Csta.csPack(130, iConnCall) & _
                           Csta.csPack(128, sConnDev)

                'Csta Packet
                sPacket = Csta.csPack(107, sTransferred) & _
                          Csta.csPack(107, sConnDev)
                sPacket = Csta.csPack(162, sPacket)
                sPacket = Csta.csPack(161, sData & sPacket)
                S5Send(sPacket)

        End Select

        Return New dbResult("PENDING")

vbErrorHandler:
        DealError(Err.Description & " @ ConnectionCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Pool-thread worker queued by FASTCALL. After 20 seconds it sends FORWARDEXT with State OFF
    ''' for the device passed in state. If no forward is cached as set by then, FeatureCommand
    ''' returns WRONGSTATE and nothing is sent.
    ''' </summary>
    Private Sub CancelForward(ByVal state As Object)
        On Error GoTo vbErrorHandler
        Dim xPacket As dbPacket = Nothing

        System.Threading.Thread.Sleep(20000)

        xPacket = New dbPacket
        xPacket.Value("Feature") = "FORWARDEXT"
        ' Appending "" turns the object into a String.
        xPacket.Value("Device") = state & ""
        xPacket.Value("State") = "OFF"
        Call Me.FeatureCommand(xPacket)
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ CancelForward")
        Resume Next
    End Sub

    ''' <summary>
    ''' Maps trunk text to a number as (characters 2–3 minus 1) × 30 plus characters 5–6. For
    ''' example, "C02-07" gives (2−1)×30+7 = 37. Text shorter than 2 characters gives 0.
    ''' </summary>
    Public Function toTrunk(ByVal Trk As String) As Integer
        On Error GoTo vbErrorHandler

        If Len(Trk) < 2 Then Return 0
        Return CType(CType(Val(Mid(Trk, 2, 2)) - 1, Double) * 30 + Val(Mid(Trk, 5, 2)), Integer)

vbErrorHandler:
        DealError(Err.Description & " @ toTrunk")
        Resume Next
    End Function

#End Region

#Region "TSession - Simulation Only"

    ''' <summary>
    ''' Starts the keep-alive loop when the session connects and stops it by setting m_Quit on a
    ''' failure or disconnect. Equipment state follows the session here.
    ''' </summary>
    Private Sub m_Session_AsyncEvent(ByVal sEventCategory As String, ByVal sEvent As String, ByVal xPacket As UCClient.dbPacket) Handles m_Session.AsyncEvent
        On Error GoTo vbErrorHandler

        'Monitor Session Events.
        Select Case UCase(sEvent)
            Case "CONNECTED"
                PostEquipmentInformation("Connected")
                PostEquipmentState("CONNECTED")

                'Begin Snapshot Thread.
                m_Quit = False
                System.Threading.ThreadPool.QueueUserWorkItem(AddressOf KeepAlive_Worker, Nothing)


            Case "CONNECTIONFAILED", "DISCONNECTED"
                PostEquipmentInformation("Disconnected")
                PostEquipmentState("DISCONNECTED")

                'Stop Snapshot Thread.
                m_Quit = True


        End Select
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ m_Session_AsyncEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Session responses need no handling.
    ''' </summary>
    Private Sub m_Session_AsyncResponse(ByVal sRequestId As String, ByVal xResult As UCClient.dbResult) Handles m_Session.AsyncResponse
        On Error GoTo vbErrorHandler
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ m_Session_AsyncResponse")
        Resume Next
    End Sub

    ''' <summary>
    ''' Appends received bytes to m_Buffer, cuts out complete frames (up to 50 per call) and passes
    ''' each one to CstaReceived. A frame starts at the first byte that has bits &amp;HA0 set. The
    ''' next byte is its length, or &amp;H81 followed by one length byte, or &amp;H82 followed by a
    ''' two-byte big-endian length. Incomplete data stays buffered for the next call.
    ''' </summary>
    Private Sub m_Session_AsyncData(ByVal Bytes() As Byte) Handles m_Session.AsyncData
        On Error GoTo vbErrorHandler
        Dim c As Integer, s As Integer, sPad As String = "", p As Integer
        Dim Csta() As Byte, B() As Byte
        Dim n As Integer

        SyncLock (m_Buffer.SyncRoot)
            c = m_Buffer.Length
            ' The new upper bound is old length − 1 + Bytes.Length, so the buffer grows by exactly
            ' Bytes.Length and the copy starts at the old length, just past the last data byte.
            ReDim Preserve m_Buffer(m_Buffer.Length - 1 + Bytes.Length)
            Bytes.CopyTo(m_Buffer, c)

            For n = 1 To 50
                ' Scanning starts at 1 because element 0 is the placeholder. Bytes before the
                ' frame start are dropped when the remainder is rebuilt below.
                For c = 1 To UBound(m_Buffer)
                    If (m_Buffer(c) And &HA0) = &HA0 Then Exit For
                Next c
                ' Needs the tag, a length byte and one more byte inside the buffer; otherwise it
                ' waits for more data.
                If c > UBound(m_Buffer) - 2 Then Exit Sub

                ' s is the body length and p the header size (tag plus length bytes). For A1 81
                ' 90, the body is &H90 = 144 bytes and p is 3, so the frame spans c to c + 146.
                s = m_Buffer(c + 1)
                p = 2
                Select Case s
                    Case &H81
                        s = m_Buffer(c + 2)
                        p = 3
                    Case &H82
                        If c + 3 > UBound(m_Buffer) Then Exit Sub
                        s = m_Buffer(c + 2) * &H100 + m_Buffer(c + 3)
                        p = 4
                End Select

                'Wait for the rest of the frame before extracting it.
                If c + s + p - 1 > UBound(m_Buffer) Then Exit Sub

                ' The frame is copied from index 1 onward and element 0 is left empty, which is
                ' what CstaReceived expects.
                ReDim Csta(s + p)
                Array.Copy(m_Buffer, c, Csta, 1, s + p)

                ' The rebuilt remainder keeps the placeholder at index 0 and places the bytes
                ' after the frame from index 1.
                ReDim B(m_Buffer.Length - c - s - p)
                Array.Copy(m_Buffer, c + s + p, B, 1, m_Buffer.Length - c - s - p)
                m_Buffer = B

                ' Called while the buffer lock is held, so ProcessCsta and everything it posts
                ' inline run under that lock.
                CstaReceived(Csta)

            Next
        End SyncLock
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ m_Session_AsyncData")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sends the packed request string through the session unchanged.
    ''' </summary>
    Public Sub S5Send(ByVal s7 As String)
        On Error GoTo vbErrorHandler

        m_Session.Send(s7)
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ S5Send")
        Resume Next
    End Sub


    ''' <summary>
    ''' Turns the frame into a string of one character per byte, skipping placeholder element 0. It
    ''' parses the string with Csta.ParseCsta and processes the result under EventSynch, so frames
    ''' passed here are handled one at a time.
    ''' </summary>
    Public Sub CstaReceived(ByVal Bytes() As Byte)
        On Error GoTo vbErrorHandler
        Dim sb As New System.Text.StringBuilder, i As Integer, x As dbPacket

        For i = 1 To Bytes.Length - 1
            sb.Append(ChrW(Bytes(i)))
        Next
        x = Csta.ParseCsta(sb.ToString())

        SyncLock EventSynch
            ProcessCsta(x)
        End SyncLock
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  Bytes")
        Resume Next
    End Sub

    ''' <summary>
    ''' Maps one parsed CSTA packet to host events. The monitor id names the monitored device
    ''' (sHoldConn). Feature events (DND, MESSAGE, FORWARD) update device state and return, and
    ''' replies go to ProcessResponse. Call events are renamed to host states and posted as
    ''' connection "&lt;device&gt;-&lt;call id&gt;" through the common tail at the end.
    ''' </summary>
    Public Sub ProcessCsta(ByVal Packet As dbPacket)
        On Error GoTo vbErrorHandler
        Dim iCall As Long
        Dim sEvent As String
        Dim sCallingDev As String
        Dim sDevice As String
        Dim sTelV2 As String
        Dim x As New dbPacket("Packet")
        Dim bCommit As Boolean = False
        Dim sTelV1 As String
        Dim sHoldConn As String
        Dim sScript As String

        ' ConnectionId is the call id and ConnectionDevice is the device text, which may carry a
        ' ":" suffix. Only the part before the colon is compared with the monitored device.
        sCallingDev = Packet.Value("ConnectionId")
        sDevice = Packet.Value("ConnectionDevice")
        sEvent = UCase(Packet.Value("Event"))
        sTelV2 = Packet.Value("SubjectDevice")
        sTelV2 = Left(sTelV2, InStr(sTelV2 & ":", ":") - 1)

        x.Value("CalledTel") = toValidateTel(Packet.Value("CalledTel"))
        sTelV1 = Packet.Value("CallerTel")
        ' The optional p0 field carries colon-separated caller tel, called tel, trunk and caller
        ' name, and non-empty fields override the values above. So "201:305:C02-07:Name" sets
        ' CallerTel 201, CalledTel 305, Trunk 37 and CallerName Name.
        If Packet.HasValue("p0") Then
            sScript = Packet.Value("p0")
            If InStr(sScript, ":") > 0 Then
                sHoldConn = Microsoft.VisualBasic.Left(sScript, InStr(sScript, ":") - 1)
                If Len(sHoldConn) > 0 Then sTelV1 = sHoldConn

                sScript = Mid$(sScript, InStr(sScript & ":", ":") + 1)
                sHoldConn = toValidateTel(Microsoft.VisualBasic.Left(sScript, InStr(sScript & ":", ":") - 1))
                If Len(sHoldConn) > 0 Then x.Value("CalledTel") = sHoldConn

                sScript = Mid$(sScript, InStr(sScript & ":", ":") + 1)
                x.Value("Trunk") = toTrunk(Microsoft.VisualBasic.Left(sScript, InStr(sScript & ":", ":") - 1))

                sScript = Mid$(sScript, InStr(sScript & ":", ":") + 1)
                x.Value("CallerName") = Microsoft.VisualBasic.Left(sScript, InStr(sScript & ":", ":") - 1)
            End If
        End If
        x.Value("CallerTel") = toValidateTel(sTelV1)

        ' A subject device starting with C is read as trunk text and overrides any trunk taken
        ' from p0.
        If Microsoft.VisualBasic.Left(sTelV2, 1) = "C" Then x.Value("Trunk") = toTrunk(sTelV2)
        ' Is -1 when the packet has no monitor id; -1 is never added to Monitors, so sHoldConn
        ' stays empty.
        iCall = Packet.Value("Monitor", -1)

        sHoldConn = ""
        SyncLock Monitors
            If Monitors.ContainsKey(iCall) Then sHoldConn = Monitors(iCall)
        End SyncLock

        ' A failure caused by call pickup is reported as the call clearing.
        If sEvent = "FAILED" Then
            If UCase(Packet.Value("Cause")) = "CALLPICKUP" Then
                sEvent = "CLEARED"
            End If
        End If

        Select Case sEvent
            Case "DND"
                ' Device events go to the monitored device. With no match, sHoldConn is empty and
                ' PostDeviceEvent drops the event.
                PostDeviceEvent("Update", sHoldConn, New dbValues("DndState=" & Microsoft.VisualBasic.IIf(IsTrue(Packet.Value("State")), "ON", "OFF")))
                Return

            Case "MESSAGE"
                PostDeviceEvent("Update", sHoldConn, New dbValues("MessageState=" & Microsoft.VisualBasic.IIf(IsTrue(Packet.Value("State")), "ON", "OFF")))
                Return


            Case "FORWARD"
                '2-255      State Values
                '1          Don't Change
                '2,3        Forwarded to Busy
                '4,5        Forwarded to No-answer
                '8,9        External? AutoReroute
                '?,?        BNA
                Dim iState As Integer = Val(Packet.Value("CauseNum"))
                ' Bit 0 of CauseNum is kept in bFirst and the remaining bits select the forward
                ' type. For example, CauseNum 5 gives bFirst True and type 4 (NOANS).
                Dim bFirst As Boolean = (iState And 1) <> 0
                Dim bExt As Boolean = False
                sEvent = Packet.Value("ForwardTo")
                Select Case iState And &HFE
                    Case 0
                        sDevice = "ALL"
                    Case 2
                        sDevice = "BUSY"
                    Case 4
                        sDevice = "NOANS"
                    Case 8
                        sDevice = "BUSY"
                        bExt = True
                    Case 12
                        sDevice = "NOANS"
                        bExt = True
                    Case 16
                        sDevice = "ALL"
                        bExt = True
                    Case 1, 3, 5, 6, 7, 9, 10, 11, 13, 14, 15
                        Return
                    Case Else
                        Return
                End Select

                ' Any Cause2 text marks the forward as BNA, which is then reported as OFF.
                If Len(Packet.Value("Cause2")) > 0 Then sDevice = "BNA"

                If Len(sEvent) = 0 Then sEvent = "OFF"
                ' External types are ignored. Only an all-calls forward with bFirst clear is
                ' reported with its target; every other type becomes OFF.
                If bExt Then
                    Return
                ElseIf sDevice <> "ALL" Then
                    sEvent = "OFF"
                End If

                If bFirst Then sEvent = "OFF"

                ' Cached so FeatureCommand can refuse to cancel a forward that is already off.
                m_Forwards.Value("E" & sHoldConn) = sEvent
                PostDeviceEvent("Update", sHoldConn, New dbValues("ForwardState=" & sEvent))
                Return

            Case "RESPONSE"
                ' There is no Return here. After ProcessResponse, the packet still reaches the
                ' common tail, which posts it only if its device matches a monitor.
                ProcessResponse(Packet)

            Case "BUTTONPRESS"
                Return

            Case "SYSTEMLOGIN"
                PostEquipmentInformation("Connected")
                PostEquipmentState("CONNECTED")
                Return

            Case "SYSTEMLOGOUT"
                PostEquipmentInformation("Disconnected")
                PostEquipmentState("DISCONNECTED")
                Return

            Case "CONFERENCED"
                'Leave as is

            Case "CLEARED"
                sTelV2 = Packet.Value("ConnectionDevice")
                sTelV2 = Left(sTelV2, InStr(sTelV2 & ":", ":") - 1)
                ' CLEARED events are delayed by m_ClearDelay, and the device is read again from
                ' ConnectionDevice.
                x.Value("Delay") = m_ClearDelay

            Case "RINGING"
                ' Ringing reported for a device other than the monitored one means the monitored
                ' device is the caller, so the event becomes RINGBACK.
                If sHoldConn <> sTelV2 Then
                    sDevice = Packet.Value("CallerDevice")
                    sTelV2 = sHoldConn
                    sEvent = "RINGBACK"
                End If

            ' A diverted call leaves this device, so it is reported as CLEARED after the clear
            ' delay.
            Case "DIVERTED"
                sEvent = "CLEARED"
                x.Value("Delay") = m_ClearDelay

            Case "PRIVATEEVENT191"
                Return

            Case "CONNECTED"
                ' CONNECTED is posted even when the event's device is not the monitored device.
                bCommit = True

            Case "DISCONNECTED"
                x.Value("CalledDevice") = ""
                x.Value("CalledTel") = ""
                ' Only a disconnect of the device's own "<device>:<device>" end stays
                ' DISCONNECTED; any other disconnect is reported as CLEARED.
                If sDevice <> sHoldConn & ":" & sHoldConn Then sEvent = "CLEARED"

            Case "HELD"

            Case "NETWORK"
                sEvent = "RINGBACK"

            Case "DIALTONE", "DIALING"

            ' QUEUED and RETRIEVED are mapped to RINGING and CONNECTED, each with a Cause note.
            Case "QUEUED"
                sEvent = "RINGING"
                x.Value("Cause") = "Queued"

            Case "RETRIEVED"
                sEvent = "CONNECTED"
                x.Value("Cause") = "Retrieved"

            ' Three views of one transfer, chosen by which party the monitored device is. The
            ' transferring device clears both its calls. The consultation target takes the
            ' ConnectionId2 id with the state its old call had. Any other party moves to
            ' ConnectionId4 and clears its old call if the id changed.
            Case "TRANSFERRED"
                '********* This is mid-call Transfer Event **********
                Dim sConsultDev As String = Packet.Value("SubjectDevice2", "")
                sConsultDev = Left(sConsultDev, InStr(sConsultDev & ":", ":") - 1)
                If sHoldConn = sTelV2 Then
                    'Original Connection extension is transferring...
                    'Clear Original connection (TransferringConn)
                    x.Value("Call") = Packet.Value("ConnectionId2")
                    x.Value("Call") = x.Value("Trunk")
                    ' Posts CLEARED for the ConnectionId2 call. x is rebuilt next, so the second
                    ' clear carries only a 200 ms delay.
                    PostConnectionEvent(sHoldConn, sHoldConn & "-" & Packet.Value("ConnectionId2"), "CLEARED", x)

                    'Clear Calling system device
                    x = New dbPacket("Packet", "Delay=200")
                    PostConnectionEvent(sHoldConn, sHoldConn & "-" & sCallingDev, "CLEARED", x)
                    Return

                ElseIf sHoldConn = sConsultDev Then
                    'Consultation extension is receiving...
                    'Update Transferring (ConnectionId0) to Consultation as CONNECTED
                    'Clear Consultation connection (ConnectionId1)

                    'Regression
                    sEvent = "CONNECTED"
                    ' Carries over the state of the previous call "<device>-<call id>", or
                    ' CONNECTED when that call is not tracked.
                    For iCall = 1 To UBound(Connections)
                        If Connections(iCall).Id = sHoldConn & "-" & sCallingDev Then
                            sEvent = Connections(iCall).Value("State")
                            Exit For
                        End If
                    Next iCall

                    'Csta Bugs
                    x.Value("Call") = Packet.Value("ConnectionId2")
                    x.Value("Call") = x.Value("Trunk")
                    ' PreviousConnection tells PostConnectionEvent to rename the tracked slot to
                    ' the new id instead of creating a new slot.
                    x.Value("PreviousConnection") = sHoldConn & "-" & sCallingDev

                    PostConnectionEvent(sHoldConn, sHoldConn & "-" & Packet.Value("ConnectionId2"), sEvent, x)
                    Return

                Else
                    'Consultation Extension is Receiving...
                    'Clear Transferring (ConnectionId0)
                    'Update Consultation connection (ConnectionId1) as CONNECTED.

                    'Regression
                    sEvent = "CONNECTED"
                    For iCall = 1 To UBound(Connections)
                        If Connections(iCall).Id = sHoldConn & "-" & sCallingDev Then
                            sEvent = Connections(iCall).Value("State")
                            Exit For
                        End If
                    Next iCall

                    'Csta Bugs
                    x.Value("Call") = Packet.Value("ConnectionId4")
                    x.Value("Call") = x.Value("Trunk")
                    PostConnectionEvent(sHoldConn, sHoldConn & "-" & Packet.Value("ConnectionId4"), sEvent, x)
                    If Packet.Value("ConnectionId4") <> sCallingDev Then
                        PostConnectionEvent(sHoldConn, sHoldConn & "-" & sCallingDev, "CLEARED")
                    End If
                    Return
                End If

            Case "CALLINFO"
                Return

        End Select

        ' Common tail. Unless the event is CONNECTED, it must belong to the monitored device (the
        ' text before the colon). With device, call id and event all present, it becomes a
        ' connection event; otherwise the raw packet is posted as a device event.
        If sHoldConn <> Left(sDevice, InStr(sDevice & ":", ":") - 1) And Not bCommit Then Return
        If Len(sHoldConn) > 0 And Len(sDevice) > 0 And Len(sCallingDev) > 0 And Len(sEvent) > 0 Then
            x.Value("Call") = sCallingDev
            x.Value("Call") = x.Value("Trunk")
            ' For "<device>:..." the full text is stored as Address, which ConnectionCommand later
            ' uses in place of the bare device.
            If Left(sDevice, Len(sHoldConn) + 1) = sHoldConn & ":" Then         'If interoffice, protect address passed.
                x.Value("Address") = sDevice
            End If
            PostConnectionEvent(sHoldConn, sHoldConn & "-" & sCallingDev, sEvent, x)
        ElseIf Len(sHoldConn) > 0 Then
            PostDeviceEvent(Packet.Value("Event"), sHoldConn, Packet)
        End If
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  ProcessCsta")
        Resume Next
    End Sub


    ''' <summary>
    ''' Looks up and removes the tag stored for the reply's invoke id, then splits it at the first
    ''' colon into kind and detail. It acts on the Function of the reply, or on Outcome when
    ''' Function is missing. Replies with no stored tag are ignored.
    ''' </summary>
    Public Sub ProcessResponse(ByVal Packet As dbPacket)
        On Error GoTo vbErrorHandler
        Dim iCall As Long
        Dim sHoldConn As String = ""
        Dim sDevice As String
        Dim sState As String
        Dim sExtended As String
        Dim xPacket As dbPacket

        'Get outstanding request for responses.
        iCall = Packet.Value("InvokeId")
        SyncLock (Requests)
            If Requests.ContainsKey(iCall) Then
                sHoldConn = Requests(iCall)
                Requests.Remove(iCall)
            End If
        End SyncLock
        If Len(sHoldConn) = 0 Then Return

        sDevice = Mid(sHoldConn, InStr(sHoldConn & ":", ":") + 1)
        sHoldConn = Left(sHoldConn, InStr(sHoldConn & ":", ":") - 1)

        'Process request based on response Id.
        Select Case UCase(Packet.Value("Function", Packet.Value("Outcome")))
            ' Failures matter only for monitor starts, which post FAILED and move on to the next
            ' queued monitor, and for snapshots of real devices, which post OFFLINE.
            Case "FAILURE", "REJECT"
                Select Case UCase(sHoldConn)
                    Case "MONITOR"
                        PostEquipmentInformation("Monitor failed: " & sDevice)
                        PostDeviceEvent("Update", sDevice, New dbValues("State=FAILED"))

                        'Moved from Monitor()
                        If MonitorWait Then Call Monitor("#Next", "", "")
                    Case "SNAPSHOT"
                        If sDevice = "00" Then Return
                        PostDeviceEvent("Update", sDevice, New dbValues("State=OFFLINE"))
                End Select


                Return

            Case "MONITORSTART"
                If UCase(Packet.Value("Outcome")) = "SUCCESS" Then
                    PostEquipmentInformation("Monitor success: " & sDevice)

                    ' The switch's monitor id for this device; an old entry with the same id is
                    ' replaced.
                    iCall = Packet.Value("Monitor", -1)
                    If iCall = -1 Then Return
                    SyncLock Monitors
                        If Monitors.ContainsKey(iCall) Then Monitors.Remove(iCall)
                        Monitors.Add(iCall, sDevice)
                    End SyncLock


                    PostDeviceEvent("Update", sDevice, New dbValues("State=ONLINE"))
                    ' A new monitor queries DND and forwarding so the host starts with the current
                    ' feature states.
                    QueryDevice(sDevice, CstaFeature.DoNotDisturb)         'Get device state
                    QueryDevice(sDevice, CstaFeature.Forwarding)           'Get extension forward state
                Else
                    PostDeviceEvent("Update", sDevice, New dbValues("State=OFFLINE"))
                End If

                'Moved from Monitor()
                If MonitorWait Then Call Monitor("#Next", "", "")


            Case "MONITORSTOP"
                iCall = Packet.Value("Monitor", -1)
                If iCall = -1 Then Return
                SyncLock Monitors
                    If Monitors.ContainsKey(iCall) Then Monitors.Remove(iCall)
                End SyncLock
                PostDeviceEvent("Update", sDevice, New dbValues("State=OFFLINE"))

            ' For "CONSULT:201:201-5" the detail is "201:201-5", and the original call 201-5 on
            ' device 201 is marked HELDXFER. For "BLIND:201-5", a TRANSFERCOMPLETE joins 201-5
            ' with the new consultation call named in the reply.
            Case "CONSULT"
                If Len(sDevice) = 0 Then Return
                If sHoldConn = "CONSULT" Then
                    sHoldConn = Mid(sDevice, InStr(sDevice & ":", ":") + 1)
                    sDevice = Microsoft.VisualBasic.Left(sDevice, InStr(sDevice & ":", ":") - 1)
                    PostConnectionEvent(sDevice, sHoldConn, "HELDXFER")
                ElseIf sHoldConn = "BLIND" Then
                    'Transfer
                    xPacket = New dbPacket
                    xPacket.Value("Command") = "TransferComplete"
                    xPacket.Value("Connection") = sDevice
                    xPacket.Value("Consultation") = Packet.Value("ConnectionTel") & "-" & Packet.Value("ConnectionId")
                    ConnectionCommand(xPacket)
                End If

            Case "SNAPSHOT"
                ' A missing ConnectionState counts as IDLE, which is reported as ONHOOK.
                Select Case UCase(Packet.Value("ConnectionState", "IDLE"))
                    Case "IDLE"
                        PostDeviceEvent("Update", sDevice, New dbValues("State=ONHOOK"))
                    Case Else
                        PostDeviceEvent("Update", sDevice, New dbValues("State=OFFHOOK,Connection=" & Packet.Value("ConnectionTel") & "-" & Packet.Value("ConnectionId")))
                End Select

            Case "QUERY"
                ' The detail "<device>,<feature>" is split at the comma.
                sState = Mid(sDevice, InStr(sDevice, ",") + 1)
                sDevice = Microsoft.VisualBasic.Left(sDevice, InStr(sDevice, ",") - 1)
                Select Case sState
                    Case CstaFeature.None
                        'Do Nothing;
                    Case CstaFeature.Forwarding
                        ' Walks CauseNum, CauseNum2 … CauseNum6 and stops at the first missing
                        ' one. An entry with value 0 or 1 takes its target from the matching p1
                        ' field, a space-separated list of hex character codes, so "33 30 35"
                        ' gives "305". The last such entry wins, and an empty target counts as
                        ' OFF.
                        Dim k As Integer, iState As Integer
                        sState = "OFF"
                        For k = 1 To 6
                            sExtended = Microsoft.VisualBasic.IIf(k = 1, "", k & "")
                            If Not (Packet.HasValue("CauseNum" & sExtended)) Then Exit For
                            iState = Val(Packet.Value("CauseNum" & sExtended))
                            If iState <= 1 Then
                                sState = ""
                                sExtended = Packet.Value("p1" & sExtended)
                                While Len(sExtended)
                                    sState = sState & ChrW(Val("&h0" & Microsoft.VisualBasic.Left(sExtended, InStr(sExtended & " ", " ") - 1)))
                                    sExtended = Mid(sExtended, InStr(sExtended & " ", " ") + 1)
                                End While
                                If Len(sState) = 0 Then sState = "OFF"
                            End If
                        Next k
                        m_Forwards.Value("E" & sDevice) = sState
                        PostDeviceEvent("Update", sDevice, New dbValues("ForwardState=" & sState))
                    Case CstaFeature.DoNotDisturb
                        ' DND is reported ON only when the reply's Monitor value is 255.
                        PostDeviceEvent("Update", sDevice, New dbValues("DndState=" & Microsoft.VisualBasic.IIf(Val(Packet.Value("Monitor", 0)) = 255, "ON", "OFF")))
                End Select
        End Select
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  ProcessResponse")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns the next invoke id in the range 1 to 126. The static counter starts at 1 and is
    ''' incremented before use, so the first id is 2 and 126 wraps to 1. A non-empty tag is recorded
    ''' in Requests under that id for ProcessResponse.
    ''' </summary>
    Public Function NextInvokeId(Optional ByVal sRequestId As String = "") As Integer
        On Error GoTo vbErrorHandler
        'Generate requestId values
        Static RequestId As Integer = 1

        SyncLock Requests
            RequestId = RequestId + 1
            If RequestId > 126 Then RequestId = 1

            If Len(sRequestId) > 0 Then Requests.Add(RequestId, sRequestId)
            Return RequestId
        End SyncLock

vbErrorHandler:
        DealError(Err.Description & "  @  NextInvokeId")
        Resume Next
    End Function

    ''' <summary>
    ''' Returns empty for values starting with T, C or G, and otherwise cuts the value at the first
    ''' colon, so "201:x" gives "201". An empty value tests " " and returns empty.
    ''' </summary>
    Public Function toValidateTel(ByVal sTel As String) As String
        On Error GoTo vbErrorHandler

        If InStr("TCG", Left(sTel & " ", 1)) <> 0 Then Return ""
        Return Microsoft.VisualBasic.Left(sTel, InStr(sTel & ":", ":") - 1)

vbErrorHandler:
        DealError(Err.Description & "  @  toValidateTel")
        Resume Next
    End Function

#End Region

#Region "IEquipment_EquipmentEvent"

    ''' <summary>
    ''' Raised from RaisePoolEvent or RaiseDelayEvent; each Post method stamps Event, Entity and
    ''' EventNo on the packet before it is raised.
    ''' </summary>
    Public Event EquipmentEvent(ByVal Packet As UCClient.dbPacket) Implements IEquipment.EquipmentEvent

    ''' <summary>
    ''' Sends a text note as an "Information" event. It also writes to diagnostics when m_Debug is
    ''' above 0 and to the "All" debug file.
    ''' </summary>
    Public Sub PostEquipmentInformation(ByVal sText As String)
        On Error GoTo vbErrorHandler
        Dim x As New dbPacket

        x.Value("Values\Text") = sText
        If m_Debug > 0 Then Common.DiagnosticsOutput(sText, "", "", "")
        Me.DebugOutput("All", "Info: " & sText)
        Me.PostEquipmentEvent("Information", x)
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ PostEquipmentInformation")
        Resume Next
    End Sub

    ''' <summary>
    ''' Like PostEquipmentInformation, but marks the text with Translate=1 and posts an "Error"
    ''' event.
    ''' </summary>
    Public Sub PostEquipmentError(ByVal sText As String)
        On Error GoTo vbErrorHandler
        Dim x As New dbPacket

        x.Value("Values\Text") = sText
        x.Value("Translate") = "1"
        Me.DebugOutput("Error", sText)
        Me.PostEquipmentEvent("Error", x)
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ PostEquipmentError")
        Resume Next
    End Sub

    ''' <summary>
    ''' Equipment state changes go out as an "Update" event carrying Values\State.
    ''' </summary>
    Public Sub PostEquipmentState(ByVal sState As String)
        On Error GoTo vbErrorHandler
        Dim x As New dbPacket

        x.Value("Values\State") = sState
        Me.DebugOutput("All", "State: " & sState)
        Me.PostEquipmentEvent("Update", x)
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ PostEquipmentState")
        Resume Next
    End Sub

    ''' <summary>
    ''' Stamps a clone of Vars (or a new packet) with EventNo, Event and Entity EQUIPMENT, then
    ''' queues it on the thread pool, so the caller does not wait for host handlers.
    ''' </summary>
    Public Sub PostEquipmentEvent(ByVal sEvent As String, _
                                  Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo vbErrorHandler

        If Vars Is Nothing Then
            Vars = New dbPacket
        Else
            Vars = Vars.Clone("")
        End If

        EventNo = Microsoft.VisualBasic.IIf((EventNo = 100000), 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "EQUIPMENT"
        Me.DebugOutput("Event", sEvent & ": " & Vars.OuterXml)

        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)

        Exit Sub
vbErrorHandler:
        DealError(Err.Description & " @ PostEquipmentEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Unlike PostEquipmentEvent, this writes its fields into the packet it is given; ProcessCsta,
    ''' for example, passes its parsed packet. An empty device raises nothing.
    ''' </summary>
    Public Sub PostDeviceEvent(ByVal sEvent As String, _
                               ByVal sDevice As String, _
                               Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo vbErrorHandler
        If Vars Is Nothing Then Vars = New dbPacket()
        If Len(sDevice) = 0 Then Return

        EventNo = Microsoft.VisualBasic.IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice
        Me.DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)

        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)

        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ PostDeviceEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Central store for call state. It finds or creates the Connections slot for ConnId, applies
    ''' the state change, merges Vars into the slot and raises a CONNECTION event with Event Update,
    ''' Remove or Private. CLEARED frees the slot. ConnId "*" with CLEARED clears every tracked call
    ''' of sDevice, or of all devices when sDevice is "*".
    ''' </summary>
    Public Sub PostConnectionEvent(ByVal sDevice As String, _
                                   ByVal ConnId As String, _
                                   ByVal sState As String, _
                               Optional ByVal Vars As dbPacket = Nothing)
        On Error GoTo vbErrorHandler
        Dim iConn As Integer, iNew As Integer, i As Integer, sConsult As String, oConn As Connection

        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Return

        If Vars Is Nothing OrElse Not (Vars.Valid) Then
            Vars = New dbPacket
        Else
            Vars = Vars.Clone("")
        End If

        ' A state starting with "_" is a private state, so "_Busy" raises Event Private with
        ' Private\State Busy.
        If UCase(sState) = "CLEARED" Then
            Vars.Value("Event") = "Remove"
        ElseIf Left(sState, 1) = "_" Then
            Vars.Value("Event") = "Private"
            Vars.Value("Private\State") = Mid(sState, 2)
        Else
            Vars.Value("Event") = "Update"
            If UCase(sState) <> "UPDATE" Then Vars.Value("State") = sState
        End If
        Vars.Value("Device") = sDevice

        ' PreviousConnection lets a new id take over an existing slot: either the slot with that
        ' exact id, or, when given as "#<state>", the first slot of this device in that state.
        Dim sPrevious As String = Vars.Value("PreviousConnection")
        If Len(ConnId) > 0 Then
            iNew = 0
            ' The loop exits on an exact id match or on a rename. Otherwise i ends at UBound + 1
            ' and iNew holds the first free slot, if there is one.
            For i = 1 To UBound(Connections)
                If Connections(i).Id = ConnId Then
                    Exit For
                ElseIf Len(sPrevious) > 0 Then
                    If Connections(i).Id = sPrevious Then                               'Matched Expected Previous Connection
                    ElseIf Left(sPrevious, 1) = "#" Then
                        If Connections(i).Value("Device") = sDevice AndAlso Connections(i).Value("State") = Mid(sPrevious, 2) Then
                        Else
                            GoTo MATCHNEW
                        End If
                    Else
                        GoTo MATCHNEW
                    End If
                    Connections(i).Value("Id") = ConnId
                    Exit For
                End If
' Label shared by slots that did not match; the wildcard clear and the free-slot search run here.
MATCHNEW:
                If UCase(sState) = "CLEARED" Then
                    ' Each matching call is cleared through a recursive call. iNew = −1 then stops
                    ' the outer call from creating a slot for "*".
                    If ConnId = "*" And Len(Connections(i).Id) > 0 Then
                        If sDevice = "*" Or Connections(i).Value("Device") = sDevice Then
                            PostConnectionEvent(Connections(i).Value("Device"), Connections(i).Id, "CLEARED")
                            iNew = -1
                        End If
                    End If
                End If
                'Find new connection or original connection
                If iNew = 0 AndAlso Len(Connections(i).Id) = 0 Then iNew = i
            Next i

            If iNew = -1 Then Return
            iConn = i
            If iConn > UBound(Connections) Then                                 'If iNew then A free connection slot
                ' No slot is created for an UPDATE unless a PreviousConnection was given; in that
                ' case the new slot starts as CREATED.
                If IsTrue(Vars.Value("_NoCreate")) Then Return
                If UCase(sState) = "UPDATE" Then
                    If Len(sPrevious) = 0 Then Return               'This allows iNew Stale connection slots
                    sState = "CREATED"
                End If

                ' A free slot is reused before the array is grown by one.
                If iNew > 0 Then
                    iConn = iNew
                Else
                    ReDim Preserve Connections(iConn)
                    Connections(iConn) = New Connection
                End If

                Connections(iConn).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(iConn).Value("Id") = ConnId
                Connections(iConn).Value("Start") = Now
                Connections(iConn).Value("Device") = sDevice
                Connections(iConn).Created = Now
            End If
        End If

        ' A HIDDEN call ignores every change except CLEARED.
        If sState <> "CLEARED" AndAlso Connections(iConn).Value("State") = "HIDDEN" Then Return

        ' Dialed digits are collected on the slot unless the call is already CONNECTED (or Force
        ' is set). SendDialedDigit reports them after a pause, and no event is raised now.
        If UCase(sState) = "DIALEDDIGIT" Then
            If IsTrue(Vars.Value("Force")) Or UCase(Connections(iConn).Value("State")) <> "CONNECTED" Then
                Connections(iConn).Value("DialedDigits") = Connections(iConn).Value("DialedDigits") & Vars.Value("Digit")
                Connections(iConn).Value("_DigitXfer") = "1"
            End If
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Me.SendDialedDigit, Connections(iConn))
            Return
        ElseIf UCase(sState) = "ACTIVE" Then
            sState = "UPDATE"
            Vars.Value("State") = sState
            'Because PBX does not report resume hold directly, evaluate device state.
            For Each oConn In Connections
                If oConn Is Nothing Then
                ElseIf oConn.Value("Device") = sDevice And oConn.Value("State") = "CONNECTED" And oConn.Id <> ConnId Then
                    Me.PostConnectionEvent(sDevice, oConn.Id, "HELDXFER")
                ElseIf oConn.Value("Device") = sDevice And (oConn.Value("State") = "HELD" Or oConn.Value("State") = "HELDXFER") And oConn.Id = ConnId Then
                    Vars.Value("State") = "CONNECTED"
                End If
            Next
            'It did occur to me that the PBX may also put the old connection on hold.
        ElseIf UCase(sState) = "CONNECTED" Then
            sConsult = Connections(iConn).Value("DialedDigits")
            If Len(sConsult) > 0 Then
                Vars.Value("CalledTel") = sConsult
                Connections(iConn).Value("DialedDigits") = ""
            End If
        End If

        Vars.Value("Id") = ""
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(iConn).Value("DynamicId")
        Connections(iConn).Merge(Vars, False)

        ' A real state is stored on the slot. For UPDATE or an empty state, the event reports the
        ' slot's current state instead.
        If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
            Connections(iConn).Value("State") = sState
        Else
            Vars.Value("State") = Connections(iConn).Value("State")
        End If
        ' A new Connection has an empty Id, which makes the slot free for reuse by the search
        ' above.
        If UCase(sState) = "CLEARED" Then
            Connections(iConn) = New Connection()
        ElseIf UCase(sState) = "HIDDEN" Then
            Vars.Value("Event") = "Remove"
        End If

        EventNo = Microsoft.VisualBasic.IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId
        ' At debug level 5 and above, each event is appended to a file named after the connection
        ' id, with /, :, *, < and > replaced by _.
        If m_Debug > 4 And ConnId <> "*" Then
            My.Computer.FileSystem.WriteAllText(m_DebugDir & "Conn" & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt", Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXml & vbCrLf, True)
        End If

        ' DontSend updates the stored state without raising an event.
        If IsTrue(Vars.Value("DontSend")) Then Return

        ' A positive Delay (in milliseconds) raises the event later on a pool thread. CLEARED and
        ' DIVERTED events carry m_ClearDelay here.
        If Val(Vars.Value("Delay")) > 0 Then
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
            Return
        End If

        ' Otherwise the event is raised on the current thread unless m_EventPool is set.
        If m_EventPool Then
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Me.RaisePoolEvent, Vars)
        Else
            RaisePoolEvent(Vars)
        End If
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ PostConnectionEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Finds a tracked call on sDevice. With ConnId "#&lt;state&gt;" it returns the first call in
    ''' that state; otherwise it returns the call whose Id equals ConnId. Empty input or no match
    ''' returns Nothing.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, _
                                  ByVal ConnId As String) As connection
        On Error GoTo vbErrorHandler
        Dim i As Integer

        'Locate an existing connection
        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Return Nothing

        For i = 1 To UBound(Connections)
            If Not (Connections(i) Is Nothing) Then
                If Len(Connections(i).Id) <> 0 Then
                    If Connections(i).Value("Device") <> sDevice Then
                        'Device does not match...
                    ElseIf Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
                        If Connections(i).Value("State") = Mid(ConnId, 2) Then Return Connections(i)
                    ElseIf Connections(i).Id = ConnId Then
                        Return Connections(i)
                    End If
                End If
            End If
        Next
        Return Nothing

vbErrorHandler:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Compares the numeric value of each slot's Id with hDevice; an hDevice of 0 returns Nothing.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, _
                                  ByVal hDevice As UInt32) As Connection
        On Error GoTo vbErrorHandler
        Dim i As Integer

        'Locate an existing connection
        If Len(sDevice) = 0 Or hDevice = 0 Then Return Nothing

        For i = 1 To UBound(Connections)
            If Not (Connections(i) Is Nothing) Then
                If Len(Connections(i).Id) <> 0 Then
                    If Connections(i).Value("Device") <> sDevice Then
                        'Device does not match...
                    ElseIf Val(Connections(i).Id & "") = hDevice Then
                        Return Connections(i)
                    End If
                End If
            End If
        Next

        Return Nothing
vbErrorHandler:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Pool-thread entry that raises EquipmentEvent with the packet passed in state.
    ''' </summary>
    Public Sub RaisePoolEvent(ByVal state As Object)
        On Error GoTo vbErrorHandler
        Dim Vars As dbPacket = state

        RaiseEvent EquipmentEvent(Vars)

        Exit Sub
vbErrorHandler:
        DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sleeps for the packet's Delay in milliseconds and then raises it, so a CLEARED event reaches
    ''' the host after m_ClearDelay.
    ''' </summary>
    Public Sub RaiseDelayEvent(ByVal state As Object)
        On Error GoTo vbErrorHandler
        Dim Vars As dbPacket = state

        System.Threading.Thread.Sleep(Vars.Value("Delay"))
        RaiseEvent EquipmentEvent(Vars)
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  RaiseDelayEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs ConnectionCommand for the packet after its Delay in milliseconds.
    ''' </summary>
    Public Sub RaiseDelayCommand(ByVal state As Object)
        On Error GoTo vbErrorHandler
        Dim xPacket As dbPacket = state

        System.Threading.Thread.Sleep(xPacket.Value("Delay"))
        Call ConnectionCommand(xPacket)
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  RaiseDelayCommand")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reports the collected digits after a 3-second pause if the call is still not CONNECTED and
    ''' no further digit has arrived. Each digit queues its own worker, so dialing 2, 0, 1 quickly
    ''' leads to a single update with CalledTel 201, sent by the last worker.
    ''' </summary>
    Public Sub SendDialedDigit(ByVal state As Object)
        On Error GoTo vbErrorHandler
        Dim Conn As Connection = state
        Dim sWait0 As System.Threading.ManualResetEvent
        Dim sDigits As String

        sDigits = Conn.Value("DialedDigits")
        If Len(sDigits) = 0 Then Return

        ' The event is never signalled, so WaitOne acts as a 3000 ms timed wait.
        sWait0 = New System.Threading.ManualResetEvent(False)
        sWait0.WaitOne(3000, False)
        If UCase(Conn.Value("Values\State")) = "CONNECTED" Then Return
        If Len(sDigits) <> Len(Conn.Value("DialedDigits")) Then Return
        ' Reposted with the slot's current state, so only CalledTel changes.
        Me.PostConnectionEvent(Conn.Value("Device"), Conn.Id, Conn.Value("State"), New dbValues("CalledTel=" & sDigits))
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  SendDialedDigit")
        Resume Next
    End Sub

#End Region

#Region "Interfaces.IEquipment.Functions"

    ''' <summary>
    ''' Keeps 0-9, * and #. With AllowSpace it also keeps . ( ) + when the next non-blank character
    ''' is a digit, and collapses runs of spaces to one. So "(555) 123" stays "(555) 123", but
    ''' without AllowSpace it becomes "555123".
    ''' </summary>
    Protected Function DigitsOnly(ByVal Txt As String, _
                          Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo vbErrorHandler
        Dim sVal As String = ""

        While Len(Txt)
            If InStr("0123456789*#", Left$(Txt, 1)) Then
                sVal = sVal & Left$(Txt, 1)
            End If
            If AllowSpace _
                And InStr(".()+", Left$(Txt, 1)) _
                And InStr("0123456789", Left$(Trim$(Mid$(Txt, 2, 10)) & "x", 1)) > 0 Then
                sVal = sVal & Left$(Txt, 1)
            End If
            If AllowSpace And (Left$(Txt, 1) = " ") And Not (Right$(" " & sVal, 1) = " ") Then
                sVal = sVal & " "
            End If
            Txt = Mid$(Txt, 2)
        End While

        Return sVal

vbErrorHandler:
        DealError(Err.Description & "  @  basGlobal.DigitsOnly")
        Resume Next
    End Function

    ''' <summary>
    ''' Keeps the letters a–z in either case; with AllowSpace, runs of spaces collapse to one.
    ''' </summary>
    Protected Function AlphaOnly(ByVal Txt As String, _
                          Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo vbErrorHandler
        Dim sVal As String = ""

        While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left$(Txt, 1), CompareMethod.Text) Then
                sVal = sVal & Left$(Txt, 1)
            End If
            If AllowSpace And (Left$(Txt, 1) = " ") And Not (Right$(" " & sVal, 1) = " ") Then
                sVal = sVal & " "
            End If
            Txt = Mid$(Txt, 2)
        End While

        Return sVal

vbErrorHandler:
        DealError(Err.Description & "  @  basGlobal.AlphaOnly")
        Resume Next
    End Function

#End Region

#Region "INotifySink"

    ''' <summary>
    ''' Returns False when the caller should send a monitor start now and True when it must not. The
    ''' first call sets MonitorWait and proceeds; while MonitorWait is set, calls are queued as
    ''' "device,class;". "#Next" pops the head of the queue into the ByRef arguments, so after
    ''' "202,X;" is queued, the next reply makes Monitor send 202 with class X. An empty queue
    ''' clears MonitorWait.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> ' The host's calls and the event thread's "#Next" share the queue
    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        On Error GoTo vbErrorHandler

        If sDevice = "#Next" Then
            sDevice = Microsoft.VisualBasic.Left(MonitorTodo, InStr(MonitorTodo & ";", ";") - 1)
            MonitorTodo = Mid$(MonitorTodo, InStr(MonitorTodo & ";", ";") + 1)
            sClassType = Mid$(sDevice, InStr(sDevice & ",", ",") + 1)
            sDevice = Microsoft.VisualBasic.Left(sDevice, InStr(sDevice & ",", ",") - 1)
            If Len(sDevice) = 0 Then
                MonitorWait = False
                Return True
            End If
        ElseIf MonitorWait Then
            MonitorTodo = MonitorTodo & sDevice & "," & sClassType & ";"
            Return True
        End If

        MonitorWait = True
        Return False

vbErrorHandler:
        DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
        Resume Next
    End Function

    ''' <summary>
    ''' Same queue scheme for snapshots, with entries "device;" and no class.
    ''' </summary>
    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
        On Error GoTo vbErrorHandler

        If sDevice = "#Next" Then
            sDevice = Microsoft.VisualBasic.Left(SnapshotTodo, InStr(SnapshotTodo & ";", ";") - 1)
            SnapshotTodo = Mid$(SnapshotTodo, InStr(SnapshotTodo & ";", ";") + 1)
            If Len(sDevice) = 0 Then
                SnapshotWait = False
                Return True
            End If
        ElseIf SnapshotWait Then
            SnapshotTodo = SnapshotTodo & sDevice & ";"
            Return True
        End If

        SnapshotWait = True

        Return False

vbErrorHandler:
        DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
        Resume Next
    End Function

    ''' <summary>
    ''' Appends a timestamped line to a per-device file when m_Debug is 3 or more. In the file name,
    ''' /, *, : and @ become _, -, . and _, and a file over 10,000,000 bytes is deleted first.
    ''' </summary>
    Public Sub DebugOutput(ByVal sDevice As String, _
                           ByVal sText As String)
        On Error GoTo vbErrorHandler
        Dim sFile As String

        If m_Debug < 3 Then Return
        ' From this point, file errors are skipped instead of reaching DealError.
        On Error Resume Next

        sFile = m_DebugDir & "Dev" & _
                Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
        sFile = Replace(sFile, "@", "_")
        If File.Exists(sFile) AndAlso FileLen(sFile) > 10000000 Then
            Kill(sFile)
        End If
        My.Computer.FileSystem.WriteAllText(sFile, Now.ToString & "  " & sText & vbCrLf, True)
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & " @ Equipment.DebugOutput")
        Resume Next

    End Sub

    ''' <summary>
    ''' Setting the level also points m_DebugDir at the Log folder under the application directory
    ''' and creates that folder if it is missing.
    ''' </summary>
    Public Property DebugMode() As Integer Implements UCClient.Interfaces.IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(ByVal Value As Integer)
            m_Debug = Value
            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"
            On Error Resume Next
            If Not (My.Computer.FileSystem.DirectoryExists(m_DebugDir)) Then MkDir(m_DebugDir)
        End Set
    End Property


#End Region

End Class
