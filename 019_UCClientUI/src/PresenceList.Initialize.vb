' Hosts a presence grid of peers with toolbar and context-menu actions. The constructor loads
' icons and records the action button widths. Both Initialize overloads stop early when gSession
' is Nothing, clear previous state through PresenceList_Disposed, size the grid and peer panel
' from the control's height, and finish with InitVars. The parameterless overload shows the add
' and remove buttons. The other one queries entities of one type under a filter, passes each
' returned packet to Devices_Added, and sets the mode to "FILTER".
Imports UCClient

Partial Public Class PresenceList
    Inherits System.Windows.Forms.UserControl

    Public ExtendedSupport As Boolean = False
    Public NoUsers As Boolean = False

    Private m_Basic As Boolean = False
    Public Columns As String = ""

    Private m_FirstParty As Boolean = False
    Private m_NoRescan As Boolean = False
    Private m_Group As String = ""
    Private m_Sort As String = "COLCURRENTTEL"
    Private m_Mode As String = ""
    Private m_View As String = ""
    Private m_Control As Boolean = True
    Private m_ActionId As String = ""
    Private m_ActionTel As String = ""
    Private m_CustomIds As String = ""
    ''' <summary>
    ''' Holds indices 0 to 3; the constructor fills only 1 to 3, with the make-call, transfer and
    ''' send-message button widths.
    ''' </summary>
    Private m_ActionWidth(3) As Integer
    Private m_NoSave As Boolean = True
    Private m_Closed As String = ""
    Private m_OpenUser As String = ""
    Private m_v3 As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        btnDial.Image = Resources.GetPicture("MakeCall16")
        tsMakeCall.Image = Resources.GetPicture("MakeCall16")
        tsTransfer.Image = Resources.GetPicture("Transfer16")
        tsSendMsg.Image = Resources.GetPicture("Message16")
        tsAdd.Image = Resources.GetPicture("PeerAdd16")
        tsRemove.Image = Resources.GetPicture("PeerRemove16")
        tsView.Image = Resources.GetPicture("PresenceView16")
        mnuMakeCall.Image = Resources.GetPicture("MakeCall16")
        mnuTransfer.Image = Resources.GetPicture("Transfer16")
        mnuSendMsg.Image = Resources.GetPicture("Message16")
        mnuSendEmail.Image = Resources.GetPicture("Email16")
        mnuHistory.Image = Resources.GetPicture("CallHistory16")
        mnuShowMap.Image = Resources.GetPicture("Locate16")
        ' Widths are read after InitializeComponent, once the toolbar items have been created.
        m_ActionWidth(1) = tsMakeCall.Width
        m_ActionWidth(2) = tsTransfer.Width
        m_ActionWidth(3) = tsSendMsg.Width

        pnlTransparent.BringToFront()
    End Sub

    Public Sub Initialize()
        ' An error jumps to Err_, which reports it through DealError with this method's tag, and
        ' Resume Next continues after the failing statement.
        On Error GoTo Err_

        GoTo SkipDispose
Err_:
        DealError(Err.Description & "  @  PresenceList.Initialize")
        Resume Next
SkipDispose:
        If gSession Is Nothing Then Exit Sub

        ' Runs before anything is rebuilt, so entries from an earlier initialization are cleared
        ' first.
        PresenceList_Disposed()
        m_Mode = ""
        mnuView.Visible = False

        m_Device = devCommon

        tsActions.Visible = False
        lblBorder.Visible = False

        ' Resize controls
        pnlPeer.Top = Me.Height - 75
        Grid.Height = Me.Height - Grid.Top - 74
        tsAdd.Visible = True
        tsRemove.Visible = True
        InitVars()
    End Sub

    Public Sub Initialize(ByVal sEntityType As String, ByVal Filter As dbFilter)
        On Error GoTo Err_

        GoTo SkipDispose
Err_:
        DealError(Err.Description & "  @  PresenceList.Initialize2")
        Resume Next
SkipDispose:
        Dim Fields As dbFields
        Dim sFields As String = ""
        Dim Packet As dbPacket

        If gSession Is Nothing Then Exit Sub

        PresenceList_Disposed()

        tsActions.Visible = False
        lblBorder.Visible = False

        ' Resize controls
        pnlPeer.Top = Me.Height - 75
        Grid.Height = Me.Height - Grid.Top - 74

        Select Case UCase(sEntityType)
            Case "DEVICE"
                sFields = "Id,ShortName,Name,Department,State,ClassType,Availability,UserState,AgentState,DirectionState,ContactState,DndState,ForwardState,MessageState,DDI,CurrentTel,Location,AbsenceText,Hide,Privacy,Email"
            Case "EXTENSION"
                sFields = "Id,ShortName,Name,Department,State,Availability,UserState,AgentState,DirectionState,ContactState,DndState,ForwardState,MessageState,DDI,CurrentTel,Location,AbsenceText,Hide,Privacy,Email"
                ' EXTENSION is rewritten to DEVICE, so the query and the hide field below both use
                ' the device entity.
                sEntityType = "DEVICE"
                ' Add filtering by device type
                ' Exclude common devices (Lines, Queues, Parks)
                Filter.Value("ClassType") = "DE"
                Filter.Add("ClassType", "DA")    ' ACD Agents
                Filter.Add("ClassType", "DV")    ' Voicemail ports
                Filter.Add("ClassType", "DP")    ' Paging groups

            Case "USER"
                sFields = "Id,ShortName,Name,Department,State,Availability,UserState,AgentState,DirectionState,ContactState,DndState,ForwardState,MessageState,CurrentTel,RegisteredDevices,DDI,Email,Location,AbsenceText,Hide,Disabled,Privacy"
            Case Else
                ' For an unknown type the control stays cleared, with an empty list, and InitVars
                ' is not called.
                Exit Sub
        End Select

        tsAdd.Visible = False
        tsRemove.Visible = False

        m_EntityType = sEntityType
        m_Filter = Filter
        Fields = New dbFields(sFields)
        ' For a device query this adds a field named sp_DEVICE_Hide with the value "''".
        Fields.Add("sp_" & sEntityType & "_Hide", "''")

        m_Devices = gSession.dbGetEntities(sEntityType, m_Filter, Fields, True)
        m_Mode = "FILTER"

        ' The flag stays raised while every packet goes through Devices_Added and is lowered
        ' before InitVars.
        m_NoRescan = True
        ' When the query returns Nothing, the loop is skipped and the list stays empty.
        If m_Devices IsNot Nothing Then
            For Each Packet In m_Devices
                Devices_Added(Packet.Id, Packet)
            Next
        End If

        m_NoRescan = False
        InitVars()
    End Sub

End Class
