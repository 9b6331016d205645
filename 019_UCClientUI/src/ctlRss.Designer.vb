<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlRss
    Inherits System.Windows.Forms.UserControl

    Private Sub InitializeComponent()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.Toolbar = New System.Windows.Forms.ToolStrip()
        Me.tsLabel = New System.Windows.Forms.ToolStripLabel()
        Me.tsAll = New System.Windows.Forms.ToolStripButton()
        Me.tsBlank = New System.Windows.Forms.ToolStripLabel()
        Me.tsMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.Toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'WebBrowser1
        '
        Me.WebBrowser1.AllowWebBrowserDrop = False
        Me.WebBrowser1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 23)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(150, 127)
        Me.WebBrowser1.TabIndex = 0
        '
        'Toolbar
        '
        Me.Toolbar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Toolbar.AutoSize = False
        Me.Toolbar.Dock = System.Windows.Forms.DockStyle.None
        Me.Toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsLabel, Me.tsAll, Me.tsBlank, Me.tsMenu})
        Me.Toolbar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.Toolbar.Location = New System.Drawing.Point(0, 0)
        Me.Toolbar.Name = "Toolbar"
        Me.Toolbar.Size = New System.Drawing.Size(150, 24)
        Me.Toolbar.Stretch = True
        Me.Toolbar.TabIndex = 14
        '
        'tsLabel
        '
        Me.tsLabel.AutoSize = False
        Me.tsLabel.Name = "tsLabel"
        Me.tsLabel.Size = New System.Drawing.Size(2, 24)
        '
        'tsAll
        '
        Me.tsAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tsAll.DoubleClickEnabled = True
        Me.tsAll.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsAll.Name = "tsAll"
        Me.tsAll.Size = New System.Drawing.Size(55, 19)
        Me.tsAll.Text = "All news"
        Me.tsAll.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsAll.ToolTipText = "All"
        '
        'tsBlank
        '
        Me.tsBlank.AutoSize = False
        Me.tsBlank.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsBlank.Name = "tsBlank"
        Me.tsBlank.Size = New System.Drawing.Size(0, 100)
        '
        'tsMenu
        '
        Me.tsMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsAdd, Me.tsEdit, Me.tsRemove})
        Me.tsMenu.Image = My.Resources.Resources.PresenceView16
        Me.tsMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsMenu.Name = "tsMenu"
        Me.tsMenu.Size = New System.Drawing.Size(29, 20)
        '
        'tsAdd
        '
        Me.tsAdd.Name = "tsAdd"
        Me.tsAdd.Size = New System.Drawing.Size(117, 22)
        Me.tsAdd.Text = "&Add"
        '
        'tsEdit
        '
        Me.tsEdit.Name = "tsEdit"
        Me.tsEdit.Size = New System.Drawing.Size(117, 22)
        Me.tsEdit.Text = "&Edit"
        '
        'tsRemove
        '
        Me.tsRemove.Enabled = False
        Me.tsRemove.Name = "tsRemove"
        Me.tsRemove.Size = New System.Drawing.Size(117, 22)
        Me.tsRemove.Text = "&Remove"
        '
        'ctlRss
        '
        Me.Controls.Add(Me.Toolbar)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "ctlRss"
        Me.Toolbar.ResumeLayout(False)
        Me.Toolbar.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents tsLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsBlank As System.Windows.Forms.ToolStripLabel
    Public WithEvents tsMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
End Class
