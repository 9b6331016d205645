' Connects to the PBX through a native link library and turns its call-log text records into
' connection events for TapiCommon.gEquipment. TapiConnect opens the link with handle 1 and the
' comms callback. When that callback reports state 0, it registers CallLogEvent, which parses each
' record with dlParam and posts device, call id, state and caller/called numbers. m_DevLinkState
' moves from closed to open to receiving call events, and TapiDisconnect or a DevSpecific reset
' returns it to 0. TapiInit installs the library and a provider file and writes the provider's
' registry settings, storing the password through EncryptPassword.
Imports UCClient

Public Module IPOffice3

    Declare Function DLOpen Lib "DevLink.dll" (ByVal pbxh As Integer, ByVal pbx_address As String, ByVal pbx_password As String, ByVal reserved1 As Integer, ByVal reserved2 As Integer, ByVal cb As Delegate_DLCOMMSEVENT) As Integer
    Declare Function DLClose Lib "DevLink.dll" (ByVal pbxh As Integer) As Integer
    Declare Function DLRegisterType2CallDeltas Lib "DevLink.dll" (ByVal pbxh As Integer, ByVal cb As Delegate_CALLLOGEVENT) As Integer

    Delegate Sub Delegate_DLCOMMSEVENT(ByVal pbxh As Integer, ByVal comms_state As Integer, ByVal parm1 As Integer)
    Delegate Sub Delegate_CALLLOGEVENT(ByVal pbxh As Integer, ByVal info As String)

    Public Const TapiShortName As String = "i3"
    Public Const TapiExtVersion As Integer = 0

    ''' <summary>
    ''' The delegates are kept in module fields so the callbacks handed to the native library stay
    ''' referenced, and are not collected, for as long as the module lives.
    ''' </summary>
    Dim m_CommsEvent As Delegate_DLCOMMSEVENT = AddressOf DLCommsEvent
    Dim m_CallEvent As Delegate_CALLLOGEVENT = AddressOf CallLogEvent


    ''' <summary>
    ''' TapiConnect sets this to 1, DLCommsEvent sets it to 2, and TapiDisconnect and DevSpecific
    ''' set it back to 0.
    ''' </summary>
    Dim m_DevLinkState As Integer = 0   ' 0 = closed, 1= open, 2=open call events

    Public Function TapiGetDirectory1(Optional ByVal Filter As dbFilter = Nothing) As UCClient.dbResult

        ' we don't have a directory interface

        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

    End Function


    '------------------------------------------------------------------------
    ' Connects the tapi driver
    '------------------------------------------------------------------------

    Public Function TapiConnect() As dbResult
        ' On any error, DealError logs it and Resume Next carries on with the following statement,
        ' so the function still reaches its Return; the other handlers in this module work the
        ' same way.
        On Error GoTo ErrorHandler

        Dim status As Integer
        ' The same handle value 1 is also passed to DLClose and DLRegisterType2CallDeltas, so all
        ' three must stay in step.
        Const pbxh As Integer = 1
        Dim address As String
        Dim password As String

        ' connection parameters
        address = TapiCommon.gEquipment.m_Config.Value("IP", "")
        ' The password comes from the IP2 setting and falls back to the Password setting when IP2
        ' is absent.
        password = TapiCommon.gEquipment.m_Config.Value("IP2", TapiCommon.gEquipment.m_Config.Value("Password", Nothing))

        ' Open DevLink
        status = DLOpen(pbxh, address, password, 0, 0, m_CommsEvent)

        ' A zero status from DLOpen marks the link open; call records only start arriving once
        ' DLCommsEvent later reports state 0.
        If status = 0 Then
            m_DevLinkState = 1
        End If

        ' The returned result does not depend on status; the outcome of the open is kept only in
        ' m_DevLinkState.
        Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")

ErrorHandler:
        DealError(Err.Description & " @ TapiConnect")
        Resume Next

    End Function

    '------------------------------------------------------------------------
    ' Disconnects the tapi driver
    '------------------------------------------------------------------------

    Public Sub TapiDisconnect()
        On Error GoTo ErrorHandler

        ' DLClose is called only when the state is not closed, and the state is reset to 0 either
        ' way.
        If m_DevLinkState <> 0 Then DLClose(1)
        m_DevLinkState = 0

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ TapiDisconnect")
        Resume Next

    End Sub

    '********************************************************
    ' Call back for dev link event, triggered on each socket change

    Sub DLCommsEvent(ByVal pbxh As Integer, ByVal comms_state As Integer, ByVal parm1 As Integer)
        On Error GoTo ErrorHandler

        ' A comms state of 0 is taken as connected and triggers registration for call records, on
        ' each such callback; every other state only posts a message to the equipment.
        If comms_state = 0 Then

            ' Register for a type2 call event
            Dim rtn As Integer
            rtn = DLRegisterType2CallDeltas(1, m_CallEvent)

            ' Connected OK
            m_DevLinkState = 2

        Else : TapiCommon.gEquipment.PostEquipmentInformation("Could not register DevLink")
        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ DLCommsEvent")
        Resume Next

    End Sub

    '********************************************************
    ' Call back for call event

    Sub CallLogEvent(ByVal pbxh As Integer, ByVal info As String)
        On Error GoTo ErrorHandler

        Dim sCallId As String
        Dim sCallRef As String
        Dim sDevice As String
        Dim sSign As String
        Dim sInfo As String
        Dim sCIden As String
        Dim sLocal As String
        Dim sRemote As String
        Dim sCalled As String
        Dim sCaller As String
        Dim sTA As String
        Dim sSource As String
        Dim sCallState As String
        Dim sNewCallState As String

        ' Drops the first seven characters, the six-character record tag plus the one after it, so
        ' field 1 of sInfo is the first value after the tag.
        sInfo = Mid(info, 8)


        Dim params As New dbPacket


        ' Only CALL:S and CALL:D records can reach the post at the end; CALL:A exits inside its
        ' branch and any other tag returns at once.
        Select Case Left(info, 6)

            Case "CALL:S"

                ' From dev link documentation
                ' Call:S<LTA[,LTB]>,<CID>,<State0>,<State1>,<nState0>,<nState1>,<T0>,<T1>, <nT0>,<nT1>,<CIden>,<Local>,<Remote
                ' >,<Special>,<Ring>,<Hist>,<Conf>,<ConfCnt>,<NetHist>|<Inc>1,<Name>1,<Org>1,<SID>1,<Alerting>1,<TransferOri>|...,<DevInfo
                ' >,<RecState>,<RecID>,<RecOri>,<RecTarget>,<TransferCount>,<Labels>,<SUP>,<Priority>,<APPBUILD>,<APPVER>,<BUILD>,<VERSION>>

                Dim iOld As Double
                Dim iNew As Double

                sCallId = dlParam(sInfo, 1)
                sTA = dlParam(sInfo, 2)

                ' States arrive as numbers from 0 and Choose is 1-based, so 1 is added; e.g. state
                ' 2 gives index 3, CONNECTED, and a state past 13 makes Choose return Nothing.
                iOld = 1 + Val(dlParam(sInfo, 3))
                sCallState = Choose(iOld, "CLEARED", "RINGING", "CONNECTED", "DISCONNECTED", "", "", "", "DIALING", "RINGBACK", "", "RINGING", "PARKED", "HELD", "")
                iNew = 1 + Val(dlParam(sInfo, 4))
                sNewCallState = Choose(iNew, "CLEARED", "RINGING", "CONNECTED", "DISCONNECTED", "", "", "", "DIALING", "RINGBACK", "", "RINGING", "PARKED", "HELD", "")

                sCIden = dlParam(sInfo, 9)
                sLocal = dlParam(sInfo, 10)
                sRemote = dlParam(sInfo, 11)
                sCalled = dlParam(sInfo, 15)
                sCaller = dlParam(sInfo, 17)

                ' Cuts each number at the first @. Appending @ before InStr keeps a number without
                ' one whole, so 201 stays 201 while 201@x also gives 201.
                sCalled = Left(sCalled, InStr(sCalled & "@", "@") - 1)
                sCaller = Left(sCaller, InStr(sCaller & "@", "@") - 1)

                sSign = "O"
                Select Case "LINE "
                    Case UCase(Left(sCIden, 5))
                        sDevice = "L" & Mid(sCIden, 6)
                        sSign = "I"
                    Case UCase(Left(sLocal, 5))
                        sDevice = "L" & Mid(sLocal, 6)
                    Case UCase(Left(sRemote, 5))
                        sDevice = "L" & Mid(sRemote, 6)
                    Case Else
                        Exit Sub
                End Select


                ' Marshall call id

                sSource = dlParam(sInfo, 44)

                ' Only this branch fills params; a CALL:D record is posted with the empty packet.
                sCallRef = dlParam(sInfo, 50)
                params.Value("Call", Nothing) = sCallRef
                params.Value("CallerTel", Nothing) = sCaller
                params.Value("CalledTel", Nothing) = sCalled

            Case "CALL:A"
                ' From dev link documentation
                ' Call:A<LTA>,<CID>,<CIden>,<Local>,<Remote>,<Inc>, <SUP>,<Priority>,<APPBUILD>,<APPVER>,<BUILD>,<VERSION>

                Dim conn As Connection

                sCallId = dlParam(sInfo, 1)
                sTA = dlParam(sInfo, 2)
                sCallState = "CLEARED"

                sCallRef = dlParam(sInfo, 3)


                ' The device is found from the existing connection with this call id; the branch
                ' ends here whether or not one is found, so nothing is posted.
                conn = TapiCommon.gEquipment.GetConnection("*", sCallId)
                If conn Is Nothing Then Exit Sub
                sDevice = conn.Value("Device", Nothing)
                Exit Sub

            Case "CALL:D"
                ' From dev link documentation
                ' <CID>,<CIden>,<Inc>,<NetHist>, <User>,<AppName>,<Status>,<Cause>, <BUILD>,<VERSION>

                sCallId = dlParam(sInfo, 1)
                sTA = dlParam(sInfo, 2)
                sCallState = "CLEARED"

                sCallRef = dlParam(sInfo, 3)

                ' Find the device of the call
                Dim i As Integer
                ' Scans the equipment's connections from index 1 upward for one whose Id equals
                ' the call id and takes its Device; empty slots are skipped, and with no match the
                ' record is dropped.
                sDevice = ""
                For i = 1 To UBound(TapiCommon.gEquipment.Connections)
                    If Not (TapiCommon.gEquipment.Connections(i) Is Nothing) Then
                        If TapiCommon.gEquipment.Connections(i).Id = sCallId Then
                            sDevice = TapiCommon.gEquipment.Connections(i).Value("Device", Nothing)
                            Exit For
                        End If
                    End If
                Next
                If Len(sDevice) = 0 Then Exit Sub


            Case Else

                Return

        End Select

        ' Posts the old-state name for CALL:S, or CLEARED for CALL:D, against the device found
        ' above.
        TapiCommon.gEquipment.PostConnectionEvent(sDevice, sCallId, sCallState, params)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ CallLogEvent")
        Resume Next

    End Sub

    ''' <summary>
    ''' Returns field iParam, counting from 1, of a comma-separated record, treating a field wrapped
    ''' in pipes as one value even when it holds commas; a field past the end gives an empty string.
    ''' </summary>
    Function dlParam(ByVal sText As String, ByVal iParam As Integer) As Object
        On Error GoTo ErrorHandler

        Dim bQuoted As Boolean
        Dim i As Integer

        ' iParam becomes the number of commas still to skip, so field 1 skips none and starts at
        ' character 1.
        iParam = iParam - 1
        ' bQuoted is True while outside a pipe pair; each pipe toggles it, and commas are counted
        ' only while it is True.
        bQuoted = True

        For i = 1 To Len(sText)

            If iParam <= 0 Then Exit For

            If (bQuoted = True) And (Mid(sText, i, 1) = ",") Then
                iParam = iParam - 1
            ElseIf Mid(sText, i, 1) = "|" Then
                bQuoted = Not bQuoted
            End If

        Next

        ' i now points just past the comma that ended the previous field. Example: for
        ' 12,AB,|x,y|,3 and field 3, the commas at 3 and 6 are counted, i stops at 7, and the pipe
        ' branch returns x,y.
        sText = Mid(sText, i)

        If Left(sText, 1) = "|" Then
            sText = Mid(sText, 2)
            ' Appending the delimiter before InStr means a last field with no closing delimiter is
            ' returned whole.
            dlParam = Left(sText & "|", InStr(sText & "|", "|") - 1)
        Else
            dlParam = Left(sText & ",", InStr(sText & ",", ",") - 1)
        End If

        Exit Function

ErrorHandler:
        DealError(Err.Description & "  @  dlParam")
        Resume Next

    End Function

    '********************************************************
    '* TapiInit
    '*
    '********************************************************

    Public Function TapiInit(ByVal sAddress As String) As String
        On Error GoTo ErrorHandler

        Dim sFile As String

        sFile = ""

        ' Cope with versions that install the tspi2w.tsp but don't register in the tapi3 registration

        ' Write file to temp
        sFile = System.Environment.SystemDirectory & "\devlink.dll"
        ' Each file is handed to FileUpdate with its embedded resource: the link library into the
        ' system directory, then the provider file into the temp folder under a fixed .tmp name.
        Call FileUpdate(sFile, My.Resources.devlink)

        sFile = System.IO.Path.GetTempPath & "avaya.tmp"
        Call FileUpdate(sFile, My.Resources.tspi2w)

        ' add the registry entries
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\AVAYA\IP400\TSPI", "IpAddress", TapiCommon.gEquipment.m_Config.Value("IP", ""))
        ' The provider settings go under HKEY_LOCAL_MACHINE: the address from the IP setting, a
        ' fixed line count of 999, empty options, the encoded password and option flags 1.
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\AVAYA\IP400\TSPI", "Lines", "999")
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\AVAYA\IP400\TSPI", "Options", "")
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\AVAYA\IP400\TSPI", "Password", EncryptPassword(CStr(TapiCommon.gEquipment.m_Config.Value("Password", Nothing))))
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\AVAYA\IP400\TSPI", "OptionFlags", "1")


        ' sFile was overwritten after the library copy, so the returned path is that of the
        ' provider file in the temp folder.
        Return sFile

ErrorHandler:
        DealError(Err.Description & " @ TapiInit")
        Resume Next

    End Function

    '---------------------------------------------------------------
    ' validates the address entered in the control panel dialog for addin
    ' Just checking that we have a telephone number entered which we can dial

    Public Function TapiValidateAddress(ByVal iLine As Integer, ByRef sAddress As String, ByRef sName As String) As String
        On Error GoTo ErrorHandler
        ' no name for now

        sAddress = DigitsOnly(sAddress, False)
        sName = ""

        Return "EXT"    ' default to on premis line 

ErrorHandler:
        DealError(Err.Description & " @ TapiValidateAddress")
        Resume Next

    End Function
    '********************************************************
    '* TapiPostConnect is called from a TapiEvent procedure following the call to InitializeTapi

    Public Sub TapiPostConnect()

        ' Do nothing

    End Sub

    Public Sub DevSpecific(ByVal htLine As Integer, ByVal htCall As Integer, ByVal dwMsg As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)
        On Error GoTo ErrorHandler

        ' Only the exact triple -1, -2, -3 is a reset request. It drops the flag to 0 without
        ' calling DLClose, so a later TapiDisconnect will not close the link.
        If (htLine = -1) And (htCall = -2) And (dwMsg = -3) Then

            ' Told to reset
            m_DevLinkState = 0

        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  IPOffice3.DevSpecific")
        Resume Next

    End Sub

    ''' <summary>
    ''' Shifts each character up by 13 plus the number of characters after it, then adds 96 once to
    ''' a code below 32 or subtracts 96 once from a code above 127. E.g. ab has length 2, so a (97)
    ''' becomes 111 and b (98) becomes 111, giving oo. A lone # yields an empty string.
    ''' </summary>
    Function EncryptPassword(ByVal sText As String) As String
        On Error GoTo ErrorHandler

        Dim i As Integer, c As Integer, e As String

        e = ""
        If sText = "#" Then
            EncryptPassword = ""
        Else
            For i = 1 To Len(sText)
                c = AscW(Mid(sText, i, 1))
                c = c + 13 + (Len(sText) - i)
                If c < 32 Then
                    c = c + 96
                End If
                If c > 127 Then
                    c = c - 96
                End If
                e = e & ChrW(c)
            Next i
            EncryptPassword = e
        End If

        Exit Function

ErrorHandler:
        DealError(Err.Description & "  @  IPOffice3.EncryptPassword")
        Resume Next

    End Function

End Module
