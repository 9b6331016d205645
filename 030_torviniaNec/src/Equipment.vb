' Drives a phone system through a Telephony Service Provider DLL loaded at run time, and reports
' equipment, device and connection state to the host through EquipmentEvent. Initialize stores the
' settings. Connect writes the provider's files and registry values, binds its exports, and starts
' a worker that negotiates the version, enumerates lines and builds m_Directory, which maps line
' indexes to addresses and back. Monitor and Snapshot queue workers that wait for m_Ready before
' opening lines. Provider callbacks run through MasterLineEvent and LineEvent, which feed
' PostConnectionEvent and its Connections array. Almost every method logs errors through DealError
' and resumes at the next statement.
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Text
Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.FileIO
Imports UCClient

Public Class Equipment
    Implements UCClient.Interfaces.IEquipment

    ''' <summary>
    ''' Extension version passed to the caps and dev-caps calls. TapiConnect ORs it with 2, so the
    ''' highest version it offers is &amp;H20002.
    ''' </summary>
    Public Const TapiExtVersion As Integer = &H20000

    ''' <summary>
    ''' Set by TapiInit from the PbxFullType setting. They pick which of the three setup routines
    ''' writes the provider files and registry values.
    ''' </summary>
    Private m_IsSV9100 As Boolean, m_IsSV8100 As Boolean, m_IsSL1100 As Boolean
    ''' <summary>
    ''' Monitored devices keyed by address after hot-desk translation. GetDevice adds to it, and
    ''' each access shown locks the dictionary itself.
    ''' </summary>
    Private Devices As New Dictionary(Of String, TapiDevice)
    Friend EventSynch As New Threading.ManualResetEvent(False)

    ''' <summary>
    ''' m_Directory holds "Ind&lt;line index&gt;" = address and "Dev&lt;address&gt;" = line index;
    ''' BuildDirectory rebuilds it and LINE_CREATE patches it. m_NameDirectory holds
    ''' "Name&lt;number&gt;" = display name, filled by BuildDirectoryCustom.
    ''' </summary>
    Friend m_Directory As New dbPacket, m_NameDirectory As New dbPacket, m_PrivateDir As New dbPacket
    ''' <summary>
    ''' Read from the NoConnectedCorrection setting by Connect. When set, GetCallInfo keeps
    ''' CallerTel instead of replacing it with the connected number.
    ''' </summary>
    Friend gNoConnectedCorrection As Boolean
    ''' <summary>
    ''' Signalled when BuildDirectory finishes; Monitor_Worker waits on it for up to 20 seconds
    ''' before opening a line. Only Set is called here, so monitors started after the first build do
    ''' not wait.
    ''' </summary>
    Public m_Ready As New Threading.ManualResetEvent(False)
    ''' <summary>
    ''' m_NumLines bounds BuildDirectory's loop and grows by one on each LINE_CREATE. m_Version is
    ''' the negotiated provider version reused by later caps calls.
    ''' </summary>
    Public m_NumLines, m_Version As Integer
    ''' <summary>
    ''' These delegates are passed to native provider calls. Holding them in fields keeps them
    ''' reachable, so the garbage collector cannot free a callback the DLL still holds.
    ''' </summary>
    Public m_MasterLineEvent As UCClient.Interfaces.LineEvent_Delegate = AddressOf MasterLineEvent
    Public m_PhoneEvent As UCClient.Interfaces.PhoneEvent_Delegate = AddressOf PhoneEvent
    Public m_AsyncCompletion As UCClient.Interfaces.AsyncCompletion_Delegate = AddressOf AsyncCompletion
    ''' <summary>
    ''' True while Connect_Worker runs. During that time Connect returns PENDING and Disconnect
    ''' returns ABORTED.
    ''' </summary>
    Public m_Connecting As Boolean = False
    Public m_ConsultCalls As New dbPacket
    ''' <summary>
    ''' Passed to provider enumeration, init and shutdown. TapiConnect sets it to 0 before the first
    ''' provider call.
    ''' </summary>
    Public gPermanentId As Integer = 99

    ''' <summary>
    ''' Hot-desk map. "h"+address gives the line address to use, and "e"+address gives the address
    ''' to report. While it is Nothing, addresses pass through unchanged.
    ''' </summary>
    Private m_HotDesks As dbPacket = Nothing
    Private m_EntDevices As UCClient.Entities
    ''' <summary>
    ''' mrMonitor serialises line opens, mrSync serialises LineEvent, and mrConnections guards the
    ''' Connections array.
    ''' </summary>
    Private mrMonitor As New Object, mrSync As New Object, mrConnections As New Object
    ''' <summary>
    ''' Connection slots are scanned from index 1, so slot 0 is never used. A slot whose Id is empty
    ''' is free and is reused before the array grows.
    ''' </summary>
    Public Connections(0) As Connection
    ''' <summary>
    ''' Advanced only by NextEventNo, which wraps it from 100000 back to 1.
    ''' </summary>
    Private EventNo As Integer = 0
    Protected m_Id As String = ""
    ''' <summary>
    ''' Debug level. Above 0 writes diagnostics, 3 and up writes per-device files, and above 4
    ''' writes per-connection files. It is set through DebugMode.
    ''' </summary>
    Public m_Debug As Integer = 0, m_DebugDir As String = ""
    ''' <summary>
    ''' Settings supplied by Initialize. Readers pass their own default at each call site.
    ''' </summary>
    Friend m_Config As New dbPacket
    ''' <summary>
    ''' Busy flags and semicolon-separated queues used by MonitorWaitCheck and SnapshotWaitCheck.
    ''' </summary>
    Private MonitorWait As Boolean = False, MonitorTodo As String = ""
    Private SnapshotWait As Boolean = False, SnapshotTodo As String = ""
    ''' <summary>
    ''' m_Disconnect stops GetDirectory_Worker between entries. m_EventPool makes
    ''' PostConnectionEvent deliver through the thread pool instead of raising on the caller's
    ''' thread.
    ''' </summary>
    Private m_Disconnect As Boolean = False, m_EventPool As Boolean = False


#Region "Specific Functions "

    Public Function TapiConnect() As dbResult
        On Error GoTo Err_Handler

        Dim lngRet As Integer, lngDevices As Integer, lngAsync As Integer, lngR As Integer
        Dim tLineAddressCaps As LINEADDRESSCAPS

        '**************************
        gPermanentId = 0
        ' Fills m_NameDirectory first, so names are ready when the directory is classified. It
        ' returns early if it ran less than two minutes ago.
        BuildDirectoryCustom()
        ' Negotiates between &H10004 and &H20002, and the agreed value lands in m_Version. For
        ' display, &H20000 prints as "2.0000": the first hex digit, a dot, then the rest.
        lngRet = TSPI_lineNegotiateTSPIVersion(-1, &H10004, TapiExtVersion Or &H2, m_Version)
        PostEquipmentInformation("Negotiated version: " & Left(Hex(m_Version), 1) & "." & Mid(Hex(m_Version), 2))
        ' Enumerates with flag 1 (the fallback in Connect_Worker uses 0). m_NumLines receives the
        ' line count that later bounds BuildDirectory.
        lngRet = TSPI_providerEnumDevices(gPermanentId, m_NumLines, lngDevices, 1, m_MasterLineEvent, m_PhoneEvent)
        PostEquipmentInformation("Enumerating devices: " & m_NumLines & " found")

        If m_NumLines <> 0 Then
            lngRet = TSPI_providerInit(m_Version, gPermanentId, 0, 0, m_NumLines, lngDevices, m_AsyncCompletion, lngAsync)
            PostEquipmentInformation("Device initialized" & IIf(lngRet = 0, "", ": " & Hex(lngRet)))
            ' Connect has already loaded the module, so this returns at once. It matters only when
            ' TapiConnect runs without Connect.
            TspiInit()
            PostEquipmentInformation("Init")

            For lngR = 1 To 1
                PostEquipmentInformation("Wait: " & lngR)
                Threading.Thread.Sleep(1000)
                tLineAddressCaps = New LINEADDRESSCAPS
                ' dwTotalSize tells the provider how much room the structure offers.
                ' BuildDirectory and MasterLineEvent pass the same size.
                tLineAddressCaps.dwTotalSize = 4176
                lngRet = TSPI_lineGetAddressCaps(lngR, 0, m_Version, TapiExtVersion, tLineAddressCaps)
                If lngRet = 0 Then Exit For
            Next

            PostEquipmentInformation(IIf(lngR <= 1, "Device ready", "Device not ready"))
        End If
        '**************************

        Return New dbResult("SUCCESS")
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ TapiConnect")
        Resume Next
    End Function

    ''' <summary>
    ''' Empty. Disconnect still calls it between closing the devices and shutting down the provider.
    ''' </summary>
    Public Sub TapiDisconnect()

        Dim lngRet As Integer

    End Sub

    ''' <summary>
    ''' Called for its side effect of refreshing m_NameDirectory. The caller always receives
    ''' COMMANDNOTSUPPORTED.
    ''' </summary>
    Public Function TapiGetDirectory1(Optional ByVal Filter As dbFilter = Nothing) As dbResult
        BuildDirectoryCustom()
        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
    End Function

    ''' <summary>
    ''' Reads four XML tables over HTTP from the configured IP and fills m_NameDirectory with
    ''' "Name&lt;number&gt;" entries. The rows of the 1102, 1104 and 1107 tables are walked in that
    ''' order with one running counter. Each row's name is taken from the row at the same position
    ''' in the 1501 table, under key "j\k". Example: with 3 extension rows and 2 trunk rows, the
    ''' first trunk row takes its name from 1501 row 4.
    ''' </summary>
    Public Sub BuildDirectoryCustom()
        On Error GoTo Err_Handler

        ' Static across calls. Its initial default value makes the first call run, and later calls
        ' within two minutes return before any request.
        Static dtDir As Date
        Dim lngX As Integer, strIp As String, strResult As String, strPhoneDevice As String
        Dim vExt As Object
        Dim oUcSetting As dbPacket, oUcExtension As dbPacket, oUcTrunk As dbPacket
        Dim oUc1 As dbPacket
        Dim oEntry As dbPacket

        strResult = ""
        strPhoneDevice = ""
        oUc1 = New dbPacket : oUcExtension = New dbPacket
        oUcTrunk = New dbPacket : oUcSetting = New dbPacket
        If DateAndTime.DateDiff(DateInterval.Minute, dtDir, Now) < 2 Then Exit Sub
        dtDir = Now
        strIp = m_Config.Value("IP")
        ' Drops any ":port" from the IP setting and appends HttpPort, default 80. For example, IP
        ' "pbx:8181" with no HttpPort setting gives "pbx:80".
        strIp = Left(strIp, InStr(strIp & ":", ":") - 1)
        strIp = strIp & ":" & m_Config.Value("HttpPort", "80")
        strResult = getWebRequest("http://" & strIp & "/dbms.xml", "<get format='0'><mb mb='1501'></mb></get>")

        ' The other three tables are fetched only when the first request returns text. Otherwise
        ' the packets stay as the empty ones created above.
        If Len(strResult) > 0 Then
            oUc1 = StringToPacket(strResult)
            strResult = getWebRequest("http://" & strIp & "/dbms.xml", "<get format='0'><mb mb='1102'></mb></get>")
            oUcExtension = StringToPacket(strResult)
            strResult = getWebRequest("http://" & strIp & "/dbms.xml", "<get format='0'><mb mb='1104'></mb></get>")
            oUcTrunk = StringToPacket(strResult)
            strResult = getWebRequest("http://" & strIp & "/dbms.xml", "<get format='0'><mb mb='1107'></mb></get>")
            oUcSetting = StringToPacket(strResult)
        End If

        lngX = 0

        oUcExtension = oUcExtension.SubPacket("mb")
        oUcTrunk = oUcTrunk.SubPacket("mb")
        oUcSetting = oUcSetting.SubPacket("mb")
        oUc1 = oUc1.SubPacket("mb")
        For Each oEntry In oUcExtension.SubPackets
            lngX = lngX + 1
            vExt = oUc1.SubPacket(lngX)
            ' A row with an empty "j\k" still advances lngX, which keeps positions in the 1501
            ' table aligned.
            If Len(oEntry.Value("j\k")) <> 0 Then
                m_NameDirectory.Value("Name" & oEntry.Value("j\k")) = vExt("j\k")
                strPhoneDevice = strPhoneDevice & ", " & oEntry.Value("j\k")
            End If
        Next
        For Each oEntry In oUcTrunk.SubPackets
            lngX = lngX + 1
            vExt = oUc1.SubPacket(lngX)
            If Len(oEntry.Value("j\k")) <> 0 Then
                m_NameDirectory.Value("Name" & oEntry.Value("j\k")) = vExt("j\k")
                strPhoneDevice = strPhoneDevice & ", " & oEntry.Value("j\k")
            End If
        Next
        For Each oEntry In oUcSetting.SubPackets
            lngX = lngX + 1
            vExt = oUc1.SubPacket(lngX)
            If Len(oEntry.Value("j\k")) <> 0 Then
                m_NameDirectory.Value("Name" & oEntry.Value("j\k")) = vExt("j\k")
                strPhoneDevice = strPhoneDevice & ", " & oEntry.Value("j\k")
            End If
        Next

        ' Mid(..., 3) drops the leading ", " that was added before the first number.
        PostEquipmentInformation("Directory found: " & IIf(Len(strPhoneDevice) = 0, "(none)", Mid(strPhoneDevice, 3)))
        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ BuildDirectoryCustom")
        Resume Next
    End Sub

    ''' <summary>
    ''' Posts sRequest as a UTF-8 text/xml body, with credentials from the Username and Password
    ''' settings, and returns the whole response body as text. An exception is logged by the
    ''' handler, and execution resumes at the following statement.
    ''' </summary>
    Public Function getWebRequest(ByVal sUrl As String, ByVal sRequest As String) As String
        On Error GoTo Err_Handler

        Dim wRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(sUrl)
        Dim ReqData As Byte()
        Dim ReqStream As Stream
        Dim Response As System.Net.WebResponse
        Dim Reader As StreamReader
        Dim str As String

        wRequest.Credentials = New System.Net.NetworkCredential(m_Config.Value("Username", "tech").ToString, m_Config.Value("Password", "12345678").ToString)
        wRequest.Method = "POST"
        ReqData = System.Text.Encoding.UTF8.GetBytes(sRequest)
        wRequest.ContentType = "text/xml"
        ' ContentLength must be the byte count rather than the character count, because UTF-8 can
        ' use several bytes for one character.
        wRequest.ContentLength = ReqData.Length
        ReqStream = wRequest.GetRequestStream()
        If ReqStream Is Nothing Then Return ""
        ReqStream.Write(ReqData, 0, ReqData.Length)
        ReqStream.Close()

        Response = wRequest.GetResponse()
        Reader = New StreamReader(Response.GetResponseStream)
        str = Reader.ReadToEnd
        Reader.Close()
        Response.Close()

        Return str
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ getWebRequest")
        Resume Next
    End Function

    ''' <summary>
    ''' Picks the setup routine by PbxFullType and returns the provider DLL path that TspiInit
    ''' loads. sIndex is the Service setting with "UcTelephony" removed (case-insensitive), padded
    ''' to two digits: "UcTelephony3" gives "03", "UcTelephony12" gives "12", and plain
    ''' "UcTelephony" gives "00".
    ''' </summary>
    Public Function TapiInit(sAddress As String) As String
        On Error GoTo Err_Handler

        '**************************************************************
        'PURPOSE: TapiInit() is called once BEFORE opening a PBX Communications
        '         link. Redirection dll file names and registry settings are set here.

        'INPUT:   sAddress (Reserved)
        '**************************************************************

        Dim sIndex As String, strReturn As String

        m_IsSV9100 = (UCase(m_Config.Value("PbxFullType", "")) = "NEC SV9100")
        m_IsSV8100 = (UCase(m_Config.Value("PbxFullType", "")) = "NEC SV8100")
        m_IsSL1100 = (UCase(m_Config.Value("PbxFullType", "")) = "NEC SL1100")
        sIndex = Replace(m_Config.Value("Service"), "UcTelephony", "", 1, -1, CompareMethod.Text)
        sIndex = Right("00" & sIndex, 2)

        If m_IsSV8100 Then strReturn = TapiInitSV(sAddress, sIndex) : Return strReturn
        If m_IsSV9100 Then strReturn = TapiInit91(sAddress, sIndex) : Return strReturn
        If m_IsSL1100 Then strReturn = TapiInitSV(sAddress, sIndex) : Return strReturn
        ' Any other PbxFullType, or none, falls through to TapiInitXN.
        strReturn = TapiInitXN(sAddress, sIndex)
        Return strReturn
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ TapiInit")
        Resume Next
    End Function

    ''' <summary>
    ''' Refreshes five embedded provider files in the system folder through FileUpdate and writes
    ''' the provider settings under the key strKey holds after its second assignment. sIndex affects
    ''' only SwitchName and the report port. Writing to the system folder and HKEY_LOCAL_MACHINE
    ''' needs administrative rights. Returns the provider DLL path.
    ''' </summary>
    Public Function TapiInitSV(sAddress As String, ByVal sIndex As String) As String
        On Error GoTo Err_Handler

        Dim strDLLName As String, strKey As String
        Dim baBuffer() As Byte
        Dim fs As FileStream, lngValue As Long
        Dim strIp As String, strPort As String

        '*************************************************************

        strKey = "HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPT" & sIndex & "\Common"
        strKey = "HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common"
        lngValue = 0
        sIndex = Right("00" & sIndex, 2)
        strIp = gEquipment.m_Config.Value("IP", "192.168.0.1")

        FileUpdate(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\CYG_ACLSet.exe", My.Resources.CYG_ACLSet)
        FileUpdate(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\CYG_INST.dll", My.Resources.CYG_INST)
        FileUpdate(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\CYG_COMT.dll", My.Resources.CYG_COMT)
        FileUpdate(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\CYG_TSPUI.dll", My.Resources.CYG_TSPUI)
        strDLLName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\CYG_TSP.dll"
        FileUpdate(strDLLName, My.Resources.CYG_TSP)

        strPort = "8181"
        ' Splits "host:port" at the first colon. Without a colon the port defaults to 8181, and a
        ' NECPort setting overrides either value.
        If InStr(strIp, ":") > 0 Then
            strPort = Mid(strIp, InStr(strIp, ":") + 1)
            strIp = Left(strIp, InStr(strIp, ":") - 1)
        End If

        My.Computer.Registry.SetValue(strKey, "pbxipaddress", strIp)
        My.Computer.Registry.SetValue(strKey, "pbxport", gEquipment.m_Config.Value("NECPort", strPort))
        My.Computer.Registry.SetValue(strKey, "opmode", 0)
        My.Computer.Registry.SetValue(strKey, "SwitchName", "NEC" & sIndex)
        My.Computer.Registry.SetValue(strKey, "loglevel", "0000001")
        My.Computer.Registry.SetValue(strKey, "newcallwaittime", "500")
        My.Computer.Registry.SetValue(strKey, "outlook", 0)
        ' Each index gets a port 10 apart: "03" gives 59689 + 30 = 59719. The & "" turns the sum
        ' into text after the addition, because & binds more loosely than +.
        My.Computer.Registry.SetValue(strKey, "reqdohojuportno", 59689 + Val(sIndex) * 10 & "")
        My.Computer.Registry.SetValue(strKey, "brigemode", 0)
        My.Computer.Registry.SetValue(strKey, "instpath", System.Environment.GetFolderPath(Environment.SpecialFolder.System))
        My.Computer.Registry.SetValue(strKey, "language", "English")
        My.Computer.Registry.SetValue(strKey, "makecalldlgflg", "0")
        My.Computer.Registry.SetValue(strKey, "myipaddress", "localhost")
        My.Computer.Registry.SetValue(strKey, "socktimer", "10")
        My.Computer.Registry.SetValue(strKey, "TSPSpec", 2)

        Return strDLLName
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ TapiInit")
        Resume Next
    End Function

    ''' <summary>
    ''' Writes settings under a per-index key ending in "_" plus sIndex, so each instance has its
    ''' own settings. The shared message DLL and the per-index provider DLL are written only when
    ''' missing, so an existing file is not refreshed from the resources. Returns the per-index DLL
    ''' path, e.g. "Uni-Tsp03.dll" for index "03".
    ''' </summary>
    Public Function TapiInit91(sAddress As String, ByVal sIndex As String) As String
        On Error GoTo Err_Handler

        Dim strDLLName As String, strKey As String
        Dim baBuffer() As Byte, fs As FileStream, lnglpNum As Long
        Dim strIp As String, strPort As String

        '*************************************************************

        strKey = "HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP_" & sIndex & "\Common"
        lnglpNum = 0

        strIp = gEquipment.m_Config.Value("IP", "192.168.0.1")

        strDLLName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\Uni-C_Msgs.dll"
        If Not Exist(strDLLName) Then
            baBuffer = My.Resources.Uni_C_Msgs
            fs = New FileStream(strDLLName, FileMode.OpenOrCreate)
            fs.Write(baBuffer, 0, baBuffer.Length)
            fs.Close()
        End If
        strDLLName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\Uni-Tsp" & sIndex & ".dll"
        If Not Exist(strDLLName) Then
            baBuffer = My.Resources.Uni_C_01
            ' Rewrites the registry path inside the resource bytes from index 01 to this
            ' instance's index, so each copied DLL carries its own key path; index "03" gives a
            ' copy containing N2IPTSP_03.
            ReplaceBytes(baBuffer, "N2IPCTI\N2IPTSP_01", "N2IPCTI\N2IPTSP_" & sIndex)

            fs = New FileStream(strDLLName, FileMode.OpenOrCreate)
            fs.Write(baBuffer, 0, baBuffer.Length)
            fs.Close()
        End If

        strPort = "8181"
        If InStr(strIp, ":") > 0 Then
            strPort = Mid(strIp, InStr(strIp, ":") + 1)
            strIp = Left(strIp, InStr(strIp, ":") - 1)
        End If

        My.Computer.Registry.SetValue(strKey, "pbxipaddress", strIp)
        My.Computer.Registry.SetValue(strKey, "pbxport", gEquipment.m_Config.Value("NECPort", strPort))
        My.Computer.Registry.SetValue(strKey, "opmode", 0)
        My.Computer.Registry.SetValue(strKey, "SwitchName", "NEC")
        My.Computer.Registry.SetValue(strKey, "loglevel", "0000000")
        My.Computer.Registry.SetValue(strKey, "newcallwaittime", "500")
        My.Computer.Registry.SetValue(strKey, "outlook", 0)
        ' Unlike TapiInitSV, this report port does not change with the index.
        My.Computer.Registry.SetValue(strKey, "reqdohojuportno", "59689")
        My.Computer.Registry.SetValue(strKey, "brigemode", 0)
        My.Computer.Registry.SetValue(strKey, "instpath", System.Environment.GetFolderPath(Environment.SpecialFolder.System))
        My.Computer.Registry.SetValue(strKey, "language", "English")
        My.Computer.Registry.SetValue(strKey, "makecalldlgflg", "0")
        My.Computer.Registry.SetValue(strKey, "myipaddress", "localhost")
        My.Computer.Registry.SetValue(strKey, "ProductVersion", "1.1.001")
        My.Computer.Registry.SetValue(strKey, "socktimer", "10")
        My.Computer.Registry.SetValue(strKey, "TSPSpec", 2)

        Return strDLLName
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ TapiInit")
        Resume Next
    End Function

    ''' <summary>
    ''' Copies five provider files into the system folder when they are missing. It always refreshes
    ''' the address and port under the 3rdParty key. Returns the last path assigned, which is the
    ''' main provider DLL.
    ''' </summary>
    Public Function TapiInitXN(sAddress As String, ByVal sIndex As String) As String
        On Error GoTo Err_Handler


        ' *************************************************************
        ' Registry settings for XN120

        Dim strDLLName As String
        Dim baBuffer() As Byte, fs As FileStream, lnglpNum As Long
        Dim strIp As String, strPort As String

        lnglpNum = 0

        strIp = gEquipment.m_Config.Value("IP", "192.168.0.1")

        strDLLName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\N2IPACLSet.exe"
        If Not Exist(strDLLName) Then
            baBuffer = My.Resources.N2IPACLSet
            fs = New FileStream(strDLLName, FileMode.OpenOrCreate)
            fs.Write(baBuffer, 0, baBuffer.Length)
            fs.Close()
        End If
        strDLLName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\N2IPCOMT.dll"
        If Not Exist(strDLLName) Then
            baBuffer = My.Resources.N2IPCOMT
            fs = New FileStream(strDLLName, FileMode.OpenOrCreate)
            fs.Write(baBuffer, 0, baBuffer.Length)
            fs.Close()
        End If
        strDLLName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\N2IPINST.dll"
        If Not Exist(strDLLName) Then
            baBuffer = My.Resources.N2IPINST
            fs = New FileStream(strDLLName, FileMode.OpenOrCreate)
            fs.Write(baBuffer, 0, baBuffer.Length)
            fs.Close()
        End If
        strDLLName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\N2IPTSPUI.dll"
        If Not Exist(strDLLName) Then
            baBuffer = My.Resources.N2IPTSPUI
            fs = New FileStream(strDLLName, FileMode.OpenOrCreate)
            fs.Write(baBuffer, 0, baBuffer.Length)
            fs.Close()
        End If
        strDLLName = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\N2IPTSP.dll"
        If Not Exist(strDLLName) Then
            baBuffer = My.Resources.N2IPTSP
            fs = New FileStream(strDLLName, FileMode.OpenOrCreate)
            fs.Write(baBuffer, 0, baBuffer.Length)
            fs.Close()
        End If

        strPort = "8181"
        ' Same host:port split as the other setup routines, with 8181 as the default and NECPort
        ' overriding.
        If InStr(strIp, ":") > 0 Then
            strPort = Mid(strIp, InStr(strIp, ":") + 1)
            strIp = Left(strIp, InStr(strIp, ":") - 1)
        End If

        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\3rdParty", "pbxipaddress", strIp)
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\3rdParty", "pbxport", gEquipment.m_Config.Value("NECPort", strPort))

        ' Registry.GetValue returns the given default when the value is missing, and Nothing when
        ' the key is missing. So this block runs only when the Common key is absent or its
        ' SwitchName is empty, and existing settings are left alone.
        If Len(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "SwitchName", "Aspire")) = 0 Then
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "SwitchName", "Aspire")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "opmode", 0)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "loglevel", "0000000")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "newcallwaittime", "500")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "outlook", 0)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "reqdohojuportno", "59553")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "instpath", System.Environment.GetFolderPath(Environment.SpecialFolder.System))
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "language", "English")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "makecalldlgflg", "0")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "myipaddress", "localhost")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\NEC\N2IPCTI\N2IPTSP\Common", "socktimer", "10")
        End If

        Return strDLLName
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ TapiInit")
        Resume Next
    End Function

    ''' <summary>
    ''' A name beginning with "Trunk", in any case, marks a trunk and keeps the address as given.
    ''' Any other address is reduced to digits, * and #, and named from m_NameDirectory: "(201)"
    ''' becomes "201", with its name looked up under "Name201". The result is "TRUNK" or "EXT".
    ''' </summary>
    Public Function TapiValidateAddress(ByVal iLine As Integer, ByRef sAddress As String, ByRef sName As String) As String
        On Error GoTo Err_Handler

        'Checks whether an address is valid. Values are returned by reference:
        '   sAddress is the phone number, sName is the name of the phone number.
        'Returns "TRUNK" for a trunk and "EXT" for an extension.

        '**************************************************************

        If UCase(Left(sName, 5)) = "TRUNK" Then
            sAddress = sAddress
            sName = ""
            TapiValidateAddress = "TRUNK"
            Exit Function
        End If

        sAddress = DigitsOnly(sAddress)

        sName = m_NameDirectory.Value("Name" & sAddress)
        TapiValidateAddress = "EXT"
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ TapiValidateAddress")
        Resume Next
    End Function

    ''' <summary>
    ''' Empty hook that Connect_Worker calls after the directory is built.
    ''' </summary>
    Public Sub TapiPostConnect()

    End Sub

    ''' <summary>
    ''' Empty. LineEvent forwards LINE_DEVSPECIFIC messages here, so those messages produce no
    ''' output.
    ''' </summary>
    Public Sub DevSpecific(ByVal htLine As Integer, ByVal htCall As Integer, ByVal dwMsg As Integer, _
                            ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)
    End Sub


#End Region

#Region "Custom Functions"
    '**************************************************************

#End Region


#Region "Configuration for UC"

    ''' <summary>
    ''' Returns SUCCESS without acting on the packet. AgentCommand sends every agent request here.
    ''' </summary>
    Public Function CustomCommand(ByVal Dev As TapiDevice, ByVal Packet As dbPacket) As dbResult
        On Error GoTo Err_Handler

        Return New dbResult("SUCCESS")
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ CustomCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Hands Config to the shared ConfigTemp, shows frmConfig modally, and returns the value
    ''' ConfigTemp holds once the dialog closes.
    ''' </summary>
    Public Function Configure(ByVal Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Configure
        On Error GoTo Err_Handler

        Dim oWin As New frmConfig

        ConfigTemp = Config
        oWin.ShowDialog()
        oWin.Dispose()
        Return New dbResult("SUCCESS", ConfigTemp)
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ Configure")
        Resume Next
    End Function

    ''' <summary>
    ''' Covers only the synchronous part of connecting. The rest runs in Connect_Worker, and the
    ''' caller learns the outcome from equipment Update events, not from this PENDING result.
    ''' </summary>
    Public Function Connect() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Connect
        On Error GoTo Err_Handler

        Dim oParam As UCClient.dbPacket

        oParam = New UCClient.dbPacket
        If m_Connecting Then Return New dbResult("PENDING")

        ' Must be set before TspiInit, because the setup routines that TapiInit calls read
        ' gEquipment.m_Config.
        gEquipment = Me
        ' Trunk access prefix that LineEvent strips from redirecting numbers.
        m_Trunk = Trim(m_Config.Value("TrunkAccess"))
        gNoConnectedCorrection = IsTrue(m_Config.Value("NoConnectedCorrection"))
        m_Disconnect = False
        PostEquipmentInformation("Connecting")

        ' Fails only when the provider DLL cannot be loaded, which is the case the NOPERMISSION
        ' message reports.
        If Not TspiInit() Then
            PostEquipmentInformation("Could not create temporary files")
            Return New dbResult("FAILURE", "NOPERMISSION", "Could not create temporary files")
        End If

        ' UnsafeQueueUserWorkItem does not pass the caller's security context on to the worker.
        System.Threading.ThreadPool.UnsafeQueueUserWorkItem(AddressOf Connect_Worker, Nothing)
        Return New dbResult("PENDING")
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ Connect")
        Resume Next
    End Function

    ''' <summary>
    ''' Runs TapiConnect. If that does not succeed, it falls back to a second negotiate, enumerate
    ''' and init sequence, then builds the directory. CONNECTED is posted only when at least one
    ''' line produced an address; otherwise DISCONNECTED is posted.
    ''' </summary>
    Public Sub Connect_Worker(ByVal state As Object)
        On Error GoTo Err_Handler

        Dim lngDevices As Integer, lngAsync As Integer, lngRet As Integer, oParam As UCClient.dbPacket
        Dim strErr As String = ""

        oParam = New UCClient.dbPacket
        ' A second worker started while one is running returns at once. m_Connecting is cleared at
        ' the end even after errors, because the handler resumes.
        If m_Connecting Then Return
        m_Connecting = True
        PostEquipmentInformation("Connecting to " & m_Config.Value("Ip"))

        If Not TapiConnect.Success Then
            ' The fallback negotiates between &H10003 and &H30001 and enumerates with flag 0.
            lngRet = TSPI_lineNegotiateTSPIVersion(-1, &H10003, &H30001, m_Version)
            PostEquipmentInformation("Negotiated version: " & Left(Hex(m_Version), 1) & "." & Mid(Hex(m_Version), 2))

            lngRet = TSPI_providerEnumDevices(gPermanentId, m_NumLines, lngDevices, 0, m_MasterLineEvent, m_PhoneEvent)
            PostEquipmentInformation("Enumerated devices: " & m_NumLines & " devices")
            If m_NumLines <> 0 Then
                lngRet = TSPI_providerInit(m_Version, gPermanentId, 0, 0, m_NumLines, lngDevices, m_AsyncCompletion, lngAsync)
                PostEquipmentInformation("Device initialized" & IIf(lngRet = 0, "", ": " & Hex(lngRet)))
            End If
        End If

        PostEquipmentInformation("Downloading extension data.")
        ' With no lines there is nothing to map, so the equipment is reported DISCONNECTED.
        If m_NumLines <> 0 Then
            BuildDirectory()
            If m_Directory.Count > 0 Then
                PostEquipmentState("CONNECTED")
            Else
                PostEquipmentState("DISCONNECTED")
            End If
            TapiPostConnect()
        Else
            PostEquipmentInformation("No devices found")
            PostEquipmentState("DISCONNECTED")
        End If

        m_Connecting = False
        Exit Sub

Err_Handler:
        strErr = Err.Description
        PostEquipmentInformation(strErr)
        DealError(strErr & " @ Connect_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Refused with ABORTED while a connect is in progress. Sets m_Disconnect first so a running
    ''' GetDirectory_Worker stops at its next entry. Then it closes every device, shuts down the
    ''' provider, clears gEquipment and unloads the DLL.
    ''' </summary>
    Public Function Disconnect() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Disconnect
        On Error GoTo Err_Handler

        Dim lngRet As Integer, oParam As UCClient.dbPacket

        oParam = New UCClient.dbPacket
        If m_Connecting Then Return New dbResult("FAILURE", "ABORTED")

        m_Disconnect = True

        SyncLock Devices
            For Each Dev As TapiDevice In Devices.Values
                Dev.Close()
            Next
        End SyncLock

        TapiDisconnect()
        PostEquipmentState("DISCONNECTED")

        lngRet = TSPI_providerShutdown(m_Version, gPermanentId)
        ' From here on, GetDirectory fails with UNKNOWN until the next Connect sets gEquipment
        ' again.
        gEquipment = Nothing

        ' A second Update event carrying the DISCONNECTED state, sent after shutdown in addition
        ' to the one from PostEquipmentState.
        oParam.Value("Values\State") = "DISCONNECTED"
        PostEquipmentEvent("Update", oParam)
        FreeLibrary(TSPI_Module)
        ' Zeroing the handle makes the next TspiInit load the DLL again and rebind every delegate,
        ' instead of returning early with pointers into the unloaded module.
        TSPI_Module = IntPtr.Zero

        Return New dbResult("SUCCESS")
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ Disconnect")
        Resume Next
    End Function

    ''' <summary>
    ''' Looks up an existing device without creating one and lets it handle the feature request. An
    ''' unknown device gives NOENTITY.
    ''' </summary>
    Public Function FeatureCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.FeatureCommand
        On Error GoTo Err_Handler

        Dim Dev As TapiDevice, Ret As dbResult

        Dev = GetDevice(Packet.Value("Device"))
        If Dev Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")

        Ret = Dev.FeatureCommand(Packet)
        Return Ret
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ FeatureCommand")
        Resume Next
    End Function

    ''' <summary>
    ''' Matches property names case-insensitively. Names not listed return Nothing.
    ''' </summary>
    Public Function GetProperty(ByVal sProperty As String) As Object Implements UCClient.Interfaces.IEquipment.GetProperty
        On Error GoTo Err_Handler

        Select Case UCase(sProperty)
            Case "EXCLUSIVESTART"
                Return True
            Case "CONFIGURATION"
                Return m_Config
            Case "CAPABILITIES"
                ' A fixed capability list that does not change with the configured PBX type.
                Return New dbPacket("Capabilities", "Agent=No,BlindTransfer=Yes,ClearHold=Yes,Conference=Yes,Deflect=Yes,Pickup=Yes,SendDTMF=Yes,VoiceMail=No,Volume=No,Dnd=Yes,Forward=Yes,ReverseTrunk=No")
        End Select
        Return Nothing
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Function

    ''' <summary>
    ''' Only "DEVICES" is stored; other property names are ignored.
    ''' </summary>
    Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements UCClient.Interfaces.IEquipment.SetProperty
        On Error GoTo Err_Handler

        Select Case UCase(sProperty)
            Case "DEVICES"
                m_EntDevices = oValue
        End Select
        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ GetProperty")
        Resume Next
    End Sub

    ''' <summary>
    ''' Stores the settings that Connect, TapiInit and the setup routines read, so it must run
    ''' before Connect.
    ''' </summary>
    Public Function Initialize(ByVal Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Initialize
        On Error GoTo Err_Handler

        m_Config = Config
        Return New dbResult("SUCCESS")
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ Initialize")
        Resume Next
    End Function

    ''' <summary>
    ''' Rebuilds m_Directory from each enumerated line's address caps, then releases waiting
    ''' monitors through m_Ready. For indexes 0 to m_NumLines-1, the address text is reduced to
    ''' digits, * and #, and ten or more characters keep only the last four ("0123456789" gives
    ''' "6789"). Then * and # are removed and both mappings are stored: index 3 reporting "*201#"
    ''' gives Ind3=201 and Dev201=3. When two lines report the same number, Dev keeps the first
    ''' index.
    ''' </summary>
    Public Sub BuildDirectory()
        On Error GoTo Err_Handler

        Dim lngR As Integer, ltApX As LINEADDRESSCAPS, ltDevX As LINEDEVCAPS
        Dim strTemp As String, strPhoneDevice As String = ""
        Dim lngInd As Integer, lngVer As Integer, lngCtr As Integer

        TspiInit()
        m_Directory = New dbPacket

        For lngInd = 0 To m_NumLines - 1
            lngR = TSPI_lineNegotiateTSPIVersion(lngInd, 0, &H30001, lngVer)
            ltApX = New LINEADDRESSCAPS : ltApX.dwTotalSize = 4176
            lngR = TSPI_lineGetAddressCaps(lngInd, 0, m_Version, TapiExtVersion, ltApX)

            strTemp = ""
            If lngR = 0 And ltApX.dwAddressSize > 0 Then
                For lngCtr = 1 To ltApX.dwAddressSize / 2
                    ' Takes one character from every other position of mem, starting at
                    ' dwAddressOffset with the fixed -4176+4000 shift. Offset 4200 with size 8
                    ' reads positions 4025, 4027, 4029 and 4031.
                    strTemp = strTemp & Mid(New String(ltApX.mem), ltApX.dwAddressOffset - 4176 + 4000 + lngCtr * 2 - 1, 1)
                Next lngCtr
                strTemp = DigitsOnly(strTemp)
                If Len(strTemp) >= 10 Then strTemp = Right(strTemp, 4)
            End If

UpdateDirectory:
            ' An empty address gives the line no mapping, so LineEvent ignores events for it.
            If Len(strTemp) = 0 Then
            ElseIf strTemp = "###" Then
                ltDevX = New LINEDEVCAPS : ltDevX.dwTotalSize = 1636
                lngR = TSPI_lineGetDevCaps(lngInd, m_Version, 0, ltDevX)
                If lngR = 0 And ltDevX.dwTotalSize Then
                    ' Reads dwLineNameSize/2 - 1 characters, one fewer than GetDirectory_Worker
                    ' reads from the same field.
                    For lngCtr = 1 To ltDevX.dwLineNameSize / 2 - 1
                        strTemp = strTemp & Mid(New String(ltDevX.mem), ltDevX.dwLineNameOffset - 1636 + 1400 + lngCtr * 2 - 1, 1)
                    Next lngCtr
                End If
                PostEquipmentInformation(Mid(strTemp, 4))
            Else

                strTemp = Replace(Replace(strTemp, "*", ""), "#", "")
                strPhoneDevice = strPhoneDevice & ", " & strTemp
                m_Directory.Value("Ind" & lngInd) = strTemp
                If Not m_Directory.HasValue("Dev" & strTemp) Then
                    m_Directory.Value("Dev" & strTemp) = lngInd & ""
                End If
            End If
        Next
        PostEquipmentInformation("Devices found: " & IIf(Len(strPhoneDevice) = 0, "(none)", Mid(strPhoneDevice, 3)))
        m_Ready.Set()
        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ BuildDirectory")
        Resume Next
    End Sub

    ''' <summary>
    ''' Fails with UNKNOWN when gEquipment is Nothing, i.e. before Connect or after Disconnect.
    ''' Otherwise it clears m_Disconnect and returns PENDING, and GetDirectory_Worker later posts
    ''' the result as a "Directory" event.
    ''' </summary>
    Public Function GetDirectory() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.GetDirectory
        On Error GoTo Err_Handler

        Dim oParam As UCClient.dbPacket = New UCClient.dbPacket

        If gEquipment Is Nothing Then Return New dbResult("FAILURE", "UNKNOWN")
        m_Disconnect = False
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf GetDirectory_Worker)
        Return New dbResult("PENDING")
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ GetDirectory")
        Resume Next
    End Function

    ''' <summary>
    ''' Builds a Directory packet with Extensions, Trunks and Groups from every "Dev&lt;address&gt;"
    ''' entry of m_Directory. Each entry's value is a line index; the line name comes from its dev
    ''' caps. TapiValidateAddress then classifies the address and name, and for extensions it
    ''' replaces the name with the one from m_NameDirectory. Stopping on m_Disconnect still posts
    ''' the partial packet.
    ''' </summary>
    Public Sub GetDirectory_Worker(ByVal state As Object)
        On Error GoTo Err_Handler

        Dim oParam As UCClient.dbPacket = New UCClient.dbPacket
        Dim lngR As Integer, lngDev As Integer, lngCtr As Integer, ltDevX As LINEDEVCAPS
        Dim oUcDirectory As New dbPacket("Directory"), oUcExtensions As dbPacket = oUcDirectory.SubPacket("Extensions", True)
        Dim oUcTrunks As dbPacket = oUcDirectory.SubPacket("Trunks", True), oUcGroups As dbPacket = oUcDirectory.SubPacket("Groups", True)
        Dim strDn As String, strName As String, strType As String
        Dim oEntry As dbPacket, lngNew As Integer

        ltDevX = New LINEDEVCAPS
        PostEquipmentInformation("Directory synchronization started")
        ' Refreshes m_NameDirectory, at most once per two minutes, so TapiValidateAddress sees
        ' current names. Its FAILURE result is ignored.
        TapiGetDirectory1(Nothing)

        For Each oEntry In m_Directory.SubPackets
            If m_Disconnect Then Exit For
            ' Skips the "Ind<n>" entries. Only the address-keyed entries are walked, so each
            ' number appears once.
            If UCase(Left(oEntry.Name, 3)) <> "DEV" Then Continue For

            'GetDevInfo
            lngDev = oEntry.ToInteger
            ltDevX = New LINEDEVCAPS : ltDevX.dwTotalSize = 1636
            lngR = TSPI_lineGetDevCaps(lngDev, m_Version, TapiExtVersion, ltDevX)
            strName = "" : strType = ""
            ' Removes the "Dev" prefix to get the number: "Dev201" gives "201".
            strDn = Mid(oEntry.Name, 4)
            If lngR = 0 And ltDevX.dwLineNameSize > 0 Then
                For lngCtr = 1 To ltDevX.dwLineNameSize / 2
                    strName = strName & Mid(New String(ltDevX.mem), ltDevX.dwLineNameOffset - 1636 + 1400 + lngCtr * 2 - 1, 1)
                Next lngCtr
                strName = ZTrim(strName)
            End If

            ' strType was just set to "", so every entry goes through TapiValidateAddress.
            If Len(strType) = 0 Then
                strType = TapiValidateAddress(lngDev, strDn, strName)
            End If
            If Len(strType) = 0 Or Len(strDn) = 0 Then Continue For
            If strType = "EXT" Then
                oEntry = New dbPacket("Extension")
                oEntry.Value("ShortName") = strDn
                oEntry.Value("Name") = strName
                oUcExtensions.Append(oEntry)
                ' lngNew counts each appended entry.
                lngNew = lngNew + 1
            ElseIf strType = "TRUNK" Then
                oEntry = New dbPacket("Trunks")
                oEntry.Value("ShortName") = strDn
                ' Trunks and groups without a name get a generated one, e.g. "Trunk 7".
                If Len(strName) = 0 Then strName = "Trunk " & strDn
                oEntry.Value("Name") = strName
                oUcTrunks.Append(oEntry)
                lngNew = lngNew + 1
            ElseIf strType = "GROUP" Then
                oEntry = New dbPacket("Groups")
                oEntry.Value("ShortName") = strDn
                If Len(strName) = 0 Then strName = "Group " & strDn
                oEntry.Value("Name") = strName
                oUcGroups.Append(oEntry)
                lngNew = lngNew + 1
            End If
        Next

        PostEquipmentInformation("Directory complete. " & lngNew & " new device(s)")
        gEquipment.PostEquipmentEvent("Directory", oUcDirectory)
        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ GetDirectoryWorker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Creates the device record on demand and queues Monitor_Worker, which opens the line once the
    ''' directory is ready; the outcome arrives as a device Update event. DUPLICATE is returned when
    ''' hot-desk translation maps the request onto a device with a different address.
    ''' </summary>
    Public Function Monitor(ByVal sDevice As String, ByVal sClassType As String, ByVal sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Monitor
        On Error GoTo Err_Handler

        Dim Dev As TapiDevice

        Dev = GetDevice(sDevice, True)
        If Dev Is Nothing Then
            PostEquipmentInformation("Could not monitor: " & sDevice)
            Return New dbResult("FAILURE", "UNKNOWN")
        ElseIf Dev.Address <> sDevice Then
            Return New dbResult("FAILURE", "DUPLICATE")
        End If
        Dev.ClassType = sClassType

        ' An "A" prefix or class "DA" is handled without opening a line. The device without the
        ' prefix is created, and the requested address is reported OFFLINE with SUCCESS.
        If Left(sDevice, 1) = "A" Or sClassType = "DA" Then
            Dev = GetDevice(Mid(sDevice, 2), True)
            If Dev Is Nothing Then
                PostEquipmentInformation("Could not monitor: " & sDevice)
                Return New dbResult("FAILURE", "UNKNOWN")
            End If
            PostEquipmentInformation("Monitor succeeded: " & Dev.Address)
            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
            Return New dbResult("SUCCESS")
        End If

        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Monitor_Worker, Dev)
        Return New dbResult("PENDING")
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ Monitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Opens the device's line using the index stored in m_Directory, then posts ONHOOK and a
    ''' snapshot on success, or FAILED otherwise. Opens are serialised through mrMonitor. A leading
    ''' "L" is dropped for the lookup ("L201" uses Dev201). An address missing from the directory
    ''' passes index -1 to Open.
    ''' </summary>
    Public Sub Monitor_Worker(ByVal state As Object)
        On Error GoTo Err_Handler

        Dim Dev As TapiDevice = state, Device As Integer = -1
        Dim ret As New dbResult

        If Dev Is Nothing Then Exit Sub
        ' Waits up to 20 seconds for BuildDirectory. If the directory is still not built, the
        ' device is reported FAILED and no line is opened.
        If Not m_Ready.WaitOne(20000, False) Then
            PostEquipmentInformation("Monitor timeout: " & Dev.Address & " - " & ret.ErrorText)
            PostDeviceEvent("Update", Dev.Address, New UCClient.dbValues("State=FAILED"))
            Exit Sub
        End If
        SyncLock mrMonitor
            If Left(Dev.Address, 1) = "L" Then
                Device = m_Directory.Value("Dev" & Mid(Dev.Address, 2), -1)
            Else
                Device = m_Directory.Value("Dev" & Dev.Address, -1)
            End If
            ret = Dev.Open(Device)
            Threading.Thread.Sleep(1)

            If ret.Success Then
                PostEquipmentInformation("Monitor succeeded: " & Replace(Dev.Address, "_", ":"))
                PostDeviceEvent("Update", Dev.Address, New UCClient.dbValues("State=ONHOOK"))
                Snapshot(Dev.Address)
            Else
                If Device = -1 Then
                    PostEquipmentInformation("Monitor failed: " & Dev.Address & " (not found) - " & ret.ErrorText)
                Else
                    PostEquipmentInformation("Monitor failed: " & Dev.Address & " (index " & Device & ") - " & ret.ErrorText)
                End If
                PostDeviceEvent("Update", Dev.Address, New UCClient.dbValues("State=FAILED"))
            End If
        End SyncLock
        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ Monitor_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' Works only for devices already known. The state query runs on the thread pool and is
    ''' reported by Snapshot_Worker.
    ''' </summary>
    Public Function Snapshot(ByVal sDevice As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Snapshot
        On Error GoTo Err_Handler

        Dim Dev As TapiDevice

        Dev = GetDevice(sDevice)
        If Dev Is Nothing Then Return New dbResult("FAILURE", "UNKNOWN")
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Snapshot_Worker, Dev)
        Return New dbResult("PENDING")
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ Snapshot")
        Resume Next
    End Function

    Public Sub Snapshot_Worker(ByVal state As Object)
        On Error GoTo Err_Handler

        Dim Dev As TapiDevice = state, ret As dbResult, strDevice As String, strParent As String = ""

        If Dev Is Nothing Then Exit Sub

        ret = Dev.Snapshot()

        strDevice = Dev.Address
        ' Translates back to the reported address with the "e" hot-desk key, the reverse of
        ' GetDevice's "h" lookup.
        If m_HotDesks IsNot Nothing Then strDevice = m_HotDesks.Value("e" & Dev.Address, Dev.Address)
        ' Posts whatever packet the device's Snapshot returned as an Update event.
        PostDeviceEvent("Update", strDevice, ret.Packet)
        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ Snapshot_Worker")
        Resume Next
    End Sub

    ''' <summary>
    ''' NOMONITOR is posted before the line is closed. The record stays in Devices, so a later
    ''' GetDevice finds it again.
    ''' </summary>
    Public Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Unmonitor
        On Error GoTo Err_Handler

        Dim Dev As TapiDevice

        Dev = GetDevice(sDevice)
        If Dev Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
        PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=NOMONITOR"))

        Return Dev.Close()
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ Unmonitor")
        Resume Next
    End Function

#End Region

#Region "Agent Control"
    '**************************************************************

    Public Function AgentCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.AgentCommand
        On Error GoTo Err_Handler

        Dim Dev As TapiDevice
        ' Every agent request goes on to CustomCommand once the device is known.
        Dev = GetDevice(Packet.Value("Device"))

        If Dev Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
        AgentCommand = CustomCommand(Dev, Packet)
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ AgentCommand")
        Resume Next
    End Function

#End Region

#Region "Call Control"
    '**************************************************************

    Public Function ConnectionCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.ConnectionCommand
        On Error GoTo Err_Handler


        Dim Dev As TapiDevice
        Dim Ret As dbResult

        Dev = GetDevice(Packet.Value("Device"))
        If Dev Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")

        ' RESET first clears every tracked connection of the device, by posting CLEARED with the
        ' "*" wildcard id.
        If UCase(Packet.Value("Command")) = "RESET" Then _
            PostConnectionEvent(Packet.Value("Device"), "*", "CLEARED")

        Ret = Dev.ConnectionCommand(Packet)
        ' NOTAVAILABLE clears the connection named by the numeric prefix of Connection: "12abc"
        ' gives "12", and a missing value gives "0".
        If Ret.ErrorCode = "NOTAVAILABLE" Then _
            PostConnectionEvent(Packet.Value("Device"), Val(Packet.Value("Connection", "")) & "", "CLEARED")

        Return Ret
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ ConnectionCommand")
        Resume Next
    End Function

#End Region

    ''' <summary>
    ''' Translates the address through the "h" hot-desk key, then looks it up under the Devices
    ''' lock. A new record is created and registered only when bCreate is set; a lookup without it
    ''' never adds entries.
    ''' </summary>
    Public Function GetDevice(ByVal sAddr As String, Optional ByVal bCreate As Boolean = False) As TapiDevice
        On Error GoTo Err_Handler

        'GetDevice() assumes that HotDesk references have already been translated
        'especially for outgoing calls when the device is the source.

        If m_HotDesks IsNot Nothing Then sAddr = m_HotDesks.Value("h" & sAddr, sAddr)
        SyncLock Devices
            If Devices.ContainsKey(sAddr) Then Return Devices(sAddr)
            If bCreate Then
                Dim oDev As TapiDevice
                oDev = New TapiDevice
                oDev.Address = sAddr
                Devices.Add(sAddr, oDev)
                Return oDev
            End If
        End SyncLock
        Return Nothing
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ GetDevice")
        Resume Next
    End Function

    ''' <summary>
    ''' Expects state as a four-element indexable object holding device, connection id, state and
    ''' packet, in PostConnectionEvent's parameter order.
    ''' </summary>
    Public Sub notused_CallEvent(ByVal state As Object)
        On Error GoTo Err_Handler

        PostConnectionEvent(state(0), state(1), state(2), state(3))
        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ CallEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Empty, so phone events from the provider have no effect.
    ''' </summary>
    Public Sub PhoneEvent(ByVal htPhone As Integer, ByVal dwMsg As Integer, _
        ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)

    End Sub

    ''' <summary>
    ''' Provider callback for line-level messages. Only LINE_REMOVE and LINE_CREATE are handled; the
    ''' address comes from the "Ind" entry for htLine.
    ''' </summary>
    Public Sub MasterLineEvent(ByVal htLine As Integer, ByVal htCall As Integer, ByVal dwMsg As Integer, _
        ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)
        On Error GoTo Err_Handler

        Dim strAddr As String, lngRet As Integer, Dev As TapiDevice, lngInd As Integer, lngCtr As Integer, ltApX As LINEADDRESSCAPS

        strAddr = m_Directory.Value("Ind" & htLine)

        If m_Debug > 1 Then
            DiagnosticsOutput(String.Format("MasterLineEvent: Device={0}, htLine={1}, htCall={2}, dwMsg={3}, dwParam1={4}, dwParam2={5}, dwParam3={6}", strAddr, htLine, htCall, dwMsg, dwParam1, dwParam2, dwParam3))
        End If

        Select Case dwMsg
            Case LINE_REMOVE
                ' Removal is ignored for a line with no mapped address, or whose device is not
                ' monitored.
                If Len(strAddr) = 0 Then Exit Sub
                Dev = GetDevice(strAddr)
                If Dev Is Nothing Then Exit Sub
                PostEquipmentInformation("Device removed: " & strAddr)
                Dev.Close()
                PostDeviceEvent("Update", strAddr, New UCClient.dbValues("State=OFFLINE"))
                Exit Sub
            Case LINE_CREATE
                ' The new line takes the next index after the current count: with 10 lines it
                ' becomes index 10 and m_NumLines becomes 11.
                lngInd = m_NumLines
                m_NumLines = m_NumLines + 1
                strAddr = ""
                ltApX = New LINEADDRESSCAPS
                lngRet = TSPI_providerCreateLineDevice(dwParam2, lngInd)
                DiagnosticsOutput("MasterCreate: " & lngInd)
                ltApX.dwTotalSize = 4176
                ' This call uses the fixed version &H10003 instead of m_Version, with extension
                ' version 0.
                lngRet = TSPI_lineGetAddressCaps(lngInd, 0, &H10003, 0, ltApX)
                If lngRet = 0 And ltApX.dwAddressSize > 0 Then
                    For lngCtr = 1 To ltApX.dwAddressSize / 2
                        strAddr = strAddr & Mid(New String(ltApX.mem), ltApX.dwAddressOffset - 4176 + 4000 + lngCtr * 2 - 1, 1)
                    Next lngCtr
                    strAddr = DigitsOnly(strAddr)
                End If
                PostEquipmentInformation("Device added: " & strAddr)
                ' Without an address the line stays unmapped.
                If Len(strAddr) = 0 Then Exit Sub
                ' Remembers the index the address had before. If 205 was at index 4 and the new
                ' index is 10, the result is Dev205=10 and Ind10=205, and Ind4 is cleared, so
                ' events still arriving on index 4 find no address and are dropped.
                lngCtr = m_Directory.Value("Dev" & strAddr, -1)
                m_Directory.Value("Dev" & strAddr) = lngInd & ""
                m_Directory.Value("Ind" & lngInd) = strAddr
                If lngCtr > -1 Then m_Directory.Value("Ind" & lngCtr) = ""

                Dev = GetDevice(strAddr)

                ' If the address is not monitored, the host is told it is ONLINE with Force=1. If
                ' it is, the old line is closed and Monitor_Worker reopens it on the new index.
                If Dev Is Nothing Then
                    PostDeviceEvent("Update", strAddr, New UCClient.dbValues("State=ONLINE,Force=1"))
                Else
                    Dev.Close()
                    System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Monitor_Worker, Dev)
                End If
                Exit Sub
        End Select

        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ MasterLineEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Copies the device id from state and returns.
    ''' </summary>
    Public Sub AsyncMasterCreate(ByVal state As Object)
        On Error GoTo Err_Handler

        Dim dwDeviceID As Integer

        dwDeviceID = state
        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ AsyncMasterCreate")
        Resume Next
    End Sub

    ''' <summary>
    ''' Turns one provider line message into device or connection events. It expects state as a
    ''' six-element indexable object: line, call, message and three parameters. The body runs under
    ''' mrSync, so messages are processed one at a time; Exit Sub inside the SyncLock still releases
    ''' it.
    ''' </summary>
    Public Sub LineEvent(ByVal state As Object)
        On Error GoTo Err_Handler

        Dim htLine As UInteger = state(0), htCall As UInteger = state(1), dwMsg As UInteger = state(2)
        Dim dwParam1 As UInteger = state(3), dwParam2 As UInteger = state(4), dwParam3 As UInteger = state(5)

        Dim sDevice As String, sState As String, sNumber As String
        Dim oDev As TapiDevice, oUcCall As dbPacket = New dbPacket("Packet"), oDev2 As TapiDevice

        sState = ""
        SyncLock mrSync
            sDevice = m_Directory.Value("Ind" & htLine)
            If m_HotDesks IsNot Nothing Then sDevice = m_HotDesks.Value("e" & sDevice, sDevice)

            ' Lines without an address in m_Directory are ignored, including old indexes cleared
            ' by LINE_CREATE.
            If Len(sDevice) = 0 Then Exit Sub
            If m_Debug > 0 Then
                DiagnosticsOutput(String.Format("LineEvent: Device={0}, htLine={1}, htCall={2}, dwMsg={3}, dwParam1={4}, dwParam2={5}, dwParam3={6}", sDevice, htLine, htCall, dwMsg, dwParam1, dwParam2, dwParam3))
            End If
            Threading.Thread.Sleep(1)

            Select Case dwMsg
                Case LINE_NEWCALL, LINE_REPLY
                    GoTo EndLineEvent
                Case LINE_CALLINFO
                    sState = "UPDATE"
                    ' Setting dwParam1 to MaxValue makes the call-state switch below keep the
                    ' state as UPDATE, so call info changes refresh the connection without
                    ' changing its state.
                    dwParam1 = UInteger.MaxValue
                Case LINE_CLOSE
                    ' For a device that is not monitored, GetDevice returns Nothing; the handler
                    ' logs the failed Close and the OFFLINE event still follows.
                    oDev = GetDevice(sDevice)
                    oDev.Close()
                    PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                    GoTo EndLineEvent
                Case LINE_LINEDEVSTATE
                    ' Posts equipment DISCONNECTED for this parameter value, before the per-state
                    ' switch runs.
                    If dwParam1 = 262144 Then PostEquipmentState("DISCONNECTED")
                    Select Case dwParam1
                        Case LINEDEVSTATE_INSERVICE
                            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=ONHOOK"))
                        Case LINEDEVSTATE_OUTOFSERVICE
                            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                        Case 1048576
                            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("State=OFFLINE"))
                    End Select
                    GoTo EndLineEvent
                Case LINE_ADDRESSSTATE
                    Snapshot(sDevice)
                    GoTo EndLineEvent
                Case LINE_DEVSPECIFIC
                    DevSpecific(CInt(htLine), CInt(htCall), CInt(dwMsg), CInt(dwParam1), CInt(dwParam2), CInt(dwParam3))
                    GoTo EndLineEvent
                ' LINE_CALLSTATE is the only message that falls through to the call handling
                ' below.
                Case LINE_CALLSTATE
                Case Else
                    GoTo EndLineEvent
            End Select

            oDev = GetDevice(sDevice)
            If oDev Is Nothing Then Exit Sub
            ' Reads the numbers, origin and state for this call handle; nothing is posted if no
            ' packet comes back.
            oUcCall = GetCallInfo(htCall)
            If oUcCall Is Nothing Then Exit Sub

            ' dwParam1 carries the new call state. A state not listed here exits without any
            ' event.
            Select Case dwParam1
                Case UInteger.MaxValue
                Case LINECALLSTATE_DISCONNECTED
                    ' The first assignment is overwritten, so a disconnected call is reported as
                    ' CLEARED. The disconnect mode in dwParam2 is mapped to Cause: NORMAL leaves
                    ' Cause empty, and any other unlisted mode n becomes "REASON-n".
                    sState = "DISCONNECTED" : sState = "CLEARED"

                    ' -- Custom reasons for SV8300
                    Select Case dwParam2
                        Case 128
                            oUcCall.Value("Cause") = "BADADDRESS" ' Call Failed, Incorrect Number
                        Case LINEDISCONNECTMODE_BLOCKED
                            oUcCall.Value("Cause") = "BLOCKED"    ' Extension is Set to Not Receive Calls
                        Case LINEDISCONNECTMODE_BUSY
                            oUcCall.Value("Cause") = "BUSY"       ' Extension Busy
                        Case 512
                            oUcCall.Value("Cause") = "CONGESTION" ' All Trunks are in use
                        Case 1024
                            oUcCall.Value("Cause") = "INCOMPATIBLE" ' Line is set up for fax
                        Case 64
                            oUcCall.Value("Cause") = "NOANSWER"   ' Destination does not answer
                        Case 4096
                            oUcCall.Value("Cause") = "NODIALTONE" ' No Trunk Access
                        Case 8
                            oUcCall.Value("Cause") = "PICKUP"     ' Extension has been picked up - Call Failed
                        Case 2
                            oUcCall.Value("Cause") = "UNKNOWN"    ' Call failure due to unknown reason
                        Case LINEDISCONNECTMODE_NORMAL
                            ' Extension is on hook, normal hang up
                        Case 16384
                            oUcCall.Value("Cause") = "OUTOFORDER" ' Line out of order
                        Case Else
                            oUcCall.Value("Cause") = "REASON-" & dwParam2
                    End Select

                Case LINECALLSTATE_IDLE
                    sState = "CLEARED"
                Case LINECALLSTATE_OFFERING
                    sState = "RINGING"
                    ' An incoming call without a called number gets this device's address.
                    If Len(oUcCall.Value("CalledTel")) = 0 Then _
                        oUcCall.Value("CalledTel") = sDevice
                Case LINECALLSTATE_DIALTONE
                    sState = "DIALTONE"
                    oUcCall.Value("CallerTel") = sDevice
                Case LINECALLSTATE_DIALING
                    sState = "DIALING"
                Case LINECALLSTATE_RINGBACK
                    sState = "RINGBACK"
                Case LINECALLSTATE_BUSY
                    sState = "BUSY"
                Case LINECALLSTATE_CONNECTED
                    sState = "CONNECTED"
                    ' A CONNECTED report with dwParam2 = 2 is treated as the call ending.
                    If dwParam2 = 2 Then sState = "CLEARED"
                Case LINECALLSTATE_ONHOLD
                    sState = "HELD"
                Case LINECALLSTATE_CONFERENCED
                    sState = "CONFERENCED"
                Case LINECALLSTATE_ONHOLDPENDCONF
                    sState = "HELDXFER"
                    ' Conference and transfer consultations share HELDXFER and are told apart by
                    ' Cause, which later also becomes Reason.
                    oUcCall.Value("Cause") = "Conference"
                Case LINECALLSTATE_ONHOLDPENDTRANSFER
                    sState = "HELDXFER"
                    oUcCall.Value("Cause") = "Consultation"
                Case 10001
                    sState = "RINGING"
                Case LINECALLSTATE_UNKNOWN
                    sState = "UNKNOWN" : sState = "CLEARED"
                Case &H40000100UI
                    sState = "CONNECTED"

                Case Else
                    Exit Sub
            End Select

            Select Case UCase(oUcCall.Value("Cause"))
                Case "PICKUP"
                    ' Overrides the "I" that GetCallInfo sets for pickups.
                    oUcCall.Value("ForceDirection") = "IN"
            End Select

            ' 1 is TAPI's value for LINECALLSTATE_IDLE, so the call handle is closed once the call
            ' is idle. GetCallInfo has already read the call above.
            If dwParam1 = 1 Then
                TSPI_lineCloseCall(htCall)
            End If

            oDev.m_LastDest = ""
            ' A caller number equal to the trunk number is cleared. When there is no Trunk, the
            ' default "#" is compared instead.
            If oUcCall.Value("CallerTel") = oUcCall.Value("Trunk", "#") & "" Then oUcCall.Value("CallerTel", True) = ""

            sNumber = oUcCall.Value("CalledTel")
            If sNumber = oUcCall.Value("Trunk", "#") & "" Then
                sNumber = ""
                oUcCall.Value("CalledTel") = ""
            End If
            ' Strips one trailing "#": "201#" becomes "201". The "x" prefix stops an empty number
            ' from reaching Left with a length of -1.
            If Right("x" & sNumber, 1) = "#" Then
                sNumber = Left(sNumber, Len(sNumber) - 1)
                oUcCall.Value("CalledTel") = sNumber
            End If

            ' A dial tone with a number already present is reported as DIALING.
            If sState = "DIALTONE" And Len(sNumber) > 0 Then sState = "DIALING"

            If Len(oUcCall.Value("Cause")) > 0 Then
                sNumber = oUcCall.Value("RedirectingTel")
                ' Removes the trunk access prefix: with TrunkAccess "9", a RedirectingTel of
                ' "9012" gives ReasonDevice "012".
                If Len(m_Trunk) > 0 AndAlso Left(sNumber, Len(m_Trunk)) = m_Trunk Then
                    sNumber = Mid(sNumber, Len(m_Trunk) + 1)
                End If
                oUcCall.Value("Reason") = oUcCall.Value("Cause")
                oUcCall.Value("ReasonDevice") = sNumber
            End If

            oDev2 = GetDevice(sDevice)
            ' For a "DT" device, the trunk is the address modulo 1000: "5012" gives 12. Call then
            ' takes the Trunk value.
            If oDev2.ClassType = "DT" Then oUcCall.Value("Trunk") = Val(sDevice) Mod 1000
            oUcCall.Value("Call") = oUcCall.Value("Trunk")

            ' A zero call handle has no connection to report, so a device snapshot is taken
            ' instead. Otherwise the connection id is the address and the handle, e.g.
            ' "201-65540".
            If htCall = 0 Then
                Snapshot(sDevice)
            Else
                PostConnectionEvent(sDevice, sDevice & "-" & htCall, sState, oUcCall)
            End If

EndLineEvent:
            ' Paths that jumped here without call info have an empty packet and just leave.
            If oUcCall.Count = 0 Then
                Exit Sub
            End If
            If m_Debug > 0 Then
                DiagnosticsOutput("Conn: " & sDevice & "-" & htCall & "," & sState & ", " & oUcCall.DebugOutput(""))
            End If

        End SyncLock
        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ LineEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Loads the provider DLL once and binds each needed export to its delegate. Later calls return
    ''' True at once while the handle is non-zero. It returns False only when LoadLibrary fails. A
    ''' missing export makes GetDelegateForFunctionPointer throw on the null pointer; that error is
    ''' logged, and binding continues.
    ''' </summary>
    Public Function TspiInit() As Boolean
        On Error GoTo Err_Handler

        Dim strModule As String

        If TSPI_Module <> IntPtr.Zero Then Return True

        ' Runs the setup routine first, because that routine puts the DLL file in place and
        ' returns its path for LoadLibrary.
        strModule = TapiInit("")

        TSPI_Module = LoadLibrary(strModule)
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

Err_Handler:
        DealError(Err.Description & " @ TapiDevice.Init")
        Resume Next
    End Function

    ''' <summary>
    ''' Builds a "Call" packet from the provider's call info and call status for one call handle.
    ''' Variable-length strings are read from Text at their offset minus 307: a CallerIDOffset of
    ''' 331 reads from position 24. An idle call returns early with only Origin, Cause,
    ''' ForceDirection, Direction, Trunk and QuickState, so its number fields and Connection are
    ''' absent.
    ''' </summary>
    Public Function GetCallInfo(ByVal hDevice As Long) As dbPacket
        On Error GoTo Err_Handler

        Dim lngR As Long
        Dim strNumber As String, tCallInfo As LINECALLINFO, dwTrunk As Long
        tCallInfo = New LINECALLINFO

        ' New Char(4000) gives 4001 elements, because VB array bounds are upper bounds. The same
        ' holds for Mem.
        tCallInfo.Text = New Char(4000) {} '4000 byte buffer at the end
        Dim tCallStatus As LINECALLSTATUS
        tCallStatus = New LINECALLSTATUS
        tCallStatus.Mem = New Byte(2000) {}
        Dim lngOffset As Integer
        Dim oUcCall As dbPacket = New dbPacket("Call")

        tCallInfo.dwUsedSize = 324
        tCallInfo.dwNeededSize = 324
        tCallInfo.dwTotalSize = 4208
        lngR = TSPI_lineGetCallInfo(hDevice, tCallInfo)
        tCallStatus.dwTotalSize = 1936
        lngR = TSPI_lineGetCallStatus(hDevice, tCallStatus)

        lngOffset = 307 'offset to call data from retrieved data

        Select Case tCallInfo.dwOrigin
            Case LINECALLORIGIN_EXTERNAL
                oUcCall.Value("Origin") = "EXTERNAL"
            Case LINECALLORIGIN_INTERNAL
                oUcCall.Value("Origin") = "INTERNAL"
            Case LINECALLORIGIN_OUTBOUND
                oUcCall.Value("Origin") = "OUTBOUND"
            Case LINECALLORIGIN_UNAVAIL
                oUcCall.Value("Origin") = "UNAVAIL"
            Case LINECALLORIGIN_UNKNOWN
                oUcCall.Value("Origin") = "UNKNOWN"
        End Select
        Select Case tCallInfo.dwReason
            Case LINECALLREASON_DIRECT
            Case LINECALLREASON_PICKUP
                oUcCall.Value("Cause") = "PICKUP"
                oUcCall.Value("ForceDirection") = "I"
            Case LINECALLREASON_UNPARK
                oUcCall.Value("Cause") = "UNPARK"
            Case LINECALLREASON_REDIRECT
                oUcCall.Value("Cause") = "REDIRECT"
            Case 512
                oUcCall.Value("Cause") = "RECALL"
            Case LINECALLREASON_TRANSFER
                oUcCall.Value("Cause") = "TRANSFER"
        End Select
        If tCallInfo.dwOrigin Then
            ' Bit 1 is TAPI's LINECALLORIGIN_OUTBOUND, so outbound calls are OUT and other origins
            ' are IN. An origin of 0 sets no Direction.
            If tCallInfo.dwOrigin And 1 Then
                oUcCall.Value("Direction") = "OUT"
            Else
                oUcCall.Value("Direction") = "IN"
            End If
        End If

        ' Keeps only the low 16 bits, and 0xFFFF means no trunk: &H10005 gives Trunk 5.
        dwTrunk = tCallInfo.dwTrunk And &HFFFF&
        If (tCallInfo.dwTrunk And &HFFFF) <> &HFFFF Then
            oUcCall.Value("Trunk") = dwTrunk
        End If
        Select Case tCallStatus.dwCallState
            Case LINECALLSTATE_OFFERING
                oUcCall.Value("QuickState") = "RINGING"
            Case LINECALLSTATE_DIALTONE, LINECALLSTATE_DIALING
                oUcCall.Value("QuickState") = "DIALTONE"
            Case LINECALLSTATE_ONHOLD
                oUcCall.Value("QuickState") = "HELD"
            Case LINECALLSTATE_IDLE
                oUcCall.Value("QuickState") = "CLEARED"
                Return oUcCall
            Case Else
                oUcCall.Value("QuickState") = "CONNECTED"
        End Select

        If tCallInfo.dwCallerIDOffset > 0 Then
            strNumber = getCallText(New String(tCallInfo.Text), tCallInfo.dwCallerIDOffset - lngOffset, tCallInfo.dwCallerIDSize)
            oUcCall.Value("CallerTel") = Replace(strNumber, "ó", "#")
            If tCallInfo.dwCallerIDNameOffset > 0 Then
                oUcCall.Value("CallerName") = Proper(getCallText(New String(tCallInfo.Text), tCallInfo.dwCallerIDNameOffset - lngOffset, tCallInfo.dwCallerIDNameSize))
            End If
        End If
        If tCallInfo.dwCalledIDOffset > 0 Then
            oUcCall.Value("CalledTel") = getCallText(New String(tCallInfo.Text), tCallInfo.dwCalledIDOffset - lngOffset, tCallInfo.dwCalledIDSize)
            If tCallInfo.dwCalledIDNameOffset > 0 Then
                oUcCall.Value("CalledName") = Proper(getCallText(New String(tCallInfo.Text), tCallInfo.dwCalledIDNameOffset - lngOffset, tCallInfo.dwCalledIDNameSize))
            End If
        End If

        If tCallInfo.dwConnectedIDOffset > 0 Then
            strNumber = getCallText(New String(tCallInfo.Text), tCallInfo.dwConnectedIDOffset - lngOffset, tCallInfo.dwConnectedIDSize)
            oUcCall.Value("ConnectedTel") = strNumber
            ' For calls that are not outbound, the connected number replaces CallerTel unless
            ' NoConnectedCorrection is set.
            If tCallInfo.dwOrigin And 1 Then
            Else
                If Not gEquipment.gNoConnectedCorrection Then
                    oUcCall.Value("CallerTel") = strNumber
                    If Len(oUcCall.Value("ConnectedName")) > 0 Then oUcCall.Value("CallerName") = oUcCall.Value("ConnectedName")
                End If
            End If
        End If
        If tCallInfo.dwRedirectingIDOffset > 0 Then
            oUcCall.Value("RedirectingTel") = getCallText(New String(tCallInfo.Text), tCallInfo.dwRedirectingIDOffset - lngOffset, tCallInfo.dwRedirectingIDSize)
            If tCallInfo.dwRedirectingIDNameOffset > 0 Then
                oUcCall.Value("RedirectingName") = Proper(getCallText(New String(tCallInfo.Text), tCallInfo.dwRedirectingIDNameOffset - lngOffset, tCallInfo.dwRedirectingIDNameSize))
            End If
        End If

        If tCallInfo.dwRedirectionIDOffset > 0 Then
            strNumber = getCallText(New String(tCallInfo.Text), tCallInfo.dwRedirectionIDOffset - lngOffset, tCallInfo.dwRedirectionIDSize)
            oUcCall.Value("RedirectionTel") = strNumber
            If tCallInfo.dwRedirectionIDNameOffset > 0 Then
                oUcCall.Value("RedirectionName") = Proper(getCallText(New String(tCallInfo.Text), tCallInfo.dwRedirectionIDNameOffset - lngOffset, tCallInfo.dwRedirectionIDNameSize))
            End If
        End If
        If tCallInfo.dwCallDataOffset > 0 Then
            strNumber = getCallText(New String(tCallInfo.Text), tCallInfo.dwCallDataOffset - lngOffset, tCallInfo.dwCallDataSize)
            If Len(strNumber) > 0 Then
                oUcCall.Value("CallData") = strNumber
            End If
        End If

        oUcCall.Value("Connection") = hDevice

        ' Call is the provider's call id when it is non-zero. Otherwise it is the raw trunk value,
        ' unless that is -1, in which case it is empty.
        oUcCall.Value("Call") = IIf(tCallInfo.dwCallID <> 0, tCallInfo.dwCallID & "", IIf(tCallInfo.dwTrunk <> -1, tCallInfo.dwTrunk, ""))

        oUcCall.Value("RelatedCall") = tCallInfo.dwRelatedCallID

        Return oUcCall
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ TapiDevice.GetCallInfo")
        Resume Next
    End Function

#Region "Public Events and Functions"

    Public Event EquipmentEvent(ByVal Packet As UCClient.dbPacket) Implements UCClient.Interfaces.IEquipment.EquipmentEvent

    ''' <summary>
    ''' Writes to diagnostics when debug is above 0 and to the "All" debug file at level 3 and
    ''' above, then posts an Information event.
    ''' </summary>
    Public Sub PostEquipmentInformation(ByVal sText As String)
        On Error GoTo Err_Handler

        Dim Vars As UCClient.dbPacket = New UCClient.dbPacket

        Vars.Value("Values\Text") = sText

        If m_Debug > 0 Then
            DiagnosticsOutput(sText)
        End If
        DebugOutput("All", "Info: " & sText)
        PostEquipmentEvent("Information", Vars)

        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ PostEquipmentInformation")
        Resume Next
    End Sub

    ''' <summary>
    ''' Like PostEquipmentInformation, but marks Translate=1 and uses the "Error" debug file.
    ''' </summary>
    Public Sub PostEquipmentError(ByVal sText As String)
        On Error GoTo Err_Handler

        Dim Vars As UCClient.dbPacket = New UCClient.dbPacket

        Vars.Value("Values\Text") = sText
        Vars.Value("Translate") = "1"
        DebugOutput("Error", sText)
        PostEquipmentEvent("Error", Vars)

        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ PostEquipmentError")
        Resume Next
    End Sub

    Public Sub PostEquipmentState(ByVal sState As String)
        On Error GoTo Err_Handler

        Dim Vars As UCClient.dbPacket = New UCClient.dbPacket

        Vars.Value("Values\State") = sState
        DebugOutput("All", "State: " & sState)
        PostEquipmentEvent("Update", Vars)

        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ PostEquipmentState")
        Resume Next
    End Sub

    ''' <summary>
    ''' Adds EventNo, Event and Entity=EQUIPMENT to Vars.Clone, or to a new packet, and raises it on
    ''' the thread pool. This returns before any handler runs, and pooled events may reach the host
    ''' out of order.
    ''' </summary>
    Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo Err_Handler

        If Vars Is Nothing Then Vars = New UCClient.dbPacket Else Vars = Vars.Clone

        Vars.Value("EventNo") = NextEventNo()
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "EQUIPMENT"
        DebugOutput("Event", sEvent & ": " & Vars.OuterXml)
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)

        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ PostEquipmentEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Lock-free counter: it retries until CompareExchange installs the next value over the one
    ''' that was read. Values run from 1 to 100000 and then wrap, so 99999 gives 100000 and 100000
    ''' gives 1.
    ''' </summary>
    Private Function NextEventNo() As Integer
        Dim lngOld As Integer, lngNew As Integer
        Do
            lngOld = EventNo
            lngNew = CType(IIf(lngOld = 100000, 1, lngOld + 1), Integer)
        Loop While Threading.Interlocked.CompareExchange(EventNo, lngNew, lngOld) <> lngOld
        Return lngNew
    End Function

    ''' <summary>
    ''' Writes EventNo, Event, Entity and Device directly into the caller's packet, so a packet the
    ''' caller reuses carries them. An empty address is dropped.
    ''' </summary>
    Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo Err_Handler

        If Vars Is Nothing Then Vars = New UCClient.dbPacket
        If Len(sDevice) = 0 Then Exit Sub

        Vars.Value("EventNo") = NextEventNo()
        Vars.Value("Event") = sEvent
        Vars.Value("Entity") = "DEVICE"
        Vars.Value("Device") = sDevice
        DebugOutput(sDevice, sEvent & ": " & Vars.OuterXml)
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ PostDeviceEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Finds or creates the tracked connection for ConnId on a device, merges the new values into
    ''' it, and posts a CONNECTION event. The state picks the event kind: CLEARED posts Remove and
    ''' frees the slot; "_X" posts Private with Private\State X; anything else posts Update and sets
    ''' State unless the state is UPDATE.
    ''' </summary>
    Public Sub PostConnectionEvent(ByVal sDevice As String, ByVal ConnId As String, ByVal sState As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
        On Error GoTo Err_Handler

        Dim lngIdx As Integer, strTemp As String

        If Len(sDevice) = 0 Or Len(ConnId) = 0 Then Exit Sub
        If Vars Is Nothing OrElse Not Vars.Valid Then
            Vars = New UCClient.dbPacket
        Else
            Vars = Vars.Clone
        End If

        'Find or Create Connection Object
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
        Dim strPrevious As String, lngNew As Integer, oTemp As Connection
        SyncLock mrConnections
        ' PreviousConnection lets a new id take over an existing slot. That is either the slot
        ' with exactly that id, or, for "#STATE" (e.g. "#DIALING"), the first slot of this device
        ' whose State equals STATE. The slot is then renamed to ConnId.
        strPrevious = Vars.Value("PreviousConnection")
        If Len(ConnId) > 0 Then
            lngNew = 0
            For lngIdx = 1 To UBound(Connections)
                If Connections(lngIdx).Id = ConnId Then Exit For

                If Len(strPrevious) > 0 Then
                    If Connections(lngIdx).Id = strPrevious Then
                    ElseIf Left(strPrevious, 1) = "#" Then
                        If Connections(lngIdx).Value("Device") = sDevice AndAlso Connections(lngIdx).Value("State") = Mid(strPrevious, 2) Then
                        Else
                            GoTo SkipID
                        End If
                    Else
                        GoTo SkipID
                    End If
                    Connections(lngIdx).Value("Id") = ConnId
                    Exit For
                End If
SkipID:
                If UCase(sState) = "CLEARED" Then
                    ' CLEARED with ConnId "*" clears every tracked connection of the device, or of
                    ' all devices when sDevice is "*", by calling this method once per connection;
                    ' SyncLock lets the same thread re-enter mrConnections. lngNew = -1 then
                    ' prevents a slot being made for "*".
                    If ConnId = "*" And Len(Connections(lngIdx).Id) > 0 Then
                        If sDevice = "*" Or Connections(lngIdx).Value("Device") = sDevice Then
                            PostConnectionEvent(Connections(lngIdx).Value("Device"), Connections(lngIdx).Id, "CLEARED")
                            lngNew = -1 'Do not create
                        End If
                    End If
                End If

                ' Remembers the first free slot, so a new connection reuses it before the array
                ' grows.
                If lngNew = 0 AndAlso Len(Connections(lngIdx).Id) = 0 Then lngNew = lngIdx
            Next
            If lngNew = -1 Then Exit Sub
            ' Not found: nothing is created for _NoCreate or for a bare UPDATE without
            ' PreviousConnection, and an UPDATE with one becomes CREATED. A CLEARED for an unknown
            ' id still fills a slot here, frees it again below and posts a Remove.
            If lngIdx > UBound(Connections) Then
                If IsTrue(Vars.Value("_NoCreate")) Then Exit Sub
                If UCase(sState) = "UPDATE" Then
                    If Len(strPrevious) = 0 Then Exit Sub
                    sState = "CREATED"
                End If

                If lngNew > 0 Then
                    lngIdx = lngNew
                Else
                    ' Grows the array by one slot.
                    ReDim Preserve Connections(lngIdx)
                    Connections(lngIdx) = New Connection
                End If
                Connections(lngIdx).Value("DynamicId") = Vars.Value("DynamicId")
                Connections(lngIdx).Value("Id") = ConnId
                Connections(lngIdx).Value("Start") = Now
                Connections(lngIdx).Value("Device") = sDevice
                Connections(lngIdx).Created = Now
            End If
        End If

        ' A HIDDEN connection accepts only CLEARED; every other state is dropped.
        If sState <> "CLEARED" AndAlso Connections(lngIdx).Value("State") = "HIDDEN" Then Exit Sub

        'Special results from lineDeveSpecificResult
        '    "HIDDEN"              : Hide unless ConnectionCommand and DigitsDialed
        '    "DIALEDDIGIT"         : Cumulative Digits from ConnectionCommand

        If UCase(sState) = "DIALEDDIGIT" Then
            ' Digits are appended while the connection is not yet CONNECTED, or when Force is set.
            ' SendDialedDigit is queued either way, and no event is posted now.
            If IsTrue(Vars.Value("Force")) Or UCase(Connections(lngIdx).Value("State")) <> "CONNECTED" Then
                Connections(lngIdx).Value("DialedDigits") = Connections(lngIdx).Value("DialedDigits") & Vars.Value("Digit")
                Connections(lngIdx).Value("_DigitXfer") = "1"
            End If
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf SendDialedDigit, Connections(lngIdx))
            Exit Sub
        ElseIf UCase(sState) = "ACTIVE" Then
            ' ACTIVE makes this the active call on the device. Any other CONNECTED connection of
            ' the device is sent HELDXFER, and if this one was HELD or HELDXFER its State is
            ' posted as CONNECTED.
            sState = "UPDATE"
            Vars.Value("State") = sState
            For Each oTemp In Connections
                If oTemp Is Nothing Then
                ElseIf oTemp.Value("Device") = sDevice And oTemp.Value("State") = "CONNECTED" And oTemp.Id <> ConnId Then
                    PostConnectionEvent(sDevice, oTemp.Id, "HELDXFER")
                ElseIf oTemp.Value("Device") = sDevice And (oTemp.Value("State") = "HELD" Or oTemp.Value("State") = "HELDXFER") And oTemp.Id = ConnId Then
                    Vars.Value("State") = "CONNECTED"
                End If
            Next
        ElseIf UCase(sState) = "CONNECTED" Then
            'Send specified pre-dial digits
            strTemp = Connections(lngIdx).Value("DialedDigits")

            ' Digits collected before connection become CalledTel when the call connects, and are
            ' then cleared.
            If Len(strTemp) > 0 Then
                Vars.Value("CalledTel") = strTemp
                Connections(lngIdx).Value("DialedDigits") = ""
            End If
        End If

        'OVERRIDE Connection Values
        Vars.Value("Id") = ""
        ' Vars gets a blank Id, and its Device and DynamicId are taken from the slot before
        ' merging.
        Vars.Value("Device") = sDevice
        Vars.Value("DynamicId") = Connections(lngIdx).Value("DynamicId")

        Connections(lngIdx).Merge(Vars)
        ' An UPDATE or empty state leaves the stored state alone and copies it into the event, so
        ' each event carries the current state.
        If Len(sState) > 0 And UCase(sState) <> "UPDATE" Then
            Connections(lngIdx).Value("State") = sState
        Else
            Vars.Value("State") = Connections(lngIdx).Value("State")
        End If
        If UCase(sState) = "CLEARED" Then
            ' A fresh Connection has an empty Id, which marks the slot free for reuse.
            Connections(lngIdx) = New Connection
        ElseIf UCase(sState) = "HIDDEN" Then
            Vars.Value("Event") = "Remove"
        End If
        End SyncLock

        'Post Connection Event
        Vars.Value("EventNo") = NextEventNo()
        Vars.Value("Entity") = "CONNECTION"
        Vars.Value("Connection") = ConnId
        If m_Debug > 4 And ConnId <> "*" Then
            ' At debug levels above 4, each connection gets its own log file, with / : * < > in
            ' the name replaced by "_".
            My.Computer.FileSystem.WriteAllText(m_DebugDir & "Conn" & Replace(Replace(Replace(Replace(Replace(ConnId, "/", "_"), ":", "_"), "*", "_"), "<", "_"), ">", "_") & ".txt", Now.ToLongTimeString & "." & Now.Millisecond & ": " & Vars.OuterXml & vbCrLf, True)
        End If
        ' DontSend suppresses delivery, and a Delay in milliseconds sends the event later from the
        ' pool. Otherwise m_EventPool chooses between the pool and a direct raise on this thread.
        If IsTrue(Vars.Value("DontSend")) Then
        ElseIf Val(Vars.Value("Delay")) > 0 Then
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaiseDelayEvent, Vars)
        ElseIf m_EventPool Then
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RaisePoolEvent, Vars)
        Else
            RaisePoolEvent(Vars)
        End If

        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ PostConnectionEvent")
        Resume Next
    End Sub

#End Region

#Region "Connections"

    ''' <summary>
    ''' Searches the slots for a connection of sDevice. A ConnId of "#STATE" matches the first such
    ''' connection in that state, unless sDevice also starts with "#"; otherwise the id must match
    ''' exactly.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal ConnId As String) As Connection
        On Error GoTo Err_Handler

        Dim lngIdx As Integer

        If Len(sDevice) = 0 OrElse Len(ConnId) = 0 Then Return Nothing

        For lngIdx = 1 To UBound(Connections)
            If Connections(lngIdx) Is Nothing Then Continue For
            If Len(Connections(lngIdx).Id) = 0 Then Continue For
            If Connections(lngIdx).Value("Device") <> sDevice Then Continue For
            If Left(ConnId, 1) = "#" AndAlso Left(sDevice, 1) <> "#" Then
                If Connections(lngIdx).Value("State") = Mid(ConnId, 2) Then
                    Return Connections(lngIdx)
                End If
            Else
                If Connections(lngIdx).Id = ConnId Then
                    Return Connections(lngIdx)
                End If
            End If
        Next

        Return Nothing
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

    ''' <summary>
    ''' Matches the numeric value at the start of the stored Id: an Id of "77abc" matches 77. A
    ''' handle of 0 returns Nothing.
    ''' </summary>
    Public Function GetConnection(ByVal sDevice As String, ByVal hDevice As UInteger) As Connection
        On Error GoTo Err_Handler

        Dim lngIdx As Integer

        If Len(sDevice) = 0 OrElse hDevice = 0 Then Return Nothing

        For lngIdx = 1 To UBound(Connections)
            If Connections(lngIdx) Is Nothing Then Continue For
            If Len(Connections(lngIdx).Id) = 0 Then Continue For
            If Connections(lngIdx).Value("Device") <> sDevice Then Continue For
            If Val(Connections(lngIdx).Id & "") = hDevice Then
                Return Connections(lngIdx)
            End If
        Next

        Return Nothing
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ GetConnection")
        Resume Next
    End Function

#End Region

#Region "Thread Functions"
    '---------------------------------------------------------

    Public Sub RaisePoolEvent(ByVal state As Object)
        On Error GoTo Err_Handler

        ' Raises on whichever thread calls this: a pool thread when it was queued, or the caller's
        ' thread when PostConnectionEvent calls it directly.
        Dim c As UCClient.dbPacket = CType(state, UCClient.dbPacket)
        RaiseEvent EquipmentEvent(c)

        Exit Sub

Err_Handler:
        DealError(Err.Description & "  @  RaisePoolEvent")
        Resume Next
    End Sub

    Public Sub RaiseDelayEvent(ByVal state As Object)
        On Error GoTo Err_Handler

        Dim c As UCClient.dbPacket = CType(state, UCClient.dbPacket)

        ' Delay is in milliseconds, as Thread.Sleep expects, and the event is raised only after
        ' the wait.
        Threading.Thread.Sleep(c.Value("Delay"))
        RaiseEvent EquipmentEvent(c)
        Exit Sub

Err_Handler:
        DealError(Err.Description & "  @  RaiseDelayEvent")
        Resume Next
    End Sub

    Public Sub RaiseDelayCommand(ByVal state As Object)
        On Error GoTo Err_Handler

        Dim oUcParam As UCClient.dbPacket = CType(state, UCClient.dbPacket)
        ' Waits the same millisecond Delay, then runs the packet as a connection command.
        Threading.Thread.Sleep(oUcParam.Value("Delay"))
        ConnectionCommand(oUcParam)
        Exit Sub

Err_Handler:
        DealError(Err.Description & "  @  RaiseDelayCommand")
        Resume Next
    End Sub

    ''' <summary>
    ''' Waits three seconds, then posts the collected digits as CalledTel, but only if the
    ''' connection is not yet connected and no more digits arrived meanwhile. If "2", "0" and "1"
    ''' are dialled within three seconds, the first two workers see a longer string and stop, and
    ''' the third posts CalledTel=201.
    ''' </summary>
    Public Sub SendDialedDigit(ByVal state As Object)
        On Error GoTo Err_Handler

        Dim oC As Connection = CType(state, Connection)
        Dim strDigits As String = oC.Value("DialedDigits")
        Dim mrWait As Threading.ManualResetEvent

        If Len(strDigits) = 0 Then Exit Sub
        mrWait = New Threading.ManualResetEvent(False)
        ' This local event is never signalled, so the call is a three-second wait.
        mrWait.WaitOne(3000, False)
        If UCase(oC.Value("Values\State")) = "CONNECTED" Then Exit Sub
        If Len(strDigits) <> Len(oC.Value("DialedDigits")) Then Exit Sub
        PostConnectionEvent(oC.Value("Device"), oC.Id, oC.Value("State"), New dbValues("CalledTel=" & strDigits))

        Exit Sub

Err_Handler:
        DealError(Err.Description & "  @  SendDialedDigit")
        Resume Next
    End Sub

#End Region

#Region "Generic Functions"
    '--------------------------------------------------------

    Protected Function DigitsOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo Err_Handler

        ' Keeps 0-9, * and #. With AllowSpace it also keeps . ( ) + when the next non-blank
        ' character is a digit, plus one space per run of spaces once some output exists. "(201)
        ' 555" gives "(201) 555" with AllowSpace, or "201555" without it.
        DigitsOnly = ""
        While Len(Txt) <> 0
            If InStr("0123456789*#", Left(Txt, 1)) Then DigitsOnly = DigitsOnly & Left(Txt, 1)
            If AllowSpace And InStr(".()+", Left(Txt, 1)) And InStr("0123456789", Left(Trim(Mid(Txt, 2, 10)) & "x", 1)) > 0 Then DigitsOnly = DigitsOnly & Left(Txt, 1)
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & DigitsOnly, 1) <> " " Then DigitsOnly = DigitsOnly & " "
            Txt = Mid(Txt, 2)
        End While
        Exit Function

Err_Handler:
        DealError(Err.Description & "  @  basGlobal.DigitsOnly")
        Resume Next
    End Function

    Protected Function AlphaOnly(ByVal Txt As String, Optional ByVal AllowSpace As Boolean = False) As String
        On Error GoTo Err_Handler

        ' Keeps the letters a to z in either case. With AllowSpace it also keeps one space per run
        ' once some output exists: "Ab1  c" gives "Ab c".
        AlphaOnly = ""
        While Len(Txt) > 0
            If InStr("abcdefghijklmnopqrstuvwxyz", Left(Txt, 1), CompareMethod.Text) Then AlphaOnly = AlphaOnly & Left(Txt, 1)
            If AllowSpace And Left(Txt, 1) = " " And Right(" " & AlphaOnly, 1) <> " " Then AlphaOnly = AlphaOnly & " "
            Txt = Mid(Txt, 2)
        End While
        Exit Function

Err_Handler:
        DealError(Err.Description & "  @  basGlobal.AlphaOnly")
        Resume Next
    End Function

#End Region

#Region "Monitor Wait"
    '---------------------------------------------------

    Public Function MonitorWaitCheck(ByRef sDevice As String, ByRef sClassType As String) As Boolean
        On Error GoTo Err_Handler

        ' Serialises monitor requests. The first call sets MonitorWait and returns False, so the
        ' caller proceeds. While busy, requests are queued as "device,class;" and True tells the
        ' caller to defer. "#Next" pops the next entry into sDevice and sClassType and returns
        ' False; when the queue is empty it clears MonitorWait and returns True. A queue of
        ' "201,EXT;202,DA;" yields 201 with EXT and leaves "202,DA;".
        If sDevice = "#Next" Then
            'OK to do next one
            sDevice = Left(MonitorTodo, InStr(MonitorTodo & ";", ";") - 1)
            MonitorTodo = Mid(MonitorTodo, InStr(MonitorTodo & ";", ";") + 1)
            sClassType = Mid(sDevice, InStr(sDevice & ",", ",") + 1)
            sDevice = Left(sDevice, InStr(sDevice & ",", ",") - 1)
            If Len(sDevice) = 0 Then MonitorWait = False : Return True
        ElseIf MonitorWait Then
            'Already busy so add to the list
            MonitorTodo = MonitorTodo & sDevice & "," & sClassType & ";"
            Return True
        End If

        MonitorWait = True
        Return False
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
        Resume Next
    End Function

    Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean
        On Error GoTo Err_Handler

        ' Same queueing as MonitorWaitCheck, with entries of just "device;" and no class.
        If sDevice = "#Next" Then
            'OK to do next one
            sDevice = Left(SnapshotTodo, InStr(SnapshotTodo & ";", ";") - 1)
            SnapshotTodo = Mid(SnapshotTodo, InStr(SnapshotTodo & ";", ";") + 1)
            If Len(sDevice) = 0 Then SnapshotWait = False : Return True
        ElseIf SnapshotWait Then
            'Already busy so add to the list
            SnapshotTodo = SnapshotTodo & sDevice & ";"
            Return True
        End If

        SnapshotWait = True
        Return False
        Exit Function

Err_Handler:
        DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
        Resume Next
    End Function

#End Region

    ''' <summary>
    ''' Active only at debug level 3 or above. Appends a time-stamped line to one file per device
    ''' under m_DebugDir, deleting the file first once it passes 10,000,000 bytes. Write errors are
    ''' ignored through On Error Resume Next.
    ''' </summary>
    Public Sub DebugOutput(ByVal sDevice As String, ByVal sText As String)
        On Error GoTo Err_Handler

        Dim strFname As String

        If m_Debug < 3 Then Exit Sub
        On Error Resume Next

        ' "/" and "@" become "_", "*" becomes "-", and ":" becomes ".". For example "L201:2"
        ' writes to "DevL201.2.txt".
        strFname = m_DebugDir & "Dev" & Replace(Replace(Replace(sDevice, "/", "_"), "*", "-"), ":", ".") & ".txt"
        strFname = Replace(strFname, "@", "_")
        If IO.File.Exists(strFname) Then
            If FileLen(strFname) > 10000000 Then Kill(strFname)
        End If
        My.Computer.FileSystem.WriteAllText(strFname, Now.ToString() & "  " & sText & vbCrLf, True)

        Exit Sub

Err_Handler:
        DealError(Err.Description & " @ Equipment.DebugOutput")
        Resume Next
    End Sub

    ''' <summary>
    ''' Setting the level also points m_DebugDir at a Log folder beside the application and creates
    ''' it. Failures while creating it are ignored.
    ''' </summary>
    Property DebugMode As Integer Implements UCClient.Interfaces.IEquipment.DebugMode
        Get
            Return m_Debug
        End Get
        Set(ByVal value As Integer)
            m_Debug = value

            m_DebugDir = My.Application.Info.DirectoryPath & "\Log\"
            On Error Resume Next
            If Not My.Computer.FileSystem.DirectoryExists(m_DebugDir) Then MkDir(m_DebugDir)
        End Set
    End Property

End Class
