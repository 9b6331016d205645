' Sets up and runs the configuration dialog, and releases the test device when the form closes.
' AttemptConfigure stores the caption and config packet, picks the device type, and chooses which
' selection panel to show. It then either shows the form modally or, in silent mode, runs the load
' and save handlers directly. Either way it returns m_Result. Unless DebugMode is defined, errors
' go to DealError and execution resumes at the next statement.
#Region "Imports"
Imports System.Windows.Forms
Imports System.Drawing
Imports UCClient.Interfaces
Imports UCClient.Feed
Imports UCClient.Platform
Imports UCClient.XMLConversions
#End Region

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form


#Region "Interface"

    Public Function AttemptConfigure(ByVal sCaption As String, ByVal xConfig As UCClient.dbPacket) As UCClient.dbResult
#If Not DebugMode Then
        On Error GoTo conf_init
#End If
        m_Config = xConfig
        m_Caption = sCaption

        m_DevType = libBranding.GetBrandingText("Device", "devUC")
        ' A "-Demo1" switch anywhere on the command line, in any letter case, overrides the
        ' branded device type.
        If InStr(Command(), "-Demo1", CompareMethod.Text) > 0 Then
            m_DevType = "devEquipment"
        End If

        If IsTrue(xConfig.Value("Operator", Nothing)) And IsFalse(libBranding.GetBrandingInteger("BasicOperator", "0")) Then
            'Select operator first
            Me.pnlOperator.Visible = True
            Me.pnlUserMode.Visible = False
            ' The user-mode panel is hidden, so the operator panel moves up into its spot.
            Me.pnlOperator.Top = Me.pnlUserMode.Top

        ElseIf IsTrue(libBranding.GetBrandingInteger("DeviceUser", "0")) Then
            'Just select a device
            Me.pnlOperator.Visible = False
            Me.pnlUserMode.Visible = False
        Else
            Me.pnlOperator.Visible = False
            Me.pnlUserMode.Visible = True
        End If

        If IsTrue(xConfig.Value("Silent", Nothing)) Then
            ' Silent runs force USER mode and call Load then Save in that order, so the settings
            ' are saved without showing the form.
            xMachineSettings.Value("DeviceMode", Nothing) = "USER"
            frmConfig_Load(Nothing, Nothing)
            btnSave_Click(Nothing, Nothing)
        Else
            ShowDialog()
        End If
        Return m_Result
conf_init:
        DealError(Err.Description & "  @  frmConfig.AttemptConfigure")
        Resume Next
    End Function
#End Region

    Private Sub frmConfig_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
#If Not DebugMode Then
        On Error GoTo conf_Close
#End If
        m_Device = Nothing
        If Not devTest Is Nothing Then devTest.Unload()
        GC.Collect()
        Exit Sub
conf_Close:
        DealError(Err.Description & "  @  frmConfig.frmConfig_FormClosed")
        Resume Next
    End Sub

End Class
