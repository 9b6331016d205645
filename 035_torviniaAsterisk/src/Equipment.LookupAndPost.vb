' Maps telephony channel names, trunk addresses and phone numbers onto configured devices and
' addresses, and publishes equipment and device events to listeners. Session events drive login
' and disconnect handling and report through the Post helpers. The information, error and state
' helpers each wrap their text in a dbPacket and pass it to PostEquipmentEvent. That method, like
' PostDeviceEvent, stamps a rolling EventNo and queues RaisePoolEvent on the thread pool.
' Peer-channel lookups share the Channels collection, lock it while reading, and cache a resolved
' OtherId back onto the channel.
Imports UCClient
Imports System.Threading
Imports System.Reflection
Imports System.Collections.Generic

Partial Public Class Equipment
    Implements UCClient.Interfaces.IEquipment


    ''' <summary>
    ''' Event names are compared upper-cased. A CONNECTED session at once sends a Login command
    ''' built from m_User and m_Password. A failed or lost connection disconnects and reports both
    ''' an information text and the DISCONNECTED state.
    ''' </summary>
    Private Sub m_Session_AsyncEvent(ByVal sEventCategory As String, ByVal sEvent As String, ByVal xPacket As dbPacket) Handles m_Session.AsyncEvent
        ' Every method here uses this pattern: GoTo Begin skips the handler on entry, and a
        ' runtime error is logged through DealError before execution resumes at the statement
        ' after the one that failed.
        On Error GoTo ErrorHandler
        GoTo Begin
ErrorHandler:
        DealError(Err.Description + " @ m_Session_AsyncEvent")
        Resume Next
Begin:
        Dim x As New dbPacket
        If m_Debug Then
        End If
        Select Case UCase(sEvent)
            Case "CONNECTED"
                PostEquipmentInformation("Session connected")
                SendCommand("Login", "Login", "UserName: " + m_User, "Secret: " + m_Password)
            Case "CONNECTIONFAILED", "DISCONNECTED"
                Disconnect()
                PostEquipmentInformation("Disconnected")
                PostEquipmentState("DISCONNECTED")
        End Select
    End Sub

    Public Function GetTel(ByVal sTel As String, ByVal bRemoveTrunk As Boolean) As String
        On Error GoTo ErrorHandler
        GoTo Begin
ErrorHandler:
        DealError(Err.Description + " @ GetTel")
        Resume Next
Begin:
        ' If AlphaOnly extracts any text from the number, the whole number is blanked, so an empty
        ' result follows.
        If Len(AlphaOnly(sTel, False)) > 0 Then
            sTel = ""
        End If

        ' Strips the configured trunk prefix once, so with m_Trunk "9", "90123" becomes "0123"; an
        ' empty m_Trunk leaves the number untouched.
        If Len(m_Trunk) > 0 Then
            If Left(sTel, Len(m_Trunk)) = m_Trunk Then
                sTel = Mid(sTel, Len(m_Trunk) + 1)
            End If
        End If


        ' A result with no digits is reported as empty rather than returned as-is.
        If Len(DigitsOnly(sTel, False)) = 0 Then
            Return ""
        End If
        Return sTel
    End Function

    Public Function GetDevice(ByVal sChannel As String, ByRef sAddress As String, ByVal SupportTrunk As Boolean) As String
        On Error GoTo ErrorHandler
        GoTo Begin
ErrorHandler:
        DealError(Err.Description + " @ GetDevice")
        Resume Next
Begin:
        Dim bTrunk As Boolean = UCase(Left(sChannel, 6)) = "MISDN/"
        If UCase(Left(sChannel, 6)) = "DAHDI/" Then
            bTrunk = True
        End If
        If UCase(Left(sChannel, 5)) = "IAX2/" Then
            bTrunk = True
        End If
        If UCase(Left(sChannel, 4)) = "SIP/" Then
            bTrunk = False
        End If
        Dim sId As String = ""

        ' Drops the technology prefix up to the first slash and upper-cases the rest; a name
        ' without a slash is kept whole.
        sChannel = UCase(Mid(sChannel, InStr(sChannel + "/", "/") + 1))
        ' Collects every dash-separated part except the last, which is discarded, so
        ' "SIP/201-00000a1b" gives "201" and "Local/200@ctx-0001;1" gives "200@CTX"; a name with
        ' no dash yields an empty id.
        Do While InStr(sChannel, "-") > 0
            sId = sId + "-" + Left(sChannel, InStr(sChannel, "-") - 1)
            sChannel = Mid(sChannel, InStr(sChannel, "-") + 1)
        Loop
        sId = UCase(Mid(sId, 2))
        If UCase(Left(sId, 9)) = "EXTENSION" Then sId = Mid(sId, 10)
        ' Cuts the id at the first "@" and then at the first "/", so "200@CTX" becomes "200".
        sId = Left(sId, InStr(sId + "@", "@") - 1)
        sId = Left(sId, InStr(sId + "/", "/") - 1)
        ' Both the address, returned through sAddress, and the device come from the
        ' Channels\Channel<id> entries of m_Dir, each defaulting to the bare id when not
        ' configured.
        sAddress = m_Dir.Value("Channels\Channel" + sId + "\Address", sId)

        sId = m_Dir.Value("Channels\Channel" + sId + "\Device", sId)

        Return sId
    End Function


    Public Function GetTrunk(ByVal sAddress As String, ByRef sCall As String) As String
        On Error GoTo ErrorHandler
        GoTo Begin
ErrorHandler:
        DealError(Err.Description + "  @  IsTrunk")
        Resume Next
Begin:
        ' sClass is the text before the first slash and is compared case-sensitively; the
        ' remainder is upper-cased.
        Dim sClass As String = Left(sAddress, InStr(sAddress + "/", "/") - 1)
        sAddress = UCase(Mid(sAddress, InStr(sAddress + "/", "/") + 1))
        ' For IAX2 and DAHDI the part up to the next slash is both the call and the result, so
        ' "IAX2/TRUNKA/123" returns "TRUNKA".
        If sClass = "IAX2" OrElse sClass = "DAHDI" Then
            sCall = Left(sAddress, InStr(sAddress + "/", "/") - 1)
            Return sCall
        End If
        Dim sTmp As String
        Dim sInstance As String = ""
        sTmp = sAddress
        ' Other classes take every dash-separated part but the last as the instance name, so
        ' "SIP/GW1-0000002a" gives "GW1", and a name with no dash returns empty.
        Do While InStr(sTmp, "-") > 0
            sInstance = sInstance + "-" + Left(sTmp, InStr(sTmp, "-") - 1)
            sTmp = Mid(sTmp, InStr(sTmp, "-") + 1)
        Loop
        sInstance = Mid(sInstance, 2)
        If Len(sInstance) = 0 Then Return ""
        ' Only an m_EntDevices entry whose ShortName equals the upper-cased instance and whose
        ' ClassType is DT counts; sCall then receives the full upper-cased address. A matching
        ' entry of another class, or no match, returns empty.
        For Each pTmp As dbPacket In CType(m_EntDevices, dbPacketList).Packet.SubPackets
            If pTmp.Value("ShortName") = sInstance Then
                If pTmp.Value("ClassType") = "DT" Then
                    sCall = sAddress
                    Return sInstance
                Else
                    Return ""
                End If
            End If
        Next
        Return ""
    End Function


    Private Function GetOtherChannelId(ByVal cChannel As Channel) As String
        On Error GoTo ErrorHandler
        GoTo Begin
ErrorHandler:
        DealError(Err.Description + "  @  GetOtherChannelId")
        Resume Next
Begin:
        Dim cOther As Channel = Nothing
        ' The peer is found by its ChannelId key when OtherId is known. Otherwise the code scans
        ' for the channel whose UniqueId equals OtherUniqueId and caches that key in OtherId, so
        ' later lookups take the direct path.
        SyncLock Channels
            If Len(cChannel.OtherId) > 0 Then
                Channels.TryGetValue(cChannel.OtherId, cOther)
            ElseIf Len(cChannel.OtherUniqueId) > 0 Then
                Dim cItem As Channel
                For Each cItem In Channels.Values
                    If cChannel.OtherUniqueId = cItem.UniqueId Then
                        cChannel.OtherId = cItem.ChannelId
                        cOther = cItem
                        Exit For
                    End If
                Next
            End If
        End SyncLock
        ' Returns empty when the peer cannot be found in Channels.
        If cOther IsNot Nothing Then Return cOther.ChannelId
        Return ""
    End Function

    Private Function GetChannelFromId(ByVal sId As String) As Channel
        On Error GoTo ErrorHandler
        GoTo Begin
ErrorHandler:
        DealError(Err.Description + "  @  GetChannelFromId")
        Resume Next
Begin:
        ' Matches on Id rather than on the dictionary key, skipping null entries.
        SyncLock Channels
            For Each cChan As Channel In Channels.Values
                If cChan Is Nothing Then Continue For
                If cChan.Id = sId Then
                    Return cChan
                End If
            Next
        End SyncLock
        ' No match returns a fresh Channel rather than Nothing.
        Return New Channel
    End Function

    Private Function GetOtherTel(ByVal cChannel As Channel) As String
        On Error GoTo ErrorHandler
        GoTo Begin
ErrorHandler:
        DealError(Err.Description + "  @  GetOtherTel")
        Resume Next
Begin:

        Dim cOther As Channel = Nothing
        Dim sTel As String = ""
        ' Uses the same peer resolution as GetOtherChannelId, including the caching of OtherId.
        SyncLock Channels
            If Len(cChannel.OtherId) > 0 Then
                Channels.TryGetValue(cChannel.OtherId, cOther)
            ElseIf Len(cChannel.OtherUniqueId) > 0 Then
                Dim cItem As Channel
                For Each cItem In Channels.Values
                    If cChannel.OtherUniqueId = cItem.UniqueId Then
                        cChannel.OtherId = cItem.ChannelId
                        cOther = cItem
                        Exit For
                    End If
                Next
            End If
        End SyncLock
        ' A found peer supplies its CallerTel unless its Id starts with LOCAL\, in which case the
        ' stored OtherTel is kept. An unfound peer with a known OtherId falls back to the
        ' configured device for that channel name, and the empty literal discards the address
        ' GetDevice returns.
        If cOther IsNot Nothing Then
            If UCase(Left(cOther.Id, 6)) <> "LOCAL\" Then
                cChannel.OtherTel = cOther.CallerTel
            End If
        ElseIf Len(cChannel.OtherId) > 0 Then
            cChannel.OtherTel = GetDevice(cChannel.OtherId, "", False)
        End If
        Return cChannel.OtherTel
    End Function

    Private Sub SetAllowUnsafeHeaderParsing()
        ' Locates the non-public SettingsSectionInternal type in the assembly that defines
        ' SettingsSection, reads its static Section object, and sets its private
        ' useUnsafeHeaderParsing field to True through reflection.
        Dim config As New Net.Configuration.SettingsSection()
        Dim aNetAssembly As System.Reflection.Assembly = _
            System.Reflection.Assembly.GetAssembly(config.GetType)
        Dim settings As Object
        Dim useUnsafeHeaderParsing As FieldInfo
        Dim aSettingsType As Type = _
            aNetAssembly.GetType("System.Net.Configuration.SettingsSectionInternal")
        settings = aSettingsType.InvokeMember( _
            "Section", _
            BindingFlags.Static Or BindingFlags.GetProperty Or BindingFlags.NonPublic, _
            Nothing, Nothing, Nothing)
        useUnsafeHeaderParsing = aSettingsType.GetField( _
            "useUnsafeHeaderParsing", BindingFlags.NonPublic Or BindingFlags.Instance)
        useUnsafeHeaderParsing.SetValue(settings, True)
    End Sub

Public Sub PostEquipmentInformation(ByVal sText As String)
    On Error GoTo ErrorHandler
    GoTo Begin
ErrorHandler:
    DealError(Err.Description + " @ PostEquipmentInformation")
    Resume Next
Begin:
        Dim Vars As New dbPacket
        Vars.Value("Values\Text") = sText
        ' Diagnostics output happens only when m_Debug is set; the debug line and the posted event
        ' are produced regardless.
        If m_Debug > 0 Then
            DiagnosticsOutput(sText, "", "", "")
        End If
        DebugOutput("All", "Info: " + sText)
    PostEquipmentEvent("Information", Vars)
End Sub

Public Sub PostEquipmentError(ByVal sText As String)
    On Error GoTo ErrorHandler
    GoTo Begin
ErrorHandler:
    DealError(Err.Description + " @ PostEquipmentError")
    Resume Next
Begin:
        Dim Vars As New dbPacket
        Vars.Value("Values\Text") = sText
        ' Error posts carry Translate = 1, unlike information and state posts.
        Vars.Value("Translate") = "1"
        DebugOutput("Error", sText)
    PostEquipmentEvent("Error", Vars)
End Sub

Public Sub PostEquipmentState(ByVal sState As String)
    On Error GoTo ErrorHandler
    GoTo Begin
ErrorHandler:
    DealError(Err.Description + " @ PostEquipmentState")
    Resume Next
Begin:
        Dim Vars As New dbPacket
        Vars.Value("Values\State") = sState
        DebugOutput("All", "State: " + sState)
    PostEquipmentEvent("Update", Vars)
End Sub

Public Sub PostEquipmentEvent(ByVal sEvent As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
    On Error GoTo ErrorHandler
    GoTo Begin
ErrorHandler:
    DealError(Err.Description + " @ PostEquipmentEvent")
    Resume Next
Begin:
    ' The caller's packet is cloned, so the fields stamped below do not alter it.
    If Vars Is Nothing Then
        Vars = New dbPacket
    Else
        Vars = Vars.Clone("")
    End If
    ' EventNo counts up and wraps from 100000 back to 1, so numbers repeat after 100000 events.
    EventNo = If(EventNo = 100000, 1, EventNo + 1)
    Vars.Value("EventNo") = EventNo
    Vars.Value("Event") = sEvent
    Vars.Value("Entity") = "EQUIPMENT"
    DebugOutput("Event", sEvent + ": " + Vars.OuterXml)
    ' Listeners are raised on a thread-pool thread via RaisePoolEvent, so posting returns at once
    ' and queued events may run in any order.
    System.Threading.ThreadPool.QueueUserWorkItem(New System.Threading.WaitCallback(AddressOf RaisePoolEvent), Vars)
End Sub


Public Sub PostDeviceEvent(ByVal sEvent As String, ByVal sDevice As String, Optional ByVal Vars As UCClient.dbPacket = Nothing)
    On Error GoTo ErrorHandler
    GoTo Begin
ErrorHandler:
    DealError(Err.Description + " @ PostDeviceEvent")
    Resume Next
Begin:

    ' Unlike PostEquipmentEvent, a supplied packet is not cloned, so the caller's packet receives
    ' these fields.
    If Vars Is Nothing Then
        Vars = New dbPacket
    End If
    ' No event is posted for an empty device name.
    If Len(sDevice) = 0 Then Exit Sub
    EventNo = If(EventNo = 100000, 1, EventNo + 1)
    Vars.Value("EventNo") = EventNo
    Vars.Value("Event") = sEvent
    Vars.Value("Entity") = "DEVICE"
    Vars.Value("Device") = sDevice
    DebugOutput(sDevice, sEvent + ": " + Vars.OuterXml)
    System.Threading.ThreadPool.QueueUserWorkItem(New System.Threading.WaitCallback(AddressOf RaisePoolEvent), Vars)
End Sub

End Class
