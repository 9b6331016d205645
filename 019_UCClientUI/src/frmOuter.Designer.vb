<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOuter
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOuter))
        Me.FocusTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.labBranding = New System.Windows.Forms.Label()
        Me.btnMenu = New ctlRollover()
        Me.btnMin = New ctlRollover()
        Me.btnMax = New ctlRollover()
        Me.btnClose = New ctlRollover()
        Me.TopPanel.SuspendLayout()
        CType(Me.btnMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnMax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TopPanel
        '
        Me.TopPanel.BackColor = System.Drawing.Color.Transparent
        Me.TopPanel.Controls.Add(Me.btnMenu)
        Me.TopPanel.Controls.Add(Me.btnMin)
        Me.TopPanel.Controls.Add(Me.btnMax)
        Me.TopPanel.Controls.Add(Me.btnClose)
        Me.TopPanel.Controls.Add(Me.labBranding)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "TopPanel"
        Me.TopPanel.Size = New System.Drawing.Size(350, 26)
        Me.TopPanel.TabIndex = 16
        '
        'labBranding
        '
        Me.labBranding.BackColor = System.Drawing.Color.Transparent
        Me.labBranding.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labBranding.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.labBranding.Location = New System.Drawing.Point(72, 5)
        Me.labBranding.Name = "labBranding"
        Me.labBranding.Size = New System.Drawing.Size(175, 20)
        Me.labBranding.TabIndex = 117
        Me.labBranding.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnMenu
        '
        Me.btnMenu.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnMenu.Image = CType(resources.GetObject("btnMenu.Image"), System.Drawing.Image)
        Me.btnMenu.Location = New System.Drawing.Point(6, 10)
        Me.btnMenu.Name = "btnMenu"
        Me.btnMenu.RolloverImage = "Menu"
        Me.btnMenu.Size = New System.Drawing.Size(14, 14)
        Me.btnMenu.TabIndex = 118
        Me.btnMenu.TabStop = False
        '
        'btnMin
        '
        Me.btnMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMin.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnMin.Image = CType(resources.GetObject("btnMin.Image"), System.Drawing.Image)
        Me.btnMin.Location = New System.Drawing.Point(289, 10)
        Me.btnMin.Name = "btnMin"
        Me.btnMin.RolloverImage = "Minimize"
        Me.btnMin.Size = New System.Drawing.Size(14, 14)
        Me.btnMin.TabIndex = 119
        Me.btnMin.TabStop = False
        '
        'btnMax
        '
        Me.btnMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMax.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnMax.Image = CType(resources.GetObject("btnMax.Image"), System.Drawing.Image)
        Me.btnMax.Location = New System.Drawing.Point(306, 10)
        Me.btnMax.Name = "btnMax"
        Me.btnMax.RolloverImage = "Maximize"
        Me.btnMax.Size = New System.Drawing.Size(14, 14)
        Me.btnMax.TabIndex = 120
        Me.btnMax.TabStop = False
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.Location = New System.Drawing.Point(323, 10)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.RolloverImage = "Close"
        Me.btnClose.Size = New System.Drawing.Size(14, 14)
        Me.btnClose.TabIndex = 121
        Me.btnClose.TabStop = False
        '
        'frmOuter
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(350, 302)
        Me.ControlBox = False
        Me.Controls.Add(Me.TopPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOuter"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopPanel.ResumeLayout(False)
        CType(Me.btnMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnMax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FocusTimer As System.Windows.Forms.Timer
    Public WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents labBranding As System.Windows.Forms.Label
    Friend WithEvents btnMenu As ctlRollover
    Friend WithEvents btnMin As ctlRollover
    Friend WithEvents btnMax As ctlRollover
    Friend WithEvents btnClose As ctlRollover
End Class
