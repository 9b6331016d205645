' Adapts a TAPI service provider DLL to the host's IEquipment interface. Connect loads the DLL and
' binds its TSPI exports, then Connect_Worker negotiates the version, enumerates and initialises
' the lines, and builds m_Directory, which maps line indexes to extension numbers and back.
' Monitor, Snapshot, GetDirectory and Connect finish their work on thread-pool workers, so they
' answer PENDING and report results later as events. Provider callbacks arrive in MasterLineEvent
' and LineEvent, which turn line and call messages into device and connection events;
' PostConnectionEvent keeps the shared Connections table under the mrSync lock, and every event is
' raised through EquipmentEvent. Most methods trap errors with On Error, log them through
' Common.DealError with a method tag and resume at the next statement, so a failing step does not
' stop the rest of the method.
Imports System.Text
Imports System.Net
Imports System.IO
Imports System.Threading
Imports mshtml
Imports System.Runtime.InteropServices

''' <summary>
''' Connect sets the module-level gEquipment to this instance and Disconnect clears it, so code that
''' reads gEquipment, such as TapiInit and GetCallInfo, sees the instance that connected last.
''' </summary>
Public Class Equipment
    Implements UCClient.Interfaces.IEquipment

    ''' <summary>
    ''' Set by TapiDisconnect and cleared by TapiConnect; FailedTimer loops keep running only while
    ''' it is False.
    ''' </summary>
    Dim m_Quit As Boolean = False
    ''' <summary>
    ''' Generation number for FailedTimer loops. TapiConnect increments it and hands the new value
    ''' to the loop it queues, so a loop whose value no longer matches stops at its next check and
    ''' one retry loop remains per connect.
    ''' </summary>
    Dim m_TimerGen As Integer = 0

    ''' <summary>
    ''' Only its m_LineEvent is used, as the callback for the short-lived line opens in
    ''' TapiValidateAddress.
    ''' </summary>
    Dim gDev As New TapiDevice
    ''' <summary>
    ''' Monitored devices keyed by address after hot-desk mapping; GetDevice and Disconnect both
    ''' lock the dictionary itself before touching it.
    ''' </summary>
    Dim Devices As New Dictionary(Of String, TapiDevice)

    Friend EventSynch As New ManualResetEvent(False)

    ''' <summary>
    ''' Two-way index built by BuildDirectory and updated by MasterLineEvent: "Ind&lt;line
    ''' index&gt;" gives the extension and "Dev&lt;extension&gt;" gives the line index, e.g.
    ''' Ind4=201 and Dev201=4.
    ''' </summary>
    Friend m_Directory As New UCClient.dbPacket
    ''' <summary>
    ''' Display names keyed "Name&lt;extension&gt;", written by BuildDirectoryCustom and
    ''' DevSpecific's name update, read by TapiValidateAddress and the hot-desk handler.
    ''' </summary>
    Friend m_NameDirectory As New UCClient.dbPacket
    Friend m_PrivateDir As New UCClient.dbPacket

    Friend gNoConnectedCorrection As Boolean

    ''' <summary>
    ''' Signalled by BuildDirectory once m_Directory is built; Monitor_Worker waits on it for up to
    ''' 20 seconds. Nothing here resets it, so after the first build it stays signalled.
    ''' </summary>
    Public m_Ready As New ManualResetEvent(False)

    ''' <summary>
    ''' Line count from TSPI_providerEnumDevices, raised by one for each LINE_CREATE; BuildDirectory
    ''' scans indexes 0 to m_NumLines - 1.
    ''' </summary>
    Public m_NumLines As Integer
    ''' <summary>
    ''' Version negotiated in Connect_Worker and passed to most later provider calls.
    ''' </summary>
    Public m_Version As Integer

    ''' <summary>
    ''' The provider calls back through these delegates. Keeping them in fields holds a managed
    ''' reference to each for as long as this object lives, which native callbacks need because the
    ''' garbage collector cannot see references held by unmanaged code.
    ''' </summary>
    Public m_MasterLineEvent As UCClient.Interfaces.LineEvent_Delegate = AddressOf MasterLineEvent
    Public m_PhoneEvent As UCClient.Interfaces.PhoneEvent_Delegate = AddressOf PhoneEvent
    Public m_AsyncCompletion As UCClient.Interfaces.AsyncCompletion_Delegate = AddressOf TapiCommon.AsyncCompletion

    ''' <summary>
    ''' True while Connect_Worker runs; during that time Connect answers PENDING and Disconnect
    ''' refuses.
    ''' </summary>
    Public m_Connecting As Boolean = False

    Public m_ConsultCalls As New UCClient.dbPacket

    ''' <summary>
    ''' Provider id passed to TSPI_providerEnumDevices, TSPI_providerInit and TSPI_providerShutdown;
    ''' all three receive this same value.
    ''' </summary>
    Public gPermanentId As Integer = 99

    ''' <summary>
    ''' Hot-desk map, created by DevSpecific on the first move it sees: "e&lt;home extension&gt;"
    ''' gives the address now in use and "h&lt;address in use&gt;" gives the home extension. Every
    ''' reader checks it for Nothing first.
    ''' </summary>
    Private m_HotDesks As UCClient.dbPacket = Nothing
    ''' <summary>
    ''' Host entity list handed over through SetProperty("DEVICES"); FailedTimer scans it for
    ''' entries whose State is FAILED.
    ''' </summary>
    Private m_EntDevices As UCClient.Entities

    ''' <summary>
    ''' mrMonitor serialises line opens in Monitor_Worker; mrSync is taken by both LineEvent and
    ''' PostConnectionEvent, which both work on Connections.
    ''' </summary>
    Private mrMonitor As Object = New Object
    Private mrSync As Object = New Object

    ''' <summary>
    ''' Connection slots. Index 0 is never used because every scan starts at 1. Slots grow one at a
    ''' time in PostConnectionEvent, and a cleared slot is replaced by an empty Connection with no
    ''' Id, which marks it free for reuse.
    ''' </summary>
    Public Connections() As Connection = New Connection(0) {}
    ''' <summary>
    ''' Counter stamped on every posted event; it counts from 1 to 100000 and then wraps back to 1.
    ''' </summary>
    Private EventNo As Integer = 0

    Protected m_Id As String = ""
    Public m_Debug As Integer = 0
    Public m_DebugDir As String = ""

    Friend m_Config As New UCClient.dbPacket

    ''' <summary>
    ''' Queue state for MonitorWaitCheck: MonitorWait is True while a monitor is in progress, and
    ''' MonitorTodo holds deferred requests as "device,class;" entries.
    ''' </summary>
    Private MonitorWait As Boolean = False
    Private MonitorTodo As String = ""

    ''' <summary>
    ''' Same scheme for SnapshotWaitCheck, with "device;" entries.
    ''' </summary>
    Private SnapshotWait As Boolean = False
    Private SnapshotTodo As String = ""

    ''' <summary>
    ''' Set by Disconnect and cleared by Connect and GetDirectory; GetDirectory_Worker leaves its
    ''' loop when it turns True.
    ''' </summary>
    Private m_Disconnect As Boolean = False
    ''' <summary>
    ''' Never changed here, so connection events are raised on the caller's thread, while device and
    ''' equipment events always go through the thread pool.
    ''' </summary>
    Private m_EventPool As Boolean = False

    Public Event EquipmentEvent As UCClient.Interfaces.IEquipment.EquipmentEventEventHandler Implements UCClient.Interfaces.IEquipment.EquipmentEvent

    ''' <summary>
    ''' Always answers FAILURE/COMMANDNOTSUPPORTED; GetDirectory_Worker calls it and ignores the
    ''' result.
    ''' </summary>
    Public Function TapiGetDirectory1(Optional ByVal Filter As UCClient.dbFilter = Nothing) As UCClient.dbResult
        On Error GoTo alles_fout
        Dim y As Boolean = False
        If y And UCase(m_Config.Value("PbxFullType", "")) = "LG IPECS" Then
            BuildDirectoryCustom()
        End If
        Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ TapiGetDirectory1")
        Resume Next
    End Function

    ''' <summary>
    ''' Each call queues another FailedTimer loop and ends the earlier one; all end when m_Quit is set. The failure
    ''' result makes Connect_Worker negotiate and initialise the provider.
    ''' </summary>
    Public Function TapiConnect() As UCClient.dbResult
        On Error GoTo alles_fout
        m_Quit = False

        Dim y As Boolean = False
        If y And UCase(m_Config.Value("PbxFullType", "")) = "LG IPECS" Then
            BuildDirectoryCustom()
        End If

        ' Interlocked.Increment makes the bump atomic, so two overlapping connects still get
        ' distinct generations and only the later loop survives.
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf FailedTimer, Interlocked.Increment(m_TimerGen))
        Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ TapiConnect")
        Resume Next
    End Function


    ''' <summary>
    ''' Logs in to the web interface at the configured Ip, fetches a page holding a table with id
    ''' rsTable, and rebuilds m_NameDirectory from its rows. It runs at most once per two minutes
    ''' and does nothing without a configured Password.
    ''' </summary>
    Public Sub BuildDirectoryCustom()
        On Error GoTo alles_fout

        ' frLast starts at Date's minimum value, so the first call passes the two-minute check. It
        ' is updated before any request is sent, so a failing run also blocks the next two
        ' minutes.
        Static frLast As Date = Nothing

        If DateDiff(DateInterval.Minute, frLast, Now) < 2 Then Exit Sub
        frLast = Now

        If Len(m_Config.Value("Password", Nothing)) = 0 Then Exit Sub

        Dim bPostData() As Byte
        Dim MyEncoding As System.Text.Encoding = System.Text.Encoding.UTF8
        Dim sHtml As String = ""

        ' The first POST sends the configured Password as a form field; its response is read into
        ' sHtml but is replaced by the second response, which is the page that gets parsed.
        bPostData = System.Text.Encoding.UTF8.GetBytes("IPKTS=50&PWD=RD&PASSWORD=" & m_Config.Value("Password", Nothing))
        Dim wrq As HttpWebRequest = WebRequest.Create("http://" & m_Config.Value("Ip", Nothing) & "/systempwd.htm")
        wrq.Method = "POST"
        wrq.ContentType = "application/x-www-form-urlencoded"
        wrq.ContentLength = bPostData.Length
        Dim swr As Stream = wrq.GetRequestStream()
        If swr Is Nothing Then Exit Sub
        swr.Write(bPostData, 0, bPostData.Length)
        swr.Close()
        Dim wrs As HttpWebResponse = wrq.GetResponse()
        Dim sr As StreamReader
        If Not wrs Is Nothing Then
            sr = New StreamReader(wrs.GetResponseStream(), MyEncoding)
            sHtml = sr.ReadToEnd()
            sr.Close()
        End If
        wrs.Close()

        bPostData = System.Text.Encoding.UTF8.GetBytes("IPKTS=2&RD=124")

        wrq = WebRequest.Create("http://" & m_Config.Value("Ip", Nothing) & "/admmenu.htm")
        wrq.Method = "POST"
        wrq.ContentType = "application/x-www-form-urlencoded"
        wrq.ContentLength = bPostData.Length
        swr = wrq.GetRequestStream()
        If swr Is Nothing Then Exit Sub
        swr.Write(bPostData, 0, bPostData.Length)
        swr.Close()
        wrs = wrq.GetResponse()
        If Not wrs Is Nothing Then
            sr = New StreamReader(wrs.GetResponseStream(), MyEncoding)
            sHtml = sr.ReadToEnd()
            sr.Close()
        End If
        wrs.Close()

        ' mshtml parses the HTML into a DOM so rsTable can be looked up by id; if the table is
        ' absent, Table1 is Nothing and no names are added.
        Dim iDoc1 As IHTMLDocument2 = New HTMLDocumentClass
        iDoc1.write(sHtml)
        iDoc1.close()

        Dim Table1 As IHTMLTable = iDoc1.all.item("rsTable")

        Dim row1 As IHTMLElement

        Dim c2 As String
        Dim c3 As String

        Dim Liste As String = ""
        Dim icnt As Integer = 0

        ' The name index is replaced before parsing, so a run that finds no table leaves it empty.
        m_NameDirectory = New UCClient.dbPacket
        If Not Table1 Is Nothing Then
            For Each row1 In Table1.rows

                ' Rows with any class attribute are skipped. Only rows with text in both the first
                ' and second cells become entries, e.g. cells 201 and Reception give
                ' Name201=Reception.
                If Len(row1.className & "") > 0 Then Continue For

                c2 = row1.children(0).innerhtml
                c3 = row1.children(1).innerhtml
                If Len(c2) = 0 Or Len(c3) = 0 Then Continue For

                m_NameDirectory.Value("Name" & c2) = c3
                Liste &= ", " & c2
                icnt += 1
            Next
        End If
        PostEquipmentInformation("Names found: " & IIf(Len(Liste) = 0, "(none)", Mid(Liste, 3)))
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ BuildDirectoryCustom")
        Resume Next
    End Sub

    ''' <summary>
    ''' Retry loop queued by TapiConnect. After each 30-second sleep it runs Monitor_Worker on its
    ''' own thread for each host entity whose State is FAILED, for as long as m_Quit is False and
    ''' its generation is current.
    ''' </summary>
    Public Sub FailedTimer(ByVal state As Object)
        Dim iGen As Integer = CInt(state)

        ' Both conditions are tested only before each sleep, so a loop that is superseded or told
        ' to quit while sleeping still finishes that one pass.
        While m_Quit = False AndAlso iGen = Thread.VolatileRead(m_TimerGen)
            System.Threading.Thread.Sleep(30000)
            If m_EntDevices Is Nothing Then Continue While

            Dim pkt As UCClient.dbPacket
            For Each pkt In m_EntDevices
                If pkt.Value("State") = "FAILED" Then
                    ' Looked up without create, so entities that were never monitored have no
                    ' TapiDevice and are skipped.
                    Dim rDevice As TapiDevice = GetDevice(pkt.Value("ShortName"))
                    If rDevice Is Nothing Then Continue For
                    Monitor_Worker(rDevice)
                End If
            Next
        End While
    End Sub


    ''' <summary>
    ''' Only stops the FailedTimer loops; Disconnect closes the lines and shuts the provider down
    ''' itself.
    ''' </summary>
    Public Sub TapiDisconnect()
        m_Quit = True
    End Sub

    ' Returns the path of the tspi file
    Public Function TapiInit(ByVal sAddress As String) As String

        ' Installs the provider DLLs from resources, writes the provider's registry settings under
        ' HKLM and returns the DLL path for LoadLibrary. The IP is read through gEquipment, so
        ' Connect has to set gEquipment before TspiInit reaches this.
        On Error GoTo alles_fout

        Dim sPath As String
        Dim lAddress As Long = 0
        Dim sSection As String
        Dim arSplit() As String

        sSection = gEquipment.m_Config.Value("IP", "")
        arSplit = sSection.Split(".")
        For Each sPath In arSplit
            lAddress = lAddress * 256 + Val(sPath)
        Next

        ' Install the adapter files
        Common.FileUpdate(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\Packet.dll", My.Resources.Packet)
        Common.FileUpdate(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\ProtocolLibLdksp.dll", My.Resources.ProtocolLibLdksp)
        Common.FileUpdate(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\Ldksp.dll", My.Resources.Ldksp)
        TapiInit = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\Ldksp.dll"

        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\PCApplication\LDKSP", "CommunicationMethod", 2)
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\PCApplication\LDKSP", "ConnectionMode", 0)

        ' The System value is 2 for three PbxFullType values and 0 for any other.
        Select Case UCase(m_Config.Value("PbxFullType", ""))
            Case "LG IPECS", "LG EMG80", "LG UCP"
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\PCApplication\LDKSP", "System", 2)
            Case Else
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\PCApplication\LDKSP", "System", 0)
        End Select

        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\PCApplication\LDKSP", "LDKIPPort", 5029)
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\PCApplication\LDKSP", "LDKIPAddress", lAddress)
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\PCApplication\LDKSP", "IpAddress", sSection)
        Exit Function

alles_fout:
        Common.DealError(Err.Description & " @ TapiInit")
        Resume Next
    End Function

    ''' <summary>
    ''' Decides whether a line answers as an extension: returns "EXT" with sName taken from
    ''' m_NameDirectory, or an empty string. A monitored device is accepted on its open handle
    ''' whatever its status. Any other line is opened briefly and kept only if bit 1 of
    ''' dwDevStatusFlags is set. sAddress is rewritten in place to digits, * and #.
    ''' </summary>
    Public Function TapiValidateAddress(ByVal iLine As Integer, ByRef sAddress As String, ByRef sName As String) As String
        Dim hLine As Integer
        On Error GoTo alles_fout

        Dim Dev As TapiDevice
        Dim ret As Integer
        Dim DevStatus As LINEDEVSTATUS

        DevStatus = New LINEDEVSTATUS
        ReDim DevStatus.mem(1000)

        ' Looked up before sAddress is reduced to digits, so the key is the address exactly as the
        ' caller gave it.
        Dev = GetDevice(sAddress, False)
        sAddress = DigitsOnly(sAddress, False)
        sName = ""

        If Dev IsNot Nothing Then
            hLine = Dev.m_Line
        Else
            ' iLine is passed both as device id and as the handle echoed in callbacks; a failed
            ' open rejects the address.
            ret = TSPI_lineOpen(iLine, iLine, hLine, gEquipment.m_Version, gDev.m_LineEvent)
            If ret <> 0 Then Return ""
        End If

        DevStatus.dwTotalSize = 1000
        DevStatus.dwNumOpens = 1
        DevStatus.dwOpenMediaModes = 4
        ret = TSPI_lineGetLineDevStatus(hLine, DevStatus)

        ' The temporary handle is closed on both paths, so only monitored devices keep a line
        ' open.
        If Dev Is Nothing Then
            If (DevStatus.dwDevStatusFlags And 1) = 0 Then
                ret = TSPI_lineClose(hLine)
                Return ""
            End If
            ret = TSPI_lineClose(hLine)
        End If

        ' The name is read with the reduced address, e.g. "201 " looks up Name201.
        sName = m_NameDirectory.Value("Name" & sAddress)
        Return "EXT"
        Exit Function

alles_fout:
        Common.DealError(Err.Description & " @ TapiValidateAddress")
        Resume Next
    End Function

    ''' <summary>
    ''' Called by Connect_Worker after the connect state is posted; it does no further work.
    ''' </summary>
    Public Sub TapiPostConnect()
        On Error GoTo alles_fout
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ TapiPostConnect")
        Resume Next
    End Sub



    ''' <summary>
    ''' Handles provider-specific line messages routed from LineEvent's LINE_DEVSPECIFIC case, with
    ''' the line index as htLine. dwParam1 selects the message kind and dwParam2/dwParam3 carry its
    ''' data. The handled kinds post name, do-not-disturb, agent and hot-desk updates for the
    ''' extension found through "Ind&lt;htLine&gt;"; the other kinds are accepted and ignored.
    ''' </summary>
    Public Sub DevSpecific(ByVal htLine As Integer, ByVal htCall As Integer, ByVal dwMsg As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)
        On Error GoTo alles_fout
        Select Case dwParam1
            Case 1
                Select Case dwParam2
                    Case 1
                    Case 9
                        ' Name update: reads the device's address status, takes characters 5 to 20
                        ' of its Mem text trimmed by ZTrim as the display name, then stores and
                        ' posts it.
                        Dim Dev As TapiDevice = GetDevice(m_Directory.Value("Ind" & htLine))
                        If Dev Is Nothing = False Then
                            Dim addrStatus As New LINEADDRESSSTATUS
                            addrStatus.dwTotalSize = 1064
                            Dim ret1 As Integer = TSPI_lineGetAddressStatus(Dev.m_Line, 0, addrStatus)
                            Dim s As String = Common.ZTrim(Mid(addrStatus.Mem, 5, 16))
                            Dim Pkt As New UCClient.dbPacket("") : Pkt.Value("Name") = s
                            m_NameDirectory.Value("Name" & Dev.Address) = s
                            PostDeviceEvent("UPDATE", Dev.Address, Pkt)
                        End If
                End Select

            Case 2
            Case 4
            Case 5
            Case 6
                ' Two do-not-disturb encodings: here dwParam2 = 1 announces the change and
                ' dwParam3 = 1 means ON. In case 11, dwParam2 = 65 means ON and any other value
                ' means OFF.
                Select Case dwParam2
                    Case 1
                        Dim Pkt As New UCClient.dbPacket
                        Pkt.Value("DndState") = IIf(dwParam3 = 1, "ON", "OFF")
                        gEquipment.PostDeviceEvent("Update", m_Directory.Value("Ind" & htLine), Pkt)

                End Select
            Case 7
            Case 8
            Case 9
            Case 11
                Dim Pkt As New UCClient.dbPacket
                Pkt.Value("DndState") = IIf(dwParam2 = 65, "ON", "OFF")
                gEquipment.PostDeviceEvent("Update", m_Directory.Value("Ind" & htLine), Pkt)
            Case 17

            Case 18, 19, 20

            Case 32

            Case 34

            Case 52

            Case 54

            Case 55
                dwParam1 = dwParam1
            Case 56
                dwParam1 = dwParam1
            ' Agent sign-in change: dwParam2 = 0 posts AgentLogin and any other value posts
            ' AgentLogout, for agent "A" plus the extension and ACD group dwParam3. For example,
            ' extension 201 and group 620 give Agent=A201, AcdGroup=620.
            Case 57
                Dim Pkt As New UCClient.dbPacket
                Pkt.Value("Agent") = "A" & m_Directory.Value("Ind" & htLine)
                Pkt.Value("AcdGroup") = dwParam3
                PostDeviceEvent(IIf(dwParam2 = 0, "AgentLogin", "AgentLogout"), m_Directory.Value("Ind" & htLine), Pkt)
            Case 64

            ' Hot-desk change: the address the line now carries is compared with the directory's
            ' extension for that line index. A different address records the move both ways, posts
            ' the home extension OFFLINE and the new address ONHOOK with its name. The same
            ' address undoes the recorded move and reverses the two posts.
            Case 254
                If dwParam2 = 1 Then
                    Dim addrCaps As New LINEADDRESSCAPS
                    addrCaps.dwTotalSize = 4176
                    Dim ret1 As Integer = TSPI_lineGetAddressCaps(htLine, 0, m_Version, 0, addrCaps)
                    Dim s As String = ""
                    Dim s1 As String = ""
                    ' The address offset becomes a position in mem by subtracting 176 (4176 less
                    ' 4000), and every second character is taken. For example, offset 180 with
                    ' dwAddressSize 8 reads positions 5, 7, 9 and 11.
                    For icnt As Integer = 1 To addrCaps.dwAddressSize / 2
                        s &= Mid(addrCaps.mem, addrCaps.dwAddressOffset - 4176 + 4000 + icnt * 2 - 1, 1)
                    Next
                    s = DigitsOnly(s)
                    s1 = m_Directory.Value("Ind" & (htLine))
                    If m_HotDesks Is Nothing Then m_HotDesks = New UCClient.dbPacket
                    ' Example: line index 3 is extension 201 and now reports 305. Then e201=305
                    ' and h305=201 are stored, so GetDevice("305") returns the device kept under
                    ' 201, and LineEvent posts that line's events as 305.
                    If "" & s1 <> s Then
                        m_HotDesks.Value("e" & s1) = s
                        m_HotDesks.Value("h" & s) = s1

                        PostDeviceEvent("UPDATE", s1, New UCClient.dbPacket("", "State=OFFLINE"))
                        Dim Pkt As UCClient.dbPacket = New UCClient.dbPacket("", "State=ONHOOK,Force=1")
                        Pkt.Value("Name") = m_NameDirectory.Value("Name" & s)
                        PostDeviceEvent("UPDATE", s, Pkt)
                    Else
                        s = m_HotDesks.Value("e" & s1)
                        m_HotDesks.Value("e" & s1) = ""
                        m_HotDesks.Value("h" & s) = ""

                        PostDeviceEvent("UPDATE", s, New UCClient.dbPacket("", "State=OFFLINE"))
                        Dim Pkt As UCClient.dbPacket = New UCClient.dbPacket("", "State=ONHOOK,Force=1")
                        Pkt.Value("Name") = m_NameDirectory.Value("Name" & s1)
                        PostDeviceEvent("UPDATE", s1, Pkt)
                    End If
                End If
            ' Clears every tracked connection of the line's extension through the "*" form of
            ' PostConnectionEvent.
            Case 255
                PostConnectionEvent(m_Directory.Value("Ind" & htLine), "*", "CLEARED")
        End Select
        Exit Sub

alles_fout:
        Common.DealError(Err.Description & " @ TapiValidateAddress")
        Resume Next

    End Sub

#Region "Interface"

    ''' <summary>
    ''' Sends agent sign-in and sign-out as provider-specific ASCII commands on the device's open
    ''' line, with a suffix unless PbxFullType is one particular value. Provider result 0 gives
    ''' SUCCESS, and anything else gives FAILURE with the code in hex. Any other Command leaves ret
    ''' at 0, so it reports SUCCESS without sending anything.
    ''' </summary>
    Public Function CustomCommand(ByVal Dev As TapiDevice, ByVal Packet As UCClient.dbPacket) As UCClient.dbResult

        Dim ret As Integer, ret1 As String
        On Error GoTo alles_fout

        Select Case UCase(Packet.Value("Command"))

            Case "AGENTLOGIN"
                If Len(Packet.Value("AcdGroup")) = 0 Then Return New UCClient.dbResult("FAILURE", "MISSINGPARAMETER")
                ' Example: AcdGroup 620 gives "UCD_DND_OFF/620/1" for login and "UCD_DND_ON/620/5"
                ' for logout. The length passed is the string length, which equals the ASCII byte
                ' count.
                ret1 = "UCD_DND_OFF/" & Packet.Value("AcdGroup") & IIf(UCase(m_Config.Value("PbxFullType", "")) = "LG LDK", "", "/1")
                ret = TapiCommon.TSPI_lineDevSpecific(0, Dev.m_Line, 0, 0, System.Text.Encoding.ASCII.GetBytes(ret1), Len(ret1))

            Case "AGENTLOGOUT"
                If Len(Packet.Value("AcdGroup")) = 0 Then Return New UCClient.dbResult("FAILURE", "MISSINGPARAMETER")
                ret1 = "UCD_DND_ON/" & Packet.Value("AcdGroup") & IIf(UCase(m_Config.Value("PbxFullType", "")) = "LG LDK", "", "/5")
                ret = TapiCommon.TSPI_lineDevSpecific(0, Dev.m_Line, 0, 0, System.Text.Encoding.ASCII.GetBytes(ret1), Len(ret1))
        End Select

        If ret = 0 Then
            Return New UCClient.dbResult("SUCCESS")
        End If
        Return New UCClient.dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(ret))
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ CustomCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Shows the configuration form modally; the packet goes in and comes back through the shared
    ''' ConfigTemp, so the result is whatever the form left there.
    ''' </summary>
    Public Function Configure(ByVal Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Configure
        On Error GoTo alles_fout
        Dim t As New frmConfig
        ConfigTemp = Config
        t.ShowDialog()
        t.Dispose()
        Return New UCClient.dbResult("SUCCESS", ConfigTemp)
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ Configure")
        Resume Next
    End Function


    ''' <summary>
    ''' Starts a connect and returns at once: records this instance as gEquipment, reads the trunk
    ''' access prefix and NoConnectedCorrection, loads the provider through TspiInit and queues
    ''' Connect_Worker. It returns PENDING, or FAILURE when the DLL cannot be loaded; the outcome
    ''' arrives later as an equipment state event.
    ''' </summary>
    Public Function Connect() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Connect
        On Error GoTo alles_fout
        Dim Pkt As New UCClient.dbPacket
        ' A connect already running answers PENDING again rather than starting a second worker.
        If m_Connecting Then Return New UCClient.dbResult("PENDING")

        gEquipment = Me
        m_Trunk = Trim(Me.m_Config.Value("TrunkAccess"))
        gNoConnectedCorrection = Common.IsTrue(Me.m_Config.Value("NoConnectedCorrection"))
        m_Disconnect = False
        PostEquipmentInformation("Connecting")
        ' invoke initialization of TAPI DLL before use
        If TspiInit() = False Then
            PostEquipmentInformation("Could not create temporary files")
            Return New UCClient.dbResult("FAILURE", "NOPERMISSION", "Could not create temporary files")
        End If
        ' UnsafeQueueUserWorkItem does not carry the caller's execution context over to the
        ' worker.
        System.Threading.ThreadPool.UnsafeQueueUserWorkItem(AddressOf Connect_Worker, Nothing)
        Return New UCClient.dbResult("PENDING")
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ Connect")
        Resume Next
    End Function

    ''' <summary>
    ''' Brings the provider up on a pool thread: version negotiation, device enumeration and
    ''' provider initialisation, then BuildDirectory. It posts CONNECTED if any extension was found
    ''' and DISCONNECTED otherwise. m_Connecting stays True meanwhile so that Connect and Disconnect
    ''' see the connect in progress.
    ''' </summary>
    Public Sub Connect_Worker(ByVal state As Object)
        Dim ret As Integer
        Dim A As Integer
        Dim B As Integer
        Dim sError As String = ""

        On Error GoTo alles_fout
        Dim Pkt As New UCClient.dbPacket
        ' Second guard against overlapping workers; both normal exits below clear the flag again.
        If m_Connecting Then Exit Sub
        m_Connecting = True

        PostEquipmentInformation("Connecting to " & m_Config.Value("Ip"))

        ' TapiConnect always answers FAILURE, so this block always runs; the call also starts a
        ' FailedTimer retry loop.
        If TapiConnect.Success = False Then
            ' determine TAPI version
            ret = TSPI_lineNegotiateTSPIVersion(-1, &H10003, &H30001, m_Version)
            PostEquipmentInformation("Negotiated version: " & Left(Hex(m_Version), 1) & "." & Mid(Hex(m_Version), 2))

            ' m_NumLines receives the line count; zero skips provider initialisation and goes to
            ' the no-devices path.
            ret = TSPI_providerEnumDevices(gPermanentId, m_NumLines, A, 0, m_MasterLineEvent, m_PhoneEvent)
            If False And m_NumLines = 999 Then
                PostEquipmentInformation("Could not enumerate devices. Check license and password.")
            Else
                PostEquipmentInformation("Enumerated devices: " & m_NumLines & " devices")
            End If

            If m_NumLines = 0 Then GoTo no_devices_found

            ' initialize the devices
            ret = TSPI_providerInit(m_Version, gPermanentId, 0, 0, m_NumLines, A, m_AsyncCompletion, B)
            PostEquipmentInformation("Device initialized" & IIf(ret = 0, "", ": " & Hex(ret)))
        End If

        PostEquipmentInformation("Downloading extension data.")
        If m_NumLines = 0 Then GoTo no_devices_found
        ' BuildDirectory also signals m_Ready, which releases any Monitor_Worker waiting for the
        ' directory.
        BuildDirectory()

        If m_Directory.Count > 0 Then
            PostEquipmentState("CONNECTED")
        Else
            PostEquipmentState("DISCONNECTED")
        End If
        TapiPostConnect()
        m_Connecting = False
        Exit Sub

' ret holds the result of the last provider call made before the jump; if that call succeeded, the
' directory is still built and CONNECTED posted.
no_devices_found:
        PostEquipmentInformation("No devices found")
        If ret = 0 Then
            BuildDirectory()
            PostEquipmentState("CONNECTED")
        Else
            PostEquipmentState("DISCONNECTED")
        End If
        m_Connecting = False
        Exit Sub

alles_fout:
        sError = Err.Description
        PostEquipmentInformation(sError)
        Common.DealError(sError & " @ Connect_Worker")
        Resume Next
    End Sub


    ''' <summary>
    ''' Refused while a connect is running. Otherwise it closes every device under the Devices lock,
    ''' stops retry loops, shuts the provider down and frees the DLL. Clearing TSPI_Module makes the
    ''' next TspiInit load and bind the DLL afresh. DISCONNECTED is posted twice: once before the
    ''' shutdown and once after gEquipment is cleared.
    ''' </summary>
    Public Function Disconnect() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Disconnect
        On Error GoTo alles_fout
        Dim Pkt As New UCClient.dbPacket

        If m_Connecting = True Then Return New UCClient.dbResult("FAILURE", "ABORTED")
        m_Disconnect = True

        SyncLock Devices
            For Each Dev As TapiDevice In Devices.Values
                Dev.Close()
            Next
        End SyncLock

        TapiDisconnect()

        PostEquipmentState("DISCONNECTED")

        Dim ret As Integer = TSPI_providerShutdown(m_Version, gPermanentId)

        gEquipment = Nothing
        Pkt.Value("Values\State") = "DISCONNECTED"
        PostEquipmentEvent("Update", Pkt)

        FreeLibrary(TSPI_Module)
        TSPI_Module = IntPtr.Zero

        Return New UCClient.dbResult("SUCCESS")
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ Disconnect")
        Resume Next
    End Function


    ''' <summary>
    ''' Passes the whole packet to the TapiDevice named by its Device value; an unknown device gives
    ''' FAILURE/NOENTITY without creating one.
    ''' </summary>
    Public Function FeatureCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.FeatureCommand
        On Error GoTo alles_fout

        Dim T As TapiDevice = GetDevice(Packet.Value("Device"))
        If T Is Nothing Then
            Return New UCClient.dbResult("FAILURE", "NOENTITY")
        End If

        Dim R As UCClient.dbResult = T.FeatureCommand(Packet)

        Return R
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ FeatureCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' EXCLUSIVESTART is always True and CAPABILITIES is a fixed list; any other name returns
    ''' Nothing.
    ''' </summary>
    Public Function GetProperty(ByVal sProperty As String) As Object Implements UCClient.Interfaces.IEquipment.GetProperty
        On Error GoTo alles_fout
        Select Case UCase(sProperty)
            Case "EXCLUSIVESTART"
                Return True
            Case "CONFIGURATION"
                Return m_Config
            Case "CAPABILITIES"
                Return New UCClient.dbPacket("Capabilities", "Agent=Yes,AgentLogin=AcdGroup,AgentLogout=AcdGroup,BlindTransfer=Yes,ClearHold=Yes,Conference=No,Deflect=Yes,Pickup=Yes,SendDTMF=Yes,VoiceMail=No,Volume=No")
        End Select

        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Function


    ''' <summary>
    ''' Only DEVICES is recognised; it hands over the entity collection that FailedTimer scans.
    ''' </summary>
    Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements UCClient.Interfaces.IEquipment.SetProperty
        On Error GoTo alles_fout
        Select Case UCase(sProperty)
            Case "DEVICES" : m_EntDevices = oValue
        End Select
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Sub


    ''' <summary>
    ''' Keeps the configuration for Connect, TapiInit, CustomCommand and the directory code; nothing
    ''' in it is checked here.
    ''' </summary>
    Public Function Initialize(ByVal Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Initialize
        On Error GoTo alles_fout
        m_Config = Config
        Return New UCClient.dbResult("SUCCESS")
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ Initialize")
        Resume Next
    End Function


    ''' <summary>
    ''' Reads each line's address from the provider and rebuilds m_Directory, then signals m_Ready.
    ''' Addresses are reduced to digits, * and #, and ten or more digits are cut to their last four.
    ''' A "###" address only reports its line name. Then * and # are stripped, and the first line
    ''' index seen for an extension gets its "Dev" entry.
    ''' </summary>
    Public Sub BuildDirectory()
        On Error GoTo alles_fout

        Dim ret As Integer
        Dim lAPIVersio As Integer
        Dim Caps As LINEADDRESSCAPS
        Dim DevCaps As LINEDEVCAPS
        Dim Liste As String = ""

        Dim I As Integer
        Dim J As Integer

        ' Loads and binds the DLL if it is not loaded yet; when it is already loaded this returns
        ' at once.
        TspiInit()

        m_Directory = New UCClient.dbPacket
        For I = 0 To m_NumLines - 1
            ' The per-line version lands in lAPIVersio, while the calls below pass m_Version.
            ret = TSPI_lineNegotiateTSPIVersion(I, 0, &H30001, lAPIVersio)

            Caps = New LINEADDRESSCAPS : Caps.dwTotalSize = 4176
            ret = TSPI_lineGetAddressCaps(I, 0, m_Version, 0, Caps)

            Dim sMacAddress As String = ""
            Dim sIndAddress As String = ""

            If ret = 0 And Caps.dwAddressSize > 0 Then
                ' Same offset arithmetic as DevSpecific's hot-desk case: position = offset − 176 +
                ' 2J − 1, taking every second character.
                For J = 1 To Caps.dwAddressSize / 2
                    sMacAddress &= Mid(Caps.mem, Caps.dwAddressOffset - 4176 + 4000 + J * 2 - 1, 1)
                Next
                sMacAddress = DigitsOnly(sMacAddress)
                ' Long digit strings keep only their last four digits, e.g. 0311234567201 becomes
                ' 7201.
                If Len(sMacAddress) >= 10 Then sMacAddress = Right(sMacAddress, 4)
            End If

            If Len(sMacAddress) = 0 Then Continue For

            ' A "###" address marks a line without an extension. Its line name, read from the dev
            ' caps at offset − 236 taking every second character, is appended and posted from the
            ' fourth character on, and the line gets no directory entry.
            If sMacAddress = "###" Then
                DevCaps = New LINEDEVCAPS : DevCaps.dwTotalSize = 1636
                ret = TSPI_lineGetDevCaps(I, m_Version, 0, DevCaps)
                If ret = 0 And DevCaps.dwTotalSize Then
                    For J = 1 To DevCaps.dwLineNameSize / 2 - 1
                        sMacAddress &= Mid(DevCaps.mem, DevCaps.dwLineNameOffset - 1636 + 1400 + J * 2 - 1, 1)
                    Next
                End If
                PostEquipmentInformation(Mid(sMacAddress, 4))
                Continue For
            End If
            ' For example, *201# is stored as 201.
            sMacAddress = Replace(Replace(sMacAddress, "*", ""), "#", "")

            Liste &= ", " & sMacAddress

            m_Directory.Value("Ind" & I) = sMacAddress

            ' Duplicate extensions keep the lowest line index under "Dev", since indexes rise
            ' through the loop. Every index keeps its own "Ind" entry, so events from either line
            ' map to the extension.
            If m_Directory.HasValue("Dev" & sMacAddress) = False Then m_Directory.Value("Dev" & sMacAddress) = I & ""
        Next

        PostEquipmentInformation("Devices found: " & IIf(Len(Liste) = 0, "(none)", Mid(Liste, 3)))
        m_Ready.Set()

        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ BuildDirectory")
        Resume Next
    End Sub


    ''' <summary>
    ''' Refused until a connect has set gEquipment; otherwise it clears the disconnect flag, builds
    ''' the directory on a pool thread and answers PENDING.
    ''' </summary>
    Public Function GetDirectory() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.GetDirectory
        On Error GoTo alles_fout
        Dim Pkt As New UCClient.dbPacket

        If gEquipment Is Nothing Then Return New UCClient.dbResult("FAILURE", "UNKNOWN")

        m_Disconnect = False
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf GetDirectory_Worker)
        Return New UCClient.dbResult("PENDING")
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ GetDirectory")
        Resume Next
    End Function

    ''' <summary>
    ''' Walks the "Dev&lt;extension&gt;" entries of m_Directory and posts one Directory event
    ''' holding Extensions, Trunks and Groups sub-packets. For each extension it blanks the cached
    ''' name, asks a monitored device for station info, and classifies the line through
    ''' TapiValidateAddress, which also supplies the name. The loop ends early once Disconnect sets
    ''' m_Disconnect.
    ''' </summary>
    Public Sub GetDirectory_Worker(ByVal state As Object)
        Dim L As Integer
        Dim hOpened As Integer

        On Error GoTo alles_fout
        Dim ret As Integer
        Dim hLine As Integer
        Dim pktEmpty As New UCClient.dbPacket

        Dim DevCaps As LINEDEVCAPS

        Dim sShortName As String
        Dim sName As String, sType As String
        Dim DevSpecific As String
        Dim sDept As String
        Dim pktExt As UCClient.dbPacket
        Dim temp As UCClient.dbPacket

        Dim pkt As New UCClient.dbPacket("Directory")
        Dim pktExts As UCClient.dbPacket = pkt.SubPacket("Extensions", True)
        Dim pktTrunks As UCClient.dbPacket = pkt.SubPacket("Trunks", True)
        Dim pktGroups As UCClient.dbPacket = pkt.SubPacket("Groups", True)

        Dim FirstTrunk As String
        Dim LastTrunk As String

        Dim J As Integer
        Dim Dev As TapiDevice
        Dim sCommand As String

        DevCaps = New LINEDEVCAPS

        PostEquipmentInformation("Directory synchronization started")

        FirstTrunk = m_Config.Value("FirstTrunk")
        LastTrunk = m_Config.Value("LastTrunk")

        TapiGetDirectory1()

        For Each pktExt In m_Directory.SubPackets
            If m_Disconnect Then Exit For

            If UCase(Left(pktExt.Name, 3)) <> "DEV" Then Continue For

            ' The entry's value is the line index, e.g. Dev201=4 gives hLine 4 and sShortName 201.
            hLine = pktExt.ToInteger
            DevCaps = New LINEDEVCAPS : DevCaps.dwTotalSize = 1636
            ret = TSPI_lineGetDevCaps(hLine, m_Version, 0, DevCaps)
            sName = ""
            DevSpecific = ""
            sType = ""
            sShortName = Mid(pktExt.Name, 4)
            ' The line name is read at offset − 236, every second character, but
            ' TapiValidateAddress below replaces sName.
            If ret = 0 And DevCaps.dwLineNameSize > 0 Then
                For J = 1 To DevCaps.dwLineNameSize / 2
                    sName &= Mid(DevCaps.mem, DevCaps.dwLineNameOffset - 1636 + 1400 + J * 2 - 1, 1)
                Next
                sName = Common.ZTrim(sName)
            End If

            sShortName = Mid(pktExt.Name, 4)
            ' The cached name is blanked before the station-info request, so TapiValidateAddress
            ' only returns a name that has been stored again meanwhile, for example by
            ' DevSpecific's name update.
            m_NameDirectory.Value("Name" & sShortName) = ""
            Dev = GetDevice(sShortName, False)
            If Dev IsNot Nothing Then
                ' The request carries the device's index plus one, e.g. m_Index 0 sends
                ' STA_INFO/1; the answer is not awaited here.
                sCommand = "STA_INFO/" & (Dev.m_Index + 1)
                ret = TSPI_lineDevSpecific(CInt(sShortName), Dev.m_Line, 0, 0, System.Text.Encoding.ASCII.GetBytes(sCommand), Len(sCommand))
            End If
            sDept = ""

            If False And ret = 0 And DevCaps.dwDevSpecificSize > 0 Then
                For J = 1 To DevCaps.dwDevSpecificSize / 2
                    DevSpecific &= Mid(DevCaps.mem, DevCaps.dwDevSpecificOffset - 1636 + 1400 + J * 2 - 1, 1)
                Next
                DevSpecific = Common.ZTrim(DevSpecific)
                sName = ""
                sType = "EXT"

                ret = TSPI_lineOpen(hLine, hLine, hOpened, gEquipment.m_Version, m_MasterLineEvent)
                If ret = 0 Then
                    TSPI_lineClose(hOpened)
                Else
                    sType = ""
                End If
            ElseIf Len(sType) = 0 Then
                sType = TapiValidateAddress(hLine, sShortName, sName)
            End If

            ' Lines that fail validation or have no extension number are left out of the
            ' directory.
            If Len(sType) = 0 Or Len(sShortName) = 0 Then Continue For

            If sType = "EXT" Then
                temp = New UCClient.dbPacket("Extension")
                temp.Value("ShortName") = sShortName
                temp.Value("Name") = sName
                pktExts.Append(temp)
                L += 1
            ElseIf sType = "TRUNK" Then
                temp = New UCClient.dbPacket("Trunks")
                temp.Value("ShortName") = sShortName
                If Len(sName) = 0 Then sName = "Trunk " & sShortName
                temp.Value("Name") = sName
                pktTrunks.Append(temp)
                L += 1
            ElseIf sType = "GROUP" Then
                temp = New UCClient.dbPacket("Groups")
                temp.Value("ShortName") = sShortName
                If Len(sName) = 0 Then sName = "Group " & sShortName
                temp.Value("Name") = sName
                pktGroups.Append(temp)
                L += 1
            End If

        Next

        ' L counts every entry appended to the three sub-packets.
        PostEquipmentInformation("Directory complete. " & L & " new device(s)")
        gEquipment.PostEquipmentEvent("Directory", pkt)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ GetDirectoryWorker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Creates the device if needed and starts monitoring. An address that the hot-desk map
    ''' resolves to another device fails as DUPLICATE. Agent addresses (leading "A") and class DA
    ''' are marked OFFLINE at once and answered SUCCESS without opening a line. All other addresses
    ''' are opened by Monitor_Worker on the pool and answered PENDING.
    ''' </summary>
    Public Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Monitor
        On Error GoTo alles_fout
        Dim Dev As TapiDevice = GetDevice(sDevice, True)
        If Dev Is Nothing Then GoTo cant_monitor Else GoTo get_worker

cant_monitor:
        PostEquipmentInformation("Could not monitor: " & sDevice)
        Return New UCClient.dbResult("FAILURE", "UNKNOWN")

get_worker:
        ' GetDevice can return the home device of a hot-desked address, whose Address then differs
        ' from sDevice.
        If Dev.Address <> sDevice Then Return New UCClient.dbResult("FAILURE", "DUPLICATE")

        Dev.ClassType = sClassType

        ' The check uses the original address, e.g. A201 makes sure device 201 exists, while the
        ' ClassType was stored on the A201 device.
        If Left(sDevice, 1) = "A" Or sClassType = "DA" Then
            Dev = GetDevice(Mid(sDevice, 2), True)
            If Dev Is Nothing Then GoTo cant_monitor
            PostEquipmentInformation("Monitor succeeded: " & Dev.Address)
            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
            Return New UCClient.dbResult("SUCCESS")
        Else
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Monitor_Worker, Dev)
        End If

        Return New UCClient.dbResult("PENDING")

        Exit Function

alles_fout:
        Common.DealError(Err.Description & " @ Monitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Opens the line behind a device and reports ONLINE or FAILED. It first waits up to 20 seconds
    ''' for m_Ready. The line index comes from the device's "Dev" entry, or -1 when there is none.
    ''' The open runs under mrMonitor, so one line is opened at a time. Called from Monitor,
    ''' FailedTimer and LINE_CREATE handling.
    ''' </summary>
    Public Sub Monitor_Worker(ByVal state As Object)
        On Error GoTo alles_fout

        Dim rDev As TapiDevice = state
        Dim hLine As Integer
        Dim rResult As New UCClient.dbResult
        hLine = -1

        If rDev Is Nothing Then Exit Sub
        If m_Ready.WaitOne(20 * 1000, False) = False Then
            PostEquipmentInformation("Monitor timeout: " & rDev.Address & " - " & rResult.ErrorText)
            PostDeviceEvent("Update", rDev.Address, New UCClient.dbValues("State=FAILED"))
            Exit Sub
        End If

        SyncLock mrMonitor
            hLine = CInt(m_Directory.Value("Dev" & rDev.Address, -1))
            rResult = rDev.Open(hLine)

            Thread.Sleep(1)
            If rResult.Success Then
                ' Underscores in the address appear as colons in the log text only; the event
                ' keeps the raw address.
                PostEquipmentInformation("Monitor succeeded: " & Replace(rDev.Address, "_", ":"))
                PostDeviceEvent("Update", rDev.Address, New UCClient.dbValues("State=ONLINE"))
            Else
                ' hLine -1 means the extension has no directory entry; the open was still
                ' attempted with it.
                If hLine = -1 Then
                    PostEquipmentInformation("Monitor failed: " & rDev.Address & " (not found) - " & rResult.ErrorText)
                Else
                    PostEquipmentInformation("Monitor failed: " & rDev.Address & " (index " & hLine & ") - " & rResult.ErrorText)
                End If
                PostDeviceEvent("Update", rDev.Address, New UCClient.dbValues("State=FAILED"))
            End If
        End SyncLock
        Exit Sub

alles_fout:
        Common.DealError(Err.Description & " @ Monitor_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Answers PENDING and lets Snapshot_Worker post the result; only known devices qualify, none
    ''' are created.
    ''' </summary>
    Public Function Snapshot(ByVal sDevice As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Snapshot
        On Error GoTo alles_fout
        Dim Dev As TapiDevice = GetDevice(sDevice)
        If Dev Is Nothing Then Return New UCClient.dbResult("FAILURE", "UNKNOWN")
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Snapshot_Worker, Dev)
        Return New UCClient.dbResult("PENDING")
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ Snapshot")
        Resume Next
    End Function

    ''' <summary>
    ''' Posts the device's snapshot under the address it currently uses: with a move recorded,
    ''' e&lt;home extension&gt; gives the moved address, otherwise the device's own address is used.
    ''' </summary>
    Public Sub Snapshot_Worker(ByVal state As Object)
        On Error GoTo alles_fout
        Dim mrDev As TapiDevice = state

        Dim result As UCClient.dbResult
        Dim sRealDevice As String
        Dim sDevice As String = ""

        If mrDev Is Nothing Then Exit Sub

        result = mrDev.Snapshot
        sRealDevice = mrDev.Address
        If m_HotDesks Is Nothing = False Then sRealDevice = m_HotDesks.Value("e" & mrDev.Address, mrDev.Address)
        PostDeviceEvent("Update", sRealDevice, result.Packet)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ Snapshot_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' NOMONITOR is posted before the line is closed, and the close result becomes the command
    ''' result.
    ''' </summary>
    Public Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Unmonitor
        On Error GoTo alles_fout

        Dim Dev As TapiDevice = GetDevice(sDevice)

        If Dev Is Nothing Then
            Return New UCClient.dbResult("FAILURE", "NOENTITY")
        End If
        PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=NOMONITOR"))

        Return Dev.Close


        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ Unmonitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Routes agent commands to CustomCommand for the named device.
    ''' </summary>
    Public Function AgentCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.AgentCommand
        On Error GoTo alles_fout
        Dim d As TapiDevice = GetDevice(Packet.Value("Device"))
        If d Is Nothing Then
            Return New UCClient.dbResult("FAILURE", "NOENTITY")
        End If
        Dim r As UCClient.dbResult = CustomCommand(d, Packet)

        Return r
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ AgentCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Passes connection commands to the device. RESET first clears every tracked connection of the
    ''' device. A NOTAVAILABLE answer clears the connection whose id is the numeric value of the
    ''' packet's Connection, e.g. "12" clears connection 12.
    ''' </summary>
    Public Function ConnectionCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.ConnectionCommand
        On Error GoTo alles_fout
        Dim d As TapiDevice = GetDevice(Packet.Value("Device"))
        If d Is Nothing Then
            Return New UCClient.dbResult("FAILURE", "NOENTITY")
        End If

        Select Case UCase(Packet.Value("Command"))
            Case "RESET"
                PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED")
        End Select

        Dim r As UCClient.dbResult = d.ConnectionCommand(Packet)

        If r.ErrorCode = "NOTAVAILABLE" Then
            PostConnectionEvent(Packet.Value("Device"), Val(Packet.Value("Connection", "")) & "", "CLEARED")
        End If

        Return r
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ ConnectionCommand")
        Resume Next

    End Function


#End Region

#Region "Devices"
    ''' <summary>
    ''' Looks up the TapiDevice for an address, and adds it when bCreate is set. A hot-desk entry
    ''' "h&lt;address&gt;" first redirects the lookup to the home extension, so a moved address
    ''' finds the device of its home, and a new device is keyed and addressed by the mapped value.
    ''' </summary>
    Public Function GetDevice(ByVal sAddr As String, Optional ByVal bCreate As Boolean = False) As TapiDevice
        On Error GoTo alles_fout
        If m_HotDesks Is Nothing = False Then sAddr = m_HotDesks.Value("h" & sAddr, sAddr)
        SyncLock Devices
            ' Lookup and insert happen under one lock, so two threads creating the same address
            ' get the same device.
            If Devices.ContainsKey(sAddr) Then Return Devices(sAddr)
            If bCreate = True Then
                Dim T As New TapiDevice
                T.Address = sAddr
                Devices.Add(sAddr, T)
                Return T
            End If

        End SyncLock
        Return Nothing
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ GetDevice")
        Resume Next
    End Function


#End Region

#Region "events"
    ''' <summary>
    ''' Passes the first four items of the state array to PostConnectionEvent in order.
    ''' </summary>
    Public Sub notused_CallEvent(ByVal state As Object)
        On Error GoTo alles_fout
        Dim sConn As String = state(0)
        Dim sDevice As String = state(1)
        Dim sState As String = state(2)
        Dim Call1 As UCClient.dbPacket = state(3)

        PostConnectionEvent(sConn, sDevice, sState, Call1)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ CallEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Phone-device callbacks are accepted and ignored.
    ''' </summary>
    Public Sub PhoneEvent(ByVal htPhone As Integer, ByVal dwMsg As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)
    End Sub

    ''' <summary>
    ''' Master callback for line-level provider messages; the extension is resolved from
    ''' "Ind&lt;htLine&gt;". LINE_REMOVE closes the extension's device and marks it OFFLINE.
    ''' LINE_CREATE registers a new line at the next index and points m_Directory at it. Other
    ''' messages are ignored.
    ''' </summary>
    Public Sub MasterLineEvent(ByVal htLine As Integer, ByVal htCall As Integer, ByVal dwMsg As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)
        On Error GoTo alles_fout
        Dim Dev As String = m_Directory.Value("Ind" & htLine)
        Dim t As TapiDevice
        Dim NewIndex As Integer
        Dim ret As Integer

        ' Logged only from debug level 2 upwards.
        If m_Debug > 1 Then Common.DiagnosticsOutput(String.Format("MasterLineEvent: Device={0}, htLine={1}, htCall={2}, dwMsg={3}, dwParam1={4}, dwParam2={5}, dwParam3={6}", Dev, htLine, htCall, dwMsg, dwParam1, dwParam2, dwParam3), "", "", "")

        Select Case dwMsg
            Case LINE_LINEDEVSTATE
            Case LINE_REMOVE
                If Len(Dev) = 0 Then Exit Sub
                t = GetDevice(Dev)
                If t Is Nothing Then Exit Sub

                PostEquipmentInformation("Device removed: " & Dev)
                t.Close()
                PostDeviceEvent("Update", Dev, New UCClient.dbValues("State=OFFLINE"))

            Case LINE_REPLY

            Case LINE_CREATE
                ' The new line takes the next index, e.g. with 12 lines it becomes index 12 and
                ' m_NumLines rises to 13. This happens before TSPI_providerCreateLineDevice is
                ' called with dwParam2 and that index.
                NewIndex = m_NumLines
                m_NumLines += 1
                Dim addrStatus1 As New LINEADDRESSCAPS

                ret = TSPI_providerCreateLineDevice(dwParam2, NewIndex)
                Common.DiagnosticsOutput("MasterCreate: " & NewIndex, "", "", "")
                addrStatus1.dwTotalSize = 4176
                Dev = ""
                ' Address caps are requested with a fixed version rather than m_Version. The
                ' address is read with BuildDirectory's offset arithmetic, but without the
                ' four-digit cut or the * and # stripping.
                ret = TSPI_lineGetAddressCaps(NewIndex, 0, &H10003, 0, addrStatus1)
                If ret = 0 And addrStatus1.dwAddressSize > 0 Then
                    Dim J As Integer
                    For J = 1 To addrStatus1.dwAddressSize / 2
                        Dev &= Mid(addrStatus1.mem, addrStatus1.dwAddressOffset - 4176 + 4000 + J * 2 - 1, 1)
                    Next
                    Dev = DigitsOnly(Dev)
                End If

                PostEquipmentInformation("Device added: " & Dev)
                If Len(Dev) = 0 Then Exit Sub

                Dim OldIndex As Integer
                ' Re-pointing: for example, when 201 moves from index 4 to 12, the result is
                ' Dev201=12 and Ind12=201, and Ind4 is blanked, so later events from index 4
                ' resolve to no device.
                OldIndex = m_Directory.Value("Dev" & Dev, -1)
                m_Directory.Value("Dev" & Dev) = NewIndex & ""
                m_Directory.Value("Ind" & NewIndex) = Dev
                If OldIndex > -1 Then m_Directory.Value("Ind" & OldIndex) = ""

                ' A monitored device is closed and reopened on the new index through
                ' Monitor_Worker; an unmonitored one is only announced ONLINE with Force=1.
                t = GetDevice(Dev, False)
                If t Is Nothing Then
                    PostDeviceEvent("Update", Dev, New UCClient.dbValues("State=ONLINE,Force=1"))
                Else
                    t.Close()
                    System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Monitor_Worker, t)
                End If

            Case Else
        End Select
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ MasterLineEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Converts its state to an integer and does nothing more.
    ''' </summary>
    Public Sub AsyncMasterCreate(ByVal state As Object)
        On Error GoTo alles_fout
        Dim i As Integer = state
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ AsyncMasterCreate")
        Resume Next
    End Sub


    ''' <summary>
    ''' Processes one line message. Its six state items are line index, call handle, message and
    ''' three parameters. All work runs under mrSync, the lock PostConnectionEvent also takes, so
    ''' call handling and Connections changes happen in one order. Call messages become connection
    ''' events with ids "&lt;device&gt;-&lt;call handle&gt;"; a zero call handle triggers a snapshot
    ''' instead.
    ''' </summary>
    Public Sub LineEvent(ByVal state As Object)
        On Error GoTo alles_fout
        Dim Line_Ind As UInteger
        Dim Line_AddressId As UInteger
        Dim Line_State As UInteger
        Dim Line_StateA As UInteger
        Dim Line_StateB As UInteger
        Dim Line_StateC As UInteger
        Dim sDevice As String
        Dim sConn As String
        Dim sLine As String
        Dim Pkt As UCClient.dbPacket
        Dim J As Integer

        Line_Ind = state(0)
        Line_AddressId = state(1)
        Line_State = state(2)
        Line_StateA = state(3)
        Line_StateB = state(4)
        Line_StateC = state(5)

        Pkt = New UCClient.dbPacket("Packet")
        sConn = ""

        SyncLock mrSync
            sDevice = m_Directory.Value("Ind" & Line_Ind)

            ' A hot-desk move relabels the event with the address now in use; lines without a
            ' directory entry are dropped here.
            If m_HotDesks Is Nothing = False Then sDevice = m_HotDesks.Value("e" & sDevice, sDevice)
            If Len(sDevice) = 0 Then Exit Sub

            If m_Debug > 0 Then Common.DiagnosticsOutput(String.Format("LineEvent: Device={0}, htLine={1}, htCall={2}, dwMsg={3}, dwParam1={4}, dwParam2={5}, dwParam3={6}", sDevice, Line_Ind, Line_AddressId, Line_State, Line_StateA, Line_StateB, Line_StateC), "", "", "")

            Thread.Sleep(1)

            Select Case Line_State
                Case LINE_NEWCALL, LINE_REPLY
                ' Line closed by the provider: the device is closed and reported OFFLINE.
                Case LINE_CLOSE
                    Dim Dev As TapiDevice
                    Dev = GetDevice(sDevice, False) : Dev.Close()
                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                Case LINE_LINEDEVSTATE
                    ' One parameter value posts the whole equipment as DISCONNECTED. The second
                    ' Select then maps in-service to ONHOOK, and maps out-of-service and one other
                    ' value to OFFLINE.
                    If Line_StateA = 262144 Then
                        PostEquipmentState("DISCONNECTED")
                    ElseIf Line_StateA = LINEDEVSTATE_OUTOFSERVICE And False Then
                        Static dtLastOutOfService As Date = Nothing
                        Static iOutOfServiceCount As Integer = 0
                        If DateDiff(DateInterval.Second, dtLastOutOfService, Now) < 2 Then
                            iOutOfServiceCount += 1
                            If iOutOfServiceCount >= Math.Min(5, m_Directory.Count) Then
                                DevSpecific(-1, -2, -3, -4, -5, -6)
                                PostEquipmentState("RESTARTING")
                            End If
                        Else
                            iOutOfServiceCount = 0
                        End If
                        dtLastOutOfService = Now
                    ElseIf False And Line_StateA = 131072 Then
                        Snapshot(sDevice)
                    End If
                    Select Case Line_StateA
                        Case LINEDEVSTATE_INSERVICE
                            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=ONHOOK"))
                        Case LINEDEVSTATE_OUTOFSERVICE
                            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                        Case 1048576
                            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                    End Select
                ' An address-state change is answered with a fresh snapshot of the device, queued
                ' through Snapshot.
                Case LINE_ADDRESSSTATE
                    Snapshot(sDevice)
                ' Handed to DevSpecific with the items shifted: line index as htLine, call handle
                ' as htCall, message as dwMsg, and the three parameters as dwParam1 to dwParam3.
                Case LINE_DEVSPECIFIC
                    DevSpecific(CInt(Line_Ind), CInt(Line_AddressId), CInt(Line_State), CInt(Line_StateA), CInt(Line_StateB), CInt(Line_StateC))
                Case 501
                Case LINE_CALLINFO, LINE_CALLSTATE
                    ' Call-info changes carry no call state, so Line_StateA is forced to all ones.
                    ' The state Select below matches that value with an empty case, leaving sConn
                    ' as UPDATE.
                    If Line_State = LINE_CALLINFO Then
                        sConn = "UPDATE"
                        Line_StateA = &HFFFFFFFFUI
                    End If

                    Dim TapiDev As TapiDevice
                    TapiDev = GetDevice(sDevice, False)

                    If TapiDev Is Nothing Then Exit Sub

                    ' GetCallInfo reads caller, called, trunk and reason data for the call handle
                    ' into a new packet.
                    Pkt = GetCallInfo(Line_AddressId)
                    If Pkt Is Nothing Then Exit Sub

                    If Line_State = 501 Then
                        sConn = "UPDATE"

                    Else
                        ' Maps TAPI call states to connection states; an unlisted state ends
                        ' processing without an event.
                        Select Case Line_StateA
                            Case &HFFFFFFFFUI
                            Case LINECALLSTATE_DISCONNECTED
                                sConn = "DISCONNECTED"
                                ' Disconnect modes become a Cause. A normal disconnect sets none,
                                ' and an unlisted mode gives REASON-<mode value>.
                                Select Case Line_StateB
                                    Case 128 : Pkt.Value("Cause") = "BADADDRESS"
                                    Case LINEDISCONNECTMODE_BLOCKED : Pkt.Value("Cause") = "BLOCKED"
                                    Case LINEDISCONNECTMODE_BUSY : Pkt.Value("Cause") = "BUSY"
                                    Case 512 : Pkt.Value("Cause") = "CONGESTION"
                                    Case 1024 : Pkt.Value("Cause") = "INCOMPATIBLE"
                                    Case 64 : Pkt.Value("Cause") = "NOANSWER"
                                    Case 4096 : Pkt.Value("Cause") = "NODIALTONE"
                                    Case 8 : Pkt.Value("Cause") = "PICKUP"
                                    Case 2 : Pkt.Value("Cause") = "UNKNOWN"
                                    Case LINEDISCONNECTMODE_NORMAL
                                    Case 16384 : Pkt.Value("Cause") = "OUTOFORDER"
                                    Case Else : Pkt.Value("Cause") = "REASON-" & Line_StateB
                                End Select
                                ' _NoCreate stops PostConnectionEvent from creating a slot for a
                                ' call it is not tracking already.
                                Pkt.Value("_NoCreate") = 1
                            Case LINECALLSTATE_IDLE
                                sConn = "CLEARED"

                            Case LINECALLSTATE_OFFERING
                                sConn = "RINGING"
                                If Len(Pkt.Value("CalledTel")) = 0 Then Pkt.Value("CalledTel") = sDevice
                            Case LINECALLSTATE_DIALTONE
                                sConn = "DIALTONE"
                                Pkt.Value("CallerTel") = sDevice

                            Case LINECALLSTATE_DIALING
                                sConn = "DIALING"

                            Case LINECALLSTATE_RINGBACK
                                sConn = "RINGBACK"

                            Case LINECALLSTATE_BUSY : sConn = "BUSY"
                            Case LINECALLSTATE_CONNECTED
                                sConn = "CONNECTED"
                                Dim ConnA As Connection

                                ' Inbound calls without a called number get the device as
                                ' CalledTel, unless the tracked connection already has one.
                                If Pkt.Value("Direction") = "IN" Then
                                    ConnA = GetConnection(sDevice, sDevice & "-" & Line_AddressId)
                                    If ConnA Is Nothing OrElse Len(ConnA.Value("CalledTel")) = 0 Then
                                        If Len(Pkt.Value("CalledTel")) = 0 Then
                                            Pkt.Value("CalledTel") = sDevice
                                        End If
                                    End If
                                End If

                                ' A connected state whose first extra parameter is 2 is reported
                                ' as CLEARED.
                                If Line_StateB = 2 Then sConn = "CLEARED"
                                If Line_AddressId = 0 And False Then
                                    ConnA = GetConnection(sDevice, "#HELDXFER")

                                    If ConnA Is Nothing = False Then
                                        Line_AddressId = ConnA.Value("Connection")
                                        Pkt = GetCallInfo(Line_AddressId)
                                    End If
                                End If

                            Case LINECALLSTATE_ONHOLD : sConn = "HELD"
                            Case LINECALLSTATE_CONFERENCED : sConn = "CONFERENCED"
                            Case LINECALLSTATE_ONHOLDPENDCONF : sConn = "HELDXFER"
                                Pkt.Value("Cause") = "Conference"
                            Case LINECALLSTATE_ONHOLDPENDTRANSFER : sConn = "HELDXFER"
                                Pkt.Value("Cause") = "Consultation"
                            Case 10001 : sConn = "RINGING"
                            Case LINECALLSTATE_UNKNOWN : sConn = "UNKNOWN"
                            Case 1073742080 : sConn = "CONNECTED"
                            Case Else
                                Exit Sub

                        End Select
                        ' For picked-up calls the caller number is blanked and the direction is
                        ' forced to IN.
                        Select Case UCase(Pkt.Value("Cause"))
                            Case "PICKUP"
                                Pkt.Value("CallerTel") = ""
                                Pkt.Value("ForceDirection") = "IN"
                        End Select

                        ' State value 1, which is LINECALLSTATE_IDLE in TAPI, also releases the
                        ' call handle after being mapped to CLEARED.
                        If Line_StateA = 1 Then
                            TSPI_lineCloseCall(Line_AddressId)
                        End If
                    End If

                    TapiDev.m_LastDest = ""
                    ' A caller or called number equal to the trunk number is blanked, so the trunk
                    ' is not shown as a party.
                    If Pkt.Value("CallerTel") = Pkt.Value("Trunk", "#") & "" Then Pkt.Value("CallerTel", True) = ""

                    sLine = Pkt.Value("CalledTel")

                    If sLine = Pkt.Value("Trunk", "#") & "" Then
                        sLine = ""
                        Pkt.Value("CalledTel") = ""
                    End If


                    ' A trailing # is dropped, e.g. 1234# becomes 1234; the "x" prefix keeps an
                    ' empty number from being cut.
                    If Right("x" & sLine, 1) = "#" Then
                        sLine = Left(sLine, Len(sLine) - 1)
                        Pkt.Value("CalledTel") = sLine
                    End If

                    ' A dial-tone state that already has a called number is reported as DIALING.
                    If sConn = "DIALTONE" And Len(sLine) > 0 Then sConn = "DIALING"
                    If False And Line_StateA = 32 Then
                        For J = 1 To UBound(Connections)
                            If Connections(J) Is Nothing Then Continue For
                            If Connections(J).Value("Device") = sDevice And Connections(J).Value("State") = "RINGBACK" Then Exit Sub
                        Next
                    End If

                    ' Any Cause is copied to Reason. ReasonDevice is RedirectingTel with the trunk
                    ' access prefix removed, e.g. prefix 0 turns 0123456 into 123456.
                    If Len(Pkt.Value("Cause")) > 0 Then
                        sLine = Pkt.Value("RedirectingTel")
                        If Len(m_Trunk) > 0 AndAlso Left(sLine, Len(m_Trunk)) = m_Trunk Then
                            sLine = Mid(sLine, Len(m_Trunk) + 1)
                        End If
                        Pkt.Value("Reason") = Pkt.Value("Cause")
                        Pkt.Value("ReasonDevice") = sLine
                    End If

                    Dim ClassDev As TapiDevice = GetDevice(sDevice, False)
                    ' Devices monitored with class DT report themselves as the call's Trunk.
                    Select Case ClassDev.ClassType
                        Case "DT" : Pkt.Value("Trunk") = sDevice
                    End Select

                    ' Call is set to the trunk value, replacing the call id that GetCallInfo
                    ' stored.
                    Pkt.Value("Call") = Pkt.Value("Trunk")
                    If False And sConn = "CLEARED" Then Pkt.Value("Delay") = 1000
                    ' GetCallInfo's QuickState overrides the message's state when the call status
                    ' is already idle.
                    If Pkt.Value("QuickState") = "CLEARED" Then
                        sConn = "CLEARED"

                    End If

                    ' Call handle 0 has no connection of its own, so the device is read again
                    ' through a snapshot.
                    If Line_AddressId = 0 Then
                        Snapshot(sDevice)
                    Else
                        PostConnectionEvent(sDevice, sDevice & "-" & Line_AddressId, sConn, Pkt)
                    End If
            End Select

            If Pkt.Count = 0 Then Exit Sub
            If m_Debug > 0 Then Common.DiagnosticsOutput("Conn: " & sDevice & "-" & Line_AddressId & "," & sConn & ", " & Pkt.DebugOutput(""), "", "", "")
        End SyncLock
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ LineEvent")
        Resume Next
    End Sub
#End Region

#Region "Tapi"
    ''' <summary>
    ''' Loads the provider DLL once and binds each TSPI export to its delegate field by name; it
    ''' returns True at once when the DLL is already loaded. TapiInit runs first to install the
    ''' files, write the registry and supply the path, and False means LoadLibrary failed. An export
    ''' missing from the DLL makes its binding raise an error that is logged, and binding goes on
    ''' with the next export.
    ''' </summary>
    Public Function TspiInit() As Boolean
        On Error GoTo alles_fout
        If TSPI_Module <> IntPtr.Zero Then Return True

        ' load the TAPI DLL
        Dim lData As String
        lData = TapiInit("")
        TSPI_Module = LoadLibrary(lData)

        ' load each function by name
        If TSPI_Module = 0 Then Return False


        TSPI_lineAnswer = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineAnswer"), GetType(TSPI_lineAnswer_Delegate))
        TSPI_lineBlindTransfer = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineBlindTransfer"), GetType(TSPI_lineBlindTransfer_Delegate))
        TSPI_lineClose = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineClose"), GetType(TSPI_lineClose_Delegate))
        TSPI_lineCloseCall = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineCloseCall"), GetType(TSPI_lineCloseCall_Delegate))
        TSPI_lineCompleteCall = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineCompleteCall"), GetType(TSPI_lineCompleteCall_Delegate))
        TSPI_lineCompleteTransfer = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineCompleteTransfer"), GetType(TSPI_lineCompleteTransfer_Delegate))
        TSPI_lineDevSpecific = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineDevSpecific"), GetType(TSPI_lineDevSpecific_Delegate))
        TSPI_lineDial = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineDial"), GetType(TSPI_lineDial_Delegate))
        TSPI_lineDrop = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineDrop"), GetType(TSPI_lineDrop_Delegate))
        TSPI_lineForward = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineForward"), GetType(TSPI_lineForward_Delegate))
        TSPI_lineForwardCancel = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineForward"), GetType(TSPI_lineForwardCancel_Delegate))
        TSPI_lineGenerateDigits = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGenerateDigits"), GetType(TSPI_lineGenerateDigits_Delegate))
        TSPI_lineGetAddressStatus = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetAddressStatus"), GetType(TSPI_lineGetAddressStatus_Delegate))
        TSPI_lineGetAddressCaps = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetAddressCaps"), GetType(TSPI_lineGetAddressCaps_Delegate))
        TSPI_lineGetCallInfo = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetCallInfo"), GetType(TSPI_lineGetCallInfo_Delegate))
        TSPI_lineGetCallStatus = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetCallStatus"), GetType(TSPI_lineGetCallStatus_Delegate))
        TSPI_lineGetLineDevStatus = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetLineDevStatus"), GetType(TSPI_lineGetLineDevStatus_Delegate))
        TSPI_lineHold = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineHold"), GetType(TSPI_lineHold_Delegate))
        TSPI_lineMakeCall = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineMakeCall"), GetType(TSPI_lineMakeCall_Delegate))
        TSPI_lineMakeCallOptions = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineMakeCall"), GetType(TSPI_lineMakeCallOptions_Delegate))
        TSPI_lineNegotiateTSPIVersion = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineNegotiateTSPIVersion"), GetType(TSPI_lineNegotiateTSPIVersion_Delegate))
        TSPI_lineOpen = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineOpen"), GetType(TSPI_lineOpen_Delegate))
        TSPI_linePark = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_linePark"), GetType(TSPI_linePark_Delegate))
        TSPI_lineRedirect = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineRedirect"), GetType(TSPI_lineRedirect_Delegate))
        TSPI_lineSetCalldata = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineSetCallData"), GetType(TSPI_lineSetCallData_Delegate))
        TSPI_lineSetStatusMessages = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineSetStatusMessages"), GetType(TSPI_lineSetStatusMessages_Delegate))
        TSPI_lineSetupConference = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineSetupConference"), GetType(TSPI_lineSetupConference_Delegate))
        TSPI_lineSetupTransfer = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineSetupTransfer"), GetType(TSPI_lineSetupTransfer_Delegate))
        TSPI_lineUnhold = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineUnhold"), GetType(TSPI_lineUnhold_Delegate))
        TSPI_lineUnpark = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineUnpark"), GetType(TSPI_lineUnpark_Delegate))


        TSPI_providerEnumDevices = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_providerEnumDevices"), GetType(TSPI_providerEnumDevices_Delegate))
        TSPI_providerInit = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_providerInit"), GetType(TSPI_providerInit_Delegate))
        TSPI_providerShutdown = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_providerShutdown"), GetType(TSPI_providerShutdown_Delegate))
        TSPI_providerCreateLineDevice = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_providerCreateLineDevice"), GetType(TSPI_providerCreateLineDevice_Delegate))

        TSPI_lineGetDevCaps = Marshal.GetDelegateForFunctionPointer(GetProcAddress(TSPI_Module, "TSPI_lineGetDevCaps"), GetType(TSPI_lineGetDevCaps_Delegate))

        Return True
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ TapiDevice.Init")
        Resume Next
    End Function

    ''' <summary>
    ''' Builds a call packet for one call handle from the provider's call info and call status:
    ''' origin, reason as Cause, direction, trunk, QuickState, party numbers and names, call data
    ''' and ids. An idle call returns right after QuickState, without party data.
    ''' </summary>
    Public Function GetCallInfo(ByVal hDevice As Long) As UCClient.dbPacket
        On Error GoTo alles_fout
        Dim ret As Long
        Dim sCall As String
        Dim Line_Info As New LINECALLINFO
        ReDim Line_Info.Text(4000)
        Dim Line_Status As New LINECALLSTATUS
        ReDim Line_Status.mem(2000)

        Dim Pkt As New UCClient.dbPacket("Call")

        ' dwTotalSize tells the provider how much room it may fill; Text is sized beforehand for
        ' the variable part.
        Line_Info.dwUsedSize = 324
        Line_Info.dwNeededSize = 324
        Line_Info.dwTotalSize = 4208

        ret = TSPI_lineGetCallInfo(hDevice, Line_Info)
        Line_Status.dwTotalSize = 1936
        ret = TSPI_lineGetCallStatus(hDevice, Line_Status)

        ' Offsets in the call info count from the start of the structure, and subtracting 307
        ' turns them into positions in Text. For example, dwCallerIDOffset 320 with size 8 reads
        ' from start 13 with length 8.
        Dim lInfoBase As Integer = 307

        Select Case Line_Info.dwOrigin
            Case LINECALLORIGIN_EXTERNAL
                Pkt.Value("Origin") = "EXTERNAL"
            Case LINECALLORIGIN_INTERNAL
                Pkt.Value("Origin") = "INTERNAL"
            Case LINECALLORIGIN_OUTBOUND
                Pkt.Value("Origin") = "OUTBOUND"
            Case LINECALLORIGIN_UNAVAIL
                Pkt.Value("Origin") = "UNAVAIL"
            Case LINECALLORIGIN_UNKNOWN
                Pkt.Value("Origin") = "UNKNOWN"
        End Select

        Select Case Line_Info.dwReason
            Case LINECALLREASON_DIRECT
            Case LINECALLREASON_PICKUP
                Pkt.Value("Cause") = "PICKUP"
                Pkt.Value("ForceDirection") = "I"
            Case LINECALLREASON_UNPARK
                Pkt.Value("Cause") = "UNPARK"
            Case LINECALLREASON_REDIRECT
                Pkt.Value("Cause") = "REDIRECT"
            Case TapiCommon.LineCallReason.LINECALLREASON_REMINDER
                Pkt.Value("Cause") = "RECALL"
            Case LINECALLREASON_TRANSFER
                Pkt.Value("Cause") = "TRANSFER"
        End Select

        ' Direction is set only when an origin is reported: the outbound bit gives OUT and any
        ' other origin gives IN.
        If Line_Info.dwOrigin Then
            If (Line_Info.dwOrigin And LINECALLORIGIN_OUTBOUND) > 0 Then
                Pkt.Value("Direction") = "OUT"
            Else
                Pkt.Value("Direction") = "IN"
            End If
        End If

        ' The trunk is the low 16 bits, e.g. &H20005 gives 5. &HFFFF in those bits means no trunk,
        ' and Trunk stays unset.
        Dim lTrunk As Long = Line_Info.dwTrunk And &HFFFF

        If Not (Line_Info.dwTrunk And &HFFFF) = &HFFFF Then
            Pkt.Value("Trunk") = lTrunk
        End If

        Select Case Line_Status.dwCallState
            Case LINECALLSTATE_OFFERING
                Pkt.Value("QuickState") = "RINGING"
            Case LINECALLSTATE_DIALTONE, LINECALLSTATE_DIALING
                Pkt.Value("QuickState") = "DIALTONE"
            Case LINECALLSTATE_ONHOLD
                Pkt.Value("QuickState") = "HELD"
            Case LINECALLSTATE_IDLE
                Pkt.Value("QuickState") = "CLEARED"
                Return Pkt
            Case Else
                Pkt.Value("QuickState") = "CONNECTED"
        End Select

        If Line_Info.dwCallerIDOffset > 0 Then
            sCall = getCallText(Line_Info.Text, Line_Info.dwCallerIDOffset - lInfoBase, Line_Info.dwCallerIDSize)
            ' An ó in the caller number is stored as #.
            Pkt.Value("CallerTel") = Replace(sCall, "ó", "#")
        End If

        If Line_Info.dwCalledIDOffset > 0 Then
            If (False And (Line_Status.dwCallState = LINECALLSTATE_DIALTONE Or Line_Status.dwCallState = LINECALLSTATE_DIALING)) = False Then
                Pkt.Value("CalledTel") = getCallText(Line_Info.Text, Line_Info.dwCalledIDOffset - lInfoBase, Line_Info.dwCalledIDSize)
            End If
        End If

        If Line_Info.dwConnectedIDOffset > 0 Then
            sCall = getCallText(Line_Info.Text, Line_Info.dwConnectedIDOffset - lInfoBase, Line_Info.dwConnectedIDSize)

            Pkt.Value("ConnectedTel") = sCall

            ' For calls not flagged outbound, the connected number replaces CallerTel unless
            ' NoConnectedCorrection is configured. CallerName is copied from ConnectedName, which
            ' this function does not set.
            If (Line_Info.dwOrigin And LINECALLORIGIN_OUTBOUND) = 0 Then
                If gEquipment.gNoConnectedCorrection = False Then
                    Pkt.Value("CallerTel") = sCall
                    Pkt.Value("CallerName") = Pkt.Value("ConnectedName")
                End If
            End If


            If (Pkt.Value("Cause", "") = "TRANSFER" And 1 = 0) Or False Or False Or False Then
                If Pkt.Value("CallerTel") = "@@@" Then
                    Pkt.Value("CalledTel") = sCall
                    Pkt.Value("CalledName") = Pkt.Value("ConnectedName")
                ElseIf Pkt.Value("CalledTel", "@@@") <> Pkt.Value("ConnectedTel") Then
                    Pkt.Value("CallerTel") = sCall
                    Pkt.Value("CallerName") = Pkt.Value("ConnectedName")
                End If
            End If

        End If

        ' Redirecting and redirection names pass through Common.Proper before being stored.
        If Line_Info.dwRedirectingIDOffset > 0 Then
            Pkt.Value("RedirectingTel") = getCallText(Line_Info.Text, Line_Info.dwRedirectingIDOffset - lInfoBase, Line_Info.dwRedirectingIDSize)

            If Line_Info.dwRedirectingIDNameOffset > 0 Then
                Pkt.Value("RedirectingName") = Common.Proper(getCallText(Line_Info.Text, Line_Info.dwRedirectingIDNameOffset - lInfoBase, Line_Info.dwRedirectingIDNameSize), False)
            End If
        End If

        If Line_Info.dwRedirectionIDOffset > 0 Then
            sCall = getCallText(Line_Info.Text, Line_Info.dwRedirectionIDOffset - lInfoBase, Line_Info.dwRedirectionIDSize)
            Pkt.Value("RedirectionTel") = sCall

            If Pkt.Value("Cause", "") = "TRANSFER" And 1 = 0 Then
                Pkt.Value("CallerTel") = sCall
                Pkt.Value("CallerName") = Pkt.Value("ConnectedName")
            End If

            If Line_Info.dwRedirectionIDNameOffset > 0 Then
                Pkt.Value("RedirectionName") = Common.Proper(getCallText(Line_Info.Text, Line_Info.dwRedirectionIDNameOffset - lInfoBase, Line_Info.dwRedirectionIDNameSize), False)
            End If
        End If

        If Line_Info.dwCallDataOffset > 0 Then
            sCall = getCallText(Line_Info.Text, Line_Info.dwCallDataOffset - lInfoBase, Line_Info.dwCallDataSize)
            If Len(sCall) > 0 Then
                Pkt.Value("CallData") = sCall
            End If
        End If

        Pkt.Value("Connection") = hDevice
        ' Call uses the provider call id when it is non-zero. Otherwise it uses dwTrunk unless
        ' that is -1, and is empty when neither applies; e.g. id 0 with trunk 5 gives Call=5.
        Pkt.Value("Call") = IIf(Line_Info.dwCallID <> 0, Line_Info.dwCallID & "", IIf(Line_Info.dwTrunk <> -1, Line_Info.dwTrunk, ""))

        Pkt.Value("RelatedCall") = Line_Info.dwRelatedCallID
        Return Pkt
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ TapiDevice.GetCallInfo")
        Resume Next
    End Function
#End Region

#Region "Posting"
    ''' <summary>
    ''' Posts a free-text Information event. The text also goes to diagnostics output from debug
    ''' level 1 and to the All log file from level 3.
    ''' </summary>
    Public Sub PostEquipmentInformation(ByVal sText As String)
        On Error GoTo alles_fout
        Dim Pkt As New UCClient.dbPacket
        Pkt.Value("Values\Text") = sText
        If m_Debug > 0 Then Common.DiagnosticsOutput(sText, "", "", "")
        DebugOutput("All", "Info: " & sText)
        PostEquipmentEvent("Information", Pkt)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ PostEquipmentInformation")
        Resume Next
    End Sub

    ''' <summary>
    ''' Posts an Error event marked Translate=1; at debug level 3 or higher it is also written to
    ''' the Error log file.
    ''' </summary>
    Public Sub PostEquipmentError(ByVal sText As String)
        On Error GoTo alles_fout
        Dim Pkt As New UCClient.dbPacket
        Pkt.Value("Values\Text") = sText
        Pkt.Value("Translate") = "1"
        DebugOutput("Error", sText)
        PostEquipmentEvent("Error", Pkt)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ PostEquipmentError")
        Resume Next
    End Sub

    ''' <summary>
    ''' Posts the equipment-wide state as an Update event, e.g. CONNECTED, DISCONNECTED or
    ''' RESTARTING.
    ''' </summary>
    Public Sub PostEquipmentState(ByVal sState As String)
        On Error GoTo alles_fout
        Dim Pkt As New UCClient.dbPacket
        Pkt.Value("Values\State") = sState
        DebugOutput("All", "State: " & sState)
        PostEquipmentEvent("Update", Pkt)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ PostEquipmentState")
        Resume Next
    End Sub

    ''' <summary>
    ''' Stamps a copy of the packet with EventNo, Event and Entity=EQUIPMENT and raises it on a pool
    ''' thread, leaving the caller's packet unchanged. Each event is a separate work item, so
    ''' handlers can receive events out of posting order.
    ''' </summary>
    Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo alles_fout
        If Vars Is Nothing Then
            Vars = New UCClient.dbPacket
        Else
            Vars = Vars.Clone("")
        End If
        ' For example, after event 100000 the next one is numbered 1.
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "EQUIPMENT"
        DebugOutput("Event", sEvent & ": " & Vars.OuterXml)
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ PostEquipmentEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Posts a device event with Entity=DEVICE. Unlike PostEquipmentEvent, it writes the stamps
    ''' into the caller's packet itself, and an empty device name posts nothing.
    ''' </summary>
    Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo alles_fout
        If Vars Is Nothing Then Vars = New UCClient.dbPacket
        If Len(sDevice) = 0 Then Exit Sub
        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice
        DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ PostDeviceEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Central call bookkeeping: finds or creates the Connections slot for ConnId, applies the new
    ''' state and packet, and raises a CONNECTION event. CLEARED frees the slot and posts Remove,
    ''' states starting with _ post Private events, and UPDATE merges data without changing state.
    ''' ConnId "*" with CLEARED clears every connection of sDevice, or of all devices when sDevice
    ''' is "*". It calls itself on the same thread, which the re-entrant SyncLock allows.
    ''' </summary>
    Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        Dim I As Integer
        On Error GoTo alles_fout
        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub
        SyncLock mrSync

        ' The packet is cloned so the stored connection and the event do not share the caller's
        ' object.
        If Vars Is Nothing OrElse Not Vars.Valid Then
            Vars = New UCClient.dbPacket
        Else
            Vars = Vars.Clone("")
        End If

        ' For example, "_Parked" posts a Private event with Private\State=Parked.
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

        Dim iFree As Integer
        Dim sDigits As String
        ' PreviousConnection lets a call keep its slot under a new id. It is either the old id, or
        ' "#<state>", meaning this device's connection in that state.
        Dim sPrevious As String = Vars.Value("PreviousConnection")
        Dim Conn As Connection

        If Len(ConnId) > 0 Then
            iFree = 0
            For I = 1 To UBound(Connections)
                If Connections(I).Id = ConnId Then Exit For
                If Len(sPrevious) > 0 Then
                    If Connections(I).Id = sPrevious OrElse (Left(sPrevious, 1) = "#" AndAlso (Connections(I).Value("Device") = sDevice AndAlso Connections(I).Value("State") = Mid(sPrevious, 2))) Then
                        Connections(I).Value("Id") = ConnId
                        Exit For
                    End If
                End If
                ' Clear-all mode: each slot with an id on the device, or on any device for "*", is
                ' cleared by a recursive call. iFree = -1 then ends this call without a slot of
                ' its own.
                If UCase(sState) = "CLEARED" Then
                    If ConnId = "*" And Len(Connections(I).Id) > 0 Then
                        If sDevice = "*" Or Connections(I).Value("Device") = sDevice Then
                            PostConnectionEvent(Connections(I).Value("Device"), Connections(I).Id, "CLEARED")
                            iFree = -1
                        End If
                    End If
                End If
                If iFree = 0 AndAlso Len(Connections(I).Id) = 0 Then iFree = I
            Next
            If iFree = -1 Then Exit Sub

            If I > UBound(Connections) Then
                ' Packets marked _NoCreate and plain UPDATEs do not create connections; an UPDATE
                ' that names a previous connection is turned into CREATED.
                If Common.IsTrue(Vars.Value("_NoCreate")) Then Exit Sub
                If UCase(sState) = "UPDATE" Then
                    If Len(sPrevious) = 0 Then Exit Sub
                    sState = "CREATED"
                End If
                ' For example, with slots 1 to 3 in use and slot 2 cleared, a new call reuses slot
                ' 2; with no free slot the array grows to index 4.
                If iFree > 0 Then
                    I = iFree
                Else
                    ReDim Preserve Connections(I)
                    Connections(I) = New Connection
                End If
                Connections(I).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(I).Value("Id") = ConnId
                Connections(I).Value("Start") = Now
                Connections(I).Value("Device") = sDevice
                Connections(I).Created = Now
            End If
        End If

        ' A HIDDEN connection ignores every state except CLEARED.
        If sState <> "CLEARED" AndAlso Connections(I).Value("State") = "HIDDEN" Then Exit Sub

        ' Dialled digits are appended, unless the call is CONNECTED and Force is not set, and a
        ' pool worker runs SendDialedDigit; no event is posted directly.
        If UCase(sState) = "DIALEDDIGIT" Then
            If Common.IsTrue(Vars.Value("Force")) Or UCase(Connections(I).Value("State")) <> "CONNECTED" Then
                Connections(I).Value("DialedDigits") = Connections(I).Value("DialedDigits") & Vars.Value("Digit")
                Connections(I).Value("_DigitXfer") = "1"
            End If
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(I))
            Exit Sub
        End If

        ' ACTIVE makes this the device's live connection: its other CONNECTED connections are
        ' posted as HELDXFER. If this one was HELD or HELDXFER, it is reported as CONNECTED.
        ' Because sState becomes UPDATE, the event's state is taken from the slot after the merge.
        If UCase(sState) = "ACTIVE" Then
            sState = "UPDATE"
            Vars.Value("State") = sState
            For Each Conn In Connections
                If Conn Is Nothing Then Continue For
                If Conn.Value("Device") = sDevice And Conn.Value("State") = "CONNECTED" And Conn.Id <> ConnId Then
                    PostConnectionEvent(sDevice, Conn.Id, "HELDXFER")
                ElseIf Conn.Value("Device") = sDevice And (Conn.Value("State") = "HELD" Or Conn.Value("State") = "HELDXFER") And Conn.Id = ConnId Then
                    Vars.Value("State") = "CONNECTED"
                End If
            Next
        ElseIf UCase(sState) = "CONNECTED" Then
            ' Digits collected while dialling become CalledTel once the call connects, and are
            ' then cleared.
            sDigits = Connections(I).Value("DialedDigits")
            If Len(sDigits) > 0 Then
                Vars.Value("CalledTel") = sDigits
                Connections(I).Value("DialedDigits") = ""
            End If
        End If

        Vars.Value("Id") = ""
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(I).Value("DynamicId")
        Connections(I).Merge(Vars, False)

        ' A real state is stored on the slot; for UPDATE or an empty state the event reports the
        ' slot's current state instead.
        If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
            Connections(I).Value("State") = sState
        Else
            Vars.Value("State") = Connections(I).Value("State")
        End If

        ' A cleared slot is replaced by an empty Connection that the next creation can reuse; a
        ' HIDDEN one stays stored but is sent as Remove.
        If UCase(sState) = "CLEARED" Then
            Connections(I) = New Connection
        ElseIf UCase(sState) = "HIDDEN" Then
            Vars.Value("Event") = "Remove"
        End If

        EventNo = IIf(EventNo = 100000, 1, EventNo + 1)
        Vars.Value("EventNo") = EventNo
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId

        ' From debug level 5, each connection gets its own log file named after its id, with / : *
        ' < > replaced by _; e.g. 201-7 writes Conn201-7.txt.
        If m_Debug > 4 And ConnId <> "*" Then
            My.Computer.FileSystem.WriteAllText(m_DebugDir & "Conn" & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt", Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXml & vbCrLf, True)
        End If

        ' DontSend updates the table without raising anything; a positive Delay raises the event
        ' from a pool thread after that many milliseconds.
        If Common.IsTrue(Vars.Value("DontSend")) Then Exit Sub

        If Val(Vars.Value("Delay")) > 0 Then
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
            Exit Sub
        End If

        If m_EventPool Then
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
            Exit Sub
        End If

        ' When m_EventPool is False the event is raised on the calling thread, inside the mrSync
        ' lock.
        RaisePoolEvent(Vars)
        End SyncLock
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ PostConnectionEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Finds a tracked connection on a device either by exact id or, with "#&lt;state&gt;", as the
    ''' first connection of that device in that state, e.g. "#HELDXFER". The state form is not used
    ''' for device names that start with # themselves.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection
        On Error GoTo alles_fout
        If Len(sDevice) = 0 OrElse Len(ConnId) = 0 Then Return Nothing

        Dim I As Integer
        For I = 1 To UBound(Connections)
            If Connections(I) IsNot Nothing AndAlso Len(Connections(I).Id) <> 0 Then
                If Connections(I).Value("Device") <> sDevice Then Continue For
                If Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
                    If Connections(I).Value("State") = Mid(ConnId, 2) Then Return Connections(I)
                ElseIf Connections(I).Id = ConnId Then
                    Return Connections(I)
                End If
            End If
        Next
        Return Nothing
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Matches by call handle on the given device: Val reads the leading number of each id, e.g. id
    ''' "12" matches handle 12. A handle of 0 matches nothing.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As UInteger) As Connection
        On Error GoTo alles_fout
        If Len(sDevice) = 0 OrElse hDevice = 0 Then Return Nothing

        Dim I As Integer
        For I = 1 To UBound(Connections)
            If Connections(I) IsNot Nothing AndAlso Len(Connections(I).Id) <> 0 Then
                If Connections(I).Value("Device") <> sDevice Then Continue For
                If Val(Connections(I).Id & "") = hDevice Then Return Connections(I)
            End If
        Next
        Return Nothing
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Raises EquipmentEvent with the packet passed as work-item state; handlers run on whichever
    ''' thread calls this.
    ''' </summary>
    Public Sub RaisePoolEvent(ByVal state As Object)
        On Error GoTo alles_fout
        Dim Pkt As UCClient.dbPacket = state
        RaiseEvent EquipmentEvent(Pkt)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sleeps for the packet's Delay in milliseconds on the pool thread, then raises the packet.
    ''' </summary>
    Public Sub RaiseDelayEvent(ByVal state As Object)
        On Error GoTo alles_fout
        Dim Pkt As UCClient.dbPacket = state
        Thread.Sleep(Pkt.Value("Delay"))
        RaiseEvent EquipmentEvent(Pkt)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & "  @  RaiseDelayEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sleeps for the packet's Delay in milliseconds, then runs the packet as a ConnectionCommand.
    ''' </summary>
    Public Sub RaiseDelayCommand(ByVal state As Object)
        On Error GoTo alles_fout
        Dim Pkt As UCClient.dbPacket = state
        Thread.Sleep(Pkt.Value("Delay"))
        ConnectionCommand(Pkt)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & "  @  RaiseDelayCommand")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reports dialled digits once dialling pauses. It waits three seconds, then posts the
    ''' collected digits as CalledTel with the connection's current state, unless the call is
    ''' CONNECTED or more digits have arrived. Example: digits 1 then 2 start two workers holding
    ''' "1" and "12"; the first sees a longer string and quits, and the second posts CalledTel=12.
    ''' </summary>
    Public Sub SendDialedDigit(ByVal state As Object)
        On Error GoTo alles_fout
        Dim Conn As Connection = state
        Dim evWait As ManualResetEvent
        Dim sDigits As String = Conn.Value("DialedDigits")
        If Len(sDigits) = 0 Then Exit Sub

        evWait = New ManualResetEvent(False)
        ' A fresh event that nothing sets, so WaitOne waits the full three seconds.
        evWait.WaitOne(3000, False)
        evWait.Close()

        If UCase(Conn.Value("Values\State")) = "CONNECTED" Then Exit Sub
        If Len(sDigits) <> Len(Conn.Value("DialedDigits")) Then Exit Sub

        PostConnectionEvent(Conn.Value("Device"), Conn.Id, Conn.Value("State"), New UCClient.dbValues("CalledTel=" & sDigits))
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & "  @  SendDialedDigit")
        Resume Next
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>
    ''' Keeps digits, * and #. With AllowSpace it also keeps . ( ) + when the next non-blank
    ''' character is a digit, and collapses spaces to single ones, never leading. For example,
    ''' "(020) 555-12" gives "(020) 55512" with AllowSpace and "02055512" without.
    ''' </summary>
    Protected Function DigitsOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo alles_fout
        DigitsOnly = ""
        Do While Len(Txt) <> 0
            If InStr("0123456789*#", Left(Txt, 1)) <> 0 Then DigitsOnly &= Left(Txt, 1)
            If AllowSpace And InStr(".()+", Left(Txt, 1)) And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then DigitsOnly &= Left(Txt, 1)
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & DigitsOnly, 1) <> " " Then DigitsOnly &= " "
            Txt = Mid(Txt, 2)
        Loop
        Exit Function
alles_fout:
        Common.DealError(Err.Description & "  @  basGlobal.DigitsOnly")
        Resume Next
    End Function

    ''' <summary>
    ''' Keeps letters a to z in either case; with AllowSpace it also keeps single spaces between
    ''' them, never a leading one.
    ''' </summary>
    Protected Function AlphaOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo alles_fout
        AlphaOnly = ""
        Do While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) <> 0 Then AlphaOnly &= Left(Txt, 1)
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & AlphaOnly, 1) <> " " Then AlphaOnly &= " "
            Txt = Mid(Txt, 2)
        Loop
        Exit Function
alles_fout:
        Common.DealError(Err.Description & "  @  basGlobal.AlphaOnly")
        Resume Next
    End Function

    ''' <summary>
    ''' Tells a caller whether to defer a monitor request. The first request sets MonitorWait and
    ''' gets False, meaning go ahead; later requests are queued as "device,class;" and get True.
    ''' "#Next" pops the oldest entry into both ByRef arguments and returns False so it gets
    ''' processed. With the queue empty, it clears MonitorWait and returns True. For example, queue
    ''' "102,Y;" pops sDevice 102 and sClassType Y.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> ' The host's calls and the event thread's "#Next" share the queue
    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        On Error GoTo alles_fout
        If sDevice = "#Next" Then
            sDevice = Left(MonitorTodo, InStr(MonitorTodo & ";", ";") - 1)
            MonitorTodo = Mid(MonitorTodo, InStr(MonitorTodo & ";", ";") + 1)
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
        MonitorWait = True
        Return False
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
        Resume Next
    End Function

    ''' <summary>
    ''' Same protocol as MonitorWaitCheck for snapshots, using "device;" entries and no class.
    ''' </summary>
    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
        On Error GoTo alles_fout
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
        Return False
        Exit Function
alles_fout:
        Common.DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
        Resume Next
    End Function

    ''' <summary>
    ''' Appends a timestamped line to a per-device log file from debug level 3 upwards. The file
    ''' name maps / to _, * to -, : to . and @ to _, e.g. 201/1 writes Dev201_1.txt. A file over
    ''' 10,000,000 bytes is deleted before the write.
    ''' </summary>
    Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
        On Error GoTo alles_fout
        If m_Debug < 3 Then Exit Sub
        ' Past the level check, any failure, such as a locked file, is skipped silently rather
        ' than logged.
        On Error Resume Next
        Dim sFile As String = m_DebugDir & "Dev" & Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
        sFile = Replace(sFile, "@", "_")
        If File.Exists(sFile) AndAlso FileLen(sFile) > 10000000 Then Kill(sFile)
        My.Computer.FileSystem.WriteAllText(sFile, Now.ToString & "  " & sText & vbCrLf, True)
        Exit Sub
alles_fout:
        Common.DealError(Err.Description & " @ Equipment.DebugOutput")
        Resume Next
    End Sub

    Public Property DebugMode() As Integer Implements UCClient.Interfaces.IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(ByVal value As Integer)
            m_Debug = value
            ' Setting any level also points the log folder at Log under the application directory
            ' and creates it if missing; DebugOutput and PostConnectionEvent write their files
            ' there.
            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"
            On Error Resume Next
            If Not My.Computer.FileSystem.DirectoryExists(m_DebugDir) Then MkDir(m_DebugDir)
        End Set
    End Property
#End Region

End Class
