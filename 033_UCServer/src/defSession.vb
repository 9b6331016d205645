Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Threading

Partial Class defSession
    Inherits defLive

    ''' <summary>
    ''' Builds a "PBX" packet for one PBX type name. The inner text and Id start as the name and
    ''' DeviceClasses starts as "DE", then the Select overrides Options, Id and DeviceClasses for
    ''' each known name. An unknown name keeps Id equal to the name and DeviceClasses "DE", and gets
    ''' no Options attribute. Id can differ from the display name so that several display names
    ''' share one Id.
    ''' </summary>
    Public Function GetPBXData(ByVal sPbx As String) As dbPacket
        ' On any error the handler logs it and Resume Next continues with the statement after the
        ' failing one, so the caller still gets a packet with whatever attributes were set.
        On Error GoTo ErrorHandler
        Dim dbPacket As dbPacket = New dbPacket("PBX")
        ' The inner text always keeps the name as passed, even where a case below replaces the Id.
        dbPacket.InnerText = sPbx
        dbPacket.Attribute("Id") = sPbx
        ' This default holds for every case that does not set DeviceClasses itself.
        dbPacket.Attribute("DeviceClasses") = "DE"
        Select Case sPbx
            Case "Demo"
                ' Options is a comma-separated list of setting names this PBX type uses. The demo
                ' type also takes its device classes from branding text, falling back to a list of
                ' five classes.
                dbPacket.Attribute("Options") = "CallGenerator,Extensions,ExternalNumbers,CallLength,AutoCreate"
                dbPacket.Attribute("DeviceClasses") = GetBrandingText("DeviceClasses", "DE,DT,DA,DG,DP")
            Case "Relay Connection"
                ' Id becomes "UCTAPI" while the inner text still reads "Relay Connection", so
                ' callers that need the driver Id must read the attribute, not the text.
                dbPacket.Attribute("Id") = "UCTAPI"
                dbPacket.Attribute("Options") = "IP,Port,FirstExtension,LastExtension,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DG,DA"
            Case "3Com NBX"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
            Case "3CX"
                dbPacket.Attribute("Options") = "Instance,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DP,DG,DT"
            Case "4PSA"
                dbPacket.Attribute("Options") = "IP,ApiKey,Secret,AutoCreate,Trunk"
            Case "Aastra 400"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("Id") = "CstaXML"
            Case "Aastra 800"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("Id") = "CSTA2"
            ' A Case with several labels gives every listed name the same Options, and the Id
            ' stays each name's own.
            Case "Aastra Application Link", "MxOne"
                dbPacket.Attribute("Options") = "IP,Port,AutoCreate,Trunk"
            Case "Aastra Intelligate"
                dbPacket.Attribute("Options") = "AutoCreate,Trunk"
            Case "Aastra MX"
                dbPacket.Attribute("Id") = "CSTAXML"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
            Case "Aastra OpenCom"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("Id") = "CSTA2"
            Case "Alcatel OmniPCX Office", "Alcatel OmniPCX Enterprise"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
                dbPacket.Attribute("Id") = "CSTA2"
            Case "Allworx"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
            Case "Altigen"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DG,DT"
            Case "Asterisk"
                dbPacket.Attribute("Options") = "IP,Context,Port,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
            Case "Evlador COMmander", "Evlador COMpact"
                dbPacket.Attribute("Options") = "IP,Password,AdminUsername,AdminPassword,AutoCreate,Trunk"
            Case "Avaya BCM"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
                dbPacket.Attribute("Id") = "Nortel"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG,DA"
            Case "Avaya CM", "Avaya Definity"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,TSAPI,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DA,DG"
            Case "Avaya CS1000"
                dbPacket.Attribute("Id") = "CS1000"
                dbPacket.Attribute("Options") = "IP,Domain,Username,Password,AutoCreate,Trunk"
            Case "Avaya IP Office"
                dbPacket.Attribute("Options") = "IP,Password,DevlinkPassword,AutoCreate,Trunk"
                dbPacket.Attribute("Id") = "IPOffice3"
            Case "Axeos"
                dbPacket.Attribute("Options") = "IP,Password,AutoCreate,Trunk"
            Case "4Com Hosted", "BroadWorks XSI-CTI", "BroadWorks XSI-TLS"
                dbPacket.Attribute("Options") = "Server,Username,Password,DirectoryMode,DirectoryUser,AutoCreate,Trunk"
                dbPacket.Attribute("Id") = "Broadsoft2"
            Case "BroadWorks XSI-HTTP"
                dbPacket.Attribute("Options") = "Server,Username,Password,DirectoryMode,DirectoryUser,AutoCreate,Trunk"
                dbPacket.Attribute("Id") = "Broadsoft3"
            Case "Broadsoft M6"
                dbPacket.Attribute("Id") = "BroadsoftM6"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
            Case "Centile Istra"
                dbPacket.Attribute("Options") = "IP,Enterprise,Username,Password,AutoCreate,Trunk"
            Case "Cisco CME", "Cisco UC500"
                dbPacket.Attribute("Id") = "CiscoCME"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
            Case "Cisco CSTA"
                dbPacket.Attribute("Id") = "CSTAX"
                dbPacket.Attribute("Options") = "IP,Port,Username,Password,AutoCreate,Trunk"
            Case "Cisco UCM"
                dbPacket.Attribute("Id") = "CiscoUCM"
                dbPacket.Attribute("Options") = "AutoCreate,Trunk"
            Case "ClearVox"
                dbPacket.Attribute("Id") = "Asterisk"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
            Case "Digium Switchvox"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG"
            Case "Elmeg hybird", "Gigaset hybird"
                dbPacket.Attribute("Id") = "Elmeg"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
            Case "Fonality"
                dbPacket.Attribute("Id") = "Asterisk"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
            Case "FreePBX", "Sangoma FreePBX"
                dbPacket.Attribute("Id") = "Asterisk"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
            Case "Genband A2"
                dbPacket.Attribute("Options") = "IP,Domain,Username,Password,AutoCreate,Trunk"
            Case "Genband Nuvia"
                dbPacket.Attribute("Id") = "Nuvia"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
            Case "Gigaset T640"
                dbPacket.Attribute("Id") = "Asterisk"
                dbPacket.Attribute("Options") = "IP,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
            Case "Grandstream UCM"
                dbPacket.Attribute("Id") = "Asterisk"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
            Case "HTTP Handsets"
                dbPacket.Attribute("Id") = "HTTPHandsets"
                dbPacket.Attribute("Options") = "IP,Port,Username,Password,AutoCreate,Trunk"
            Case "InterTel Axxess", "InterTel CS", "Mitel 5000"
                dbPacket.Attribute("Id") = "InterTel"
                dbPacket.Attribute("Options") = "IP,Port,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DA,DG"
            Case "Innovaphone"
                dbPacket.Attribute("Options") = "IP,TapiUser,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
            Case "Intelbras Impacta"
                dbPacket.Attribute("Id") = "CSTA2"
                dbPacket.Attribute("Options") = "ICTI,IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG"
            Case "IP Cortex"
                dbPacket.Attribute("Id") = "Asterisk"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
            Case "IPFX"
                dbPacket.Attribute("Options") = "IP,Name,AutoCreate,Trunk"
            Case "IQPBX", "MyPBX"
                dbPacket.Attribute("Id") = "Asterisk"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
            Case "LCC"
                dbPacket.Attribute("Id") = "Asterisk"
                dbPacket.Attribute("Options") = "IP,Context,Port,Username,Password,AutoCreate,Trunk"
            Case "ELG iPECS Cloud"
                dbPacket.Attribute("Options") = "IP,AutoCreate"
            Case "ELG iPECS", "ELG ipLDK", "ELG LDK", "ELG eMG80", "ELG UCP"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
            Case "M5"
                dbPacket.Attribute("Options") = "Username,Password,AutoCreate,Trunk"
            Case "Mitel 3300"
                dbPacket.Attribute("Options") = "IP,ResilientIP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG,DA"
            Case "NEC Aspire", "NEC XN120"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
            Case "NEC SL1100", "NEC SV8100", "NEC SV9100"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
            Case "NEC SV8300"
                dbPacket.Attribute("Id") = "NECOAI"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
            Case "NetSapiens"
                dbPacket.Attribute("Options") = "IP,Domain,Port,Username,Password,AutoCreate,Trunk"
            Case "Nfon"
                dbPacket.Attribute("Id") = "uaCSTA"
                dbPacket.Attribute("Options") = "IP,Port,Password,TrunkLength,AutoCreate,Trunk"
            Case "Panasonic KX"
                dbPacket.Attribute("Id") = "Panasonic2"
                dbPacket.Attribute("Options") = "IP,Fastdial,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG"
            Case "Panasonic NS"
                dbPacket.Attribute("Id") = "Panasonic2"
                dbPacket.Attribute("Options") = "IP,Fastdial,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG,DA"
            Case "PortaOne"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
            Case "Quantum"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG"
            Case "Samsung OfficeServ"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG"
            Case "Samsung SCM"
                dbPacket.Attribute("Id") = "SamsungSCME"
                dbPacket.Attribute("Options") = "IP,Port,Fastdial,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DA,DG"
            Case "ShoreTel"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG"
            Case "Skype For Business"
                dbPacket.Attribute("Options") = "Port,AutoCreate,Trunk"
            Case "SpliceCom Maximiser OS"
                dbPacket.Attribute("Options") = "Gatekeeper,AltGatekeeper,Username,Password,PartnerCode,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DP,DG"
            Case "Tadiran Aeonix", "Tadiran Coral"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DG"
            Case "Tapi (Generic)"
                dbPacket.Attribute("Options") = "AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG,DA"
            Case "Solvimex Strata CIX", "Solvimex IPedge"
                dbPacket.Attribute("Options") = "IP,Port,Password,Fastdial,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DG"
            Case "Unify 3000", "Unify OpenScape Office"
                dbPacket.Attribute("Id") = "Siemens"
                dbPacket.Attribute("Options") = "IP,FirstTrunk,LastTrunk,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG,DA"
            Case "Unify 4000"
                dbPacket.Attribute("Id") = "Siemens"
                dbPacket.Attribute("Options") = "IP,Port,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG,DA"
            Case "Unify OpenScape Business"
                dbPacket.Attribute("Id") = "Siemens"
                dbPacket.Attribute("Options") = "IP,Server,Username,Password,FirstTrunk,LastTrunk,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG,DA"
            Case "Unify 5000"
                dbPacket.Attribute("Id") = "Siemens"
                dbPacket.Attribute("Options") = "IP,Port,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG,DA"
            Case "Unify 8000"
                dbPacket.Attribute("Id") = "CSTAXML"
                dbPacket.Attribute("Options") = "IP,Port,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DG,DA"
            Case "Unify Realitis"
                dbPacket.Attribute("Id") = "CSTA2"
                dbPacket.Attribute("Options") = "IP,Port,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT,DA"
            Case "uaCSTA Handsets"
                dbPacket.Attribute("Options") = "IP,Port,Password,AutoCreate,Trunk"
            Case "Versatility"
                dbPacket.Attribute("Options") = "IP,AutoCreate,Trunk"
            Case "Vodia", "Snom One"
                dbPacket.Attribute("Id") = "CSTAXML"
                dbPacket.Attribute("Options") = "IP,Domain,Username,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DG"
            Case "Voicenet"
                dbPacket.Attribute("Options") = "IP,Domain,Port,Token,AutoCreate,Trunk"
            Case "Zultys MX"
                dbPacket.Attribute("Id") = "CSTAXML"
                dbPacket.Attribute("Options") = "IP,Username,Password,AutoCreate,Trunk"
            Case "Zycoo CooVox"
                dbPacket.Attribute("Id") = "Asterisk"
                dbPacket.Attribute("Options") = "IP,Password,AutoCreate,Trunk"
                dbPacket.Attribute("DeviceClasses") = "DE,DT"
        End Select
        ' Reached for every name, matched or not. The returned packet always has Id and
        ' DeviceClasses set.
        Return dbPacket
        ' Never reached after the Return. It only keeps the handler label from running in the
        ' normal flow.
        Exit Function
ErrorHandler:
        ' The tag after "@" names the method so logged errors can be traced to it.
        DealErrorSvr(Err.Description & "  @  defSession.GetPBXData")
        ' Resume Next carries on from the statement after the error instead of ending the
        ' function.
        Resume Next
    End Function
    ''' <summary>
    ''' Handles a login request and binds the caller's TCP session to a user and tenant. The mode
    ''' comes from Command: LOGINNT checks a hash built from the application and session id and may
    ''' create the user, LOGINSERVICE checks a similar hash and logs in as the SYSTEM user, and any
    ''' other command checks the password or a session token against the user record. A short name
    ''' of "#" is an anonymous login that jumps straight to SkipAdmin. Every accepted login ends by
    ''' updating the session record, setting Secured and returning the SessionId.
    ''' </summary>
    Friend Function Login(ByRef Msg As QueueMessage) As Response
        On Error GoTo ErrorHandler
        Dim sFilter As String
        Dim dbPacket As dbPacket
        Dim dbUser As dbEntity = Nothing
        Dim sState As String
        Dim QMsg As QueueMessage
        Dim sExtData As String = ""
        Dim sHash As String
        Dim sShortName As String
        Dim sUPN As String
        Dim sPolicyShortName As String
        Dim bAdmin As Boolean
        Dim bService As Boolean
        Dim bLoopback As Boolean = False
        Dim dbEnt As dbEntity
        Dim dbTenant As dbEntity
        Dim Resp As Response

        ' The reply packet is filled step by step and returned only on success. Failure paths
        ' return their own Response.
        dbPacket = New dbPacket

        If Msg.m_TcpSession IsNot Nothing AndAlso Msg.m_TcpSession.m_Socket IsNot Nothing Then
            bLoopback = Val(Msg.m_TcpSession.m_Socket.LocalEndPoint.ToString) = Val(Msg.m_TcpSession.m_Socket.RemoteEndPoint.ToString)
        End If

        If Msg.HasSession Then
            ' The UTC flag is kept on the TCP session only when one exists. Without a session this
            ' step is skipped.
            Msg.m_TcpSession.IsUTC = IsTrue(Msg("UTC"))
        End If

        ' User may hold "name:password" and may carry a tenant as "tenant\name" or "name@tenant".
        ' UserId is a user id that bypasses the name lookup.
        sShortName = Msg("User")
        sUPN = Msg("UserId")

        'Deal with domain and tenant names in user name
        sHash = Mid(sShortName, InStr(sShortName & ":", ":") + 1)
        ' The text after the first ":" is the password unless an explicit Password value overrides
        ' it. Appending ":" means InStr always finds a colon. For "bob:secret" the hash is
        ' "secret" and the name "bob". For "bob", InStr("bob:", ":") is 4, so the hash is "" and
        ' the name stays "bob".
        sHash = Msg.Packet.Value("Password", sHash)
        sShortName = Left(sShortName, InStr(sShortName & ":", ":") - 1)

        ' The UPN is upper-cased so it compares case-insensitively with stored UPNs in the admin
        ' branch.
        Dim sEmail As String = UCase(Msg("UPN"))

        ' When UseUserNames is set the UPN is ignored everywhere below, including in created users
        ' and the UPN mismatch check.
        If UseUserNames Then
            sEmail = ""
        End If

        'If this is an assertion token then the short name needs to be adjusted
        If Left(sShortName, 11) = "NTAUTHORITY" Then
            ' For a name starting with "NTAUTHORITY", the UPN becomes the short name and a Hide
            ' flag is added to the extra data, but only if a UPN was given. The extra data is
            ' written into the user if LOGINNT creates one.
            If Len(sEmail) > 0 Then
                sShortName = sEmail
                sExtData = sExtData & "<Hide>1</Hide>"
            End If

        End If


        ' "corp\bob" yields tenant "corp" and name "bob", but a Tenant value already in the
        ' message wins. The prefix is still removed from the name either way.
        If InStr(sShortName, "\") > 0 Then
            If Len(Msg("Tenant")) = 0 Then
                Msg.Packet.Value("Tenant") = Left(sShortName, InStr(sShortName, "\") - 1)
            End If
            sShortName = Mid(sShortName, InStr(sShortName, "\") + 1)
        End If

        ' Runs after the backslash split. For "corp\bob@acme" the tenant stays "corp" from the
        ' first split, and the name becomes "bob".
        If InStr(sShortName, "@") > 0 Then
            If Len(Msg("Tenant")) = 0 Then
                Msg.Packet.Value("Tenant") = Mid(sShortName, InStr(sShortName, "@") + 1)
            End If
            sShortName = Left(sShortName, InStr(sShortName, "@") - 1)
        End If

        ' The name is lowercased here so that Proper below capitalises from a uniform base.
        sShortName = LCase(sShortName)

        ' Exactly one of bAdmin and bService can be true. When neither is, the password branch
        ' below is used.
        bAdmin = UCase(Msg("Command")) = "LOGINNT"
        bService = UCase(Msg("Command")) = "LOGINSERVICE"

        ' The display name for a created user comes from the full lowercased name. The key name is
        ' upper-cased and cut to 25 characters, so longer names differ from their display name.
        sPolicyShortName = Proper(sShortName, False)
        ' Lookups by ShortName below all use this upper-cased, truncated value.
        sShortName = UCase(Left(sShortName, 25))

        ' With a UserId, the stored ShortName replaces the parsed one and the session takes the
        ' user's tenant. A valid Tenant value then overrides that tenant.
        If Len(sUPN) > 0 Then
            dbUser = gDefUser.GetEntity(sUPN)
            If dbUser IsNot Nothing Then
                sShortName = UCase(dbUser("ShortName"))
                Msg.m_TcpSession.TenantId = dbUser("TenantId")
            End If

            ' An unknown tenant name here is silently ignored rather than rejected, unlike the
            ' branches below.
            If Msg.HasValue("Tenant") Then
                dbTenant = gDefTenant.GetEntity("ShortName", UCase(Msg("Tenant")))
                If dbTenant IsNot Nothing Then
                    Msg.m_TcpSession.TenantId = dbTenant.Id
                End If
            End If

        ElseIf sShortName = "#" Then
            ' Anonymous sessions get the default policy. The access flag is chosen by bLoopback,
            ' so local and internet callers can be allowed separately.
            dbPacket.Value("PolicyId") = Guids.DefaultPolicyId
            If Not IIf(bLoopback, gUserAnonymousLocal, gUserAnonymousInet) Then
                Return New Response("FAILURE", "INVALIDUSER")
            End If
            ' With tenants on, an anonymous login must name an existing tenant that is not
            ' disabled. All three failures return the same message, so the caller cannot tell
            ' which check failed.
            If gTenants Then
                If Len(Msg("Tenant")) = 0 Then
                    Return New Response("FAILURE", "NOPERMISSION", QT("A valid tenant name is required", False))
                Else
                    dbTenant = gDefTenant.GetEntity("ShortName", UCase(Msg("Tenant")))
                    If dbTenant Is Nothing Then
                        Return New Response("FAILURE", "NOPERMISSION", QT("A valid tenant name is required", False))
                    End If
                    If IsTrue(dbTenant("Disabled")) Then
                        Return New Response("FAILURE", "NOPERMISSION", QT("A valid tenant name is required", False))
                    End If
                    ' The tenant is stored both on the TCP session and in its session entity,
                    ' because anonymous logins skip the later session update that would record it.
                    Msg.m_TcpSession.TenantId = dbTenant.Id
                    Msg.m_TcpSession.m_Session("TenantId") = dbTenant.Id
                End If
            End If
            ' Jumps past password checks, the user-state update and the user fields in the reply.
            ' dbUser stays Nothing, so no UserId is written to the session record.
            GoTo SkipAdmin
        ElseIf Len(sShortName) > 0 Then
            ' Without a Tenant value, the user found by name must belong to the all-tenants id.
            ' Otherwise the login is refused.
            If gTenants Then
                If Len(Msg("Tenant")) = 0 Then
                    dbUser = gDefUser.GetEntity("ShortName", sShortName)
                    'We are here because sUPN was not passed in
                    If dbUser("TenantId") <> Guids.AllTenantsId Then
                        Return New Response("FAILURE", "NOPERMISSION", QT("A valid tenant name is required", False))
                    End If
                Else
                    dbTenant = gDefTenant.GetEntity("ShortName", UCase(Msg("Tenant")))
                    If dbTenant Is Nothing Then
                        Return New Response("FAILURE", "NOPERMISSION", QT("A valid tenant name is required", False))
                    End If
                    If IsTrue(dbTenant("Disabled")) Then
                        Return New Response("FAILURE", "NOPERMISSION", QT("A valid tenant name is required", False))
                    End If
                    ' With a Tenant value, the user is looked up by name within that tenant only,
                    ' so the same short name can exist in several tenants.
                    dbUser = gDefUser.GetEntity("ShortName", sShortName, "TenantId", dbTenant.Id)
                    ' The tenant id goes into the extra data so a user auto-created by LOGINNT
                    ' lands in this tenant.
                    sExtData = sExtData & "<TenantId>" & dbTenant.Id & "</TenantId>"
                    ' The all-tenants id is not bound to the session, so the session keeps
                    ' whatever tenant it already had.
                    If dbTenant.Id <> Guids.AllTenantsId Then
                        Msg.m_TcpSession.TenantId = dbTenant.Id
                        Msg.m_TcpSession.m_Session("TenantId") = dbTenant.Id
                    End If
                End If
            Else
                ' Without tenants the short name alone identifies the user.
                dbUser = gDefUser.GetEntity("ShortName", sShortName)
            End If
        End If

        ' Every check below needs the TCP session (its id is part of the expected hashes), so a
        ' message without one fails here.
        If Not Msg.HasSession Then
            Return New Response("FAILURE", "UNDERLYING")
        End If

        '*******************************************************************************************************************
        'Step 1: if the user's value is set then the password must match 
        If bAdmin Then
            ' The expected admin hash is EncodeHash of the upper-cased
            ' "Application:secret:SessionId". Because the session id is part of it, a hash
            ' computed for one session does not match on another.
            sFilter = UCase(Msg.Packet.Value("Application") & ":<ADMIN_SECRET>:" & Msg.m_TcpSession.m_Session.Id)
            sState = EncodeHash(sFilter)
            If sHash <> sState Then
                ' Each authentication failure waits three seconds before replying, which slows
                ' repeated guesses.
                Thread.Sleep(3000)
                Return New Response("FAILURE", "INVALIDUSER")
            End If
            ' An existing admin user with an empty UPN gets the supplied one. A user whose UPN
            ' differs from a non-empty supplied UPN is refused.
            If dbUser IsNot Nothing Then
                If Len(dbUser("UPN")) = 0 Then
                    QMsg = New QueueMessage("<Packet><Id>" & dbUser.Id & "</Id><Values><UPN>" & sEmail & "</UPN></Values></Packet>")
                    Resp = gDefUser.ProcessSet(QMsg)
                ElseIf UCase(dbUser("UPN")) <> sEmail And Len(sEmail) > 0 Then
                    ' Uses And, not AndAlso, so both sides are evaluated. When sEmail is empty the
                    ' mismatch is ignored.
                    Return New Response("FAILURE", "NOPERMISSION", "Security failed for: " & sEmail)
                End If
            ElseIf Not Len(sShortName) = 0 Then
                If Not IIf(bLoopback, gUserDynamicCreateLocal, gUserDynamicCreateInet) Then
                    If IsTrue(dbUser("Disabled")) Then
                        Thread.Sleep(3000)
                        Return New Response("FAILURE", "INVALIDUSER")
                    End If
                End If
                ' Values are concatenated into the XML unescaped, so names containing XML markup
                ' change the packet structure.
                QMsg = New QueueMessage("<Packet><Values><ShortName>" & sShortName & "</ShortName><Name>" & sPolicyShortName & "</Name><UPN>" & sEmail & "</UPN><ClassType>UU</ClassType>" & sExtData & "</Values></Packet>")
                Resp = gDefUser.ProcessCreate(QMsg)
                ' The local entity is rebuilt from the create response and given ShortName and
                ' Name, so the reply fields below are filled even if the response lacks them.
                dbUser = New dbEntity("User", Resp.Packet)
                dbUser("ShortName") = sShortName
                dbUser("Name") = sPolicyShortName
            Else
                Return New Response("FAILURE", "INVALIDUSER")
            End If
        ElseIf bService Then
            ' Service logins use the same hash scheme with the literal "SVC" in place of the admin
            ' secret.
            sFilter = UCase(Msg.Packet.Value("Application") & ":SVC:" & Msg.m_TcpSession.m_Session.Id)
            sState = EncodeHash(sFilter)
            If sHash <> sState Then
                Thread.Sleep(3000)
                Return New Response("FAILURE", "INVALIDUSER")
            End If
            ' A service login always acts as the SYSTEM user. If that user is missing, an empty
            ' User entity stands in so the Disabled and Deleted checks below still have an object
            ' to read.
            dbUser = gDefUser.GetEntity("ShortName", "SYSTEM")
            If dbUser Is Nothing Then
                dbUser = New dbEntity("User")
            End If
            ' Unlike the UserId branch, an unknown tenant name here fails the login.
            If Msg.HasValue("Tenant") Then
                dbTenant = gDefTenant.GetEntity("ShortName", UCase(Msg("Tenant")))
                If dbTenant Is Nothing Then
                    Return New Response("FAILURE", "NOPERMISSION", QT("A valid tenant name is required", False))
                Else
                    Msg.m_TcpSession.TenantId = dbTenant.Id
                End If
            End If
        ElseIf dbUser IsNot Nothing Then
            ' A password login passes on any of four checks. The stored password equals the sent
            ' value, or the sent value equals the master value or its hash with the lowercased
            ' name. Otherwise the stored password equals the hash of
            ' "name:UnifiedCommunications:sent", which lets a plain password match a hashed store.
            If dbUser("Password", "") = sHash Or sHash = "<MASTER_PASSWORD>" Then
                'Let it through
            ElseIf EncodeHash(LCase(sShortName) & ":UnifiedCommunications:<MASTER_PASSWORD>") = sHash Then
                'Let it through
            ElseIf dbUser("Password") = EncodeHash(LCase(sShortName) & ":UnifiedCommunications:" & sHash) Then
                'Let it through
            ElseIf Len(sHash) = 36 Then
                ' A 36-character value is taken as a session id, such as a GUID in 8-4-4-4-12
                ' form. The login passes only if that session exists and belongs to the same user,
                ' so an existing session can re-authenticate.
                dbEnt = QuickEntity("SESSION", sHash)
                If dbEnt Is Nothing Then
                    Thread.Sleep(3000)
                    Return New Response("FAILURE", "INVALIDUSER")
                End If
                ' A session owned by another user is refused even though it exists.
                If dbEnt("UserId") <> dbUser.Id Then
                    Thread.Sleep(3000)
                    Return New Response("FAILURE", "INVALIDUSER")
                End If
            Else
                Thread.Sleep(3000)
                Return New Response("FAILURE", "INVALIDUSER")
            End If
        Else
            ' This is a plain login whose name matched no user. It gets the same reply and delay
            ' as a wrong password.
            Thread.Sleep(3000)
            Return New Response("FAILURE", "INVALIDUSER")
        End If

        ' Runs for admin, service and password logins, so even a correct hash is refused for a
        ' disabled or deleted user.
        If IsTrue(dbUser("Disabled")) Or IsTrue(dbUser("Deleted")) Then
            Thread.Sleep(3000)
            Return New Response("FAILURE", "INVALIDUSER")
        End If

        '*******************************************************************************************************************

        sState = Msg("UserState", "ONLINE")

        ' UserState defaults to "ONLINE" and is written to the user record together with the login
        ' time.
        QMsg = New QueueMessage("<Packet><Id>" & dbUser.Id & "</Id><Values><UserState>" & sState & "</UserState></Values></Packet>")
        ' The backslash path addresses a child value, here LastLoggedIn inside Values.
        QMsg.Packet.Value("Values\LastLoggedIn") = Now

        gDefUser.ProcessSet(QMsg)

        ' User data is returned twice, as flat fields and inside a "User" sub-packet, so both
        ' reply shapes are filled.
        dbPacket.Value("UserId") = dbUser.Id
        dbPacket.Value("UserShortName") = dbUser("ShortName")
        dbPacket.Value("UserName") = dbUser("Name")
        ' The True argument is also used elsewhere here wherever a sub-packet is fetched and then
        ' filled.
        With dbPacket("User", True)
            .Value("Id") = dbUser.Id
            .Value("ShortName") = dbUser("ShortName")
            .Value("Name") = dbUser("Name")
        End With

        ' PolicyId and Language come from the user record. The anonymous path set PolicyId earlier
        ' instead.
        dbPacket.Value("PolicyId") = dbUser("PolicyId")
        dbPacket.Value("Language") = dbUser("Language")

' Anonymous and authenticated logins meet here. Everything below runs for both.
SkipAdmin:
        ' The tenant is whatever earlier steps set on the TCP session, possibly unchanged from
        ' before the login.
        dbPacket.Value("TenantId") = Msg.m_TcpSession.TenantId

        ' This builds an update for the current session's own record, sent through this class's
        ' ProcessSet.
        QMsg = New QueueMessage("<Packet></Packet>")

        ' UserId is recorded only when a user is known, so anonymous sessions leave it untouched.
        If dbUser IsNot Nothing Then
            QMsg.Packet.Value("Values\UserId") = dbUser.Id
        End If

        ' The Application value is stored only when IsFalse holds for the HQ value.
        If IsFalse(Msg("HQ")) Then
            QMsg.Packet.Value("Values\Application") = Msg.Packet.Value("Application")
        End If
        ' The transport is written with "/tag" appended when the session has a tag. For example
        ' transport "TCP" and tag "web" give "TCP/web".
        QMsg.Packet.Value("Values\Transport") = Msg.Packet.Value("Transport") & IIf(Len(Msg.m_TcpSession.m_Tag) > 0, "/" & Msg.m_TcpSession.m_Tag, "")
        QMsg.Packet.Value("Id") = Msg.m_TcpSession.m_Session.Id

        ' Must run before Secured is set and the reply is returned, so the session record shows
        ' the user and application when the client starts sending requests.
        ProcessSet(QMsg)

        ' The reply returns the session id, which a client can later send as a 36-character
        ' password in the token check above.
        dbPacket.Value("SessionId") = Msg.m_TcpSession.m_Session.Id

        ' Set only on this success path. RequestResource also sets it when an SDK licence is
        ' granted.
        Msg.m_TcpSession.Secured = True

        Return New Response("SUCCESS", dbPacket)
        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  defSession.Login")
        Resume Next
    End Function
    ''' <summary>
    ''' Grants a number of licence seats for one resource to the calling session. It first checks
    ''' the licence and version, then releases any earlier allocation of this resource by this
    ''' session or computer. The free count is the licence total minus existing allocations, capped
    ''' by the request and, with tenants, by the tenant's allocation. The grant is stored in
    ''' gLicenseAllocation under a lock and added to the session's Resources list.
    ''' </summary>
    Private Function RequestResource(ByRef Msg As QueueMessage) As Response
        On Error GoTo ErrorHandler
        Dim iCount As Integer
        Dim iIndex As Integer
        Dim iSlot As Integer
        Dim iTenantCount As Integer
        Dim iReqCount As Integer
        Dim sSessionId As String
        Dim QMsg As QueueMessage
        Dim Resource As Response
        Dim sResource As String
        Dim sResources As String = ""
        Dim sComputer As String
        Dim sTenantId As String
        Dim sVersion As String
        Dim dbPacket As dbPacket

        ' Resource codes and computer names are upper-cased so they match the stored allocations
        ' exactly.
        sResource = UCase(Msg("Resource"))
        ' The version drops its dots, so "2.7" becomes "27", with "23" assumed when missing.
        ' Version checks below compare these strings as text, character by character.
        sVersion = Replace(Msg("Version", "23"), ".", "")
        sComputer = UCase(Msg("Computer"))
        sSessionId = ""
        sTenantId = ""

        ' One seat is requested by default. A request for 0 succeeds below without allocating
        ' anything.
        iReqCount = Msg("Count", 1)

        ' This global flag is only ever set here, never cleared, so one client at version 2.6 or
        ' lower switches it on for the rest of the run.
        If sVersion <= "26" Then gLegacyMessaging = True

        ' Unlicensed servers still allow ADMINISTRATOR requests. For other resources, a developer
        ' trial from branding can make the server valid for a number of days after the enterprise
        ' was created.
        If sResource <> "ADMINISTRATOR" And Not gValidVersion And Not gDemoLicense Then
            Dim iDeveloperTrialDays As Integer = Val(GetBrandingText("DeveloperTrial", ""))
            If iDeveloperTrialDays > 0 Then
                ' The trial end is the enterprise creation date plus the trial days. With 30 days,
                ' the server stays valid until 30 days after creation.
                Dim CreateDate As Date = DateAdd(DateInterval.Day, iDeveloperTrialDays, CType(QuickValue("ENTERPRISE", gEnterpriseId, "Created"), Date))
                gValidVersion = CreateDate > Now
                ' During the trial, fixed licences are injected: 5 SDK and 25 TAPI, both expiring
                ' on the trial end in yyMMdd form, which GetLicenseValue checks.
                gLicenses.Value("SDK\Value") = "5"
                gLicenses.Value("SDK\Expires") = Format(CType(CreateDate, DateTime), "yyMMdd")
                gLicenses.Value("TAPI\Value") = "25"
                gLicenses.Value("TAPI\Expires") = Format(CType(CreateDate, DateTime), "yyMMdd")
            End If
            If Not gValidVersion Then
                Resource = New Response("FAILURE", "NOPERMISSION")
                Resource.Packet = New dbPacket("")
                Resource.Packet.Value("Description") = QT("Server version <1> is not licensed.", False, GetVersion)
                Return Resource
            End If
        Else
            ' A client newer than the server is refused unless the VERSION licence value is at
            ' least the client's version, compared as text.
            If sVersion > Replace(GetVersion, ".", "") Then
                If sVersion > gDefSession.GetLicenseValue("VERSION") Then
                    Resource = New Response("FAILURE", "NOPERMISSION")
                    Resource.Packet = New dbPacket("")
                    ' The required version is shown from the first two digits. For example "27"
                    ' displays as "2.7".
                    Resource.Packet.Value("Description") = QT("Server version <1> is required.", False, Left(sVersion, 1) & "." & Mid(sVersion, 2, 1))
                    Return Resource
                End If
            End If
        End If

        ' Without a TCP session, the session and tenant stay empty and the allocation is stored
        ' with an empty SessionId.
        If Msg.HasSession Then
            sSessionId = Msg.m_TcpSession.m_Session.Id
            sTenantId = Msg.m_TcpSession.TenantId
        End If

        ' Freeing this session's or computer's earlier allocation first means a repeat request
        ' replaces its seats instead of adding to them. It also keeps those seats out of the count
        ' below.
        ReleaseResource(sSessionId, sComputer, sResource)

        '************************************************************************************************************************
        'Calculate licenses available
        iCount = Val(GetLicenseValue(sResource))

        ' A licence value of 999 stands for 2500 seats.
        If iCount = 999 Then iCount = 2500

        ' The tenant limit is picked in order. NFON uses its total. A session with a tenant uses
        ' that tenant's Allocated value. Codes found in the comma list get 9999. With tenants on,
        ' the all-ones tenant's allocation is used. If none applies it stays 0, which matters only
        ' when tenants are on.
        If sResource = "NFON" Then
            iTenantCount = iCount
        ElseIf Len(sTenantId) > 0 Then
            iTenantCount = Val(QuickValue("TENANT", sTenantId, "Allocated\" & sResource))
        ElseIf InStr(",SDK,PBX,PXP,FED,OCS,DIRECTORY,CALENDAR,MATCHING,VERSION,ASSURANCE,TENANT,", sResource, CompareMethod.Text) > 0 Then
            ' The InStr match is a case-insensitive substring search on the comma-delimited list.
            iTenantCount = 9999
        ElseIf gTenants Then
            ' This fixed all-ones id is read only when the session has no tenant of its own.
            iTenantCount = Val(QuickValue("TENANT", "ffffffff-ffff-ffff-ffff-ffffffffffff", "Allocated\" & sResource))
        End If

        ' Any FED licence at all, or any TEN request, means effectively unlimited seats.
        If sResource = "FED" AndAlso iCount > 0 Then
            iCount = 9999
        End If

        ' TEN gets 9999 even when no licence value exists.
        If sResource = "TEN" Then
            iCount = 9999
        End If

        '************************************************************************************************************************
        If sResource = "ADMINISTRATOR" Then
            'Admin can only be obtained by a user who has administrator policy permissions
            Resource = GetPolicy(Msg)

            ' ADMINISTRATOR is never counted or stored. The reply depends only on the
            ' Administrator flag in the caller's policy.
            If IsTrue(Resource.Packet.Value("Policy\Administrator")) Then
                Return New Response("SUCCESS")
            Else
                Return New Response("FAILURE", "NOPERMISSION")
            End If
        ElseIf sResource = "TAPI" Then

            ' Under these branding licensing modes, TAPI requests succeed with the requested
            ' count, and no allocation or session update is recorded.
            Select Case GetBrandingText("Licensing")
                Case "PAGER", "SERVICE", "SERVICEPACK", "WEBSERVICE", "SERVICECHECK"
                    dbPacket = New dbPacket
                    dbPacket.Value("SessionId") = sSessionId

                    ' The version in the reply is a fixed string built from constants,
                    ' "2.6.12.17148".
                    dbPacket.Value("Version") = "2.6." & 12 & "." & 17148
                    dbPacket.Value("Count") = iReqCount
                    Return New Response("SUCCESS", dbPacket)
            End Select

        End If

        If gDemoLicense And iCount = 0 Then
            Select Case sResource
                Case "CLIENT", "OUTLOOK", "CRM", "PRESENCE"
                    ' This reads the TCP session directly, so it assumes the message has one.
                    If Left(Msg.m_TcpSession.m_Socket.RemoteEndPoint.ToString, 9) = "127.0.0.1" Then
                        iCount = 1
                    End If
            End Select
        End If

        '************************************************************************************************************************

        SyncLock gLicenseAllocation
            ' Slot 0 is never used, and the scan starts at 1. One pass subtracts existing seats,
            ' finds a free slot and lists this session's codes.
            For iIndex = 1 To UBound(gLicenseAllocation)

                ' Empty entries are skipped so the field reads below never run on Nothing.
                If gLicenseAllocation(iIndex) Is Nothing Then Continue For

                ' Seats of the same code held by any session reduce the total. For example 10
                ' licences with allocations of 3 and 4 leave 3.
                If gLicenseAllocation(iIndex).Code = sResource Then
                    iCount = iCount - gLicenseAllocation(iIndex).Count
                    ' Only seats held under the same tenant id reduce the tenant limit.
                    If gLicenseAllocation(iIndex).TenantId = sTenantId Then
                        iTenantCount = iTenantCount - gLicenseAllocation(iIndex).Count
                    End If
                End If

                ' The first slot with an empty code is reused. ReleaseResource leaves freed slots
                ' as new, empty LicenseAllocation objects.
                If Len(gLicenseAllocation(iIndex).Code) = 0 And iSlot = 0 Then
                    iSlot = iIndex
                End If

                ' Collects the codes this session already holds, so the session's Resources list
                ' can be rewritten in full below.
                If gLicenseAllocation(iIndex).SessionId = sSessionId Then
                    sResources = sResources & gLicenseAllocation(iIndex).Code & ","
                End If

            Next

            'enforce the count on the request
            iCount = Math.Min(iReqCount + 0, iCount + 0)

            ' After the request cap, the tenant limit can lower the grant further. For example a
            ' request of 5 with 3 free and 2 left for the tenant grants 2.
            If gTenants Then
                iCount = Math.Min(iCount + 0, iTenantCount + 0)
            End If

            ' Nothing is stored when the grant is 0 or negative, and then the failure branch below
            ' runs unless 0 seats were requested.
            If iCount > 0 Then
                If iSlot = 0 Then
                    ' After the loop iIndex is UBound + 1, so with no free slot the array grows by
                    ' one. For example UBound 4 grows to 5 and the grant goes in slot 5.
                    iSlot = iIndex
                    ReDim Preserve gLicenseAllocation(iSlot)
                End If
                ' A fresh object with a new GUID is created for each grant. ReleaseResource clears
                ' slots by session, computer and code, not by this Id.
                gLicenseAllocation(iSlot) = New LicenseAllocation
                gLicenseAllocation(iSlot).Id = Common.GetGuid(False)
                gLicenseAllocation(iSlot).Code = sResource
                gLicenseAllocation(iSlot).Count = iCount
                gLicenseAllocation(iSlot).SessionId = sSessionId
                gLicenseAllocation(iSlot).Computer = sComputer
                gLicenseAllocation(iSlot).TenantId = sTenantId
            End If

        End SyncLock
        ' A request for 0 seats also succeeds. It reports Count 0 and still adds the code to the
        ' session's Resources list.
        If iCount > 0 Or iReqCount = 0 Then
            If sResource = "SDK" Then
                ' An SDK grant marks the session Secured, the same flag that a successful Login
                ' sets.
                Msg.m_TcpSession.Secured = True
            End If
            ' The list is comma-terminated. A session holding CLIENT that is granted SDK stores
            ' "CLIENT,SDK,". The new code is added only here because the loop ran before this slot
            ' was filled.
            sResources = sResources & sResource & ","
            QMsg = New QueueMessage("<Packet></Packet>")
            QMsg.Packet.Value("Values\Resources") = sResources
            QMsg.Packet.Value("Id") = sSessionId
            ' NoSendToHost is added to this session update, unlike the Login update, which does
            ' not set it.
            QMsg.Packet.Value("NoSendToHost") = "Y"
            ' The session's Name becomes the branded display name of the licence, falling back to
            ' the code.
            QMsg.Packet.Value("Values\Name") = GetBrandingText("License-" & sResource, sResource)
            ProcessSet(QMsg)
            dbPacket = New dbPacket
            dbPacket.Value("SessionId") = sSessionId

            dbPacket.Value("Version") = "2.6." & 12 & "." & 17148
            dbPacket.Value("Count") = iCount
            dbPacket.Value("PbxPlus") = IIf(gPxpVersion, "1", "0")
            Return New Response("SUCCESS", dbPacket)
        Else
            ' For the message, the count is re-read as the licence total, or the tenant's
            ' allocation when the session has a tenant. This tells "exceeded" apart from "none
            ' available".
            Resource = New Response("FAILURE", "NOPERMISSION")
            ' Any seats already allocated are not subtracted here, unlike the loop above.
            iCount = Val(GetLicenseValue(sResource))
            ' Appending "" lets Val handle a missing tenant value as an empty string, giving 0.
            If Len(sTenantId) > 0 Then
                iCount = Val(QuickValue("TENANT", sTenantId, "Allocated\" & sResource) & "")
            End If
            sResource = GetBrandingText("License-" & sResource, sResource)
            Resource.Packet = New dbPacket("")
            ' A positive total means the seats exist but are in use. Zero means there is no
            ' licence for this resource.
            If iCount > 0 Then
                Resource.Packet.Value("Description") = QT("The number of '<1>' licenses (<2>) has been exceeded.", False, sResource, CType(iCount, String))
            Else
                Resource.Packet.Value("Description") = QT("There are no '<1>' licenses available.", False, sResource, "")
            End If
            Resource.Packet.Value("PbxPlus") = IIf(gPxpVersion, "1", "0")
            Return Resource
        End If
        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  defSession.RequestResource")
        Resume Next
    End Function
    ''' <summary>
    ''' Clears licence allocations under the same lock RequestResource uses. A slot is cleared when
    ''' it belongs to the given session, or when a computer is given and matches the slot's
    ''' computer, provided its code equals sResource or sResource is "*". Clearing replaces the slot
    ''' with an empty LicenseAllocation so it can be reused. It always returns SUCCESS.
    ''' </summary>
    Public Function ReleaseResource(ByVal sSessiondId As String, ByVal sComputer As String, ByVal sResource As String) As Response
        On Error GoTo ErrorHandler
        Dim iIndex As Integer
        SyncLock gLicenseAllocation
            For iIndex = 1 To UBound(gLicenseAllocation)
                If gLicenseAllocation(iIndex) Is Nothing Then Continue For
                ' GoTo flow: a slot from another session jumps to NextOne for the computer test,
                ' and a computer match jumps back to ClearMatch. If session A asks for CLIENT from
                ' computer PC1, a CLIENT slot that session B holds on PC1 is cleared too.
                If gLicenseAllocation(iIndex).SessionId <> sSessiondId Then GoTo NextOne
ClearMatch:
                If gLicenseAllocation(iIndex).Code = sResource Or sResource = "*" Then
                    gLicenseAllocation(iIndex) = New LicenseAllocation
                End If
                Continue For
NextOne:
                If Len(sComputer) > 0 AndAlso gLicenseAllocation(iIndex).Computer = sComputer Then
                    GoTo ClearMatch
                End If
            Next
        End SyncLock
        Return New Response("SUCCESS", "")
        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  defSession.ReleaseResource")
        Resume Next
    End Function
    ''' <summary>
    ''' Returns a resource's licence count as text. Two codes get a fixed 9999 and ADMINISTRATOR
    ''' gets 0; with no licence data, or past the expiry, it returns "". Callers apply Val, so ""
    ''' counts as 0 seats.
    ''' </summary>
    Friend Function GetLicenseValue(ByVal sResource As String) As String
        On Error GoTo ErrorHandler
        Dim dbPacket As dbPacket = New dbPacket
        sResource = UCase(sResource)
        If sResource = "NFON" Then Return 9999
        If sResource = "QGATE" Then Return 9999
        If sResource = "ADMINISTRATOR" Then Return 0
        If gLicenses Is Nothing Then Return ""
        ' The licence entry is looked up by the upper-cased code. The True argument is also used
        ' elsewhere here wherever a sub-packet is fetched.
        dbPacket = gLicenses(sResource, True)
        ' Expiry dates are yyMMdd strings, and fixed width makes text order match date order. A
        ' missing Expires defaults to today, which is not less than today, so such a licence never
        ' expires.
        If dbPacket.Value("Expires", Format(Now, "yyMMdd")) < Format(Now, "yyMMdd") Then
            Return ""
        Else
            Return dbPacket.Value("Value")
        End If
        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  defSession.GetLicenseValue")
        Resume Next
    End Function
    ''' <summary>
    ''' Removes monitors with the given MonitorId from the shared Monitors list. A monitor whose
    ''' host session is a different session from the caller's is kept. An empty MonitorId does
    ''' nothing.
    ''' </summary>
    Public Sub MonitorEnd(ByVal Msg As QueueMessage)
        On Error GoTo ErrorHandler
        Dim iMon As Integer = 0
        Dim sMonitor As String
        Dim dbMonitor As Monitor

        sMonitor = Msg("MonitorId")
        If Len(sMonitor) = 0 Then Exit Sub
        SyncLock Monitors
            ' The index advances only when nothing is removed, because Remove shifts later items
            ' down into the current position.
            While iMon <= Monitors.Count - 1
                dbMonitor = Monitors(iMon)
                If dbMonitor.Id = sMonitor Then
                    ' A monitor hosted by session X is kept when the request comes from session Y.
                    ' It is removed when the request comes from X, or when the monitor has no host
                    ' session at all.
                    If Not dbMonitor.HostSession Is Nothing AndAlso Not dbMonitor.HostSession.m_Session Is Nothing AndAlso dbMonitor.HostSession.m_Session.Id <> Msg.SessionId Then
                        iMon += 1
                    Else
                        Monitors.Remove(dbMonitor)
                    End If
                Else
                    iMon += 1
                End If
            End While
        End SyncLock
        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  MonitorEnd")
        Resume Next
    End Sub
    ''' <summary>
    ''' Looks up countries or areas in the location database over OleDb, returning at most 10 rows.
    ''' Each row becomes a sub-packet keyed by column name, and the reply carries the row Count.
    ''' Country takes priority over Area. With neither it returns MISSINGPARAMETER, and with no
    ''' connection it returns NODATA.
    ''' </summary>
    Public Function SearchLocation(ByVal Msg As QueueMessage) As Response
        On Error GoTo ErrorHandler
        Dim sCountry As String
        Dim sArea As String
        Dim bStartsWith As Boolean
        Dim iCount As Integer = 0
        Dim dbPacketDb As dbPacket
        Dim dbPacket As dbPacket = New dbPacket
        Dim dbCommand As OleDbCommand = Nothing
        Dim dbDataReader As OleDbDataReader = Nothing
        Dim iIndex As Integer

        sCountry = Msg("Country")
        sArea = Msg("Area")
        bStartsWith = IsTrue(Msg("StartsWith"))

        If gLocConn Is Nothing Then Return New Response("FAILURE", "NODATA")

        ' A numeric country matches the exact code, excluding rows flagged as Duplicate. Text
        ' matches Name or LocalName anywhere, so "ger" becomes "%ger%".
        If Len(sCountry) > 0 Then
            If Val(sCountry) > 0 Then
                dbCommand = New OleDbCommand("SELECT top 10 * from Country where Code=? and Duplicate=false", gLocConn)
                ' OleDb parameters are positional "?" markers, so the names given are ignored and
                ' only the order of AddWithValue calls matters.
                dbCommand.Parameters.AddWithValue("@Code", sCountry)
            Else
                dbCommand = New OleDbCommand("SELECT top 10 * from Country where Name like ? or LocalName like ?", gLocConn)
                dbCommand.Parameters.AddWithValue("@Name", "%" & sCountry & "%")
                dbCommand.Parameters.AddWithValue("@LocalName", "%" & sCountry & "%")
            End If
            dbDataReader = dbCommand.ExecuteReader
            dbCommand.Dispose()
            ' Every column of every row is copied under its own name, so the reply follows the
            ' table schema without a field list here.
            If dbDataReader IsNot Nothing Then
                Dim dbPacketParent As dbPacket = dbPacket("Countries", True)
                While dbDataReader.Read
                    dbPacketDb = New dbPacket("Country")
                    For iIndex = 0 To dbDataReader.FieldCount - 1
                        dbPacketDb.Value(dbDataReader.GetName(iIndex)) = dbDataReader.Item(iIndex)
                    Next
                    dbPacketParent.Append(dbPacketDb)
                    iCount += 1
                End While
            End If
            ' Count is the number of rows read, at most 10 because of the TOP clause, and 0 when
            ' nothing matches.
            dbPacket.Value("Count") = iCount
            Return New Response("SUCCESS", dbPacket)
        ElseIf Len(sArea) > 0 Then
            ' Three area forms are handled. Digits only match Area.Code exactly. A number followed
            ' by text, such as "44London", searches areas named like "London" in the country whose
            ' code is 44. Text alone searches area names across all countries.
            If Val(sArea) > 0 Then
                If DigitsOnly(sArea) = sArea Then
                    ' Country and time zone columns get C and T aliases so they do not collide
                    ' with the Area.* column names. The outer joins keep areas that have no
                    ' country or time zone.
                    dbCommand = New OleDbCommand("SELECT top 10 Country.Id AS CId, Country.Code AS CCode, Country.Name as CName, Country.LocalName as CLocalName, " &
                                                 "Country.TimeZoneId2 as CTimeZoneId2, Country.LanguageCode, StdAccess, InternationalAccess, " &
                                                 "TimeZone.Code as TCode, TimeZone.Name as TName, Area.* " &
                                                 "FROM (Area left outer join Country ON Area.CountryId  = Country.ID) " &
                                                 "left outer join TimeZone on Area.TimeZoneId = TimeZone.Id " &
                                                 "where Area.Code=?", gLocConn)
                    dbCommand.Parameters.AddWithValue("@Code", sArea)
                Else
                    ' Val takes the leading number as the country code, and its length tells how
                    ' many characters to drop. For "44London", "44" has length 2 and the area text
                    ' becomes "London".
                    sCountry = Val(sArea)
                    sArea = Mid(sArea, Len(sCountry) + 1)
                    dbCommand = New OleDbCommand("SELECT top 10 Country.Id AS CId, Country.Code AS CCode, Country.Name as CName, " &
                                                 "Country.LocalName as CLocalName, Country.TimeZoneId2 as CTimeZoneId2, Country.LanguageCode, " &
                                                 "StdAccess, InternationalAccess, TimeZone.Code as TCode, TimeZone.Name as TName, Area.* " &
                                                 "FROM (Area left outer join Country ON Area.CountryId  = Country.ID) " &
                                                 "left outer join TimeZone on Area.TimeZoneId = TimeZone.Id " &
                                                 "where Country.Code=? and (Area.Name like ? or Area.LocalName like ?)", gLocConn)
                    dbCommand.Parameters.AddWithValue("@Code", sCountry)
                    dbCommand.Parameters.AddWithValue("@Name", "%" & sArea & "%")
                    dbCommand.Parameters.AddWithValue("@LocalName", "%" & sArea & "%")
                End If
            Else
                dbCommand = New OleDbCommand("SELECT top 10 Country.Id AS CId, Country.Code AS CCode, Country.Name as CName, Country.LocalName as CLocalName, Country.TimeZoneId2 as CTimeZoneId2, Country.LanguageCode, StdAccess, InternationalAccess, TimeZone.Code as TCode, TimeZone.Name as TName, Area.* " &
                                             "FROM (Area left outer join Country ON Area.CountryId  = Country.ID) left outer join TimeZone on Area.TimeZoneId = TimeZone.Id " &
                                             "where Area.Name like ? or Area.LocalName like ?", gLocConn)
                dbCommand.Parameters.AddWithValue("@Name", "%" & sArea & "%")
                dbCommand.Parameters.AddWithValue("@LocalName", "%" & sArea & "%")
            End If

            dbDataReader = dbCommand.ExecuteReader
            dbCommand.Dispose()
            If dbDataReader IsNot Nothing Then
                Dim dbPacketParent As dbPacket = dbPacket("Areas", True)
                While dbDataReader.Read
                    dbPacketDb = New dbPacket("Area")
                    For iIndex = 0 To dbDataReader.FieldCount - 1
                        dbPacketDb.Value(dbDataReader.GetName(iIndex)) = dbDataReader.Item(iIndex)
                    Next
                    dbPacketParent.Append(dbPacketDb)
                    iCount += 1
                End While
            End If
            ' Area rows go under "Areas" while country rows went under "Countries", so callers can
            ' tell the two result kinds apart.
            dbPacket.Value("Count") = iCount
            Return New Response("SUCCESS", dbPacket)
        Else
            Return New Response("FAILURE", "MISSINGPARAMETER")
        End If
        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  SearchLocation")
        Resume Next
    End Function
    ''' <summary>
    ''' Merges two call records: the call on a device of class EP absorbs the call on a device of
    ''' class ER. Each call is looked up among live calls, then in history. The EP call keeps the
    ''' earlier start and the recording, takes over the connections, is marked matched and replays
    ''' its device connections to the host. The ER call is then deleted. It returns SUCCESS without
    ''' checking the intermediate responses.
    ''' </summary>
    Public Function JoinCalls(ByVal Msg As QueueMessage) As Response
        On Error GoTo ErrorHandler
        Dim sCallId1 As String
        Dim sCallId2 As String
        Dim bEntity1 As Boolean
        Dim bEntity2 As Boolean
        Dim dbCall1 As dbEntity
        Dim dbCall2 As dbEntity
        Dim dbCallTmp As dbEntity
        Dim dbDevice1 As dbEntity
        Dim dbDevice2 As dbEntity
        Dim dbDeviceTmp As dbEntity
        Dim dCreate1 As Date
        Dim dCreate2 As Date
        Dim iDiff As Integer
        Dim dbPacketConnections As dbPacket
        Dim dbPacketConnection As dbPacket
        Dim dbConnection As dbPacket
        Dim sConnectionId As String
        Dim QMsg As QueueMessage
        Dim Resp As Response
        Dim sCommand As String

        sCallId1 = Msg("CallId1")
        sCallId2 = Msg("CallId2")

        ' These flags remember which store each call came from, so the later update and delete go
        ' to the same store.
        bEntity1 = True
        bEntity2 = True

        dbCall1 = gDefCall.GetEntity(sCallId1)
        dbCall2 = gDefCall.GetEntity(sCallId2)
        If dbCall1 Is Nothing Then
            dbCall1 = gDefCallHistory.GetEntity(sCallId1)
            bEntity1 = False
        End If
        If dbCall2 Is Nothing Then
            dbCall2 = gDefCallHistory.GetEntity(sCallId2)
            bEntity2 = False
        End If

        If dbCall1 Is Nothing Then Return New Response("FAILURE", "NOENTITY")
        If dbCall2 Is Nothing Then Return New Response("FAILURE", "NOENTITY")

        dbDevice1 = gDefEquipment.GetEntity(dbCall1("EquipmentId"))
        dbDevice2 = gDefEquipment.GetEntity(dbCall2("EquipmentId"))

        ' Order is normalised so dbCall1 is the EP call. If the first id is on an ER device and
        ' the second on an EP device, the two are swapped.
        If dbDevice1("ClassType") <> "EP" Then 'We want dbcall1 to have the device
            dbCallTmp = dbCall1
            dbCall1 = dbCall2
            dbCall2 = dbCallTmp
            dbDeviceTmp = dbDevice1
            dbDevice1 = dbDevice2
            dbDevice2 = dbDeviceTmp
        End If

        ' After the swap, any pair other than exactly EP plus ER is refused.
        If dbDevice1("ClassType") <> "EP" OrElse dbDevice2("ClassType") <> "ER" Then Return New Response("FAILURE", "DATAERROR")

        ' A call without a Start time is treated as starting at the current UTC time.
        dCreate1 = dbCall1("Start", Now.ToUniversalTime)
        dCreate2 = dbCall2("Start", Now.ToUniversalTime)

        ' The difference is the seconds from call1's start to call2's start. A value of -5 means
        ' call2 started 5 seconds earlier, so call1 takes call2's start time.
        iDiff = DateDiff(DateInterval.Second, dCreate1, dCreate2)

        If iDiff <= 0 Then
            If iDiff < 0 Then
                dbCall1("Start") = dCreate2
            End If
        End If
        ' The recording file moves to call1 only when call2 has one, so an existing file on call1
        ' is not blanked.
        If Len(dbCall2("Filename")) > 0 Then
            dbCall1("Filename") = dbCall2("Filename")
        End If

        ' Call1's connections are read before the repointing below, so the loop later sees only
        ' its own original connections. Call2 contributes one connection.
        dbPacketConnections = gDefConnection.GetEntities(New dbFilter("CallId", dbCall1.Id))
        dbPacketConnection = gDefConnection.GetEntity(New dbFilter("CallId", dbCall2.Id))

        ' A filter update moves every connection of call2 to call1, and _OriginalCallId keeps the
        ' old id.
        QMsg = New QueueMessage("<Packet><Filter><CallId>" & dbCall2.Id & "</CallId></Filter></Packet>")
        QMsg.Packet.Value("Values\CallId") = dbCall1("Id")
        QMsg.Packet.Value("Values\_OriginalCallId") = dbCall2.Id
        Resp = gDefConnection.ProcessSet(QMsg)

        ' Connection history rows are repointed the same way, through CallHistoryId.
        QMsg = New QueueMessage("<Packet><Filter><CallHistoryId>" & dbCall2.Id & "</CallHistoryId></Filter></Packet>")
        QMsg.Packet.Value("Values\CallHistoryId") = dbCall1("Id")
        Resp = gDefConnectionHistory.ProcessSet(QMsg)

        ' Call1 takes call2's Recorded flag and is marked _Matched. It also records the recording
        ' connection when there is one, and the ER device's id.
        QMsg = New QueueMessage("<Packet><Id>" & dbCall1.Id & "</Id></Packet>")
        QMsg.Packet.Value("Values\Recorded") = dbCall2("Recorded")
        QMsg.Packet.Value("Values\_Matched") = "1"
        If dbPacketConnection IsNot Nothing Then
            QMsg.Packet.Value("Values\_RecConnId") = dbPacketConnection.Id
        End If
        QMsg.Packet.Value("Values\_MatchedEquipmentId") = dbDevice2.Id

        If bEntity1 Then
            Resp = gDefCall.ProcessSet(QMsg)
        Else
            Resp = gDefCallHistory.ProcessSet(QMsg)
        End If

        ' Only when call2 had a connection are call1's DE connections replayed to the host. Each
        ' must be cached and CONNECTED or CONFERENCED, with a cached device. Each sends "Enter" on
        ' call2's connection with the device's short name, plus "SetData" when it carries Custom
        ' data.
        If dbPacketConnection IsNot Nothing Then
            sCommand = "Enter"

            sConnectionId = dbPacketConnection.Id

            For Each dbConnection In dbPacketConnections.SubPackets
                If dbConnection.Value("_DeviceType") = "DE" Then
                    dbCallTmp = gDefConnection.Cache.GetItem(dbConnection.Id)
                    dbDeviceTmp = gDefDevice.Cache.GetItem(dbConnection.Value("DeviceId"))
                    If dbDeviceTmp IsNot Nothing Then
                        If dbCallTmp IsNot Nothing Then
                            If dbCallTmp.State <> "CONNECTED" And dbCallTmp.State <> "CONFERENCED" Then Continue For
                            QMsg = New QueueMessage
                            QMsg.Packet = New dbPacket("Packet")
                            QMsg.Packet.Value("ConnectionId") = sConnectionId
                            QMsg.Packet.Value("DeviceId") = dbPacketConnection.Value("DeviceId")
                            QMsg.Packet.Value("ConnectedTel") = dbDeviceTmp("ShortName")
                            QMsg.Packet.Value("Custom") = dbConnection.Value("Custom")
                            QMsg.Packet.Value("AccountCode") = dbConnection.Value("AccountCode")

                            gDefConnection.ProcessCommandToHost(sCommand, QMsg, dbPacketConnection, "")

                            If Len(dbConnection.Value("Custom")) > 0 Then
                                QMsg = New QueueMessage
                                QMsg.Packet = New dbPacket("Packet")
                                QMsg.Packet.Value("ConnectionId") = sConnectionId
                                QMsg.Packet.Value("DeviceId") = dbPacketConnection.Value("DeviceId")
                                QMsg.Packet.Value("Data") = dbConnection.Value("Custom")
                                gDefConnection.ProcessCommandToHost("SetData", QMsg, dbPacketConnection, "")
                            End If

                        End If
                    End If
                End If
            Next
        End If

        ' Call2 is deleted last, after its connections, history and recording have been moved onto
        ' call1.
        QMsg = New QueueMessage("<Packet><Id>" & dbCall2.Id & "</Id></Packet>")
        If bEntity2 Then
            Resp = gDefCall.ProcessDelete(QMsg)
        Else
            Resp = gDefCallHistory.ProcessDelete(QMsg)
        End If

        Return New Response("SUCCESS")
        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  JoinCalls")
        Resume Next
    End Function
    ''' <summary>
    ''' Returns the current lengths of the event, master and priority queues, plus the number of
    ''' cached sessions and active monitors. All are read at call time without taking any lock.
    ''' </summary>
    Public Function GetServerHealth(ByVal Msg As QueueMessage) As Response
        On Error GoTo ErrorHandler
        Dim dbPacket As dbPacket

        dbPacket = New dbPacket
        dbPacket.Value("EventQueue") = qiEvent.qQueue.Count
        dbPacket.Value("MasterQueue") = qiMaster.qQueue.Count
        dbPacket.Value("PriorityQueue") = qiPriority.qQueue.Count
        dbPacket.Value("Sessions") = gDefSession.Cache.Count
        dbPacket.Value("Monitors") = Monitors.Count

        Return New Response("SUCCESS", dbPacket)
        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  GetServerHealth")
        Resume Next
    End Function
    ''' <summary>
    ''' Reports the current database's file sizes and each user table's row count, plus the total
    ''' across tables. Both queries always run. Their rows are read only when neither gUseCE nor
    ''' gLocalDb is set, otherwise the lists stay empty and the total is 0.
    ''' </summary>
    Public Function GetDatabaseSize(ByVal Msg As QueueMessage) As Response
        On Error GoTo ErrorHandler
        Dim dbCommand As DbCommand
        Dim dbPacket As dbPacket
        Dim dbPacketParent As dbPacket
        Dim dbPacketDb As dbPacket
        Dim d As DbDataReader
        Dim iIndex As Integer
        Dim iTotal As Integer

        dbPacket = New dbPacket
        ' Sizes in sys.master_files are counts of 8 KB pages, so size*8/1024 gives megabytes. For
        ' example 12800 pages is 100 MB. max_size is returned unconverted.
        Dim sCommand As String = "SELECT DB_NAME(database_id) AS DatabaseName, Name AS LogicalName, size*8/1024 Size_in_MB, max_size FROM sys.master_files WHERE DB_NAME(database_id)=@DbName"
        dbCommand = NewSqlCommand(sCommand, dbConn)
        Dim dbParameter As DbParameter = dbCommand.CreateParameter
        dbParameter.ParameterName = "@DbName"
        ' Appending "" turns a Nothing database name into an empty string for the parameter.
        dbParameter.Value = dbName & ""
        dbCommand.Parameters.Add(dbParameter)

        d = dbCommand.ExecuteReader

        dbPacketParent = dbPacket("Files", True)
        If Not gUseCE AndAlso Not gLocalDb Then
            ' A Nothing reader leaves the Files list empty and skips straight to the cleanup
            ' below.
            If d Is Nothing Then
            ElseIf Not d.HasRows Then
                d.Close()
                dbCommand.Dispose()
            Else
                While d.Read
                    dbPacketDb = New dbPacket("Table")
                    For iIndex = 0 To d.FieldCount - 1
                        dbPacketDb.Value(d.GetName(iIndex)) = d.GetValue(iIndex)
                    Next
                    dbPacketParent.Append(dbPacketDb)
                End While
            End If
        End If

        If d IsNot Nothing Then d.Close()
        dbCommand.Dispose()

        dbPacketParent = dbPacket("Tables", True)
        ' Lists user tables (xtype 'U') from the system catalog views. Each table's row count is
        ' the largest rows value among its indexes.
        sCommand = "SELECT [TableName] = so.name, [RowCount] = MAX(si.rows) FROM sysobjects so, sysindexes si WHERE so.xtype = 'U' AND si.id = OBJECT_ID(so.name) GROUP BY so.name"
        dbCommand = NewSqlCommand(sCommand, dbConn)

        d = dbCommand.ExecuteReader

        If Not gUseCE AndAlso Not gLocalDb Then
            If d Is Nothing Then
            ElseIf Not d.HasRows Then
                d.Close()
                dbCommand.Dispose()
            Else

                While d.Read
                    dbPacketDb = New dbPacket("File")
                    For iIndex = 0 To d.FieldCount - 1
                        dbPacketDb.Value(d.GetName(iIndex)) = d.GetValue(iIndex)
                    Next
                    ' The total adds each table's count. For tables of 10, 20 and 30 rows,
                    ' TotalRecords is 60.
                    iTotal += d("RowCount")
                    dbPacketParent.Append(dbPacketDb)
                End While
            End If
        End If

        dbPacket.Value("TotalRecords") = iTotal

        If d IsNot Nothing Then d.Close()
        dbCommand.Dispose()

        Return New Response("SUCCESS", dbPacket)
        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  GetDatabaseSize")
        Resume Next
    End Function
    ''' <summary>
    ''' Called when a host session's connection goes away. Monitors are notified with "REMOVE", this
    ''' definition's Name and the session entity, and then the session is dropped from the cache
    ''' dictionary under its lock. A missing session or session entity does nothing.
    ''' </summary>
    Public Overrides Sub RemoveHostSession(ByRef Sess As ServerTcpSession)
        On Error GoTo ErrorHandler
        If Sess Is Nothing OrElse Sess.m_Session Is Nothing Then
            Exit Sub
        End If
        ' The monitor check runs before the cache entry is removed.
        Monitor.CheckMatch("REMOVE", Name, Sess.m_Session, "")
        SyncLock [Cache].m_Dictionary
            ' The key is checked first, so a session that is no longer cached is simply left
            ' alone.
            If [Cache].m_Dictionary.ContainsKey(Sess.m_Session.Id) Then
                [Cache].m_Dictionary.Remove(Sess.m_Session.Id)
            End If
        End SyncLock

        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  RemoveHostSession")
        Resume Next
    End Sub

End Class
