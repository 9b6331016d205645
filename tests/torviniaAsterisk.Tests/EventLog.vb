''' <summary>
''' The events a driver raises, with a wait for the next one that fits. Drivers raise some events on pool threads, so
''' they may come in out of order: a device's connection events are taken in the order of their EventNo, the others as
''' they come.
''' </summary>
Public Class EventLog
  Private ReadOnly m_Events As New List(Of dbPacket)
  Private ReadOnly m_Taken As New HashSet(Of dbPacket)
  Private ReadOnly m_LastNo As New Dictionary(Of String, Integer)

  Public Sub Add(p As dbPacket)
    SyncLock m_Events
      m_Events.Add(p)
      Threading.Monitor.PulseAll(m_Events)
    End SyncLock
  End Sub

  ''' <summary>The first event not taken yet that fits (after the device's last one, when bOrdered); Nothing after the time-out.</summary>
  Public Function WaitFor(fits As Func(Of dbPacket, Boolean), Optional iMs As Integer = 5000, Optional bOrdered As Boolean = False) As dbPacket
    Dim dEnd As Date = Now.AddMilliseconds(iMs)
    SyncLock m_Events
      Do
        Dim p As dbPacket = m_Events.Where(Function(x) Not m_Taken.Contains(x) AndAlso (Not bOrdered OrElse CInt(x.Value("EventNo", 0)) > LastNo(x)) AndAlso fits(x)).
                                     OrderBy(Function(x) CInt(x.Value("EventNo", 0))).FirstOrDefault()
        If p IsNot Nothing Then
          m_Taken.Add(p)
          If bOrdered Then m_LastNo(CStr(p.Value("Device", ""))) = CInt(p.Value("EventNo", 0))
          Return p
        End If
        Dim iLeft As Integer = CInt((dEnd - Now).TotalMilliseconds)
        If iLeft <= 0 Then Return Nothing
        Threading.Monitor.Wait(m_Events, iLeft)
      Loop
    End SyncLock
  End Function

  Private Function LastNo(p As dbPacket) As Integer
    Dim i As Integer = 0
    m_LastNo.TryGetValue(CStr(p.Value("Device", "")), i)
    Return i
  End Function

  ''' <summary>The device's next connection event in the state (CLEARED: removed), on the connection given if any.</summary>
  Public Function Connection(sDevice As String, sState As String, Optional sConnection As String = "", Optional iMs As Integer = 5000) As dbPacket
    Return WaitFor(Function(p) p.Value("Entity") = "CONNECTION" AndAlso p.Value("Device") = sDevice AndAlso
                     (sConnection = "" OrElse p.Value("Connection") = sConnection) AndAlso
                     If(sState = "CLEARED", p.Value("Event") = "Remove", p.Value("State") = sState AndAlso p.Value("Event") = "Update"), iMs, True)
  End Function

  Public Function Device(sDevice As String, sField As String, Optional iMs As Integer = 5000) As dbPacket
    Return WaitFor(Function(p) p.Value("Entity") = "DEVICE" AndAlso p.Value("Device") = sDevice AndAlso p.HasValue(sField), iMs)
  End Function

  ''' <summary>A device event that sets the field to the value.</summary>
  Public Function Device(sDevice As String, sField As String, sValue As String, Optional iMs As Integer = 5000) As dbPacket
    Return WaitFor(Function(p) p.Value("Entity") = "DEVICE" AndAlso p.Value("Device") = sDevice AndAlso p.Value(sField) = sValue, iMs)
  End Function

  Public Function Equipment(sState As String, Optional iMs As Integer = 5000) As dbPacket
    Return WaitFor(Function(p) p.Value("Entity") = "EQUIPMENT" AndAlso p.Value("Values\State") = sState, iMs)
  End Function
End Class
