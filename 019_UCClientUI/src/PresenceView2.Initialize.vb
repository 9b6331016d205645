' Shows a presence list under a toolbar of page buttons. Initialize reads EquipmentId from the
' device's Data packet and passes the rest of the setup to the three-argument Initialize. AddPage
' adds pages to the toolbar, and ToolbarVisible resizes ListView1 around it. Each routine sends
' errors to DealError and resumes at the next statement.
Partial Public Class PresenceView2
    Inherits System.Windows.Forms.UserControl

    Public WithEvents mnuHistory As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSendMsg As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents tsMenu As System.Windows.Forms.ToolStripDropDownButton


#Region ".   Initialization   ."
    Public Overloads Sub Initialize(ByVal _Device As UCClient.Interfaces.IDevice, _
                           ByVal sEntityType As String, _
                           ByVal Filter As UCClient.dbFilter, _
                           ByVal sPictureType As String)

        On Error GoTo ErrorHandler

        ' Set layout device interface
        m_Device = _Device
        m_DeviceT = _Device

        Dim xStation As UCClient.dbPacket
        xStation = m_Device.GetProperty("Data")
        m_EquipmentId = xStation.Value("EquipmentId")

        Initialize(sEntityType, Filter, sPictureType)

        Exit Sub

ErrorHandler:
        ' Resume Next continues after the failing statement, so the Initialize call above still
        ' runs.
        DealError(Err.Description & "  @  PresenceView.Initialize2")
        Resume Next
    End Sub

#End Region

    Private Sub PresenceView2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        ' InStr gives 0 when '-beta', matched ignoring case, is absent from the command line.
        StyleToolStripMenuItem.Visible = InStr(Command(), "-beta", CompareMethod.Text) > 0

Exit_Sub:
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  PresenceView.Load")
        Resume Next
    End Sub

    Public Property ToolbarVisible() As Boolean
        Get
            Return Toolbar.Visible
        End Get
        Set(ByVal value As Boolean)
            On Error GoTo ErrorHandler
            Toolbar.Visible = value
            If value Then
                ' Example: Height 300 and Toolbar.Bottom 25 give Top 25 and Height 275.
                ListView1.Top = Toolbar.Bottom
                ListView1.Height = Me.Height - Toolbar.Bottom
            Else
                ListView1.Top = 0
                ListView1.Height = Me.Height
            End If
            Exit Property
ErrorHandler:
            DealError(Err.Description & "  @  PresenceView.ToolbarVisible(Set)")
            Resume Next
        End Set

    End Property

    Public Sub AddPage(ByVal xPage As UCClient.dbPacket)
        On Error GoTo ErrorHandler

        ' All and Users packets attach to the fixed buttons rather than adding a new one.
        If IsTrue(xPage.Value("All")) Then
            tsAll.Tag = xPage
        ElseIf IsTrue(xPage.Value("Users")) Then
            tsUsers.Tag = xPage
        Else
            Dim Tab As New ToolStripButton
            Tab.Text = xPage.Value("Label")
            Tab.ToolTipText = Tab.Text
            Tab.BackColor = Toolbar.BackColor
            Tab.ImageAlign = ContentAlignment.MiddleLeft
            ' The tag holds a clone of the packet.
            Tab.Tag = xPage.Clone("Page")
            Tab.DoubleClickEnabled = True
            ' Count - 3 inserts before the last three items, e.g. index 2 of five, keeping those
            ' items at the end.
            Toolbar.Items.Insert(Toolbar.Items.Count - 3, Tab)
            ' Re-lays out the toolbar with the new button.
            Toolbar_Resize(Nothing, Nothing)

            AddHandler Tab.Click, AddressOf tsPage_Click
            AddHandler Tab.DoubleClick, AddressOf tsPage_DoubleClick
        End If

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  PresenceView.AddPage")
        Resume Next
    End Sub
End Class
