' Queues extension name changes and sends them to the switch from a pool thread, using an
' extension table built from reply packets. ProcessExtID fills ExtIDList with each entry's
' two-byte id and device number, nameExtID adds the names, and UpdateName looks a device up there
' to build the rename packet. ProgramChangeName enqueues a request and starts one worker, guarded
' by brunning. AsyncProgram drains the queue over conn, logs out, starts listening, and restarts
' itself if requests arrived meanwhile. ExtIDList must be filled first, or UpdateName yields an
' empty packet.
Imports System.Threading
Imports System.Text

Public Module pgmsamsung
    Public conn As New pgmConnection
    Public pack As New pgmPackets
    Friend xConfig As New UCClient.dbPacket

    ''' <summary>
    ''' FifoChanges is also the lock object that guards brunning, so the queue and the flag change
    ''' together.
    ''' </summary>
    Private FifoChanges As New Generic.Queue(Of pgmChangeRequest)
    Private brunning As Boolean = False
    ''' <summary>
    ''' WaitOne on this event spaces out consecutive sends by up to five seconds each.
    ''' </summary>
    Private mrWait As New ManualResetEvent(False)

    Private ExtIDList As New Generic.List(Of pgmChangeRequest)
    ''' <summary>
    ''' The same shape serves as a queued request (sDevice, sName) and as an ExtIDList entry (sId,
    ''' sDevice, sName).
    ''' </summary>
    Public Class pgmChangeRequest
        Friend sId() As Byte
        Friend sDevice As String
        Friend sName As String

    End Class
    Public Sub ProgramChangeInit(ByVal _Config As UCClient.dbPacket)
        On Error GoTo ErrHandler

        xConfig = _Config.Clone
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & " @ dorvaRo.ProgramChangeInit")
        Resume Next
    End Sub
    Public Sub ProgramChangeName(ByVal sDevice As String, ByVal sName As String)
        On Error GoTo ErrHandler
        Dim NxChange As New pgmChangeRequest
        NxChange.sDevice = sDevice
        NxChange.sName = sName
        mrWait.Set()
        SyncLock FifoChanges
            FifoChanges.Enqueue(NxChange)
            ' Only a request that finds no worker running starts one, and later requests just join
            ' the queue it is draining.
            If brunning = False Then
                brunning = True
                Call System.Threading.ThreadPool.QueueUserWorkItem(AddressOf AsyncProgram)
            End If
        End SyncLock
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & " @ dorvaRo.ProgramChangeName")
        Resume Next
    End Sub

    Public Sub AsyncProgram(ByVal state As Object)
        On Error GoTo ErrHandler
        conn.Connect()

        Dim RetryCount As Integer
        Dim ChgReq As pgmChangeRequest

        ' RetryCount is never reset during a run, so the eleventh failed connection check in total
        ' ends the loop, each failure costing a one-second sleep.
        Do While FifoChanges.Count > 0
            If conn.Connected Then
                SyncLock FifoChanges
                    ' The dequeue is locked because ProgramChangeName may enqueue from another
                    ' thread at the same moment.
                    ChgReq = FifoChanges.Dequeue
                End SyncLock
                ' For a device missing from ExtIDList, UpdateName returns an empty array, and that
                ' is what gets sent.
                conn.SendData(UpdateName(ChgReq.sDevice, ChgReq.sName))

            Else
                RetryCount += 1
                If RetryCount > 10 Then Exit Do
                System.Threading.Thread.Sleep(1000)
                Continue Do
            End If
            mrWait.WaitOne(5000, False)
        Loop
        conn.SendData(pack.LogOut)
        conn.StartListen()
        SyncLock FifoChanges
            brunning = False
            ' Rechecking under the lock catches requests queued after the loop saw an empty queue;
            ' a run that hit the retry limit does not restart.
            If FifoChanges.Count > 0 AndAlso RetryCount <= 10 Then
                brunning = True
                Call System.Threading.ThreadPool.QueueUserWorkItem(AddressOf AsyncProgram)
            End If
        End SyncLock
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & " @ dorvaRo.AsyncProgram")
        Resume Next
    End Sub

    Friend Sub ProcessExtID(ByVal PacketBuffer As Generic.List(Of Byte), ByVal FieldLength As Integer)
        'Local variables
        On Error GoTo ErrHandler

        Dim i As Double
        Dim xItem As pgmChangeRequest
        Dim bOrtrax, bMain As Byte
        Dim st1, st2 As String
        ' Records are FieldLength bytes long and the loop starts at 1, so the first block is
        ' skipped; 100 bytes with FieldLength 20 gives records 1 to 4.
        For i = 1 To (PacketBuffer.Count / FieldLength) - 1
            xItem = New pgmChangeRequest
            bOrtrax = PacketBuffer(CInt(i * FieldLength + 4))
            bMain = PacketBuffer(CInt(i * FieldLength + 5))
            ' Records whose bytes 4 or 5 are 0 or 255 are skipped and never enter ExtIDList.
            If bOrtrax > 0 And bOrtrax < 255 And bMain > 0 And bMain < 255 Then
                st1 = Convert.ToString(PacketBuffer(CInt(i * FieldLength + 4)), 16)
                st2 = "0" & Convert.ToString(PacketBuffer(CInt(i * FieldLength + 5)), 16)
                ' The device string is byte 4 in hex followed by byte 5 as two hex digits; bytes
                ' &H2 and &H1 give "2" and "01", so "201".
                xItem.sDevice = st1 & st2.Substring(st2.Length - 2)

                ' The two-byte id at the record's start is the key that nameExtID and UpdateName
                ' match on.
                xItem.sId = {PacketBuffer(CInt(i * FieldLength)), PacketBuffer(CInt(i * FieldLength + 1))}
                ExtIDList.Add(xItem)

            End If
        Next i
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & " @ dorvaRo.ProcessExtID")
        Resume Next
    End Sub
    Friend Sub nameExtID(ByVal PacketBuffer As Generic.List(Of Byte), ByVal FieldLength As Integer)
        'Local variables
        Dim i As Double
        Dim j As Integer
        Dim bStName(), bsId() As Byte
        Dim xItem As pgmChangeRequest

        On Error GoTo ErrHandler
        For i = 1 To (PacketBuffer.Count / FieldLength) - 1
            ReDim bStName(10)
            For j = 0 To 10
                ' Bytes 2 to 12 of each record, eleven bytes, hold the name, decoded as UTF-8 with
                ' NUL padding removed.
                bStName(j) = PacketBuffer(CInt(i * FieldLength + 2 + j))
            Next j
            ReDim bsId(2)
            bsId(0) = PacketBuffer(CInt(i * FieldLength))
            bsId(1) = PacketBuffer(CInt(i * FieldLength + 1))
            For j = 0 To ExtIDList.Count - 1
                ' Every ExtIDList entry with a matching id gets the name, not just the first.
                If ExtIDList(j).sId(0) = bsId(0) And ExtIDList(j).sId(1) = bsId(1) Then
                    xItem = ExtIDList.Item(j)
                    xItem.sName = System.Text.Encoding.UTF8.GetString(bStName).Replace(vbNullChar, "")
                    ExtIDList.Item(j) = xItem
                End If
            Next j
        Next i
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & " @ dorvaRo.nameExtID")
        Resume Next
    End Sub

    Public Function UpdateName(ByVal extension As String, ByVal newName As String) As Byte()
        Dim retHeader(17) As Byte
        On Error GoTo ErrHandler
        Dim dataBlock(), retPacket() As Byte

        Dim Items As New Generic.List(Of Byte)
        Dim xItem As pgmChangeRequest = Nothing
        Dim i As Integer
        For i = 0 To ExtIDList.Count - 1
            If ExtIDList(i).sDevice = extension Then
                xItem = ExtIDList(i)
                Exit For
            End If
        Next i
        ' Only the first entry whose sDevice equals the extension is used.
        If xItem Is Nothing Then Return New Byte() {}
        ReDim dataBlock(21)
        dataBlock(0) = xItem.sId(0)
        dataBlock(1) = xItem.sId(1)
        ' The name is ASCII-encoded and cut to 12 bytes at offsets 2 to 13; "Reception Desk"
        ' becomes "Reception De", and unused bytes stay zero.
        System.Array.Copy(Encoding.ASCII.GetBytes(newName), 0, dataBlock, 2, Math.Min(Encoding.ASCII.GetBytes(newName).Length, 12))
        dataBlock(14) = &HEE
        dataBlock(15) = &HE1
        Items.AddRange(dataBlock)
        ' The 18-byte header comes from pack with fixed arguments and the payload length, which is
        ' always 22 here.
        retHeader = pack.SamsungHeader({&HF0, &HFF}, &H24, 2, 22, Items.Count)
        ' The packet is the header followed by the data block, 18 + 22 = 40 bytes.
        ReDim retPacket(18 + Items.Count - 1)
        System.Array.Copy(retHeader, 0, retPacket, 0, 18)
        System.Array.Copy(Items.ToArray, 0, retPacket, 18, Items.Count)
        Return retPacket
ErrHandler:
        Common.DealError(Err.Description & " @ dorvaRo.UpdateName")
        Resume Next
    End Function
End Module
