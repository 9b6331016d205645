Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports UCClient.Interfaces

''' <summary>
''' The server's start (as a service, or with -exe as a program that shows frmDebug), its settings and
''' listeners, the entity definitions and the helpers that the other files share.
''' </summary>
Module modUCServer

#Region "Globals"
    Public gBaseTcp As Integer = 21050
    Public gCurrPath As String = ""
    Public gTenantName As String = ""
    Public gDiagnostics As Boolean = False
    Public gTenants As Boolean = False
    Public gValidVersion As Boolean = False
    Public gDemoLicense As Boolean = False
    Public gPxpVersion As Boolean = False
    Public gV30 As Boolean = False
    Public gLoginSecurity As Boolean = True
    Public gUserAnonymousLocal As Boolean = False
    Public gUserAnonymousInet As Boolean = False
    Public gUserDynamicCreateLocal As Boolean = False
    Public gUserDynamicCreateInet As Boolean = False
    Public UseUserNames As Boolean = False
    Public gNoBlankCurrentTel As Boolean = False
    Public ClearAbsenceOnLogout As Boolean = False
    Public gLegacyMessaging As Boolean = False
    Public gSmdrDevice As Integer = 0
    Public MaxExtLength As Integer = 6
    Public gRecMuteOn As String = ""
    Public gRecMuteOff As String = ""
    Public gNumberRules As dbPacket = Nothing
    Public gArchive As dbPacket = Nothing
    Public gAvailEvents As New dbPacket("AvailabilityEvents")
    Public gLicenses As dbPacket = Nothing
    Public serverCertificate As X509Certificate = Nothing
    Public sckDebug As New Listener
    Public Branding As IBranding = Nothing

    Friend gLicenseAllocation(0) As LicenseAllocation
    Friend Registrations As New List(Of Registration)
    Friend Monitors As New List(Of Monitor)
    Friend Listeners As New List(Of Listener)
    Private udpFind As UdpClient

    Friend gDefSession As defSession
    Friend gDefConnection As defLiveConnection
    Friend gDefCall As defLive
    Friend gDefUser As defUser
    Friend gDefMessage As defMessage
    Friend gDefChat As defChat
    Friend gDefPeer As defPeer
    Friend gDefStatistic As Statistics.defStatistic
    Friend gDefGeneral As defBase
    Friend gDefDevice, gDefEquipment, gDefCallHistory, gDefConnectionHistory, gDefTenant, gDefSystemPage, gDefFolder, gDefAddressBook, gDefService, gDefMedia As defBase
    Friend gDefs As New Dictionary(Of String, defBase)

    ''' <summary>The local enterprise, the directory of the contacts made for the server's own users.</summary>
    Public ReadOnly Property LocalEnterpriseId As String
        Get
            Return Database.gEnterpriseId
        End Get
    End Property

    ''' <summary>The entities by storage, as defBase.Init sorts them.</summary>
    Private Const EntityNames As String = "SESSION,CALL,CONNECTION,ACDSESSION,MONITOR,REGISTRATION,LICENSEALLOCATION,CERTIFICATE,MEETING," &
        "CALLHISTORY,CONNECTIONHISTORY,ACDSESSIONHISTORY,SESSIONHISTORY,EXTRADATA,TENANT,SITE,FOLDER,MESSAGE,CHAT,DIRECTORY,CONTACT," &
        "QUESTIONNAIRE,GROUP,LINKGROUPENTITY,LINKSKILLENTITY,LINKPOLICYENTITY,TASK,SURVEY,CAMPAIGNQUEUE,COMPANY,COMPANYWORD,COMPUTER," &
        "EQUIPMENT,PEER,DEVICE,ENTERPRISE,ADDRESSBOOK,COSTCODE,USER,CALLBACK,MEDIA,SERVICE,SKILL,POLICY,CAMPAIGN,SYSTEMPAGE,STATISTIC"
#End Region

#Region "Start"
    ''' <summary>With -exe the server runs as a program with frmDebug (local connections only); otherwise as a service.</summary>
    Public Sub Main()
        If InStr(Command(), "-exe", CompareMethod.Text) > 0 Then
            Database.gRunAsExe = True
            InitVars()
            Queue.InitQueues()
            sckDebug.Initialize(gBaseTcp + 9, TcpSession.ClientSessionType.Packet, "")
            Dim frm As New frmDebug
            If Len(gTenantName) > 0 Then frm.Text = frm.Text & " - " & gTenantName
            System.Windows.Forms.Application.Run(frm)
        Else
            BaseService.ServiceMain()
        End If
    End Sub

    ''' <summary>
    ''' Reads the settings and the arguments -port=, -dbname= and -tenantname=, creates the entity definitions
    ''' and opens the listeners: packets on gBaseTcp, the tagged text protocols on the ports their settings give,
    ''' and the FindServer answer on UDP gBaseTcp+9.
    ''' </summary>
    Public Sub InitVars()
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  InitVars")
        Resume Next
dstart:
        gAppName = "UCServer"
        LoadSettings(gAppName)
        gCurrPath = My.Application.Info.DirectoryPath & "\"
        LoadBranding()
        ' The server's phrases, made on this thread: its window loop serves the translator window (Language\Debug, -Translator)
        trPool("UCSERVER") = New Translation("UCServer", Common.GetSetting("Machine\Language", ""))

        Database.dbName = "UCServer"
        For Each sArg As String In Environment.GetCommandLineArgs()
            Dim sValue As String = Mid(sArg, InStr(sArg, "=") + 1)
            Select Case LCase(Left(sArg, InStr(sArg & "=", "=")))
                Case "-port=" : gBaseTcp = Val(sValue)
                Case "-dbname=" : Database.dbName = sValue
                Case "-tenantname=" : gTenantName = sValue
            End Select
        Next
        If InStr(Command(), "-port=", CompareMethod.Text) = 0 Then gBaseTcp = Val(Common.GetSetting("Machine\Port", CStr(gBaseTcp)))

        gDiagnostics = IsTrue(Common.GetSetting("Machine\Diagnostics", "0")) Or InStr(Command(), "-diagnostics", CompareMethod.Text) > 0
        gTenants = IsTrue(Common.GetSetting("Machine\Tenants", "0"))
        gLoginSecurity = IsTrue(Common.GetSetting("Machine\LoginSecurity", "1"))
        gUserAnonymousLocal = IsTrue(Common.GetSetting("Machine\UserAnonymousLocal", "0"))
        gUserAnonymousInet = IsTrue(Common.GetSetting("Machine\UserAnonymousInet", "0"))
        gUserDynamicCreateLocal = IsTrue(Common.GetSetting("Machine\UserDynamicCreateLocal", "0"))
        gUserDynamicCreateInet = IsTrue(Common.GetSetting("Machine\UserDynamicCreateInet", "0"))
        UseUserNames = IsTrue(Common.GetSetting("Machine\UseUserNames", "0"))
        gNoBlankCurrentTel = IsTrue(Common.GetSetting("Machine\NoBlankCurrentTel", "0"))
        ClearAbsenceOnLogout = IsTrue(Common.GetSetting("Machine\ClearAbsenceOnLogout", "0"))
        gSmdrDevice = Val(Common.GetSetting("Machine\SmdrDevice", "0"))
        MaxExtLength = Val(Common.GetSetting("Machine\MaxExtLength", "6"))
        gRecMuteOn = Common.GetSetting("Machine\RecMuteOn", "")
        gRecMuteOff = Common.GetSetting("Machine\RecMuteOff", "")
        Database.gLocalDb = IsTrue(Common.GetSetting("Machine\LocalDb", "0"))
        Database.gUseCE = IsTrue(Common.GetSetting("Machine\UseCE", "0"))

        ' The entity definitions; the stored ones read their tables when InitDb has run.
        For Each sName As String In EntityNames.Split(","c)
            gDefs(sName) = NewEntityDef(sName)
        Next
        gDefGeneral = New defBase : gDefGeneral.Name = "GENERAL"
        gDefSession = gDefs("SESSION") : gDefConnection = gDefs("CONNECTION") : gDefCall = gDefs("CALL")
        gDefUser = gDefs("USER") : gDefMessage = gDefs("MESSAGE") : gDefChat = gDefs("CHAT") : gDefPeer = gDefs("PEER")
        gDefStatistic = gDefs("STATISTIC") : gDefDevice = gDefs("DEVICE") : gDefEquipment = gDefs("EQUIPMENT")
        gDefCallHistory = gDefs("CALLHISTORY") : gDefConnectionHistory = gDefs("CONNECTIONHISTORY") : gDefTenant = gDefs("TENANT")
        gDefSystemPage = gDefs("SYSTEMPAGE") : gDefFolder = gDefs("FOLDER") : gDefAddressBook = gDefs("ADDRESSBOOK")
        gDefService = gDefs("SERVICE") : gDefMedia = gDefs("MEDIA")
        For Each oDef As defBase In gDefs.Values
            If oDef.Storage = "LIVE" Then oDef.Init(oDef.Name)
        Next

        ' The packet listener and the text protocols (a port of 0 leaves one closed)
        AddListener(gBaseTcp, TcpSession.ClientSessionType.Packet, "")
        AddListener(Val(Common.GetSetting("Machine\TelnetPort", "0")), TcpSession.ClientSessionType.Text, "TELNET")
        AddListener(Val(Common.GetSetting("Machine\OaiPort", "0")), TcpSession.ClientSessionType.Binary, "OAI")
        AddListener(Val(Common.GetSetting("Machine\ApiPort", "0")), TcpSession.ClientSessionType.Text, "API")
        AddListener(Val(Common.GetSetting("Machine\SmdrPort", "0")), TcpSession.ClientSessionType.Text, "SMDR")
        AddListener(Val(Common.GetSetting("Machine\WsPort", "0")), TcpSession.ClientSessionType.Text, "WS")
        ' WSS and TLS (packets) need the server's certificate: the .pfx file that Machine\Certificate names
        If Len(Common.GetSetting("Machine\Certificate", "")) > 0 Then
            serverCertificate = New X509Certificate2(Common.GetSetting("Machine\Certificate", ""))
            AddListener(Val(Common.GetSetting("Machine\WssPort", "0")), TcpSession.ClientSessionType.Text, "WSS")
            AddListener(Val(Common.GetSetting("Machine\TlsPort", "0")), TcpSession.ClientSessionType.Packet, "TLS")
        End If

        ' FindServer: a client's UDP broadcast is answered with the server's port
        udpFind = New UdpClient(gBaseTcp + 9)
        udpFind.BeginReceive(AddressOf FindServer_Receive, Nothing)
    End Sub

    Private Function NewEntityDef(sName As String) As defBase
        Dim oDef As defBase
        Select Case sName
            Case "SESSION" : oDef = New defSession
            Case "CONNECTION" : oDef = New defLiveConnection
            Case "CALL" : oDef = New defLive
            Case "USER" : oDef = New defUser
            Case "MESSAGE" : oDef = New defMessage
            Case "CHAT" : oDef = New defChat
            Case "PEER" : oDef = New defPeer
            Case "STATISTIC" : oDef = New Statistics.defStatistic
            Case "EXTRADATA" : oDef = New defExtraData
            Case Else : oDef = New defBase
        End Select
        oDef.Name = sName
        oDef.Storage = IIf(InStr(",SESSION,CALL,CONNECTION,ACDSESSION,MONITOR,REGISTRATION,LICENSEALLOCATION,CERTIFICATE,MEETING,", "," & sName & ",") > 0, "LIVE", "")
        Return oDef
    End Function

    ''' <summary>Reads every stored entity's table into its definition (after InitDb).</summary>
    Public Sub InitEntities()
        For Each oDef As defBase In gDefs.Values
            If oDef.Storage <> "LIVE" Then oDef.Init(oDef.Name)
        Next
    End Sub

    Private Sub AddListener(iPort As Integer, eType As TcpSession.ClientSessionType, sTag As String)
        If iPort <= 0 Then Exit Sub
        Dim l As New Listener
        l.Initialize(iPort, eType, sTag)
        Listeners.Add(l)
    End Sub

    Private Sub FindServer_Receive(ar As IAsyncResult)
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  FindServer_Receive")
        Resume Next
dstart:
        Dim oFrom As IPEndPoint = Nothing
        Dim b() As Byte = udpFind.EndReceive(ar, oFrom)
        Dim p As dbPacket = UCDatabase.StringToPacket(System.Text.Encoding.Unicode.GetString(b))
        If p IsNot Nothing AndAlso UCase(p.Value("Command", "")) = "FINDSERVER" Then
            Dim r() As Byte = System.Text.Encoding.Unicode.GetBytes("<packet><command>FindServer</command><Port>" & gBaseTcp & "</Port><Version>" & GetVersion() & "</Version></packet>")
            udpFind.Send(r, r.Length, oFrom)
        End If
        udpFind.BeginReceive(AddressOf FindServer_Receive, Nothing)
    End Sub

    ''' <summary>The product branding, from Resource.lib or Branding*.dll beside the program, as the clients load it.</summary>
    Private Sub LoadBranding()
        On Error Resume Next
        If InStr(Command(), "-nobranding", CompareMethod.Text) > 0 Then Exit Sub
        Dim sPath As String = gCurrPath & "Resource.lib"
        If Not Exist(sPath) Then
            sPath = Dir$(gCurrPath & "Branding*.dll")
            If Len(sPath) = 0 Then Exit Sub
            sPath = gCurrPath & sPath
        End If
        Branding = CType(CreateNetObjectFrom(sPath, "BrandingLib.Branding"), IBranding)
    End Sub
#End Region

#Region "Entities"
    ''' <summary>The definition for an entity name; names that have none share gDefGeneral, which reads the table of that name.</summary>
    Friend Function GetEntityDef(ByVal sEntity As String) As defBase
        sEntity = UCase(sEntity)
        Select Case sEntity
            Case "RULE", "RULES", "FEDERATION", "FEDERATIONS", "GEOLOCATION", "GEOLOCATIONS", "AVAILABILITYEVENT", "AVAILABILITYEVENTS", "CHANNEL", "CHANNELS"
                sEntity = "EXTRADATA"
            Case ""
                sEntity = "SESSION"
        End Select
        If gDefs.ContainsKey(sEntity) Then Return gDefs(sEntity)
        Return gDefGeneral
    End Function

    Friend Function QuickEntity(ByVal sEntity As String, ByVal oIdOrFilter As Object) As dbEntity
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  QuickEntity")
        Resume Next
dstart:
        If TypeOf oIdOrFilter Is dbPacket Then Return GetEntityDef(sEntity).GetEntity(CType(oIdOrFilter, dbPacket))
        If Len(oIdOrFilter & "") = 0 Then Return Nothing
        Return GetEntityDef(sEntity).GetEntity(CStr(oIdOrFilter))
    End Function

    Friend Function QuickValue(ByVal sEntity As String, ByVal oIdOrFilter As Object, ByVal sField As String) As Object
        Dim oEnt As dbEntity = QuickEntity(sEntity, oIdOrFilter)
        If oEnt Is Nothing Then Return ""
        Return oEnt(sField, "")
    End Function

    ''' <summary>The policy of the session's user: its values under Policy, with the user's own values over them.</summary>
    Friend Function GetPolicy(ByVal Msg As QueueMessage) As Response
        Dim oPacket As New dbPacket("Packet")
        Dim oPolicy As dbPacket = oPacket("Policy", True)
        If Msg.HasSession Then
            Dim oUser As dbEntity = gDefUser.GetEntity(Msg.m_TcpSession.m_Session("UserId", "") & "")
            If oUser IsNot Nothing Then
                Dim oEnt As dbEntity = gDefs("POLICY").GetEntity(oUser("PolicyId", "") & "")
                If oEnt IsNot Nothing Then oPolicy.Merge(oEnt, True)
                oPolicy.Value("Id") = oUser("PolicyId", "")
            End If
        End If
        Return New Response("SUCCESS", oPacket)
    End Function

    ''' <summary>A device's state follows its connections: the state of the newest one, or NOCALLS.</summary>
    Friend Sub DeviceStateChanged(ByVal sDeviceId As String)
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  DeviceStateChanged")
        Resume Next
dstart:
        If Database.NoDeviceState Then Exit Sub
        Dim oDevice As dbEntity = gDefDevice.Cache.GetItem(sDeviceId)
        If oDevice Is Nothing OrElse oDevice.HostSession Is Nothing Then Exit Sub
        Dim oConn As dbEntity = gDefConnection.Cache.GetItem(New dbFilter("DeviceId", sDeviceId))
        Dim sState As String = IIf(oConn Is Nothing, "NOCALLS", "OFFHOOK")
        If oDevice.State = sState Then Exit Sub
        oDevice.State = sState
        Monitor.CheckMatch("UPDATE", "DEVICE", oDevice, "State", Nothing)
    End Sub

    ''' <summary>Number rules (ExtraData type RU): a rule whose Prefix starts the number and whose Type is empty or sType puts Replace in place of the prefix.</summary>
    Friend Sub NumberRuleCheck(ByRef sNumber As String, ByVal bOutgoing As Boolean, ByVal sType As String)
        If gNumberRules Is Nothing Then Exit Sub
        For Each oRule As dbPacket In gNumberRules.SubPackets
            Dim sPrefix As String = oRule.Value("Prefix", "")
            If Len(sPrefix) = 0 OrElse Not sNumber.StartsWith(sPrefix) Then Continue For
            If Len(oRule.Value("Type", "")) > 0 AndAlso UCase(oRule.Value("Type", "")) <> UCase(sType) Then Continue For
            If bOutgoing = IsFalse(oRule.Value("Outgoing", "1")) Then Continue For
            sNumber = oRule.Value("Replace", "") & Mid(sNumber, Len(sPrefix) + 1)
            Exit Sub
        Next
    End Sub

    ''' <summary>True when the telephone preference list (TPS.mdb) blocks the number.</summary>
    Friend Function CheckTPS(ByVal sNumber As String) As Boolean
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  CheckTPS")
        Return False
dstart:
        If Database.gTpsConn Is Nothing Then Return False
        sNumber = DigitsOnly(sNumber)
        If Left(sNumber, Len(gTpsIntCode)) = gTpsIntCode Then sNumber = gTpsStdCode & Mid(sNumber, Len(gTpsIntCode) + 1)
        Dim oCmd As New System.Data.OleDb.OleDbCommand("select count(*) from TPS where Number=?", Database.gTpsConn)
        oCmd.Parameters.AddWithValue("@Number", sNumber)
        Return Val(oCmd.ExecuteScalar & "") > 0
    End Function

    ''' <summary>
    ''' The LICENSE system page: a signed licence list that VerifyLicense accepts, and each Serial/Unlock pair that
    ''' ValidateLicense accepts, give the licensed features; nothing else does.
    ''' </summary>
    Friend Function ProcessCustomLicense(ByVal sCommand As String, ByVal oPacket As dbPacket) As Boolean
        On Error GoTo derror
        GoTo dstart
derror:
        DealErrorSvr(Err.Description & "  @  ProcessCustomLicense")
        Resume Next
dstart:
        If oPacket Is Nothing Then Return False
        gLicenses = Nothing
        gValidVersion = False
        If oPacket.HasValue("signature") AndAlso VerifyLicense(oPacket) Then
            gLicenses = New dbPacket("Values")
            For Each oLicense As dbPacket In oPacket.SubPacket("licenses").SubPackets
                gLicenses.SubPacket(UCase(oLicense.Name), True) = oLicense
            Next
            gValidVersion = True
        End If
        For Each oUnlock As dbPacket In oPacket.SubPackets
            If Len(oUnlock.Value("Unlock", "")) > 0 AndAlso ValidateLicense(oUnlock.Value("Serial", ""), Replace(oUnlock.Value("Unlock", ""), "-", "")) Then gValidVersion = True
        Next
        gPxpVersion = Len(gDefSession.GetLicenseValue("PXP")) > 0
        Return gValidVersion
    End Function
#End Region

#Region "Text and diagnostics"
    Friend Sub DealErrorSvr(ByVal sText As String)
        DealError(sText)
    End Sub

    ''' <summary>With the setting Machine\Diagnostics (or -diagnostics), each message, response and SQL statement goes to the log.</summary>
    Friend Sub ServerDiagnostics(ByVal sType As String, ByVal sText As String)
        If gDiagnostics Then DiagnosticsOutput(sType & ": " & sText)
    End Sub

    ''' <summary>A phrase in the server's language, with &lt;1&gt; and &lt;2&gt; filled in.</summary>
    Friend Function QT(ByVal sText As String, Optional ByVal bAccelerator As Boolean = False, Optional ByVal sP1 As String = "", Optional ByVal sP2 As String = "") As String
        Dim oTr As Translation = Nothing
        SyncLock trPool
            If Not trPool.TryGetValue("UCSERVER", oTr) Then
                oTr = New Translation("UCServer", Common.GetSetting("Machine\Language", ""))
                trPool("UCSERVER") = oTr
            End If
        End SyncLock
        Return oTr.Translate(sText, bAccelerator, sP1, sP2)
    End Function

    Friend Function GetBrandingText(ByVal sName As String, Optional ByVal sDefault As String = "") As String
        If Branding Is Nothing Then Return sDefault
        Return Branding.GetText(sName, sDefault)
    End Function

    ''' <summary>Picture messages are sent as a link: the body stays as it is.</summary>
    Friend Function GetThumbnail(ByVal sBody As String) As String
        Return sBody
    End Function
#End Region

End Module

''' <summary>One allocation of licensed resources to a session (and computer, within a tenant).</summary>
Friend Class LicenseAllocation
    Public Id As String = ""
    Public Code As String = ""
    Public Count As Integer = 0
    Public SessionId As String = ""
    Public Computer As String = ""
    Public TenantId As String = ""
End Class

''' <summary>An event gathered for a monitor, sent once the lock on the list is released.</summary>
Friend Class tSendUpdate
    Public _Monitor As Monitor
    Public _Event As String
    Public _Entity As dbEntity
    Public _Fields As String
    Public _Changes As String
End Class
