Option Strict Off
Option Explicit On

Partial Class Equipment
    Implements UCClient.Interfaces.IEquipment

    Partial Public Class uaCstaDevice

        ''' <summary>
        ''' Per-line state; GetLine finds entries by ShortName or FullDeviceId.
        ''' </summary>
        Public Class uaCstaLine

            Public FullDeviceId As String = ""
            Public DeviceId As String = ""
            Public LineId As String = ""
            Public ShortName As String = ""

            Public MonitorId As String = ""

            Public Active As Boolean = False
            Public Monitored As Boolean = False

        End Class

        Public Class uaSendCmd
            Public Command As String
            Public Device As String
            Public Data As String
        End Class

        ''' <summary>
        ''' Returns the first entry in Lines whose ShortName or FullDeviceId equals sDevice, or
        ''' Nothing for an empty name, no match or an error.
        ''' </summary>
        Public Function GetLine(ByVal sDevice As String) As uaCstaLine

            On Error GoTo PROC_ERR

            If Len(sDevice) = 0 Then GoTo PROC_EXIT

            For Each oLine As uaCstaLine In Lines
                If oLine.ShortName = sDevice Then Return oLine
                If oLine.FullDeviceId = sDevice Then Return oLine
            Next

PROC_EXIT:
            Return Nothing
            Exit Function

PROC_ERR:
            Call DealError(Err.Description & "  @  GetLine")
            Resume PROC_EXIT

        End Function

        ''' <summary>
        ''' Lets one monitor request run at a time. False means proceed with sDevice, and
        ''' MonitorWait is now set; True means do nothing now. Trace: "A" when idle returns False;
        ''' "B" then queues "B;" and returns True. When A finishes, "#Next" sets sDevice to "B" and
        ''' returns False. The next "#Next" finds the queue empty, clears MonitorWait and returns
        ''' True.
        ''' </summary>
        Public Function MonitorWaitCheck(ByRef sDevice As String) As Boolean

            On Error GoTo PROC_ERR

            If sDevice = "#Next" Then
                'get next device in que
                sDevice = Left(MonitorTodo, InStr(MonitorTodo & ";", ";") - 1)
                MonitorTodo = Mid(MonitorTodo, InStr(MonitorTodo & ";", ";") + 1)

                'disable monitor wait if new Device is blank
                If Len(sDevice) = 0 Then
                    MonitorWait = False
                    Return True
                End If
            Else
                'keep adding Sevice in Que until monitor is false
                If MonitorWait Then
                    ' Duplicates are not filtered, so the same device can be queued more than
                    ' once.
                    MonitorTodo &= sDevice & ";"
                    Return True
                End If
            End If

            MonitorWait = True

PROC_EXIT:
            ' Errors also end here and return False.
            Return False
            Exit Function

PROC_ERR:
            Call DealError(Err.Description & " @ Equipment.MonitorWaitCheck")
            Resume PROC_EXIT

        End Function

        ''' <summary>
        ''' The same gate as MonitorWaitCheck, using SnapshotTodo and SnapshotWait, so the snapshot
        ''' and monitor queues are independent.
        ''' </summary>
        Public Function SnapshotWaitCheck(ByRef sDevice As String) As Boolean

            On Error GoTo PROC_ERR

            If sDevice = "#Next" Then
                'get next device in que
                sDevice = Left(SnapshotTodo, InStr(SnapshotTodo & ";", ";") - 1)
                SnapshotTodo = Mid(SnapshotTodo, InStr(SnapshotTodo & ";", ";") + 1)

                'disable snapshot wait if new Device is blank
                If Len(sDevice) = 0 Then
                    SnapshotWait = False
                    Return True
                End If
            Else
                'keep adding Sevice in Que until snapshot is false
                If SnapshotWait Then
                    SnapshotTodo &= sDevice & ";"
                    Return True
                End If
            End If

            SnapshotWait = True

PROC_EXIT:
            Return False
            Exit Function

PROC_ERR:
            Call DealError(Err.Description & " @ Equipment.SnapshotWaitCheck")
            Resume PROC_EXIT

        End Function

    End Class

    ''' <summary>
    ''' An IAsyncResult that is complete from the start and carries text; it offers no wait handle.
    ''' </summary>
    Public Class DebugResult
        Implements System.IAsyncResult

        Private m_Text As String

        Public Sub New(ByVal sText As String)
            m_Text = sText
        End Sub

        Public ReadOnly Property AsyncState() As Object Implements System.IAsyncResult.AsyncState
            Get
                ' Each "~~" becomes CRLF on every read, so "a~~b" returns "a", a line break, then
                ' "b".
                Return Replace(m_Text, "~~", vbCrLf)
            End Get
        End Property

        Public ReadOnly Property AsyncWaitHandle() As System.Threading.WaitHandle Implements System.IAsyncResult.AsyncWaitHandle
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property CompletedSynchronously() As Boolean Implements System.IAsyncResult.CompletedSynchronously
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property IsCompleted() As Boolean Implements System.IAsyncResult.IsCompleted
            Get
                Return True
            End Get
        End Property

    End Class

End Class
