Imports System.ComponentModel


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MessageHistory3
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.grdDevice = New System.Windows.Forms.DataGridView
        Me.Navigation = New System.Windows.Forms.ToolStrip
        Me.NavRight = New System.Windows.Forms.ToolStripButton
        Me.Nav2 = New System.Windows.Forms.ToolStripSeparator
        Me.NavPage = New System.Windows.Forms.ToolStripTextBox
        Me.NavLabel = New System.Windows.Forms.ToolStripLabel
        Me.Nav1 = New System.Windows.Forms.ToolStripSeparator
        Me.NavLeft = New System.Windows.Forms.ToolStripButton
        Me.Toolbar = New System.Windows.Forms.ToolStrip
        Me.tsLabel = New System.Windows.Forms.ToolStripLabel
        Me.tsNew = New System.Windows.Forms.ToolStripButton
        Me.tsDelete = New System.Windows.Forms.ToolStripButton
        Me.tsSearch = New System.Windows.Forms.ToolStripTextBox
        Me.tsSearchButton = New System.Windows.Forms.ToolStripButton
        Me.tsBlank = New System.Windows.Forms.ToolStripLabel
        Me.tsView = New System.Windows.Forms.ToolStripDropDownButton
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tsThreads = New System.Windows.Forms.ToolStripMenuItem
        Me.tsMessages = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tsShowFirst = New System.Windows.Forms.ToolStripMenuItem
        Me.tsShowLast = New System.Windows.Forms.ToolStripMenuItem
        Me.FdgToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.colMsg1 = New System.Windows.Forms.DataGridViewImageColumn
        Me.colMsg3 = New System.Windows.Forms.DataGridViewLinkColumn
        Me.colMsg4 = New System.Windows.Forms.DataGridViewLinkColumn
        Me.colMsg5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.grdDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Navigation.SuspendLayout()
        Me.Toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'grdDevice
        '
        Me.grdDevice.AllowUserToAddRows = False
        Me.grdDevice.AllowUserToDeleteRows = False
        Me.grdDevice.AllowUserToOrderColumns = True
        Me.grdDevice.AllowUserToResizeRows = False
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.grdDevice.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle6
        Me.grdDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdDevice.BackgroundColor = System.Drawing.Color.White
        Me.grdDevice.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdDevice.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdDevice.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.grdDevice.ColumnHeadersHeight = 24
        Me.grdDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdDevice.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colMsg1, Me.colMsg3, Me.colMsg4, Me.colMsg5})
        Me.grdDevice.Cursor = System.Windows.Forms.Cursors.Arrow
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdDevice.DefaultCellStyle = DataGridViewCellStyle7
        Me.grdDevice.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grdDevice.GridColor = System.Drawing.Color.Black
        Me.grdDevice.Location = New System.Drawing.Point(0, 31)
        Me.grdDevice.MultiSelect = False
        Me.grdDevice.Name = "grdDevice"
        Me.grdDevice.RowHeadersVisible = False
        Me.grdDevice.RowTemplate.Height = 18
        Me.grdDevice.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdDevice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdDevice.ShowCellErrors = False
        Me.grdDevice.ShowCellToolTips = False
        Me.grdDevice.ShowEditingIcon = False
        Me.grdDevice.ShowRowErrors = False
        Me.grdDevice.Size = New System.Drawing.Size(514, 309)
        Me.grdDevice.TabIndex = 2
        '
        'Navigation
        '
        Me.Navigation.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Navigation.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Navigation.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NavRight, Me.Nav2, Me.NavPage, Me.NavLabel, Me.Nav1, Me.NavLeft})
        Me.Navigation.Location = New System.Drawing.Point(0, 340)
        Me.Navigation.Name = "Navigation"
        Me.Navigation.Size = New System.Drawing.Size(514, 25)
        Me.Navigation.Stretch = True
        Me.Navigation.TabIndex = 4
        '
        'NavRight
        '
        Me.NavRight.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.NavRight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NavRight.Image = My.Resources.PageRight
        Me.NavRight.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NavRight.Name = "NavRight"
        Me.NavRight.Size = New System.Drawing.Size(23, 22)
        Me.NavRight.ToolTipText = "Page right"
        '
        'Nav2
        '
        Me.Nav2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.Nav2.Name = "Nav2"
        Me.Nav2.Size = New System.Drawing.Size(6, 25)
        '
        'NavPage
        '
        Me.NavPage.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.NavPage.Name = "NavPage"
        Me.NavPage.Size = New System.Drawing.Size(46, 25)
        Me.NavPage.Text = "1"
        Me.NavPage.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'NavLabel
        '
        Me.NavLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.NavLabel.Name = "NavLabel"
        Me.NavLabel.Size = New System.Drawing.Size(33, 22)
        Me.NavLabel.Text = "Page"
        '
        'Nav1
        '
        Me.Nav1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.Nav1.Name = "Nav1"
        Me.Nav1.Size = New System.Drawing.Size(6, 25)
        '
        'NavLeft
        '
        Me.NavLeft.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.NavLeft.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NavLeft.Image = My.Resources.PageLeft
        Me.NavLeft.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NavLeft.Name = "NavLeft"
        Me.NavLeft.Size = New System.Drawing.Size(23, 22)
        Me.NavLeft.ToolTipText = "Page left"
        '
        'Toolbar
        '
        Me.Toolbar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Toolbar.AutoSize = False
        Me.Toolbar.Dock = System.Windows.Forms.DockStyle.None
        Me.Toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsLabel, Me.tsNew, Me.tsDelete, Me.tsSearch, Me.tsSearchButton, Me.tsBlank, Me.tsView})
        Me.Toolbar.Location = New System.Drawing.Point(0, 0)
        Me.Toolbar.Name = "Toolbar"
        Me.Toolbar.Size = New System.Drawing.Size(514, 31)
        Me.Toolbar.Stretch = True
        Me.Toolbar.TabIndex = 12
        '
        'tsLabel
        '
        Me.tsLabel.AutoSize = False
        Me.tsLabel.Name = "tsLabel"
        Me.tsLabel.Size = New System.Drawing.Size(2, 24)
        '
        'tsNew
        '
        Me.tsNew.Image = My.Resources.NewMessage16
        Me.tsNew.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsNew.Name = "tsNew"
        Me.tsNew.Size = New System.Drawing.Size(86, 28)
        Me.tsNew.Text = "New group"
        Me.tsNew.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsNew.ToolTipText = "New message"
        '
        'tsDelete
        '
        Me.tsDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsDelete.Enabled = False
        Me.tsDelete.Image = My.Resources.Remove16
        Me.tsDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsDelete.Name = "tsDelete"
        Me.tsDelete.Size = New System.Drawing.Size(23, 28)
        Me.tsDelete.Text = "Delete message"
        Me.tsDelete.ToolTipText = "Delete message"
        '
        'tsSearch
        '
        Me.tsSearch.AutoSize = False
        Me.tsSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsSearch.ForeColor = System.Drawing.Color.LightGray
        Me.tsSearch.Name = "tsSearch"
        Me.tsSearch.Size = New System.Drawing.Size(328, 23)
        Me.tsSearch.Text = "(Enter search text)"
        '
        'tsSearchButton
        '
        Me.tsSearchButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsSearchButton.Image = My.Resources.Search16
        Me.tsSearchButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsSearchButton.Name = "tsSearchButton"
        Me.tsSearchButton.Size = New System.Drawing.Size(23, 28)
        Me.tsSearchButton.Text = "Search"
        '
        'tsBlank
        '
        Me.tsBlank.AutoSize = False
        Me.tsBlank.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsBlank.Name = "tsBlank"
        Me.tsBlank.Size = New System.Drawing.Size(0, 24)
        Me.tsBlank.Visible = False
        '
        'tsView
        '
        Me.tsView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewToolStripMenuItem, Me.ShowToolStripMenuItem})
        Me.tsView.Image = My.Resources.PresenceView16
        Me.tsView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsView.Name = "tsView"
        Me.tsView.Size = New System.Drawing.Size(29, 28)
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsThreads, Me.tsMessages})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(103, 22)
        Me.ViewToolStripMenuItem.Text = "&View"
        '
        'tsThreads
        '
        Me.tsThreads.Checked = True
        Me.tsThreads.CheckOnClick = True
        Me.tsThreads.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsThreads.Name = "tsThreads"
        Me.tsThreads.Size = New System.Drawing.Size(125, 22)
        Me.tsThreads.Text = "&Threads"
        '
        'tsMessages
        '
        Me.tsMessages.CheckOnClick = True
        Me.tsMessages.Name = "tsMessages"
        Me.tsMessages.Size = New System.Drawing.Size(125, 22)
        Me.tsMessages.Text = "&Messages"
        '
        'ShowToolStripMenuItem
        '
        Me.ShowToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsShowFirst, Me.tsShowLast})
        Me.ShowToolStripMenuItem.Name = "ShowToolStripMenuItem"
        Me.ShowToolStripMenuItem.Size = New System.Drawing.Size(103, 22)
        Me.ShowToolStripMenuItem.Text = "&Show"
        '
        'tsShowFirst
        '
        Me.tsShowFirst.CheckOnClick = True
        Me.tsShowFirst.Name = "tsShowFirst"
        Me.tsShowFirst.Size = New System.Drawing.Size(145, 22)
        Me.tsShowFirst.Text = "&First message"
        '
        'tsShowLast
        '
        Me.tsShowLast.Checked = True
        Me.tsShowLast.CheckOnClick = True
        Me.tsShowLast.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsShowLast.Name = "tsShowLast"
        Me.tsShowLast.Size = New System.Drawing.Size(145, 22)
        Me.tsShowLast.Text = "&Last message"
        '
        'FdgToolStripMenuItem
        '
        Me.FdgToolStripMenuItem.Name = "FdgToolStripMenuItem"
        Me.FdgToolStripMenuItem.Size = New System.Drawing.Size(32, 19)
        '
        'DddToolStripMenuItem
        '
        Me.DddToolStripMenuItem.Name = "DddToolStripMenuItem"
        Me.DddToolStripMenuItem.Size = New System.Drawing.Size(32, 19)
        '
        'AToolStripMenuItem
        '
        Me.AToolStripMenuItem.Name = "AToolStripMenuItem"
        Me.AToolStripMenuItem.Size = New System.Drawing.Size(32, 19)
        '
        'BToolStripMenuItem
        '
        Me.BToolStripMenuItem.Name = "BToolStripMenuItem"
        Me.BToolStripMenuItem.Size = New System.Drawing.Size(32, 19)
        '
        'colMsg1
        '
        Me.colMsg1.HeaderText = ""
        Me.colMsg1.Name = "colMsg1"
        Me.colMsg1.Width = 30
        '
        'colMsg3
        '
        Me.colMsg3.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.colMsg3.DefaultCellStyle = DataGridViewCellStyle8
        Me.colMsg3.HeaderText = "From"
        Me.colMsg3.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.colMsg3.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colMsg3.Name = "colMsg3"
        Me.colMsg3.ReadOnly = True
        Me.colMsg3.TrackVisitedState = False
        Me.colMsg3.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colMsg3.Width = 90
        '
        'colMsg4
        '
        Me.colMsg4.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colMsg4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.colMsg4.DefaultCellStyle = DataGridViewCellStyle9
        Me.colMsg4.HeaderText = "Message"
        Me.colMsg4.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.colMsg4.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colMsg4.MinimumWidth = 60
        Me.colMsg4.Name = "colMsg4"
        Me.colMsg4.TrackVisitedState = False
        Me.colMsg4.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        '
        'colMsg5
        '
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.colMsg5.DefaultCellStyle = DataGridViewCellStyle10
        Me.colMsg5.HeaderText = "Time"
        Me.colMsg5.Name = "colMsg5"
        Me.colMsg5.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colMsg5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colMsg5.Width = 70
        '
        'MessageHistory3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Toolbar)
        Me.Controls.Add(Me.Navigation)
        Me.Controls.Add(Me.grdDevice)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "MessageHistory3"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(514, 365)
        CType(Me.grdDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Navigation.ResumeLayout(False)
        Me.Navigation.PerformLayout()
        Me.Toolbar.ResumeLayout(False)
        Me.Toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grdDevice As System.Windows.Forms.DataGridView
    Friend WithEvents NavRight As System.Windows.Forms.ToolStripButton
    Friend WithEvents NavLeft As System.Windows.Forms.ToolStripButton
    Friend WithEvents Nav1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Nav2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents NavPage As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents NavLabel As System.Windows.Forms.ToolStripLabel
    Public WithEvents Navigation As System.Windows.Forms.ToolStrip
    Friend WithEvents Toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents tsLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsSearch As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tsNew As System.Windows.Forms.ToolStripButton
    Public WithEvents tsView As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsMessages As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsThreads As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsShowFirst As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsShowLast As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsSearchButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FdgToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DddToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsBlank As System.Windows.Forms.ToolStripLabel
    Friend WithEvents colMsg1 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colMsg3 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents colMsg4 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents colMsg5 As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
