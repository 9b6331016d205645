<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Contacts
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
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        DataGridViewCellStyle3 = New System.Windows.Forms.DataGridViewCellStyle
        DataGridViewCellStyle4 = New System.Windows.Forms.DataGridViewCellStyle
        DataGridViewCellStyle5 = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Contacts))
        Me.grdResults = New System.Windows.Forms.DataGridView
        Me.colAB1 = New System.Windows.Forms.DataGridViewImageColumn
        Me.colAB2 = New System.Windows.Forms.DataGridViewImageColumn
        Me.colAB3 = New System.Windows.Forms.DataGridViewLinkColumn
        Me.colAB4 = New System.Windows.Forms.DataGridViewLinkColumn
        Me.colAB5 = New System.Windows.Forms.DataGridViewLinkColumn
        Me.colAB6 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Navigation = New System.Windows.Forms.ToolStrip
        Me.NavRight = New System.Windows.Forms.ToolStripButton
        Me.Nav2 = New System.Windows.Forms.ToolStripSeparator
        Me.NavPage = New System.Windows.Forms.ToolStripTextBox
        Me.NavLabel = New System.Windows.Forms.ToolStripLabel
        Me.Nav1 = New System.Windows.Forms.ToolStripSeparator
        Me.NavLeft = New System.Windows.Forms.ToolStripButton
        Me.mnuContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsShowContact = New System.Windows.Forms.ToolStripMenuItem
        Me.tsDial = New System.Windows.Forms.ToolStripMenuItem
        Me.tsDial1 = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEmail = New System.Windows.Forms.ToolStripMenuItem
        Me.NoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Toolbar = New System.Windows.Forms.ToolStrip
        Me.tsNew = New System.Windows.Forms.ToolStripButton
        Me.DialDevice1 = New DialDevice
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Navigation.SuspendLayout()
        Me.mnuContext.SuspendLayout()
        Me.Toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'grdResults
        '
        Me.grdResults.AllowUserToAddRows = False
        Me.grdResults.AllowUserToDeleteRows = False
        Me.grdResults.AllowUserToOrderColumns = True
        Me.grdResults.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdResults.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.grdResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdResults.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.grdResults.BackgroundColor = System.Drawing.Color.White
        Me.grdResults.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdResults.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdResults.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.grdResults.ColumnHeadersHeight = 24
        Me.grdResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdResults.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colAB1, Me.colAB2, Me.colAB3, Me.colAB4, Me.colAB5, Me.colAB6})
        Me.grdResults.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdResults.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdResults.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grdResults.GridColor = System.Drawing.Color.Black
        Me.grdResults.Location = New System.Drawing.Point(0, 0)
        Me.grdResults.MultiSelect = False
        Me.grdResults.Name = "grdResults"
        Me.grdResults.RowHeadersVisible = False
        Me.grdResults.RowTemplate.Height = 25
        Me.grdResults.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdResults.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdResults.ShowCellErrors = False
        Me.grdResults.ShowCellToolTips = False
        Me.grdResults.ShowEditingIcon = False
        Me.grdResults.ShowRowErrors = False
        Me.grdResults.Size = New System.Drawing.Size(435, 291)
        Me.grdResults.TabIndex = 2
        '
        'colAB1
        '
        Me.colAB1.HeaderText = ""
        Me.colAB1.Name = "colAB1"
        Me.colAB1.Width = 30
        '
        'colAB2
        '
        Me.colAB2.HeaderText = ""
        Me.colAB2.Name = "colAB2"
        Me.colAB2.Visible = False
        Me.colAB2.Width = 20
        '
        'colAB3
        '
        Me.colAB3.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colAB3.DefaultCellStyle = DataGridViewCellStyle3
        Me.colAB3.HeaderText = "Name"
        Me.colAB3.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.colAB3.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colAB3.MinimumWidth = 100
        Me.colAB3.Name = "colAB3"
        Me.colAB3.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colAB3.TrackVisitedState = False
        Me.colAB3.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colAB3.Width = 280
        '
        'colAB4
        '
        Me.colAB4.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colAB4.DefaultCellStyle = DataGridViewCellStyle4
        Me.colAB4.HeaderText = "Telephone"
        Me.colAB4.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.colAB4.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colAB4.MinimumWidth = 60
        Me.colAB4.Name = "colAB4"
        Me.colAB4.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colAB4.TrackVisitedState = False
        Me.colAB4.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colAB4.Width = 120
        '
        'colAB5
        '
        Me.colAB5.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colAB5.DefaultCellStyle = DataGridViewCellStyle5
        Me.colAB5.HeaderText = "Email"
        Me.colAB5.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.colAB5.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colAB5.MinimumWidth = 60
        Me.colAB5.Name = "colAB5"
        Me.colAB5.TrackVisitedState = False
        Me.colAB5.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.colAB5.Width = 120
        '
        'colAB6
        '
        Me.colAB6.HeaderText = "Town"
        Me.colAB6.Name = "colAB6"
        Me.colAB6.Width = 120
        '
        'Navigation
        '
        Me.Navigation.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Navigation.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Navigation.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NavRight, Me.Nav2, Me.NavPage, Me.NavLabel, Me.Nav1, Me.NavLeft})
        Me.Navigation.Location = New System.Drawing.Point(0, 291)
        Me.Navigation.Name = "Navigation"
        Me.Navigation.Size = New System.Drawing.Size(435, 25)
        Me.Navigation.Stretch = True
        Me.Navigation.TabIndex = 4
        Me.Navigation.Text = "ToolStrip1"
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
        Me.NavPage.Size = New System.Drawing.Size(40, 25)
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
        'mnuContext
        '
        Me.mnuContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsShowContact, Me.tsDial, Me.tsEmail})
        Me.mnuContext.Name = "ContextMenu"
        Me.mnuContext.Size = New System.Drawing.Size(147, 70)
        '
        'tsShowContact
        '
        Me.tsShowContact.Image = Global.UCClientUI.My.Resources.Resources.EditContact16
        Me.tsShowContact.Name = "tsShowContact"
        Me.tsShowContact.Size = New System.Drawing.Size(146, 22)
        Me.tsShowContact.Text = "&Show contact"
        '
        'tsDial
        '
        Me.tsDial.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsDial1})
        Me.tsDial.Image = Global.UCClientUI.My.Resources.Resources.MakeCall16
        Me.tsDial.Name = "tsDial"
        Me.tsDial.Size = New System.Drawing.Size(146, 22)
        Me.tsDial.Text = "&Dial"
        '
        'tsDial1
        '
        Me.tsDial1.Name = "tsDial1"
        Me.tsDial1.Size = New System.Drawing.Size(111, 22)
        Me.tsDial1.Text = "(None)"
        '
        'tsEmail
        '
        Me.tsEmail.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NoneToolStripMenuItem})
        Me.tsEmail.Image = Global.UCClientUI.My.Resources.Resources.Email16
        Me.tsEmail.Name = "tsEmail"
        Me.tsEmail.Size = New System.Drawing.Size(146, 22)
        Me.tsEmail.Text = "&Email"
        '
        'NoneToolStripMenuItem
        '
        Me.NoneToolStripMenuItem.Name = "NoneToolStripMenuItem"
        Me.NoneToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.NoneToolStripMenuItem.Text = "(None)"
        '
        'Toolbar
        '
        Me.Toolbar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Toolbar.AutoSize = False
        Me.Toolbar.Dock = System.Windows.Forms.DockStyle.None
        Me.Toolbar.Enabled = False
        Me.Toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsNew, Me.ToolStripButton1})
        Me.Toolbar.Location = New System.Drawing.Point(124, 291)
        Me.Toolbar.Name = "Toolbar"
        Me.Toolbar.Size = New System.Drawing.Size(136, 25)
        Me.Toolbar.Stretch = True
        Me.Toolbar.TabIndex = 13
        Me.Toolbar.Visible = False
        '
        'tsNew
        '
        Me.tsNew.Image = Global.UCClientUI.My.Resources.Resources.ContactNew16
        Me.tsNew.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsNew.Name = "tsNew"
        Me.tsNew.Size = New System.Drawing.Size(94, 22)
        Me.tsNew.Text = "New contact"
        Me.tsNew.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsNew.ToolTipText = "New contact"
        '
        'DialDevice1
        '
        Me.DialDevice1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DialDevice1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DialDevice1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DialDevice1.FormattingEnabled = True
        Me.DialDevice1.ItemHeight = 13
        Me.DialDevice1.Location = New System.Drawing.Point(2, 293)
        Me.DialDevice1.Name = "DialDevice1"
        Me.DialDevice1.Size = New System.Drawing.Size(121, 21)
        Me.DialDevice1.TabIndex = 14
        Me.DialDevice1.Visible = False
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        '
        'Contacts
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DialDevice1)
        Me.Controls.Add(Me.grdResults)
        Me.Controls.Add(Me.Toolbar)
        Me.Controls.Add(Me.Navigation)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "Contacts"
        Me.Size = New System.Drawing.Size(435, 316)
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Navigation.ResumeLayout(False)
        Me.Navigation.PerformLayout()
        Me.mnuContext.ResumeLayout(False)
        Me.Toolbar.ResumeLayout(False)
        Me.Toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grdResults As System.Windows.Forms.DataGridView
    Friend WithEvents Navigation As System.Windows.Forms.ToolStrip
    Friend WithEvents NavRight As System.Windows.Forms.ToolStripButton
    Friend WithEvents NavLeft As System.Windows.Forms.ToolStripButton
    Friend WithEvents Nav1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Nav2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents NavPage As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents NavLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents mnuContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsDial As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsShowContact As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsDial1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsEmail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents tsNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents DialDevice1 As DialDevice
    Friend WithEvents colAB1 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colAB2 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colAB3 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents colAB4 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents colAB5 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents colAB6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton

End Class
