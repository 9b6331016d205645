' Runs a directory service that connects to a server session, keeps one DirectoryHost for each
' address book the server lists, and answers host requests by searching those hosts. Session and
' monitor callbacks tag each incoming packet with a Source and push it onto qMaster. The queue's
' NextEvent handler then dispatches it to SessionEvent, HostEvent or MonitorEvent. The Directories
' dictionary is shared with a periodic timer that reloads hosts whose Loaded flag is False.
' Initialize must run before any other handler because it creates the session and the timer; in
' debug mode Main queues it and then blocks on mrQuit until a QUIT command arrives.
Imports UCClient
Imports System.Threading
Imports System.ServiceProcess

Module UCDirectory
    Public gfrmDebug As frmDebug = Nothing
    Public WithEvents scSession As Session
    ''' <summary>
    ''' Every session and monitor packet passes through this queue, and its NextEvent handler does
    ''' all dispatching.
    ''' </summary>
    Public WithEvents qMaster As New EventQueue(False)
    ''' <summary>
    ''' Keyed by directory Id. Writers take SyncLock Directories, and a DISCONNECTED event replaces
    ''' the whole dictionary.
    ''' </summary>
    Public Directories As New Generic.Dictionary(Of String, DirectoryHost)
    Public CurrPath As String = ""
    Public WithEvents Timer30 As Threading.Timer
    ''' <summary>
    ''' Holds 0 or 1. Timer30_Timer sets it with Interlocked so that a new tick is skipped while an
    ''' earlier one is still reloading hosts.
    ''' </summary>
    Private mTimerBusy As Integer = 0
    Public mrQuit As New Threading.ManualResetEvent(False)
    Sub Main()
        ' Every routine here follows one pattern: an error jumps to derr, is reported through
        ' DealError with the routine's name, and Resume Next continues with the statement after
        ' the failing one.
        On Error GoTo derr

        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  Main")
        Resume Next
lSkipErr:


        ' With -debug as the first argument, the debug form opens on its own thread and the
        ' process runs until QUIT. Otherwise ServiceBase.Run hands the process to the service
        ' control manager and blocks until the service stops.
        If My.Application.CommandLineArgs.Count > 0 AndAlso My.Application.CommandLineArgs(0) = "-debug" Then
            ShowDebug()
            qMaster.EnqueueCommand("Initialize", "")
            ' Quit already sleeps 2 seconds after unloading the hosts. This adds a further pause,
            ' and then End terminates the process.
            mrQuit.WaitOne()
            Quit()
            Threading.Thread.Sleep(2000)
            End
            Return

        End If


        ServiceBase.Run(New BaseService())

    End Sub

    Public Sub ShowDebug()
        Dim th As New System.Threading.Thread(AddressOf ShowDebugThread)
        th.Start()
    End Sub
    ''' <summary>
    ''' ShowDialog blocks until the form closes, so it runs on its own thread to keep Main free to
    ''' wait on mrQuit.
    ''' </summary>
    Public Sub ShowDebugThread()
        gfrmDebug = New frmDebug
        gfrmDebug.ShowDialog()
    End Sub
    Public Sub Quit()
        On Error GoTo derr

        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  Quit")
        Resume Next
lSkipErr:

        Dim hst As DirectoryHost
        For Each hst In Directories.Values
            hst.Unload()
        Next
        Threading.Thread.Sleep(2000)


    End Sub


    Private Sub qMaster_NextEvent(pEvent As UCClient.dbPacket) Handles qMaster.NextEvent
		On Error GoTo derr

        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  qMaster_NextEvent")
        Resume Next
lSkipErr:
		

        ' Source is set by scSession_AsyncEvent ("Host" or "Session") or by scSession_AsyncMonitor
        ' ("Monitor"). A packet with any other Source is routed only by its Command.
        Select Case UCase(pEvent.Value("Source"))
            Case "SESSION"
                SessionEvent(pEvent.Value("Category"), pEvent.Value("Command"), pEvent)

            Case "HOST"
                Dim rslt As dbResult = HostEvent(pEvent.Value("Category"), pEvent.Value("Command"), pEvent)
                If rslt IsNot Nothing Then
                    ' A host reply goes back tagged with the request's HostRequestId, except for
                    ' SET, CREATE and DELETE, whose result is not sent.
                    Select Case UCase(pEvent.Value("Command"))
                        Case "SET", "CREATE", "DELETE"

                        Case Else
                            scSession.Send(rslt, pEvent.Value("HostRequestId"), pEvent.Value("Command"))
                    End Select
                End If

            Case "MONITOR"
                MonitorEvent(pEvent.Value("MonitorId"), pEvent.Value("Command"), pEvent)

            Case Else
                Select Case UCase(pEvent.Value("Command"))
                    Case "INITIALIZE"
                        Initialize()


                    Case "PING"

                    Case "QUIT"
                        mrQuit.Set()
                End Select

        End Select
    End Sub

    Public Sub Initialize()
        On Error GoTo derr

        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  Initialize")
        Resume Next
lSkipErr:


        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve


        LoadSettings("")

        'Settings can be overridden on the command line
        For Each par As String In My.Application.CommandLineArgs
            ' Each argument of the form -Name=Value sets machine setting Name. All dashes are
            ' removed from the name, and the text after the first '=' becomes the value. For
            ' example, -Port=21100 sets Port to 21100, while -debug, which has no '=', sets debug
            ' to an empty string.
            xMachineSettings.Value(Replace(Left(par, InStr(par & "=", "=") - 1), "-", "")) = Mid(par, InStr(par & "=", "=") + 1)
        Next

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12

        CurrPath = My.Application.Info.DirectoryPath & "\"

        scSession = New Session()
        Dim port As Integer = Val(GetSetting("Machine\Port", "21050"))

        scSession.AutoConnectService(GetSetting("Machine\Server", "255.255.255.255") & ":" & port, "UC Directory", "SVC", "")

        'Check host status periodically
        Dim interval As Integer = Val(GetSetting("Machine\RetryTimer", "60000"))
        ' The first tick fires after RetryTimer milliseconds (60000 by default), and later ticks
        ' repeat at the same interval.
        Timer30 = New Threading.Timer(AddressOf Timer30_Timer, Nothing, interval, interval)

    End Sub

    Public Sub Timer30_Timer(state As Object)
        On Error GoTo derr

        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  Timer30_Timer")
        Resume Next
lSkipErr:

        ' CompareExchange atomically moves mTimerBusy from 0 to 1. If a previous tick still holds
        ' it, this tick returns at once, so reload passes never overlap.
        If Interlocked.CompareExchange(mTimerBusy, 1, 0) <> 0 Then Return
        Dim hst As DirectoryHost
        Dim hosts As Generic.List(Of DirectoryHost)
        SyncLock Directories
            ' The loop works on a copy taken under the lock, so DirectoryUpdate, DirectoryRemove
            ' and DISCONNECTED can change the dictionary while hosts are being reloaded.
            hosts = New Generic.List(Of DirectoryHost)(Directories.Values)
        End SyncLock
        For Each hst In hosts
            If hst Is Nothing Then

            ElseIf hst.Loaded = False Then
                ' A host that is not loaded is unloaded, given 3 seconds, and loaded again. Loaded
                ' hosts are left alone.
                hst.Unload()

                Thread.Sleep(3000) '3 Seconds

                hst.Load()
            End If
        Next
        ' Errors inside the loop resume rather than exit, so this reset is still reached and the
        ' next tick can run.
        Interlocked.Exchange(mTimerBusy, 0)
    End Sub



    Private Sub scSession_AsyncEvent(sEventCategory As String, sEventName As String, xPacket As UCClient.dbPacket) Handles scSession.AsyncEvent
        On Error GoTo derr


        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  scSession_AsyncEvent")
        Resume Next
lSkipErr:


        ' An empty event name marks a host request. A named event is a session event, and its name
        ' becomes the Command. The tagged packet itself is what gets queued.
        If xPacket Is Nothing Then
            Return
        ElseIf Len(sEventName) = 0 Then
            xPacket.Value("Source") = "Host"

        Else
            xPacket.Value("Source") = "Session"
            xPacket.Value("Command") = sEventName

        End If
        xPacket.Value("Category") = sEventCategory

        qMaster.EnqueuePacket(xPacket)

    End Sub

    Private Sub scSession_AsyncMonitor(sMonitorId As String, sEventName As String, xPacket As UCClient.dbPacket) Handles scSession.AsyncMonitor
        On Error GoTo derr


        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  scSession_AsyncMonitor")
        Resume Next
lSkipErr:


        If xPacket Is Nothing Then
            Return
        Else

            ' The monitor Id and event name travel in the packet so that qMaster_NextEvent can
            ' pass them to MonitorEvent.
            xPacket.Value("Source") = "Monitor"
            xPacket.Value("MonitorId") = sMonitorId
            xPacket.Value("Command") = sEventName

        End If

        qMaster.EnqueuePacket(xPacket)
    End Sub


    Private Sub SessionEvent(sEventCategory As String, sCmd As String, xPacket As UCClient.dbPacket)
        On Error GoTo derr

        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  SessionEvent")
        Resume Next
lSkipErr:

        Dim filt As New dbFilter
        Select Case sCmd
            Case "CONNECTED"
                Dim AppName As String = UCase(FileEnd(System.Windows.Forms.Application.ExecutablePath))
                AppName = Left(AppName, InStr(AppName & ".", ".") - 1)

                Dim DirId As String
                ' DirId is the text after "-id=" on the command line, matched case-insensitively,
                ' up to the next space. For example, "-debug -id=12 -x" gives "12". With no
                ' "-id=", InStr finds the appended copy at the end, Mid returns an empty string,
                ' and no Id filter is added.
                DirId = Mid(Command, InStr(Command & "-id=", "-id=", CompareMethod.Text) + 4)
                DirId = Left(DirId, InStr(DirId & " ", " ") - 1)

                If Len(DirId) > 0 Then
                    filt.Add("Id", DirId)
                End If

                ' Opens a Dirlist monitor on ADDRESSBOOK. Its initial rows create or update hosts,
                ' and later changes arrive as monitor events handled by MonitorEvent. If the
                ' request fails, the session is disconnected.
                Dim resp As dbResult = scSession.dbMonitor("ADDRESSBOOK", "Dirlist", filt, Nothing, Nothing, New dbOptions("SendValues"))
                If resp.Success = False Then
                    scSession.Disconnect()
                Else
                    For Each Entity As dbRow In resp.Rows("Entities")
                        DirectoryUpdate(Entity)
                    Next
                End If

            Case "DISCONNECTED"
                ' A fresh dictionary is assigned and the old hosts are unloaded. The next
                ' CONNECTED event rebuilds it from the Dirlist rows.
                Dim oldDirs As Generic.Dictionary(Of String, DirectoryHost) = Directories
                ' The reference is swapped under the old dictionary's lock, so the timer copies
                ' either the old set or the new one. Unloading then happens outside the lock.
                SyncLock oldDirs
                    Directories = New Generic.Dictionary(Of String, DirectoryHost)
                End SyncLock
                For Each oldHst As DirectoryHost In oldDirs.Values
                    If oldHst IsNot Nothing Then
                        oldHst.Unload()
                    End If
                Next

        End Select
    End Sub

    Private Function HostEvent(sEventCategory As String, sCmd As String, xPacket As UCClient.dbPacket) As UCClient.dbResult
        On Error GoTo derr

        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  HostEvent")
        Resume Next
lSkipErr:


        Dim host As DirectoryHost = Nothing
        Dim rslt As dbResult = Nothing
        If xPacket Is Nothing Then
            Return Nothing
        End If

        ' An unknown Id raises an error in the dictionary lookup. Resume Next then reaches the
        ' Nothing check with host still Nothing, so the request gets NOTHOSTED. A non-ADDRESSBOOK
        ' entity gets WRONGTYPE.
        Select Case UCase(xPacket.Value("Entity"))
            Case "ADDRESSBOOK"
                host = Directories(xPacket.Value("Id"))
                If host Is Nothing Then
                    Return New dbResult("FAILURE", "NOTHOSTED")
                End If
            Case Else
                Return New dbResult("FAILURE", "WRONGTYPE")
        End Select

        Select Case UCase(xPacket.Value("Command"))
            Case "SEARCH"
                ' The request's filter is capped at 25 rows and CountryCode is forced to "fr". The
                ' result goes back to qMaster_NextEvent, which sends it to the requester.
                Dim pkt As dbPacket = xPacket.SubPacket("SearchFilter", True)
                pkt.Value("MaxRows") = 25
                pkt.Value("CountryCode") = "fr"
                rslt = host.Search(pkt)
                If gfrmDebug IsNot Nothing Then
                    gfrmDebug.AddSearch(pkt, rslt)
                End If
                Return rslt

            Case "SEARCHTEL"
                If Len(xPacket.Value("ContactId")) = 0 Then
                    ' No sense in searching without an associated contact
                    Return Nothing
                End If
                ' Looks up Tel with at most 3 rows. If the first entity has an Id, a Contact Set
                ' packet links it to ContactId, carrying ForeignId, DirectoryId, the display name
                ' and ClassType CF. Returning Nothing means the requester gets no reply.
                Dim pktFilt As dbPacket
                pktFilt = New dbPacket("Filter")
                pktFilt.Value("Telephone") = xPacket.Value("Tel")

                pktFilt.Value("MaxRows") = 3
                pktFilt.Value("CountryCode") = "fr"
                rslt = host.Search(pktFilt)
                If gfrmDebug IsNot Nothing Then
                    gfrmDebug.AddSearch(pktFilt, rslt)
                End If

                If rslt.Success AndAlso Len(rslt.FirstEntity.Id) > 0 Then
                    Dim pktSet As dbPacket = UCDatabase.StringToPacket("<Packet><Command>Set</Command><Entity>Contact</Entity></Packet>")
                    pktSet.Value("Id") = xPacket.Value("ContactId")
                    pktSet.Value("Values\ForeignId") = rslt.FirstEntity.Id
                    pktSet.Value("Values\DirectoryId") = xPacket.Value("Id")
                    pktSet.Value("Values\Name") = GetDisplayName(rslt.FirstEntity)
                    pktSet.Value("Values\ClassType") = "CF"
                    scSession.Send(pktSet)

                End If
                Return Nothing

            Case "SET"

            Case "CREATE"
                Return rslt

            Case Else
                MsgBox(xPacket.DebugOutput(""))

        End Select
        Return rslt
    End Function

    Private Function GetDisplayName(xContact As UCClient.dbPacket) As String
        On Error GoTo derr

        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  UCDirectory.GetDisplayName")
        Resume Next
lSkipErr:
        Dim sNom As String = xContact.Value("ContactName")
        Dim sTitre As String = xContact.Value("CompanyName")


        ' Example: ContactName "A" with CompanyName "B" gives "A, B". Only a company gives "B",
        ' and both empty give an empty string.
        If Len(sNom) > 0 And Len(sTitre) > 0 Then
            GetDisplayName = sNom & ", " & sTitre

        ElseIf Len(sNom) > 0 Then
            GetDisplayName = sNom

        Else
            GetDisplayName = sTitre

        End If


    End Function

	Public Function CurrentDomain_AssemblyResolve(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly
        On Error Resume Next
		Dim ast As String

		' The simple name is the text before the first comma of the full name, so "X,
		' Culture=neutral" loads X.dll from the application directory. If the load fails, On Error
		' Resume Next passes over the Return and the function returns Nothing.
		ast = Mid(args.Name, 1, InStr(args.Name & ",", ",", CompareMethod.Text) - 1)
        Return [System].Reflection.Assembly.LoadFile(My.Application.Info.DirectoryPath & "\" & ast & ".dll")

	End Function

    Private Sub MonitorEvent(sMonitorId As String, sEventName As String, xPacket As UCClient.dbPacket)
        On Error GoTo derr

        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  MonitorEvent")
        Resume Next
lSkipErr:

        Select Case sMonitorId
            Case "Dirlist"
                Select Case sEventName
                    ' ADD and UPDATE both pass the Values subpacket to DirectoryUpdate, which
                    ' creates or refreshes the host. REMOVE passes only the packet's Id.
                    Case "ADD"
                        DirectoryUpdate(xPacket.SubPacket("Values", False))
                    Case "UPDATE"
                        DirectoryUpdate(xPacket.SubPacket("Values", False))
                    Case "REMOVE"
                        DirectoryRemove(xPacket.Value("Id"))
                End Select
        End Select

    End Sub

    Private Sub DirectoryUpdate(Packet As dbPacket)
        On Error GoTo derr

        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  EquipmentChange")
        Resume Next
lSkipErr:

        Dim bTypeChange As Boolean = False
        Dim hst As DirectoryHost
        If Directories.ContainsKey(Packet.Id) Then
            hst = Directories(Packet.Id)
            ' Type is compared before the merge because the merge would overwrite the old value.
            ' Only a Type change re-runs Initalize; other changes just update the merged Config.
            If hst.Config.Value("Type") <> Packet.Value("Type") Then
                bTypeChange = True
                'Type change requires re-initialization
            End If

            hst.Config.Merge(Packet, False)

            If bTypeChange Then
                hst.Initalize(Packet)
            End If

        Else
            hst = New DirectoryHost

            ' For a new Id, dbHost is called for ADDRESSBOOK with that Id and the entity's State
            ' is set to LOADING. Only then is the host stored under Packet.Id and initialized.
            scSession.dbHost("ADDRESSBOOK", "", New dbHosts(Packet.Value("Id") & "="), Nothing, "Ignore")
            scSession.dbSet("ADDRESSBOOK", New dbFilter("Id", Packet.Value("Id")), New dbValues("State=LOADING"))
            SyncLock Directories
                Directories.Add(Packet.Id, hst)
            End SyncLock
            hst.Initalize(Packet)

        End If

    End Sub
    Private Sub DirectoryRemove(sId As String)
        On Error GoTo derr

        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  EquipmentRemove")
        Resume Next
lSkipErr:


        ' An unknown Id does nothing. The host is removed from the dictionary under the lock
        ' before Unload, so later timer copies no longer include it.
        If Directories.ContainsKey(sId) Then
            Dim DirectoryHost As DirectoryHost = Directories(sId)

            SyncLock Directories
                Directories.Remove(sId)
            End SyncLock
            If DirectoryHost IsNot Nothing Then
                DirectoryHost.Unload()
            End If

        End If

    End Sub

End Module
