' Runs a gateway either as a Windows service or, with "-debug", as a plain process that shows a
' debug form and waits on mrQuit. Events from scSession and its monitors are tagged with a Source
' and put on qMaster, and qMaster_NextEvent dispatches them: session state changes, SIP connection
' events for Sip, host configuration updates, and the Initialize/Quit commands. On CONNECTED the
' code checks the license, loads locations and configuration into module globals, publishes the
' SYSTEMPAGE, loads devices and initializes Signalling. The globals are shared state read by the
' other modules, and device forward-state changes are turned into forwarding events. Most methods
' send errors to DealError and resume at the next statement.
Imports UCClient
Imports System.ServiceProcess
Imports Microsoft.Rtc.Signaling
Imports System.Threading

Module UCGateway
  Public CurrPath As String = ""
  ''' <summary>
  ''' Set by the QUIT command; in debug mode Main blocks on it before calling Quit and ending.
  ''' </summary>
  Public mrQuit As New ManualResetEvent(False)

  Public WithEvents scSession As Session
  ''' <summary>
  ''' Session, monitor and host events are funneled through this queue and handled in
  ''' qMaster_NextEvent.
  ''' </summary>
  Public WithEvents qMaster As New EventQueue(False)

  ''' <summary>
  ''' Filled on CONNECTED with only the listed fields; GetDevice locks it, and its Updated event
  ''' drives forwarding notifications.
  ''' </summary>
  Public WithEvents gDevices As Entities = Nothing

  Public gfrmDebug As New frmDebug

  ''' <summary>
  ''' Gates ListAdd, so nothing is shown or logged through it unless the debug form was started.
  ''' </summary>
  Public bDebug As Boolean = False      ' Debug thread started properly
  Public gConfig As New dbPacket
  ''' <summary>
  ''' At 1 or above, ListAdd also appends to UCGateway.log in gLogDir.
  ''' </summary>
  Public gDebug As Integer = 0                'New Debug-setting
  Public gE164 As Boolean                   ' Transform to E164
  Public gI164 As Boolean
  Public gLocations As New dbPacket           ' Location definitions

  Public gTransform1 As String                ' First transform
  Public gTransform2 As String                ' Second transform
  ''' <summary>
  ''' Stays 5 unless the configuration or the Machine\MaxExtLength setting supplies a value.
  ''' </summary>
  Public gMaxExtLength As Integer = 5

  ''' <summary>
  ''' Set only after the license request succeeds; HOST updates are ignored until then.
  ''' </summary>
  Public gLicensed As Boolean = False
  Public gDisableHold As Boolean = False
  Public gNoGroupMissed As Boolean = True
  Public gLogDir As String = ""
  Public gNoForward As Boolean = False


  Sub Main()
    On Error GoTo eh

    ' Only the first argument is checked. "-debug" bypasses the service runtime but still starts
    ' through the dispatcher by enqueuing Initialize, then waits until QUIT sets mrQuit and pauses
    ' two seconds before End.
    If My.Application.CommandLineArgs.Count > 0 Then
      If My.Application.CommandLineArgs(0) = "-debug" Then
        ShowDebug()
        qMaster.EnqueueCommand("Initialize", "")
        mrQuit.WaitOne()
        Quit()
        Threading.Thread.Sleep(2000)
        End
      End If
    End If

    ' Without "-debug", control is handed to the service runtime through BaseService.
    ServiceBase.Run(New BaseService)
    Exit Sub

eh:
    DealError(Err.Description & "  @  Main")
    Resume Next
  End Sub

  ''' <summary>
  ''' The form runs on its own thread; this waits in 10 ms steps until its handle exists, so later
  ''' ListAdd calls can Invoke onto it. bDebug is set before the thread starts.
  ''' </summary>
  Public Sub ShowDebug()
    Dim thShowDebug As New Thread(AddressOf ShowDebugThread)
    bDebug = True
    thShowDebug.Start()
    Do Until gfrmDebug.IsHandleCreated
      Thread.Sleep(10)
    Loop
  End Sub

  Public Sub ShowDebugThread()
    ' Reading Handle creates the window handle on this thread, which is what ShowDebug polls for;
    ' ShowDialog then runs the form's message loop here.
    Dim hWnd As IntPtr = gfrmDebug.Handle
    gfrmDebug.ShowDialog()
  End Sub

  Public Sub Quit()
    On Error GoTo eh
    Exit Sub
eh:
    DealError(Err.Description & "  @  Quit")
    Resume Next
  End Sub

  ' --------------------------------------------------------------------------------
  ' qMaster_NextEvent
  ' Gets events from the session queue and dispatches them
  ' --------------------------------------------------------------------------------

  Private Sub qMaster_NextEvent(pEvent As dbPacket) Handles qMaster.NextEvent
    Dim bChange As Boolean
    On Error GoTo eh

    ' Source is set by scSession_AsyncEvent or scSession_AsyncMonitor. Anything other than
    ' SESSION, CONNECTION or HOST, such as Monitor, is handled by its Command alone.
    Select Case UCase(pEvent.Value("Source").ToString())
      Case "SESSION"
        SessionEvent(pEvent.Value("Category"), pEvent.Value("Command"), pEvent)

      Case "CONNECTION"
        Sip.ConnectionEvent(pEvent)

    Case "HOST"
      If Not gLicensed Then Return
      ' Only a new TcpPort, TlsPort or CertificateId forces the gateway to be reinitialized.
      bChange = False  ' Remember change in connection settings

      If pEvent.hasValue("Values\TcpPort") Then
        bChange = True
      End If

      If pEvent.hasValue("Values\TlsPort") Then
        bChange = True
      End If

      If pEvent.HasValue("Values\CertificateId") Then
        bChange = True
      End If

      ' The new values are merged into gConfig and the globals re-derived. Each takes the
      ' configuration value, else the machine setting, else its current value: with neither
      ' MaxExtLength source present, gMaxExtLength stays 5. I164, E164 and Debug have no setting
      ' fallback.
      gConfig.Merge(pEvent.SubPacket("Values"), False)

      gTransform1 = gConfig.Value("Transform1", GetSetting("Machine\Transform1", gTransform1))
      gTransform2 = gConfig.Value("Transform2", GetSetting("Machine\Transform2", gTransform2))

      gDisableHold = IsTrue(gConfig.Value("DisableHold", GetSetting("Machine\DisableHold", gDisableHold)))
      gNoGroupMissed = IsTrue(gConfig.Value("NoGroupMissed", GetSetting("Machine\NoGroupMissed", gNoGroupMissed)))
      gNoForward = IsTrue(gConfig.Value("NoForward", GetSetting("Machine\NoForward", gNoForward)))
      gMaxExtLength = Val(gConfig.Value("MaxExtLength", GetSetting("Machine\MaxExtLength", gMaxExtLength)))
      gI164 = IsTrue(gConfig.Value("I164"))
      gE164 = IsTrue(gConfig.Value("E164"))

      gDebug = Val(gConfig.Value("Debug"))

      ' Debug is announced only when this update carried it.
      If pEvent.hasValue("Values\Debug") Then
        SendText("Debug: " & gDebug)
      End If

      If bChange Then
        Signalling.InitializeGateway()
      End If

      Case Else
        Select Case UCase(pEvent.Value("Command").ToString())
          Case "INITIALIZE"
            Initialize()

          ' PING is accepted and ignored.
          Case "PING"

          Case "QUIT"
            SendText("Unloading")
            mrQuit.Set()
        End Select

    End Select
    Exit Sub
eh:
    DealError(Err.Description & "  @  qMaster_NextEvent")
    Resume Next
  End Sub

  Public Sub Initialize()

    On Error GoTo eh

    ' Command-line arguments override the loaded settings: each "-name=value" is stored under its
    ' name with every dash removed, so "-Server=host1" sets Server to "host1", and "-debug" sets
    ' debug to an empty value.
    LoadSettings("")

    For Each sEntry As String In My.Application.CommandLineArgs
      xMachineSettings.Value(Replace(Left(sEntry, InStr(sEntry & "=", "=") - 1), "-", "")) = Mid(sEntry, InStr(sEntry & "=", "=") + 1)
    Next

    CurrPath = My.Application.Info.DirectoryPath & "\"
    ' The log directory is created before the session starts, so ListAdd's file writes have a
    ' place to go.
    gLogDir = CurrPath & "Log\"
    System.IO.Directory.CreateDirectory(CurrPath & "\Log")
    scSession = New Session

    ' The server comes from Machine\Server, with a fixed broadcast address as the default when
    ' unset.
    scSession.AutoConnectService(GetSetting("Machine\Server", "255.255.255.255"), "UCGateway", "SVC", "")
    Exit Sub
eh:
    DealError(Err.Description & "  @  Initialize")
    Resume Next
  End Sub

  Private Sub scSession_AsyncEvent(sEventCategory As String, sEventName As String, xPacket As dbPacket) Handles scSession.AsyncEvent
    On Error GoTo eh

    If xPacket Is Nothing Then Return

    ' Unnamed events are treated as host configuration updates; named ones become session commands
    ' such as CONNECTED.
    If Len(sEventName) = 0 Then
      xPacket.Value("Source") = "Host"

    Else
      xPacket.Value("Source") = "Session"
      xPacket.Value("Command") = sEventName
    End If
    xPacket.Value("Category") = sEventCategory
    qMaster.EnqueuePacket(xPacket)
    Exit Sub
eh:
    DealError(Err.Description & "  @  scSession_AsyncEvent")
    Resume Next
  End Sub

  Private Sub scSession_AsyncMonitor(sMonitorId As String, sEventName As String, xPacket As dbPacket) Handles scSession.AsyncMonitor

    On Error GoTo eh

    If xPacket Is Nothing Then Return

    ' Monitor ids beginning "OCG-" go to Sip.ConnectionEvent; gDevices_Updated builds its
    ' monitorCrossRefID the same way, as "OCG-" plus the short name.
    If Left(sMonitorId, 4) = "OCG-" Then
      ' Looks like we have a SIP connection monitor
      xPacket.Value("Source") = "Connection"

    Else
      xPacket.Value("Source") = "Monitor"
    End If

    xPacket.Value("MonitorId") = sMonitorId
    xPacket.Value("Command") = sEventName
    qMaster.EnqueuePacket(xPacket)
    Exit Sub
eh:
    DealError(Err.Description & "  @  scSession_AsyncMonitor")
    Resume Next
  End Sub

  Private Sub SessionEvent(sEventCategory As String, sCmd As String, xPacket As dbPacket)
    Dim reply As dbResult
    On Error GoTo eh
    Select Case sCmd

      Case "CONNECTED"
        ' If no license is granted, the page is marked NOLICENSE and the method returns, so
        ' gLicensed stays False and no devices are loaded.
        reply = scSession.dbCommand("SESSION", "RequestResource", New dbPacket("Packet", "Resource=OCS"))
        If Not reply.Success Then
          SendText("No license found")
          scSession.dbSet("SYSTEMPAGE", New dbFilter("Id", "OCS"), New dbValues("State=NOLICENSE"))
          Return
        End If
      gLicensed = True

      SendText("Loading configuration")
        ' Configuration is the first SYSTEMPAGE entity with Id OCS, read with the same fallbacks
        ' as the HOST branch.
        reply = scSession.dbCommand("SESSION", "GetLocations", Nothing)
        gLocations = reply.Packet.SubPacket("Locations")

        reply = scSession.dbGet("SYSTEMPAGE", New dbFilter("Id", "OCS"))
        gConfig = reply.FirstEntity

        gTransform1 = gConfig.Value("Transform1", GetSetting("Machine\Transform1", gTransform1))
        gTransform2 = gConfig.Value("Transform2", GetSetting("Machine\Transform2", gTransform2))
        gMaxExtLength = Val(gConfig.Value("MaxExtLength", GetSetting("Machine\MaxExtLength", gMaxExtLength)))

        gDisableHold = IsTrue(gConfig.Value("DisableHold", GetSetting("Machine\DisableHold", gDisableHold)))
        gNoGroupMissed = IsTrue(gConfig.Value("NoGroupMissed", GetSetting("Machine\NoGroupMissed", gNoGroupMissed)))
      gNoForward = IsTrue(gConfig.Value("NoForward", GetSetting("Machine\NoForward", gNoForward)))


      gE164 = IsTrue(gConfig.Value("E164"))
        gI164 = IsTrue(gConfig.Value("I164"))
        gDebug = Val(gConfig.Value("Debug"))

        ListAdd("Hosting service")
        ListAdd("Debug: " & gLogDir)
        ListAdd("Disable hold:" & gDisableHold)
        ListAdd("No group missed calls:" & gNoGroupMissed)

      ' The page is hosted and marked ONLINE. Devices are loaded before the gateway is
      ' initialized; until then GetDevice would lock on Nothing and fail.
      scSession.dbHost("SYSTEMPAGE", "OCS-HOST", New dbHosts("OCS"))
      scSession.dbSet("SYSTEMPAGE", New dbFilter("Id", "OCS"), New dbValues("State=ONLINE"))

      SendText("Loading devices")
      gDevices = scSession.dbGetEntities("DEVICE", Nothing, New dbFields("Id,ShortName,Name,ForwardState,Equipment\LocationAreaId"), True)
      Signalling.InitializeGateway()

      ' Both disconnection and a failed connection uninitialize the gateway; gLicensed is not
      ' reset.
      Case "DISCONNECTED"
        Signalling.UninitializeGateway()

      Case "CONNECTIONFAILED"
        Signalling.UninitializeGateway()
    End Select
    Exit Sub
eh:
    DealError(Err.Description & "  @  SessionEvent")
    Resume Next
  End Sub


  Public Function GetTel(xPacket As dbPacket, sTelName As String, Optional bAllowPlus As Boolean = True) As String
    On Error GoTo eh

    Return GetTel(xPacket.Value(sTelName), bAllowPlus)
    Exit Function
eh:
    DealError(Err.Description & "  @  Sip.GetTel")
    Resume Next
  End Function

  Public Function GetTel(sTel As String, Optional bAllowPlus As Boolean = True) As String
    On Error GoTo eh

    ' Without plus signs, the number is cut at the first ";", every "+" is removed, and "Orig"
    ' plus the number without "tel:" is looked up in Sip.xDeviceContext, keeping the stripped
    ' value if absent. "tel:+4912;x=y" becomes "tel:4912", then "4912" if no Orig4912 entry
    ' exists.
    If Not bAllowPlus Then
      sTel = Replace(Left(sTel, InStr(sTel & ";", ";") - 1), "+", "")
      sTel = Sip.xDeviceContext.Value("Orig" & Replace(sTel, "tel:", ""), sTel)
    End If

    ' The "tel:" prefix is removed case-insensitively.
    If UCase(Left(sTel, 4)) = "TEL:" Then Return Mid(sTel, 5)
    Return sTel
    Exit Function
eh:
    DealError(Err.Description & "  @  Sip.GetTel2")
    Resume Next
  End Function


  Public Function GetConnection(xPacket As dbPacket, sName As String) As String
    On Error GoTo eh

    ' Reads the callId field under the given name.
    Return GetConnection(xPacket.Value(sName & "\callId"))
    Exit Function
eh:
    DealError(Err.Description & "  @  Sip.GetConnection")
    Resume Next
  End Function

  Public Function GetConnection(sConn As String) As String
    On Error GoTo eh

    ' Returns the text before the first ";", or the whole string if there is none: "abc;tag=1"
    ' gives "abc".
    Return Left(sConn, InStr(sConn & ";", ";") - 1)
    Exit Function
eh:
    DealError(Err.Description & "  @  Sip.GetConnection2")
    Resume Next
  End Function

  ''' <summary>
  ''' Calls from other threads are re-invoked on the form's thread with bLogged True, so those
  ''' entries reach the list but skip the log file write.
  ''' </summary>
  Public sub ListAdd(sText as string, optional lst as ListBox=Nothing, optional bLogged as boolean=False)
    On Error GoTo eh
    If Not bDebug Then Exit Sub

    If gfrmDebug.InvokeRequired Then
      gfrmDebug.Invoke(New Delegate_ListAdd(AddressOf ListAdd), sText, lst, True)
    Else
      ' Entries go to lstSip unless another list is given.
      If lst Is Nothing Then lst = gfrmDebug.lstSip
      If gDebug >= 1 And Not bLogged Then My.Computer.FileSystem.WriteAllText(gLogDir & "UCGateway.log", Now & vbTab & sText & vbCrLf, True)

      WriteLog(sText)

      lst.Items.Add(Now & "  " & sText)
    End If
    Exit Sub
eh:
    DealError(Err.Description & "  @  ListAdd")
    Resume Next
  End sub

  ''' <summary>
  ''' Also shown on the SYSTEMPAGE Text field, so it needs scSession to exist; before Initialize the
  ''' failure goes to DealError.
  ''' </summary>
  Public Sub SendText(sText As String)
    Dim Vals As New dbValues
    On Error GoTo eh

    Vals.Value("Text") = sText
    scSession.dbSet("SYSTEMPAGE", New dbFilter("Id", "OCS"), Vals)

    ListAdd(sText)
    Exit Sub
eh:
    DealError(Err.Description & "  @  SendText")
    Resume Next
  End Sub

  Public Sub WriteLog(sText As String)
    Exit Sub
    On Error Resume Next

    If System.IO.File.Exists("c:\ucma.log") AndAlso FileLen("c:\ucma.log") > 1000000 Then
      Kill("c:\ucma.log")
    End If
    Dim sw As New System.IO.StreamWriter("c:\ucma.log", True)
    sw.WriteLine(Now & "  " & sText)
    sw.Close()
    sText = sText
  End Sub

  ''' <summary>
  ''' Devices are looked up by ShortName under a lock on the shared collection.
  ''' </summary>
  Public Function GetDevice(sDevice As String) As Entity
    On Error GoTo eh

    SyncLock gDevices
      Return gDevices("ShortName", sDevice)
    End SyncLock
    Exit Function
eh:
    DealError(Err.Description & "  @  GetDevice")
    Resume Next
  End Function

  Private Sub gDevices_Removed(sEntityId As String) Handles gDevices.Removed
    On Error GoTo eh
    ListAdd("gDevices_Removed")
    Exit Sub
eh:
    DealError(Err.Description & "  @  gDevices_Removed")
    Resume Next
  End Sub

  Private Sub gDevices_Updated(sEntityId As String, _Entity As Entity, sChanges As String) Handles gDevices.Updated
    Dim sname As String, sFwd As String
    On Error GoTo eh

    sname = _Entity.Value("ShortName")

    ' A nonzero position from the case-insensitive search counts as True, so any change list
    ' mentioning ForwardState qualifies.
    If InStr(sChanges, "ForwardState", CompareMethod.Text) Then

      sFwd = _Entity.Value("ForwardState")

      ' An empty state or "OFF" reports forwarding off; any other value is taken as the target and
      ' sent as forwardTo through Sip.GetDeviceContext.
      If Len(sFwd) = 0 Or (sFwd) = "OFF" Then

        Signalling.RaiseAsyncEvent(sname, UCClient.UCDatabase.StringToPacket( _
                          "<ForwardingEvent xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'>" & _
                          "<monitorCrossRefID>OCG-" & sname & "</monitorCrossRefID>" & _
                          "<device>" & _
                          "<deviceIdentifier>" & Sip.GetDeviceContext(sname) & "</deviceIdentifier>" & _
                          "</device>" & _
                          "<forwardingType>forwardImmediate</forwardingType>" & _
                          "<forwardStatus>false</forwardStatus>" & _
                          "</ForwardingEvent>"))
      Else

        Signalling.RaiseAsyncEvent(sname, UCClient.UCDatabase.StringToPacket( _
                                  "<ForwardingEvent xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'>" & _
                                  "<monitorCrossRefID>OCG-" & sname & "</monitorCrossRefID>" & _
                                  "<device>" & _
                                  "<deviceIdentifier>" & Sip.GetDeviceContext(sname) & "</deviceIdentifier>" & _
                                  "</device>" & _
                                  "<forwardingType>forwardImmediate</forwardingType>" & _
                                  "<forwardStatus>true</forwardStatus>" & _
                                  "<forwardTo>" & Sip.GetDeviceContext(sFwd) & "</forwardTo>" & _
                                  "</ForwardingEvent>"))

      End If
    End If

    Exit Sub
eh:
    DealError(Err.Description & "  @  gDevices_Updated")
    Resume Next
  End Sub

  ''' <summary>
  ''' Searches the local machine store read-only. It returns the first certificate whose serial
  ''' number matches the id, ignoring case, or, when the id is empty, the first with a private key
  ''' whose subject contains the local host name. It returns Nothing if none match and closes the
  ''' store on both paths.
  ''' </summary>
  Public Function GetLocalCertificate(sCertificateId As String) As System.Security.Cryptography.X509Certificates.X509Certificate2
    On Error GoTo eh

    Dim x509Store As New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreLocation.LocalMachine)
    x509Store.Open(System.Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)
    Dim x509CertificateCollection As System.Security.Cryptography.X509Certificates.X509Certificate2Collection = x509Store.Certificates
    Dim x509Certificate As System.Security.Cryptography.X509Certificates.X509Certificate2 = Nothing

    sCertificateId = UCase(sCertificateId)
    ListAdd("Dns: " & LCase(System.Net.Dns.GetHostEntry("localhost").HostName))

    Dim y As System.Security.Cryptography.X509Certificates.X509Certificate2
    For Each y In x509CertificateCollection
      ListAdd("Checking: " & y.SubjectName.Name)
      If (UCase(y.SerialNumber.ToString()) = sCertificateId) Or _
         (Len(sCertificateId) = 0 And LCase(y.SubjectName.Name).Contains(LCase(System.Net.Dns.GetHostEntry("localhost").HostName)) And y.HasPrivateKey) Then
        SendText("Using certificate: " & y.SubjectName.Name)
        ListAdd("Certificate: " & y.SubjectName.Name)
        x509Store.Close()
        Return y
      End If
    Next
    x509Store.Close()
    Return x509Certificate
    Exit Function
eh:
    DealError(Err.Description & "  @  GetLocalCertificate")
    Resume Next
  End Function

  ''' <summary>
  ''' Matches ListAdd's signature so it can be marshalled through Invoke.
  ''' </summary>
  Public Delegate Sub Delegate_ListAdd(sText As String, lst As ListBox, bLogged As boolean)
End Module
