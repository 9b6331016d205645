<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CallHistory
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
    'You can modify it using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.grdDevice = New System.Windows.Forms.DataGridView()
        Me.colCall1 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colCall2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCall3 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.colCall4 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.colCall6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCall5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Navigation = New System.Windows.Forms.ToolStrip()
        Me.NavRight = New System.Windows.Forms.ToolStripButton()
        Me.Nav2 = New System.Windows.Forms.ToolStripSeparator()
        Me.NavPage = New System.Windows.Forms.ToolStripTextBox()
        Me.NavLabel = New System.Windows.Forms.ToolStripLabel()
        Me.Nav1 = New System.Windows.Forms.ToolStripSeparator()
        Me.NavLeft = New System.Windows.Forms.ToolStripButton()
        Me.NavFilter = New System.Windows.Forms.ToolStripButton()
        Me.grdCalls = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn1 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewImageColumn3 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grdConnection = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn2 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DialDevice1 = New Global.UCClientUI.DialDevice()
        CType(Me.grdDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Navigation.SuspendLayout()
        CType(Me.grdCalls, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdConnection, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.grdDevice.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdDevice.BackgroundColor = System.Drawing.Color.White
        Me.grdDevice.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdDevice.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdDevice.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.grdDevice.ColumnHeadersHeight = 24
        Me.grdDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdDevice.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCall1, Me.Column2, Me.colCall2, Me.colCall3, Me.colCall4, Me.colCall6, Me.colCall5})
        Me.grdDevice.Cursor = System.Windows.Forms.Cursors.Arrow
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdDevice.DefaultCellStyle = DataGridViewCellStyle12
        Me.grdDevice.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grdDevice.GridColor = System.Drawing.Color.Black
        Me.grdDevice.Location = New System.Drawing.Point(0, 0)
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
        Me.grdDevice.Size = New System.Drawing.Size(507, 340)
        Me.grdDevice.TabIndex = 2
        Me.grdDevice.Visible = False
        '
        'colCall1
        '
        Me.colCall1.HeaderText = ""
        Me.colCall1.Name = "colCall1"
        Me.colCall1.Width = 30
        '
        'Column2
        '
        Me.Column2.HeaderText = ""
        Me.Column2.Name = "Column2"
        Me.Column2.Visible = False
        Me.Column2.Width = 20
        '
        'colCall2
        '
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.colCall2.DefaultCellStyle = DataGridViewCellStyle13
        Me.colCall2.HeaderText = "Date/Time"
        Me.colCall2.MinimumWidth = 60
        Me.colCall2.Name = "colCall2"
        Me.colCall2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colCall2.Width = 75
        '
        'colCall3
        '
        Me.colCall3.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.colCall3.DefaultCellStyle = DataGridViewCellStyle14
        Me.colCall3.HeaderText = "Telephone"
        Me.colCall3.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.colCall3.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colCall3.MinimumWidth = 60
        Me.colCall3.Name = "colCall3"
        Me.colCall3.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colCall3.TrackVisitedState = False
        Me.colCall3.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colCall3.Width = 85
        '
        'colCall4
        '
        Me.colCall4.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.colCall4.DefaultCellStyle = DataGridViewCellStyle15
        Me.colCall4.HeaderText = "Name"
        Me.colCall4.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.colCall4.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colCall4.MinimumWidth = 120
        Me.colCall4.Name = "colCall4"
        Me.colCall4.TrackVisitedState = False
        Me.colCall4.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colCall4.Width = 280
        '
        'colCall6
        '
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.colCall6.DefaultCellStyle = DataGridViewCellStyle16
        Me.colCall6.HeaderText = "Duration"
        Me.colCall6.Name = "colCall6"
        Me.colCall6.ReadOnly = True
        Me.colCall6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colCall6.Width = 85
        '
        'colCall5
        '
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.colCall5.DefaultCellStyle = DataGridViewCellStyle17
        Me.colCall5.HeaderText = "Direction"
        Me.colCall5.Name = "colCall5"
        Me.colCall5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colCall5.Width = 120
        '
        'Navigation
        '
        Me.Navigation.AutoSize = False
        Me.Navigation.CanOverflow = False
        Me.Navigation.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Navigation.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Navigation.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NavRight, Me.Nav2, Me.NavPage, Me.NavLabel, Me.Nav1, Me.NavLeft, Me.NavFilter})
        Me.Navigation.Location = New System.Drawing.Point(0, 340)
        Me.Navigation.Name = "Navigation"
        Me.Navigation.Size = New System.Drawing.Size(507, 25)
        Me.Navigation.Stretch = True
        Me.Navigation.TabIndex = 4
        '
        'NavRight
        '
        Me.NavRight.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.NavRight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NavRight.Image = Global.UCClientUI.My.Resources.Resources.PageRight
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
        Me.NavLeft.Image = Global.UCClientUI.My.Resources.Resources.PageLeft
        Me.NavLeft.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NavLeft.Name = "NavLeft"
        Me.NavLeft.Size = New System.Drawing.Size(23, 22)
        Me.NavLeft.ToolTipText = "Page left"
        '
        'NavFilter
        '
        Me.NavFilter.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.NavFilter.Image = Global.UCClientUI.My.Resources.Resources.Filter16
        Me.NavFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NavFilter.Name = "NavFilter"
        Me.NavFilter.Size = New System.Drawing.Size(53, 22)
        Me.NavFilter.Text = "&Filter"
        Me.NavFilter.ToolTipText = "Filter"
        Me.NavFilter.Visible = False
        '
        'grdCalls
        '
        Me.grdCalls.AllowUserToAddRows = False
        Me.grdCalls.AllowUserToDeleteRows = False
        Me.grdCalls.AllowUserToOrderColumns = True
        Me.grdCalls.AllowUserToResizeRows = False
        DataGridViewCellStyle18.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.grdCalls.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle18
        Me.grdCalls.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdCalls.BackgroundColor = System.Drawing.Color.White
        Me.grdCalls.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdCalls.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdCalls.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.grdCalls.ColumnHeadersHeight = 24
        Me.grdCalls.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdCalls.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn1, Me.DataGridViewImageColumn3, Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.Column1, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4})
        Me.grdCalls.Cursor = System.Windows.Forms.Cursors.Arrow
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdCalls.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdCalls.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grdCalls.Location = New System.Drawing.Point(0, 0)
        Me.grdCalls.MultiSelect = False
        Me.grdCalls.Name = "grdCalls"
        Me.grdCalls.RowHeadersVisible = False
        Me.grdCalls.RowTemplate.Height = 18
        Me.grdCalls.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdCalls.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdCalls.ShowCellErrors = False
        Me.grdCalls.ShowCellToolTips = False
        Me.grdCalls.ShowEditingIcon = False
        Me.grdCalls.ShowRowErrors = False
        Me.grdCalls.Size = New System.Drawing.Size(507, 340)
        Me.grdCalls.TabIndex = 5
        Me.grdCalls.Visible = False
        '
        'DataGridViewImageColumn1
        '
        Me.DataGridViewImageColumn1.HeaderText = ""
        Me.DataGridViewImageColumn1.Name = "DataGridViewImageColumn1"
        Me.DataGridViewImageColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewImageColumn1.Width = 30
        '
        'DataGridViewImageColumn3
        '
        Me.DataGridViewImageColumn3.HeaderText = ""
        Me.DataGridViewImageColumn3.Name = "DataGridViewImageColumn3"
        Me.DataGridViewImageColumn3.Visible = False
        Me.DataGridViewImageColumn3.Width = 20
        '
        'DataGridViewTextBoxColumn1
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridViewTextBoxColumn1.HeaderText = "Date/Time"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Width = 80
        '
        'DataGridViewTextBoxColumn2
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn2.DefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridViewTextBoxColumn2.HeaderText = "Caller"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 50
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn2.Width = 120
        '
        'Column1
        '
        Me.Column1.HeaderText = "Called"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column1.Width = 120
        '
        'DataGridViewTextBoxColumn3
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn3.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridViewTextBoxColumn3.HeaderText = "Direction"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn3.Width = 80
        '
        'DataGridViewTextBoxColumn4
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn4.DefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridViewTextBoxColumn4.HeaderText = "Duration"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'grdConnection
        '
        Me.grdConnection.AllowUserToAddRows = False
        Me.grdConnection.AllowUserToDeleteRows = False
        Me.grdConnection.AllowUserToOrderColumns = True
        Me.grdConnection.AllowUserToResizeRows = False
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.grdConnection.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle8
        Me.grdConnection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdConnection.BackgroundColor = System.Drawing.Color.White
        Me.grdConnection.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdConnection.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdConnection.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.grdConnection.ColumnHeadersHeight = 24
        Me.grdConnection.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdConnection.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn2, Me.Column3, Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6, Me.DataGridViewTextBoxColumn7, Me.DataGridViewTextBoxColumn8, Me.DataGridViewTextBoxColumn9})
        Me.grdConnection.Cursor = System.Windows.Forms.Cursors.Arrow
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdConnection.DefaultCellStyle = DataGridViewCellStyle10
        Me.grdConnection.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grdConnection.Location = New System.Drawing.Point(0, 0)
        Me.grdConnection.MultiSelect = False
        Me.grdConnection.Name = "grdConnection"
        Me.grdConnection.RowHeadersVisible = False
        Me.grdConnection.RowTemplate.Height = 18
        Me.grdConnection.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdConnection.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdConnection.ShowCellErrors = False
        Me.grdConnection.ShowCellToolTips = False
        Me.grdConnection.ShowEditingIcon = False
        Me.grdConnection.ShowRowErrors = False
        Me.grdConnection.Size = New System.Drawing.Size(507, 340)
        Me.grdConnection.TabIndex = 6
        Me.grdConnection.Visible = False
        '
        'DataGridViewImageColumn2
        '
        Me.DataGridViewImageColumn2.HeaderText = ""
        Me.DataGridViewImageColumn2.Name = "DataGridViewImageColumn2"
        Me.DataGridViewImageColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewImageColumn2.Width = 30
        '
        'Column3
        '
        Me.Column3.HeaderText = ""
        Me.Column3.Name = "Column3"
        Me.Column3.Visible = False
        Me.Column3.Width = 20
        '
        'DataGridViewTextBoxColumn5
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn5.DefaultCellStyle = DataGridViewCellStyle9
        Me.DataGridViewTextBoxColumn5.HeaderText = "Date/Time"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn5.Width = 80
        '
        'DataGridViewTextBoxColumn6
        '
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn6.DefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridViewTextBoxColumn6.HeaderText = "Extension"
        Me.DataGridViewTextBoxColumn6.MinimumWidth = 50
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn6.Width = 50
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.HeaderText = "Called"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn7.Width = 120
        '
        'DataGridViewTextBoxColumn8
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn8.DefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewTextBoxColumn8.HeaderText = "Direction"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn8.Width = 120
        '
        'DataGridViewTextBoxColumn9
        '
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn9.DefaultCellStyle = DataGridViewCellStyle19
        Me.DataGridViewTextBoxColumn9.HeaderText = "Duration"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        Me.DataGridViewTextBoxColumn9.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DialDevice1
        '
        Me.DialDevice1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DialDevice1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DialDevice1.FormattingEnabled = True
        Me.DialDevice1.ItemHeight = 15
        Me.DialDevice1.Location = New System.Drawing.Point(1, 341)
        Me.DialDevice1.Name = "DialDevice1"
        Me.DialDevice1.Size = New System.Drawing.Size(140, 23)
        Me.DialDevice1.TabIndex = 15
        '
        'CallHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grdDevice)
        Me.Controls.Add(Me.grdConnection)
        Me.Controls.Add(Me.grdCalls)
        Me.Controls.Add(Me.DialDevice1)
        Me.Controls.Add(Me.Navigation)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "CallHistory"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(507, 365)
        CType(Me.grdDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Navigation.ResumeLayout(False)
        Me.Navigation.PerformLayout()
        CType(Me.grdCalls, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdConnection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grdDevice As System.Windows.Forms.DataGridView
    Friend WithEvents NavRight As System.Windows.Forms.ToolStripButton
    Friend WithEvents NavLeft As System.Windows.Forms.ToolStripButton
    Friend WithEvents Nav1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Nav2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents NavPage As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents NavLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents grdCalls As System.Windows.Forms.DataGridView
    Friend WithEvents grdConnection As System.Windows.Forms.DataGridView
    Public WithEvents Navigation As System.Windows.Forms.ToolStrip
    Friend WithEvents DialDevice1 As Global.UCClientUI.DialDevice
    Friend WithEvents NavFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents DataGridViewImageColumn1 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewImageColumn3 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewImageColumn2 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCall1 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colCall2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCall3 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents colCall4 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents colCall6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCall5 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
