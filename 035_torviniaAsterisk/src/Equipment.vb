' Implements an IEquipment adapter that drives an Asterisk manager interface over TCP. Configure
' runs a modal settings dialog and returns the edited configuration. Connect turns m_Config into
' connection fields and sets at most one PBX variant flag from PbxFullType. It then opens a
' ClientTcpSession and reports PENDING, so the outcome arrives through the session's events.
' FeatureCommand sends DND and forward requests as UserEvent commands through SendCommand, and
' GetProperty builds a capabilities packet. Both read the variant flags, so Connect must run first
' for variant-specific results. Each method routes errors to DealError and then continues with the
' next statement through Resume Next.
Imports UCClient
Imports UCClient.Interfaces

Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

Partial Public Class Equipment
    'UC 3.0.0.2
    Implements IEquipment

    Private Monitors As New dbPacket
    Public Requests As New Dictionary(Of Integer, String)
    Private Channels As New Dictionary(Of String, Channel)
    ''' <summary>
    ''' Declared WithEvents so that methods of this class can handle the session's events; each
    ''' Connect call replaces this reference with a new session.
    ''' </summary>
    Private WithEvents m_Session As ClientTcpSession
    Private m_Prefix As String = "" 'Prefix for Equipment Devices
    Private m_IsLCC As Boolean = False 'Siemens LCC
    Private m_Is4PSA As Boolean = False '4PSA
    Private m_IsMyPBX As Boolean = False 'MyPBX
    Private m_IsIQPBX As Boolean = False 'IQPBX
    Private m_IsGigaset As Boolean = False 'GIGASET T640
    Private m_IsClearVox As Boolean = False 'CLEARVOX
    Private m_IsIPCortex As Boolean = False 'IP Cortex
    Private m_IsFreePbx As Boolean = False 'FreePBX
    Private m_IsGrandstream As Boolean = False 'Granstream
    Private m_IsFonality As Boolean = False 'Fonality
    Private m_IsZycoo As Boolean = False 'Zycoo
    Private m_AutoCreate As Boolean = False 'Auto Create Devices
    Private m_AutoDevices As String = "," 'AutoForward Extensions when MyPBX 2.0
    Private m_AutoForward As Boolean = False 'AutoForward Extensions when MyPBX 2.0
    Private m_IgnoreLocal As Boolean = True 'Ignore Local Channels
    Private m_UseNotify As Boolean = False 'Use "event: notify" to generate RING event
    Private m_UsePeerStatus As Boolean = True 'Use PeerStatus to generate availability events
    Private m_Version As String = "1.0"
    Private m_EntDevices As Entities
    Private m_EntTenants As Entities
    Private m_Xfers As New dbPacket
    Private m_Trunk As String = "" 'Trunk Id
    Private m_Ip As String = "" 'Asterisk server IP
    Private m_User As String = "" 'Asterisk user
    Private m_Context As String = "default" 'Asterisk context
    Private m_TrunkContext As String = "trunk" 'TrunkContext
    Private m_Password As String = "" 'Asterisk password
    ''' <summary>
    ''' Connect fills this from config, variant defaults or an "ip:port" address, and turns a zero
    ''' result into 5038.
    ''' </summary>
    Private m_Port As Integer 'Asterisk port 5038
    Private m_Buffer As String = "" 'Data buffer
    Private m_Dir As New dbPacket("Directory")
    ''' <summary>
    ''' Created unsignaled, so any wait on it blocks until something sets it.
    ''' </summary>
    Private m_DirSync As New ManualResetEvent(False)
    Private m_Joins As New dbPacket
    Private m_Trunks As String = ","
    Private EventSynch As New Object
    Private m_FastDialDevs As String = ""
    Private FastDialSynch As New Object
    Private m_PjSip As Boolean = False
    Private iInvokedId As Integer = 1
    Private mrSend As New Object

    ''' <summary>
    ''' A VB array with upper bound 0, so it holds exactly one Connection slot.
    ''' </summary>
    Public Connections(0) As Connection

    Private EventNo As Integer = 0

    Protected m_Id As String = ""
    Public m_Debug As Integer = 0
    Public m_DebugDir As String = ""
    Friend m_Config As New dbPacket

    Private MonitorWait As Boolean = False
    Private MonitorTodo As String = ""
    Private SnapshotWait As Boolean = False
    Private SnapshotTodo As String = ""
    Private m_Disconnect As Boolean = False

    Private m_EventPool As Boolean = False

#Region "Events"
    Public Event EquipmentEvent As IEquipment.EquipmentEventEventHandler Implements IEquipment.EquipmentEvent
#End Region

#Region "Subs and Functions"
    Public Function Configure(ByVal Config As dbPacket) As dbResult Implements IEquipment.Configure
        ' If a statement fails, DealError records the message and Resume Next continues after it,
        ' so the function can still reach its Return.
        On Error GoTo Err_Description
        Dim ConfForm As New frmConfig
        ' ConfigTemp hands the packet to the dialog, and whatever ConfigTemp references after
        ' ShowDialog returns is sent back with SUCCESS.
        ConfigTemp = Config
        ConfForm.ShowDialog()
        ConfForm.Dispose()
        Return New dbResult("SUCCESS", ConfigTemp)

Exit_Function:
        Exit Function

Err_Description:
        Call DealError(Err.Description & " @ Configure")
        Resume Next
    End Function

    Public Function Connect() As dbResult Implements IEquipment.Connect
        On Error GoTo Err_Description

        ' Every setting below comes from m_Config, so it must be filled before Connect is called.
        m_Trunk = Me.m_Config.Value("TrunkAccess", Nothing)
        m_Ip = Me.m_Config.Value("Ip", "127.0.0.1")
        m_User = Me.m_Config.Value("User", "")
        ' The context is read from the "Ip2" key and is empty when that key is missing, so the
        ' "default" initializer does not survive.
        m_Context = Me.m_Config.Value("Ip2", "") 'Context
        ' Each flag is tested against a different uppercase string, so at most one variant is set;
        ' FreePBX accepts two spellings.
        m_IsGrandstream = (UCase(Me.m_Config.Value("PbxFullType", "")) = "GRANDSTREAM UCM") 'Grandstream
        m_IsFreePbx = ((UCase(Me.m_Config.Value("PbxFullType", "")) = "SANGOMA FREEPBX") Or (UCase(Me.m_Config.Value("PbxFullType", "")) = "FREEPBX")) 'FreePBX
        m_IsIPCortex = (UCase(Me.m_Config.Value("PbxFullType", "")) = "IP CORTEX") 'IP Cortex
        m_IsFonality = (UCase(Me.m_Config.Value("PbxFullType", "")) = "FONALITY") 'Fonality
        m_IsZycoo = (UCase(Me.m_Config.Value("PbxFullType", "")) = "ZYCOO COOVOX") 'Zycoo
        m_IsLCC = (UCase(Me.m_Config.Value("PbxFullType", "")) = "LCC") 'Siemens LCC
        m_IsClearVox = (UCase(Me.m_Config.Value("PbxFullType", "")) = "CLEARVOX") 'CLEARVOX
        m_IsMyPBX = (UCase(Me.m_Config.Value("PbxFullType", "")) = "MYPBX") 'MyPBX
        m_IsIQPBX = (UCase(Me.m_Config.Value("PbxFullType", "")) = "IQPBX") 'IQPBX
        m_Is4PSA = (UCase(Me.m_Config.Value("PbxFullType", "")) = "4PSA") '4PSA
        m_IsGigaset = (UCase(Me.m_Config.Value("PbxFullType", "")) = "GIGASET T640") 'GIGASET T640
        m_IgnoreLocal = IsTrue(Me.m_Config.Value("IgnoreLocal", m_IgnoreLocal)) 'Ignore Local Channels
        m_UsePeerStatus = IsTrue(Me.m_Config.Value("UsePeerStatus", m_UsePeerStatus)) 'Use PeerStatus to generate availability events
        ' Clearing the context for these variants makes the prefix built next plain "SIP/".
        If (m_IsMyPBX Or m_IsIQPBX Or m_IsIPCortex Or m_IsGigaset Or m_IsFonality) Then m_Context = ""
        If (m_IsZycoo = True Or m_IsFreePbx = True) Then m_Context = ""
        ' For example, context "sales" gives "SIP/sales-", and an empty context gives "SIP/".
        m_Prefix = "SIP/" & m_Context & IIf(Len(m_Context) > 0, "-", "") 'Prefix for Equipment Devices
        ' An explicit Prefix setting overrides the computed one, but the ClearVox and Zycoo
        ' branches later overwrite it again.
        m_Prefix = Me.m_Config.Value("Prefix", m_Prefix) 'Prefix for Equipment Devices
        If (m_IsClearVox = True) Then
            m_Context = "telefoons"
            m_Prefix = "SIP/"
            m_TrunkContext = "inkomend" 'TrunkContext
        End If
        ' This runs after the prefix is built, so Ip2 = "Default" still yields prefix
        ' "SIP/default-" while the context becomes empty.
        If (LCase(m_Context) = "default") Then m_Context = ""
        ' The trunk context ends up as "TRUNK", or "INKOMEND" for ClearVox.
        m_TrunkContext = UCase(m_TrunkContext)
        m_Password = Me.m_Config.Value("Password", "") 'Asterisk 5038 password
        SetAllowUnsafeHeaderParsing()
        ' A blank user falls back to admin, and a blank password falls back to a fixed default.
        If (Len(m_User) = 0) Then m_User = "admin" 'Set default username
        If (Len(m_Password) = 0) Then m_Password = "amp111"
        m_Port = Val(Me.m_Config.Value("Port", Nothing)) 'Aserisk port 5038
        ' These variants ignore the Port setting, although an "ip:port" address still overrides it
        ' below.
        If m_IsIPCortex Or m_IsFonality Or m_IsFreePbx Or m_IsMyPBX Then m_Port = 5038 'Set default port
        ' The Grandstream context is set after the prefix was built, so the prefix does not
        ' include it.
        If m_IsGrandstream Then
            m_Port = 7777 'Set default port
            m_Context = "ext-local"
        ElseIf m_IsGigaset Then
            m_User = "admin"
            ' Gigaset re-reads the password with its own default, replacing the generic fallback
            ' set above.
            m_Password = Me.m_Config.Value("Password", "0000")
            m_Port = 5038 'Set default port
        ElseIf m_IsClearVox Then
            m_User = "ctd"
            m_Password = "ctd"
            m_Port = 5038 'Set default port
        ElseIf m_IsZycoo Then
            m_User = "operator"
            m_Prefix = "SIP/" 'Prefix for Equipment Devices
            m_Port = 5038 'Set default port
        End If
        If InStr(m_Ip, ":") > 0 Then 'In iP address contains port
            m_Port = Val(Mid(m_Ip, InStr(m_Ip, ":") + 1)) 'Get port
            m_Ip = Left(m_Ip, InStr(m_Ip, ":") - 1) 'Get IP
        End If
        ' This also covers an address such as "host:" with nothing after the colon.
        If m_Port = 0 Then m_Port = 5038 'Set default port
        m_AutoForward = IsTrue(Me.m_Config.Value("AutoForward", Nothing)) 'Auto Forward Extensions
        m_AutoCreate = IsTrue(Me.m_Config.Value("AutoCreate", Nothing)) 'Auto Create Devices
        ' Spaces are removed, so " 201, 202 " becomes "201,202".
        m_FastDialDevs = Replace(Trim(Me.m_Config.Value("FastCallDevices", Nothing)), " ", "")
        PostEquipmentInformation("Connecting to " & m_Ip & ":" & m_Port) 'Send connection information
        ' The call returns before the connection completes, which is why Connect reports PENDING
        ' instead of SUCCESS.
        m_Session = New ClientTcpSession(m_Ip, m_Port, "Connect", TcpSession.ClientSessionType.BSD, False) 'Open connection asynchronously
        Return New dbResult("PENDING")

Exit_Function:
        Exit Function

Err_Description:
        Call DealError(Err.Description & " @ Connect")
        Resume Next
    End Function

    Public Function Disconnect() As dbResult Implements IEquipment.Disconnect
        On Error GoTo Err_Description
        Call PostEquipmentInformation("Disconnecting")
        ' If Connect never ran, m_Session is Nothing; the error goes to DealError and execution
        ' resumes, so "Disconnected" is still posted and SUCCESS is returned.
        Call m_Session.Close()
        Call PostEquipmentInformation("Disconnected")
        Return New dbResult("SUCCESS")

Exit_Function:
        Exit Function

Err_Description:
        Call DealError(Err.Description & " @ Disconnect")
        Resume Next
    End Function

    Public Function FeatureCommand(ByVal Packet As dbPacket) As dbResult Implements IEquipment.FeatureCommand
        On Error GoTo Err_Description
        Dim Device As String
        Dim State As String
        Dim RequestId As String = Packet.Value("RequestId", "")
        ' The feature name is matched case-insensitively. Any name other than DND or FORWARD
        ' returns FAILURE COMMANDNOTSUPPORTED without sending anything.
        Select Case UCase(Packet.Value("Feature", Nothing))
            Case "DND" 'Do not disturb
                Device = Packet.Value("Device", Nothing)
                State = Packet.Value("State", Nothing)
                ' Gigaset expects a CtiDnd event with a Value field, and other PBXs expect SetDND
                ' with DNDStatus. In both cases IsTrue reduces State to "1" or "0".
                If m_IsGigaset = True Then
                    SendCommand("UserEvent", "", "UserEvent: CtiDnd", _
                         "Exten: " & Device, _
                         "Value: " & IIf(IsTrue(State), "1", "0"))
                Else
                    SendCommand("UserEvent", "", "UserEvent: SetDND", _
                         "Exten: " & Device, _
                         "DNDStatus: " & IIf(IsTrue(State), "1", "0"))
                End If
            Case "FORWARD"
                Device = Packet.Value("Device", Nothing)
                State = Packet.Value("State", Nothing)
                ' Gigaset sends the State text when IsTrue accepts it and "0" otherwise. ClearVox
                ' sends the State text or an empty field, and all other PBXs get State unchanged.
                If m_IsGigaset = True Then
                    SendCommand("UserEvent", "", "UserEvent: CtiCF", _
                        "Exten: " & Device, _
                        "Value: " & IIf(IsTrue(State), State, "0"))
                ElseIf m_IsClearVox Then
                    SendCommand("UserEvent", "", "UserEvent: SetCF", _
                         "Exten: " & Device, _
                         "CFStatus: " & IIf(IsTrue(State), State, ""))
                Else
                    SendCommand("UserEvent", "", "UserEvent: SetCF", _
                         "Exten: " & Device, _
                         "CFStatus: " & State)
                End If
            Case Else 'Not supported
                Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End Select
        ' This result is returned once the command is handed to SendCommand; no reply is awaited
        ' here.
        Return New dbResult("PENDING")

Exit_Function:
        Exit Function

Err_Description:
        Call DealError(Err.Description & " @ FeatureCommand")
        Resume Next
    End Function

    Public Function GetProperty(ByVal sProperty As String) As Object Implements IEquipment.GetProperty
        On Error GoTo Err_Description
        Select Case UCase(sProperty)
            Case "CONFIGURATION"
                Return m_Config
            Case "CAPABILITIES" 'List of supported capabilities by the phone system
                'Create a clean capabilities object in order to fix old Automater settings!!!
                Dim Capabilities As New dbPacket("Capabilities", "Agent=No,Answer=Yes,BlindTransfer=Yes,ClearHold=Yes,Conference=No,Consult=Yes,Deflect=Yes,Hold=Yes,VoiceMail=No,Volume=No,Dnd=Yes,Forward=Yes")
                If m_IsClearVox Then
                    Capabilities.Value("Consult") = "No"
                ElseIf m_IsGigaset Then
                    Capabilities.Value("Consult") = "No"
                    Capabilities.Value("Hold") = "No"
                ElseIf m_IsLCC Then
                    Capabilities.Value("Consult") = "No"
                    Capabilities.Value("Hold") = "No"
                ElseIf m_IsIPCortex Then
                ElseIf m_IsMyPBX Then
                    Capabilities.Value("Answer") = IIf(m_PjSip, "No", "Yes")
                    Capabilities.Value("Hold") = "No"
                ElseIf m_IsFreePbx Then
                ElseIf m_IsZycoo Then
                Else
                End If
                Return Capabilities
            Case Else
                ' Any property name other than the two above returns Nothing.
                Return Nothing
        End Select

Exit_Function:
        Exit Function

Err_Description:
        Call DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Function

    Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements IEquipment.SetProperty
        On Error GoTo Err_Description
        Select Case UCase(sProperty)
            Case "DEVICES"
                ' The value is stored as the Entities object itself. Unrecognized property names
                ' are ignored without raising an error.
                m_EntDevices = oValue
            Case "TENANTS"
                m_EntTenants = oValue
            Case Else
        End Select

Exit_Function:
        Exit Sub

Err_Description:
        Call DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Sub
#End Region

End Class
