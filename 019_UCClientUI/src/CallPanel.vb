' Shows telephony calls as a vertical stack of CallItem controls inside pnlCalls, one per
' connection in the Connections list. The list is filled either from a session query (the
' entity-type Initialize) or from device events (the device Initialize), which are checked against
' m_Filter by TestConn and merged by call id. List events are marshalled to the UI thread, raised
' outward and followed by Redraw, which sorts, builds or updates items, stacks them and picks one
' active connection. RaiseContact then reports that connection's contact only when it differs from
' the last one. HoldPressed and a two-second timer let repeated presses pick a call to unhold.
Imports UCClient
Public Class CallPanel
#Region "Constructor"
    '
    ' Constructor
    ''''''''''''''''' 
    Public Sub New()
        Me.InitializeComponent()

    End Sub
#End Region
    Public Sub Translate()
        ' Every handler in this class uses the same pattern: an error is logged through DealError
        ' with the routine name, and Resume Next continues at the statement after the one that
        ' failed, so a routine never throws to its caller.
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.Translate")
        Resume Next
SkipError:
        UCClientUi.Translate(Me)
    End Sub
#Region "Properties"
    '
    ' Properties
    '''''''''''''''''
    Public Property HeaderText() As String
        Get
            Return Me.Caption.Text
        End Get
        Set(value As String)
            Me.Caption.Text = value
            ' An empty or Nothing value hides the caption, because Len returns 0 for both.
            Me.Caption.Visible = (Len(value) > 0)
        End Set
    End Property

    ''' <summary>
    ''' The clone taken in Redraw, so callers cannot change the packet held by the active CallItem.
    ''' </summary>
    Public ReadOnly Property ActiveConnection As dbPacket
        Get
            Return m_ActiveConn
        End Get
    End Property
#End Region
#Region "Events"
    '
    ' Events
    '''''''''''''''''
    '
    Public Event ContactChange(xContact As dbPacket, bConnected As Boolean)
    '
    Public Event ConnectionClick(ByVal sConnectionId As String, ByVal xConnection As dbPacket)
    '
    Public Event ConnectionUpdate(ByVal sConnectionId As String, ByVal xConnection As dbPacket)
    '
    Public Event ConnectionRemove(ByVal sConnectionId As String)
#End Region
#Region "Connection Entity"
    '
    ' Connection Entity and Events
    '''''''''''''''''''''''''''''''''''''''''''''''
    Public EntityName As String = ""
    ''' <summary>
    ''' Copied onto a CallItem only when Redraw creates it, so changing this later leaves existing
    ''' items as they are.
    ''' </summary>
    Public ShowActions As Boolean = False
    ''' <summary>
    ''' Declared WithEvents, so each Initialize that assigns a new list also moves the Added,
    ''' Removed and Updated handlers onto it.
    ''' </summary>
    Private WithEvents Connections As Entities

    ''' <summary>
    ''' Device mode: starts with an empty list that m_Device_DeviceEvent fills, and keeps the filter
    ''' for TestConn and drag-and-drop. Any error is logged and skipped, so this returns True.
    ''' </summary>
    Public Function Initialize(_Device As Interfaces.IDeviceTelephony, _Filter As dbFilter) As Boolean
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.Initialize2")
        Resume Next
SkipError:
        Connections = New Entities()
        m_Device = _Device
        m_Filter = _Filter
        lblShadow.Image = libBranding.GetBrandingImage("PanelBack")
        Redraw()
        Return True
    End Function

    ''' <summary>
    ''' Session mode: loads existing CONNECTION or CALL entities; CONNECTION also requests the call
    ''' fields. It returns False, leaving EntityName and the list unchanged, when there is no
    ''' session or the type is not one of these two.
    ''' </summary>
    Public Function Initialize(sEntityType As String, _Filter As dbFilter) As Boolean
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.Initialize")
        Resume Next
SkipError:
        If gSession Is Nothing Then Return False
        lblShadow.Image = libBranding.GetBrandingImage("PanelBack")
        ' Get the entities
        Select Case sEntityType
            Case "CONNECTION"
                Me.Connections = gSession.dbGetEntities("CONNECTION", _Filter, New dbFields("All,Call\All"), True)
            Case "CALL"
                Me.Connections = gSession.dbGetEntities("CALL", _Filter, New dbFields("All"), True)
            Case Else
                Return False
        End Select
        ' Save the entity type
        EntityName = sEntityType
        Redraw()
        Return True
    End Function
    '
    Private WithEvents m_Device As Interfaces.IDeviceTelephony = Nothing
    ''' <summary>
    ''' Holds the per-field criteria used by TestConn, and the State value that decides what a drop
    ''' does in pnlCalls_DragDrop.
    ''' </summary>
    Private m_Filter As dbFilter = Nothing
    '
    Private m_LastContact As dbPacket = Nothing
    Private m_ActiveConn As dbPacket = Nothing
    '
    Private WithEvents m_HoldTimer As Timer = Nothing
    ''' <summary>
    ''' Id of the call highlighted by HoldPressed; the timer tick unholds it, and empty means none
    ''' is selected.
    ''' </summary>
    Private m_HoldId As String = ""
    '
    Private Delegate Sub Delegate_DeviceEvent(ByVal Packet As dbPacket)
    Private Sub m_Device_DeviceEvent(Packet As dbPacket) Handles m_Device.DeviceEvent
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & " @ CallList.m_Device_DeviceEvent")
        Resume Next
SkipError:
        ' The device may raise events on another thread; the synchronous Invoke re-enters this
        ' handler on the UI thread, and the worker call then stops.
        If InvokeRequired Then
            Me.Invoke(New Delegate_DeviceEvent(AddressOf m_Device_DeviceEvent), Packet)
            Exit Sub
        End If
        ' Connections only
        Select Case UCase(Packet.Value("Event"))
            Case "CONNECTIONUPDATE"
                ' A connection that no longer passes the filter is treated as a removal.
                If Not TestConn(Packet) Then GoTo RemoveConnection
                ' Check for conncted "additional" calls
                Dim xConn As dbPacket = Connections("CallId", Packet.Value("CallId"))
                If xConn IsNot Nothing Then
                    ' Another connection already shares this CallId. An incoming additional call
                    ' is dropped, while an existing additional call gives way to the new main one.
                    If xConn.Id <> Packet.Id Then
                        ' Check for addtional calls changing to main calls
                        If IsTrue(Packet.Value("Additional")) Then
                            GoTo RemoveConnection
                        ElseIf IsTrue(xConn.Value("Additional")) Then
                            RemoveCall(xConn.Id)
                        End If
                    End If
                End If
                Me.Connections.Replace(Packet, True)
            Case "CONNECTIONREMOVE"
RemoveConnection:
                Call RemoveCall(Packet.Id)
            ' Any other event leaves the list alone and skips the redraw.
            Case Else
                Exit Sub
        End Select
        '
        Redraw()
    End Sub

    ' Connection list events
    Private Sub Connections_Added(sEntityId As String, _Entity As Entity) Handles Connections.Added
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.connections_Added")
        Resume Next
SkipError:
        ' An addition is reported the same way as an update with no listed changes, so listeners
        ' only need ConnectionUpdate.
        Connections_Updated(sEntityId, _Entity, "")
    End Sub
    Private Sub Connections_Removed(sEntityId As String) Handles Connections.Removed
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.Connections_Updated")
        Resume Next
SkipError:
        ' BeginInvoke queues the call on the UI thread without waiting for it.
        If InvokeRequired Then
            Me.BeginInvoke(New Delegate_Removed(AddressOf Connections_Removed), sEntityId)
            Exit Sub
        End If
        '
        RaiseEvent ConnectionRemove(sEntityId)
        ' ConnectionRemove is raised before the item is removed, so handlers can still find it in
        ' the panel.
        RemoveCall(sEntityId)
        Redraw()
    End Sub
    Sub RemoveCall(sConnId As String)
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.RemoveCall")
        Resume Next
SkipError:
        ' The control name equals the connection id (set in Redraw), so lookup is by key. The list
        ' entry is removed only when such a control exists; an entity without its own item stays
        ' in Connections.
        If pnlCalls.Controls.ContainsKey(sConnId) Then
            Dim xItem As CallItem = pnlCalls.Controls(sConnId)
            pnlCalls.Controls.Remove(xItem)
            Me.Connections.Remove(sConnId)
            ' Detaching the handler before Dispose matches the AddHandler in Redraw.
            RemoveHandler xItem.ConnectionClick, AddressOf CallItem_ConnectionClick
            xItem.Dispose()
        End If
    End Sub
    Private Sub Connections_Updated(sEntityId As String, _Entity As dbPacket, sChanges As String) Handles Connections.Updated
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.connections_Updated")
        Resume Next
SkipError:
        If InvokeRequired Then
            Me.BeginInvoke(New Delegate_ListUpdated(AddressOf Connections_Updated), sEntityId, _Entity, sChanges)
            Exit Sub
        End If
        '
        RaiseEvent ConnectionUpdate(sEntityId, _Entity)
        Redraw()
    End Sub
#End Region
#Region "Draw"
    '
    ' Redraw
    Public Sub Redraw()
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.Redraw")
        Resume Next
SkipError:
        ' Starting at -1 and advancing by Height-1 overlaps neighbouring borders by one pixel;
        ' with 40-pixel items the tops are -1, 38, 77.
        Dim yPos As Integer = -1
        If Connections Is Nothing Then Exit Sub
        If Connections.Packet Is Nothing Then Exit Sub
        '
        Connections.Packet.Sort("Start", True)
        '
        Me.SuspendLayout()
        Dim xItem As CallItem
        Dim xActive As CallItem = Nothing
        For Each xConn As dbPacket In Connections
            ' Connections that already have an item are redrawn in place, keeping their control
            ' and position order.
            If pnlCalls.Controls.ContainsKey(xConn.Id) Then
                xItem = pnlCalls.Controls(xConn.Id)
                xItem.Redraw(xConn)
            Else
                ' additional calls
                Dim sHash As String = xConn.Value("Hash")
                If Len(sHash) > 0 Then
                    For Each eCtrl As Control In pnlCalls.Controls
                        If TypeOf eCtrl IsNot CallItem Then Continue For
                        ' Len is used as a Boolean here: any non-empty Additional value turns on
                        ' the hash match against existing items.
                        If Len(xConn.Value("Additional")) Then
                            If CType(eCtrl, CallItem).Connection.Value("Hash") = sHash Then
                                ' If Not Additional, redraw the existing item
                                If Not IsTrue(xConn.Value("Additional")) Then
                                    CType(eCtrl, CallItem).Redraw(xConn)
                                End If
                                ' A connection matched by hash gets no item of its own and skips
                                ' layout and active-call selection; a non-additional one first
                                ' refreshes the matching item.
                                GoTo Continue_on
                            End If
                        End If
                    Next
                End If
                xItem = New CallItem()
                xItem.ShowActions = Me.ShowActions
                xItem.Width = pnlCalls.ClientSize.Width
                xItem.Name = xConn.Id
                xItem.Redraw(xConn)
                AddHandler xItem.ConnectionClick, AddressOf CallItem_ConnectionClick
                pnlCalls.Controls.Add(xItem)
                ' BringToFront moves the new item to index 0 of pnlCalls.Controls, which sets the
                ' order HoldPressed walks.
                xItem.BringToFront()
            End If
            ' Check for visible call
            Select Case xItem.State
                Case "CONNECTED"
                    xActive = xItem
                Case "DIALING", "DIALTONE", "NETWORK", "RINGBACK"
                    xActive = xItem
                Case "BUSY", "CONFERENCED", "RINGING"
                    If xActive Is Nothing Then
                        xActive = xItem
                    Else
                        Select Case xActive.State
                            Case "HELD", "HELDXFER", "DISCONNECTED"
                                xActive = xItem
                        End Select
                    End If
                Case "HELD", "HELDXFER"
                    If xActive Is Nothing Then xActive = xItem
                Case "DISCONNECTED"
                    If xActive Is Nothing Then xActive = xItem
            End Select
            xItem.Top = yPos
            xItem.Left = 0
            yPos += (xItem.Height - 1)
Continue_on:
        Next
        ' Set the active connection
        If xActive IsNot Nothing Then
            ' With no candidate the active connection is cleared and a Nothing contact is
            ' reported, so listeners see the panel become idle.
            m_ActiveConn = xActive.Connection.Clone
            RaiseContact(xActive.Contact, xActive.State = "CONNECTED")
        Else
            m_ActiveConn = Nothing
            RaiseContact(Nothing, False)
        End If
        '
        Me.ResumeLayout(True)
    End Sub
    ' Test for a connection against child filter
    Public Function TestConn(ByVal xConn As dbPacket) As Boolean
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.TestConn")
        Resume Next
SkipError:
        ' No filter, or an "All" sub-packet, accepts every connection.
        If m_Filter Is Nothing Then Return True
        If m_Filter.HasSubPacket("All") Then Return True
        Dim sTest As String
        Dim sConnCriteria As String = ""
        Dim sConnTested As String = ""
        '
        'x="call~connection~user~contact", F=<call id="caz">CallCompleted</call><call id="chr">ReadyForAble</call><connection id="cab">Network</connection><connection id="cmr">ReadyForAble</connection>
        'x="extension~fullname", F=<extension id="576">X57 </extension>
        For Each xSubF As dbPacket In m_Filter.SubPackets
            sTest = UCase("<" & xSubF.Name & ">")
            ' The default passed to Value stands in for a missing field, so an absent field is not
            ' compared as empty.
            Dim sFieldId As String = UCase(xConn.Value(xSubF.Name, "x@~"))
            ' Once a field has matched, later sub-packets with the same name are skipped.
            If InStr(sConnTested, sTest) > 0 Then Continue For
            ' Names ending in ID match when the connection's value occurs anywhere in the
            ' sub-packet text (case-insensitive); other names need the whole text to be equal.
            If UCase(Strings.Right(xSubF.Name, 2)) = "ID" Then
                If InStr(xSubF.ToString, sFieldId, CompareMethod.Text) Then
                    sConnCriteria = Replace(sConnCriteria, sTest, "", Compare:=CompareMethod.Text) : sConnTested = sConnTested & sTest
                Else
                    sConnCriteria = sConnCriteria & sTest
                End If
            Else
                If UCase(xSubF.ToString) = sFieldId Then
                    sConnCriteria = Replace(sConnCriteria, sTest, "", Compare:=CompareMethod.Text) : sConnTested = sConnTested & sTest
                Else
                    If InStr(sConnCriteria, sTest) = 0 Then sConnCriteria = sConnCriteria & sTest
                End If
            End If
        Next
        ' Passes only when no field tag is left unmatched.
        Return (Len(sConnCriteria) = 0)
    End Function

    Private Sub pnlCalls_ClientSizeChanged(sender As Object, e As EventArgs) Handles pnlCalls.ClientSizeChanged
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.pnlCalls_ClientSizeChanged")
        Resume Next
SkipError:
        For Each xCall As Control In pnlCalls.Controls
            If TypeOf xCall Is Label Then Continue For
            ' Labels keep their own width; every other child is stretched to the panel's client
            ' width.
            xCall.Width = pnlCalls.ClientSize.Width
        Next
    End Sub

    ''' <summary>
    ''' Relays a click from any CallItem; attached in Redraw and detached in RemoveCall.
    ''' </summary>
    Sub CallItem_ConnectionClick(ByVal sConnectionId As String, ByVal xConnection As dbPacket)
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.CallItem_ConnectionClick")
        Resume Next
SkipError:
        RaiseEvent ConnectionClick(sConnectionId, xConnection)
    End Sub

    Private Sub Back_Paint(sender As Object, e As PaintEventArgs) Handles pnlCalls.Paint, Back.Paint
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.calBack_Paint")
        Resume Next
SkipError:
        ' Sender is late-bound, so the same handler outlines both panels. The minus-one sizes keep
        ' the right and bottom edges inside the control.
        e.Graphics.DrawRectangle(Pens.LightBlue, New Rectangle(0, 0, sender.Width - 1, sender.Height - 1))
    End Sub

    Sub RaiseContact(xContact As dbPacket, bConnected As Boolean)
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.RaiseContact")
        Resume Next
SkipError:
        ' null accounting
        If m_LastContact Is Nothing And xContact IsNot Nothing Then
            RaiseEvent ContactChange(xContact, bConnected)
        ElseIf m_LastContact IsNot Nothing And xContact Is Nothing Then
            RaiseEvent ContactChange(xContact, bConnected)
        ElseIf m_LastContact Is Nothing Then ' And xContact Is Nothing
            RaiseEvent ContactChange(Nothing, False)
        ElseIf xContact.OuterXml <> m_LastContact.OuterXml Then
            RaiseEvent ContactChange(xContact, bConnected)
        End If
        m_LastContact = xContact
    End Sub

    Sub HoldPressed()
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.HoldPressed")
        Resume Next
SkipError:
        ' Each press restarts a two-second timer. The first press numbers the items with no
        ' highlight. A second press within the window highlights the first item visited, and each
        ' later press moves the highlight to the next item. After the last item nothing is
        ' highlighted, m_HoldId is empty and the next press starts over.
        Dim bFirst As Boolean = False
        Dim iKey As Integer = 1
        Dim lastId As String = m_HoldId
        If m_HoldTimer IsNot Nothing Then
            m_HoldTimer.Stop() : m_HoldTimer = Nothing
            bFirst = (Len(m_HoldId) = 0)
        End If
        m_HoldTimer = New Timer()
        m_HoldTimer.Interval = 2000
        m_HoldTimer.Start()
        m_HoldId = ""
        ' Child controls are walked from the highest index down, numbering CallItems from 1 in
        ' that order.
        For i As Integer = pnlCalls.Controls.Count - 1 To 0 Step -1
            Dim xCtrl As Control = pnlCalls.Controls(i)
            If TypeOf xCtrl IsNot CallItem Then Continue For
            If bFirst Then
                DirectCast(xCtrl, CallItem).ShowLabel(iKey, True) : m_HoldId = DirectCast(xCtrl, CallItem).Id : bFirst = False
            Else
                DirectCast(xCtrl, CallItem).ShowLabel(iKey, False)
                If DirectCast(xCtrl, CallItem).Id = lastId Then bFirst = True
            End If
            iKey += 1
        Next
    End Sub

    Private Sub m_HoldTimer_Tick(sender As Object, e As EventArgs) Handles m_HoldTimer.Tick
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.m_HoldTimer_Tick")
        Resume Next
SkipError:
        ' Acts once: the timer is stopped and dropped, all labels are cleared, and the call
        ' selected by HoldPressed, if any, is unheld.
        m_HoldTimer.Stop() : m_HoldTimer = Nothing
        For Each xCtrl As Control In pnlCalls.Controls
            If TypeOf xCtrl IsNot CallItem Then Continue For
            DirectCast(xCtrl, CallItem).ShowLabel("", False)
        Next
        If Len(m_HoldId) > 0 Then m_Device.Unhold(m_HoldId)
        m_HoldId = ""
    End Sub

    Private Sub pnlCalls_DragDrop(sender As Object, e As DragEventArgs) Handles pnlCalls.DragDrop
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & "  @  CallPanel.pnlCalls_DragDrop")
        Resume Next
SkipError:
        ' Only a dropped dbPacket is handled.
        If e.Data.GetDataPresent(GetType(dbPacket)) = False Then Exit Sub
        ' Get the dragged contact
        Dim xContact As dbPacket = e.Data.GetData(GetType(dbPacket))
        '
        Select Case m_Filter.Value("State", "x")
            Case "CONNECTED"
                m_Device.Answer(xContact.Id)
            Case "HELD"
                m_Device.Hold(xContact.Id)
            Case "RINGING"
                If Len(xContact.Value("ShortName")) > 0 Then
                    m_Device.Pickup(xContact.Value("ShortName"))
                Else
                    m_Device.Answer(xContact.Id)
                End If
        End Select
    End Sub

    Private Sub pnlCalls_DragOver(sender As Object, e As DragEventArgs) Handles pnlCalls.DragOver
        On Error GoTo HandleError
        GoTo SkipError
HandleError:
        DealError(Err.Description & " @ CallPanel.pnlCalls_DragOver")
        Resume Next
SkipError:
        If e.Data.GetDataPresent(GetType(dbPacket)) = False Then Exit Sub
        ' The effect is reset first so a packet that reads back as Nothing is refused; only a real
        ' dbPacket allows Move.
        e.Effect = DragDropEffects.None
        '
        Dim xContact As dbPacket = e.Data.GetData(GetType(dbPacket))
        If xContact Is Nothing Then Exit Sub
        e.Effect = DragDropEffects.Move
    End Sub
#End Region
End Class
