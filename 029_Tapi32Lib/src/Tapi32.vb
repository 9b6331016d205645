Imports System.ServiceProcess
Imports System.Threading
Imports UCClient
Imports Microsoft.Win32
Partial Public Class Tapi32

    Private m_DeviceList() As Device
    Private TapiObjects() As TapiObject

    Private m_HiddenWindow As frmHidden

    Private m_AsyncProc As Interfaces.AsyncCompletion_Delegate
    Private m_RegKey As RegistryKey
    Private m_RegKeyW As RegistryKey

    ''' <summary>
    ''' These names are the values m_Special is compared against to switch on configuration-specific
    ''' behaviour; in the code here only specialOak is tested, in lineClose.
    ''' </summary>
    Private Const specialAM As String = "AM"
    Private Const specialADP As String = "ADP"
    Private Const specialTSP As String = "TSP"
    Private Const specialOak As String = "OAK"
    Private Const specialMirage As String = "Mirage"
    Private Const specialSingular As String = "Singular"
    Private Const specialRander As String = "Rander"
    Private Const specialAgenda5 As String = "Agenda5"
    Private Const specialJulmar As String = "Julmar"
    Private Const specialPureCT As String = "PureCT"
    Private Const specialGenesis As String = "genesisWorld"
    Private Const specialCodas As String = "Codas"
    Private Const specialEAP As String = "EAP"
    Private Const specialAccredo As String = "Accredo"
    Private Const specialDivalto As String = "Divalto"
    Private Const specialRadix As String = "Radix"
    Private Const specialEncore As String = "Encore"
    Private Const specialNcall As String = "nCall"
    Private Const specialAutoCab As String = "AutoCab"
    Private Const specialTelefonBuch As String = "TelefonBuch"
    Private Const specialAcquaint As String = "Acquaint"
    Private Const specialCantech As String = "Cantech"
    Private Const specialCam As String = "Cam"
    Private Const specialBlank As String = "Blank"

    ''' <summary>
    ''' Nothing is sent to the server here; the call is only reported as accepted, through the same
    ''' delayed reply the other call requests use.
    ''' </summary>
    Public Function lineAccept(ByVal dwRequestId As Integer, ByVal hCall As Integer) As Integer
        On Error GoTo ErrHandler

        DebugOutput(1, "lineAccept: {0}", hCall)

        ' FetchObject turns the handle into its TapiObject; an unknown handle gives Nothing, and
        ' the call fails with LINEERR_INVALCALLHANDLE before any request id is allocated.
        Dim oTapi As TapiObject = FetchObject(hCall)
        If oTapi Is Nothing Then Return LINEERR_INVALCALLHANDLE

        Dim rdp As New dbPacket

        ' A request id of -1 means "allocate one here"; the id returned is the one the delayed
        ' reply carries, so the caller can match the completion to this request.
        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        ' The reply goes to the call's LineInstance, which ties the completion to the line that
        ' owns the call, and its result code is fixed at ERROR_SUCCESS.
        SendDelayedReply(dwRequestId, oTapi.LineInstance, dwRequestId, 0, ERROR_SUCCESS)

        Return dwRequestId

ErrHandler:
        HandleError("Tapi32.lineAccept", Err)
        ' Resume Next logs the error and then continues with the statement after the one that
        ' failed, rather than leaving the function.
        Resume Next

    End Function

    ''' <summary>
    ''' The error code is returned directly instead of a request id, so no delayed reply follows for
    ''' this request.
    ''' </summary>
    Public Function lineAddToConference(ByVal dwRequestId As Integer, ByVal hConfCall As Integer, ByVal hConsultCall As Integer) As Integer
        On Error GoTo ErrHandler

        DebugOutput(1, "lineAddToConference: {0}", (hConfCall & "," & hConsultCall))

        ' Conferences are always refused, whatever the handles are.
        Return LINEERR_OPERATIONUNAVAIL

ErrHandler:
        HandleError("Tapi32.lineAddToConference", Err)
        Resume Next

    End Function

    ''' <summary>
    ''' Sends an Answer command for the call and reports success through a delayed reply without
    ''' waiting for the server. If dwRequestId is -1 and GetNextRequestId yields 7, then both the
    ''' reply and the return value carry 7.
    ''' </summary>
    Public Function lineAnswer(ByVal dwRequestId As Integer, ByVal hCall As Integer, ByVal lpsUserUserInfo As ULong, ByVal dwSize As Integer) As Integer
        On Error GoTo ErrHandler

        DebugOutput(1, "lineAnswer: {0}", hCall)

        Dim oTapi As TapiObject = FetchObject(hCall)
        If oTapi Is Nothing Then Return LINEERR_INVALCALLHANDLE

        Dim rc As dbPacket = New dbPacket

        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        ' Entity, Command and Id address the connection on the server by its own oTapi.Id rather
        ' than by the hCall handle the caller holds.
        rc.Value("Entity", Nothing) = "CONNECTION"
        rc.Value("Command", Nothing) = "Answer"
        rc.Value("Id", Nothing) = oTapi.Id

        ' The command goes to the session before the delayed reply is queued, so success is only
        ' reported for a request that has already been handed over.
        m_Session.Send(rc)

        SendDelayedReply(dwRequestId, oTapi.LineInstance, dwRequestId, 0, ERROR_SUCCESS)

        Return dwRequestId

ErrHandler:
        HandleError("Tapi32.lineAnswer", Err)
        Resume Next

    End Function

    ''' <summary>
    ''' Follows the same steps as lineAnswer but sends TransferBlind, with the destination address
    ''' carried as text in the packet.
    ''' </summary>
    Public Function lineBlindTransfer(ByVal dwRequestId As Integer, ByVal bWide As Boolean, ByVal hCall As Integer, ByVal lpszDestAddress As String, ByVal dwCountryCode As Integer) As Integer
        On Error GoTo ErrHandler

        DebugOutput(1, "lineBlindTransfer: {0}", hCall & "," & lpszDestAddress & "," & dwCountryCode & IIf(bWide, ",Wide", ",Ansi"))

        Dim oTapi As TapiObject = FetchObject(hCall)
        If oTapi Is Nothing Then Return LINEERR_INVALCALLHANDLE

        Dim rc As dbPacket = New dbPacket

        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        rc.Value("Entity", Nothing) = "CONNECTION"
        rc.Value("Command", Nothing) = "TransferBlind"
        rc.Value("Id", Nothing) = oTapi.Id
        ' lpszDestAddress is put into the packet as given, with no validation or reformatting
        ' here.
        rc.Value("Destination", Nothing) = lpszDestAddress

        m_Session.Send(rc)

        SendDelayedReply(dwRequestId, oTapi.LineInstance, dwRequestId, 0, ERROR_SUCCESS)

        Return dwRequestId

ErrHandler:
        HandleError("Tapi32.lineBlindTransfer", Err)
        Resume Next

    End Function

    ''' <summary>
    ''' Starts a consultation by sending SetupTransfer for the existing call, with the consult
    ''' destination carried in the same packet.
    ''' </summary>
    Public Function lineConsult(ByVal dwRequestId As Integer, ByVal bWide As Boolean, ByVal hCall As Integer, ByVal lpszDestAddress As String, ByVal dwCountryCode As Integer) As Integer
        On Error GoTo ErrHandler

        DebugOutput(1, "lineConsult: {0}", hCall & "," & lpszDestAddress & "," & dwCountryCode & IIf(bWide, ",Wide", ",Ansi"))

        Dim oTapi As TapiObject = FetchObject(hCall)
        If oTapi Is Nothing Then Return LINEERR_INVALCALLHANDLE

        Dim rc As dbPacket = New dbPacket

        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        rc.Value("Entity", Nothing) = "CONNECTION"

        rc.Value("Command", Nothing) = "SetupTransfer"
        rc.Value("Id", Nothing) = oTapi.Id

        rc.Value("Destination", Nothing) = lpszDestAddress

        m_Session.Send(rc)

        SendDelayedReply(dwRequestId, oTapi.LineInstance, dwRequestId, 0, ERROR_SUCCESS)

        Return dwRequestId

ErrHandler:
        HandleError("Tapi32.lineConsult", Err)
        Resume Next

    End Function


    ''' <summary>
    ''' Runs synchronously: it returns 0 on success rather than a request id, and it sends no
    ''' delayed reply.
    ''' </summary>
    Public Function lineClose(ByVal hLine As Integer) As Integer

        On Error GoTo ErrHandler

        DebugOutput(1, "lineClose: {0}", hLine)

        Dim oTapi As TapiObject = FetchObject(hLine)
        If oTapi Is Nothing Then Return LINEERR_INVALLINEHANDLE

        ' Monitor names are built from the line handle, so hLine 12 ends "UC-CONN-12" and, under
        ' Oak, also "UC-DEV-12".
        m_Session.dbMonitorEnd(String.Concat("UC-CONN-", hLine))

        ' Only the Oak configuration has a device monitor to end as well as the connection
        ' monitor.
        If m_Special = specialOak Then
            m_Session.dbMonitorEnd(String.Concat("UC-DEV-", hLine))
        End If

        ' The object is removed last, so hLine still resolves while its monitors are being ended.
        RemoveObject(hLine)

        Return 0

ErrHandler:
        HandleError("Tapi32.lineClose", Err)
        Resume Next

    End Function


    ''' <summary>
    ''' Cancels a transfer in progress by sending TransferCancel, which names both the primary call
    ''' and the consultation call by their server-side ids.
    ''' </summary>
    Public Function lineCancelTransfer(ByVal dwRequestId As Integer, ByVal hCall As Integer, ByVal hConsultCall As Integer, ByVal lphConfCall As Long, ByVal dwTransferMode As Integer) As Integer

        On Error GoTo ErrHandler

        DebugOutput(1, "lineCancelTransfer: {0}", hCall & "," & hConsultCall & "," & lphConfCall.ToString & "," & dwTransferMode)

        ' The conference mode is rejected before the handles are looked up, so it wins even when
        ' both handles are invalid.
        If dwTransferMode = LINETRANSFERMODE_CONFERENCE Then Return LINEERR_INVALTRANSFERMODE

        Dim oTapi As TapiObject = FetchObject(hCall)
        ' Both lookups run before either result is checked, so an invalid consult handle is
        ' reported with the same code as an invalid primary handle.
        Dim oCons As TapiObject = FetchObject(hConsultCall)

        ' Both the primary and the consultation call must resolve, or nothing is sent.
        If oTapi Is Nothing Then Return LINEERR_INVALCALLHANDLE
        If oCons Is Nothing Then Return LINEERR_INVALCALLHANDLE

        Dim rc As dbPacket = New dbPacket

        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If

        rc.Value("Entity", Nothing) = "CONNECTION"
        rc.Value("Command", Nothing) = "TransferCancel"
        rc.Value("Id", Nothing) = oTapi.Id
        ' ConsultId lets the server tell which of the two connections is the consultation to be
        ' dropped.
        rc.Value("ConsultId", Nothing) = oCons.Id

        m_Session.Send(rc)

        SendDelayedReply(-1, oTapi.LineInstance, dwRequestId, 0, ERROR_SUCCESS)

        Return dwRequestId

ErrHandler:
        HandleError("Tapi32.lineCancelTransfer", Err)
        Resume Next

    End Function
End Class
