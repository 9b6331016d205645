' The live list of peers that 019's PresenceList watches (m_Peers): a list of Peer with the same
' Added/Updated/Removed events as Entities.
Public Class Peers : Inherits List(Of Peer)
  Implements IDisposable
  Public Event Added(sEntityId As String, _Peer As Peer)
  Public Event Updated(sEntityId As String, _Peer As Peer, sChanges As String)
  Public Event Removed(sEntityId As String)
  Public Sub Dispose() Implements IDisposable.Dispose
    Clear()
  End Sub
End Class
