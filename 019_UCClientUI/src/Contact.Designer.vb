<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Contact
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。    
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.calLocation = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.calTime = New System.Windows.Forms.Label
        Me.calTimeLabel = New System.Windows.Forms.Label
        Me.pnlCreate = New System.Windows.Forms.Panel
        Me.conResults = New System.Windows.Forms.DataGridView
        Me.DataGridViewImageColumn1 = New System.Windows.Forms.DataGridViewImageColumn
        Me.DataGridViewLinkColumn1 = New System.Windows.Forms.DataGridViewLinkColumn
        Me.Tel = New System.Windows.Forms.DataGridViewLinkColumn
        Me.DataGridViewLinkColumn2 = New System.Windows.Forms.DataGridViewLinkColumn
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewLinkColumn
        Me.conBtnShow = New System.Windows.Forms.Button
        Me.conBtnAddTel = New System.Windows.Forms.Button
        Me.conBtnCreate = New System.Windows.Forms.Button
        Me.Label64 = New System.Windows.Forms.Label
        Me.conLblCreate = New System.Windows.Forms.Label
        Me.calPicture = New System.Windows.Forms.PictureBox
        Me.pnlPicture = New System.Windows.Forms.Panel
        Me.calContact = New System.Windows.Forms.Panel
        Me.calNotes = New System.Windows.Forms.Label
        Me.lblLine1 = New System.Windows.Forms.Label
        Me.calContactPic = New System.Windows.Forms.PictureBox
        Me.calContactTel = New System.Windows.Forms.Label
        Me.calContactName = New System.Windows.Forms.Label
        Me.pnlLocation = New System.Windows.Forms.Panel
        Me.pnlData = New System.Windows.Forms.Panel
        Me.ctlData8 = New ctlDataItem
        Me.ctlData7 = New ctlDataItem
        Me.ctlData6 = New ctlDataItem
        Me.ctlData5 = New ctlDataItem
        Me.ctlData4 = New ctlDataItem
        Me.ctlData3 = New ctlDataItem
        Me.ctlData2 = New ctlDataItem
        Me.ctlData1 = New ctlDataItem
        Me.Label3 = New System.Windows.Forms.Label
        Me.pnlShow = New System.Windows.Forms.Panel
        Me.pnlTabArea = New System.Windows.Forms.Panel
        Me.grdCalls = New System.Windows.Forms.DataGridView
        Me.DataGridViewImageColumn2 = New System.Windows.Forms.DataGridViewImageColumn
        Me.DataGridViewImageColumn3 = New System.Windows.Forms.DataGridViewImageColumn
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.pnlTabs = New System.Windows.Forms.Panel
        Me.lTab2 = New System.Windows.Forms.Label
        Me.lTab1 = New System.Windows.Forms.Label
        Me.lblShadow = New System.Windows.Forms.Label
        Me.pnlNone = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.pnlCreate.SuspendLayout()
        CType(Me.conResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.calPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPicture.SuspendLayout()
        Me.calContact.SuspendLayout()
        CType(Me.calContactPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLocation.SuspendLayout()
        Me.pnlData.SuspendLayout()
        Me.pnlShow.SuspendLayout()
        Me.pnlTabArea.SuspendLayout()
        CType(Me.grdCalls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTabs.SuspendLayout()
        Me.pnlNone.SuspendLayout()
        Me.SuspendLayout()
        '
        'calLocation
        '
        Me.calLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calLocation.AutoEllipsis = True
        Me.calLocation.AutoSize = True
        Me.calLocation.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calLocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.calLocation.Location = New System.Drawing.Point(96, 7)
        Me.calLocation.Name = "calLocation"
        Me.calLocation.Size = New System.Drawing.Size(66, 15)
        Me.calLocation.TabIndex = 5
        Me.calLocation.Text = "(Unknown)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Location:"
        '
        'calTime
        '
        Me.calTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calTime.AutoSize = True
        Me.calTime.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calTime.Location = New System.Drawing.Point(96, 27)
        Me.calTime.Name = "calTime"
        Me.calTime.Size = New System.Drawing.Size(0, 15)
        Me.calTime.TabIndex = 7
        '
        'calTimeLabel
        '
        Me.calTimeLabel.AutoSize = True
        Me.calTimeLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calTimeLabel.Location = New System.Drawing.Point(3, 27)
        Me.calTimeLabel.Name = "calTimeLabel"
        Me.calTimeLabel.Size = New System.Drawing.Size(65, 15)
        Me.calTimeLabel.TabIndex = 6
        Me.calTimeLabel.Text = "Local time:"
        '
        'pnlCreate
        '
        Me.pnlCreate.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCreate.BackColor = System.Drawing.Color.White
        Me.pnlCreate.Controls.Add(Me.conResults)
        Me.pnlCreate.Controls.Add(Me.conBtnShow)
        Me.pnlCreate.Controls.Add(Me.conBtnAddTel)
        Me.pnlCreate.Controls.Add(Me.conBtnCreate)
        Me.pnlCreate.Controls.Add(Me.Label64)
        Me.pnlCreate.Controls.Add(Me.conLblCreate)
        Me.pnlCreate.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlCreate.Location = New System.Drawing.Point(4, 77)
        Me.pnlCreate.Name = "pnlCreate"
        Me.pnlCreate.Size = New System.Drawing.Size(337, 202)
        Me.pnlCreate.TabIndex = 31
        Me.pnlCreate.Visible = False
        '
        'conResults
        '
        Me.conResults.AllowUserToAddRows = False
        Me.conResults.AllowUserToDeleteRows = False
        Me.conResults.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.Black
        Me.conResults.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.conResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.conResults.BackgroundColor = System.Drawing.Color.White
        Me.conResults.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.conResults.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.conResults.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.conResults.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.conResults.ColumnHeadersHeight = 25
        Me.conResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.conResults.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn1, Me.DataGridViewLinkColumn1, Me.Tel, Me.DataGridViewLinkColumn2, Me.DataGridViewTextBoxColumn1})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.conResults.DefaultCellStyle = DataGridViewCellStyle3
        Me.conResults.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.conResults.Location = New System.Drawing.Point(9, 56)
        Me.conResults.MultiSelect = False
        Me.conResults.Name = "conResults"
        Me.conResults.RowHeadersVisible = False
        Me.conResults.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.conResults.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.conResults.RowTemplate.Height = 15
        Me.conResults.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.conResults.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.conResults.ShowEditingIcon = False
        Me.conResults.Size = New System.Drawing.Size(320, 106)
        Me.conResults.TabIndex = 6
        '
        'DataGridViewImageColumn1
        '
        Me.DataGridViewImageColumn1.DataPropertyName = "Picture"
        Me.DataGridViewImageColumn1.HeaderText = ""
        Me.DataGridViewImageColumn1.Name = "DataGridViewImageColumn1"
        Me.DataGridViewImageColumn1.ReadOnly = True
        Me.DataGridViewImageColumn1.Width = 25
        '
        'DataGridViewLinkColumn1
        '
        Me.DataGridViewLinkColumn1.ActiveLinkColor = System.Drawing.Color.Black
        Me.DataGridViewLinkColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewLinkColumn1.HeaderText = "Name"
        Me.DataGridViewLinkColumn1.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.DataGridViewLinkColumn1.LinkColor = System.Drawing.Color.Black
        Me.DataGridViewLinkColumn1.Name = "DataGridViewLinkColumn1"
        Me.DataGridViewLinkColumn1.ReadOnly = True
        Me.DataGridViewLinkColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.DataGridViewLinkColumn1.TrackVisitedState = False
        Me.DataGridViewLinkColumn1.VisitedLinkColor = System.Drawing.Color.Black
        '
        'Tel
        '
        Me.Tel.DataPropertyName = "Tel"
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Tel.DefaultCellStyle = DataGridViewCellStyle5
        Me.Tel.HeaderText = "Tel"
        Me.Tel.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.Tel.LinkColor = System.Drawing.Color.Black
        Me.Tel.Name = "Tel"
        Me.Tel.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Tel.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.Tel.TrackVisitedState = False
        Me.Tel.Width = 110
        '
        'DataGridViewLinkColumn2
        '
        Me.DataGridViewLinkColumn2.DataPropertyName = "Name"
        Me.DataGridViewLinkColumn2.HeaderText = "Type"
        Me.DataGridViewLinkColumn2.Name = "DataGridViewLinkColumn2"
        Me.DataGridViewLinkColumn2.ReadOnly = True
        Me.DataGridViewLinkColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewLinkColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.DataGridViewLinkColumn2.Visible = False
        Me.DataGridViewLinkColumn2.Width = 90
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Town"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.DataGridViewTextBoxColumn1.Width = 125
        '
        'conBtnShow
        '
        Me.conBtnShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.conBtnShow.AutoEllipsis = True
        Me.conBtnShow.Enabled = False
        Me.conBtnShow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conBtnShow.Image = My.Resources.Resources.Contact16
        Me.conBtnShow.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.conBtnShow.Location = New System.Drawing.Point(106, 168)
        Me.conBtnShow.Name = "conBtnShow"
        Me.conBtnShow.Size = New System.Drawing.Size(113, 28)
        Me.conBtnShow.TabIndex = 15
        Me.conBtnShow.Text = "S&how contact"
        Me.conBtnShow.UseVisualStyleBackColor = True
        '
        'conBtnAddTel
        '
        Me.conBtnAddTel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.conBtnAddTel.AutoEllipsis = True
        Me.conBtnAddTel.Enabled = False
        Me.conBtnAddTel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conBtnAddTel.Image = My.Resources.Resources.Add16
        Me.conBtnAddTel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.conBtnAddTel.Location = New System.Drawing.Point(225, 168)
        Me.conBtnAddTel.Name = "conBtnAddTel"
        Me.conBtnAddTel.Size = New System.Drawing.Size(113, 28)
        Me.conBtnAddTel.TabIndex = 14
        Me.conBtnAddTel.Text = "&Add number"
        Me.conBtnAddTel.UseVisualStyleBackColor = True
        '
        'conBtnCreate
        '
        Me.conBtnCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.conBtnCreate.AutoEllipsis = True
        Me.conBtnCreate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conBtnCreate.Image = My.Resources.Resources.ContactNew16
        Me.conBtnCreate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.conBtnCreate.Location = New System.Drawing.Point(9, 168)
        Me.conBtnCreate.Name = "conBtnCreate"
        Me.conBtnCreate.Size = New System.Drawing.Size(91, 28)
        Me.conBtnCreate.TabIndex = 23
        Me.conBtnCreate.Text = "&New contact"
        Me.conBtnCreate.UseVisualStyleBackColor = True
        '
        'Label64
        '
        Me.Label64.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label64.AutoEllipsis = True
        Me.Label64.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label64.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label64.Location = New System.Drawing.Point(9, 34)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(320, 19)
        Me.Label64.TabIndex = 17
        Me.Label64.Text = "Similar contacts:"
        '
        'conLblCreate
        '
        Me.conLblCreate.AutoEllipsis = True
        Me.conLblCreate.Dock = System.Windows.Forms.DockStyle.Top
        Me.conLblCreate.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conLblCreate.ForeColor = System.Drawing.Color.DarkSlateBlue
        Me.conLblCreate.Location = New System.Drawing.Point(0, 0)
        Me.conLblCreate.Name = "conLblCreate"
        Me.conLblCreate.Size = New System.Drawing.Size(337, 39)
        Me.conLblCreate.TabIndex = 26
        Me.conLblCreate.Text = "The number '<1>' was not found."
        '
        'calPicture
        '
        Me.calPicture.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calPicture.Location = New System.Drawing.Point(3, 3)
        Me.calPicture.Name = "calPicture"
        Me.calPicture.Size = New System.Drawing.Size(57, 56)
        Me.calPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.calPicture.TabIndex = 0
        Me.calPicture.TabStop = False
        '
        'pnlPicture
        '
        Me.pnlPicture.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPicture.BackColor = System.Drawing.Color.White
        Me.pnlPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPicture.Controls.Add(Me.calPicture)
        Me.pnlPicture.Location = New System.Drawing.Point(278, 2)
        Me.pnlPicture.Name = "pnlPicture"
        Me.pnlPicture.Size = New System.Drawing.Size(65, 64)
        Me.pnlPicture.TabIndex = 16
        Me.pnlPicture.Visible = False
        '
        'calContact
        '
        Me.calContact.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calContact.BackColor = System.Drawing.Color.GhostWhite
        Me.calContact.BackgroundImage = My.Resources.Resources.PresenceBG
        Me.calContact.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.calContact.Controls.Add(Me.calNotes)
        Me.calContact.Controls.Add(Me.pnlPicture)
        Me.calContact.Controls.Add(Me.lblLine1)
        Me.calContact.Controls.Add(Me.calContactPic)
        Me.calContact.Controls.Add(Me.calContactTel)
        Me.calContact.Controls.Add(Me.calContactName)
        Me.calContact.Location = New System.Drawing.Point(0, 0)
        Me.calContact.Name = "calContact"
        Me.calContact.Size = New System.Drawing.Size(345, 68)
        Me.calContact.TabIndex = 14
        '
        'calNotes
        '
        Me.calNotes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calNotes.AutoEllipsis = True
        Me.calNotes.BackColor = System.Drawing.Color.Transparent
        Me.calNotes.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calNotes.Location = New System.Drawing.Point(3, 69)
        Me.calNotes.Name = "calNotes"
        Me.calNotes.Size = New System.Drawing.Size(338, 15)
        Me.calNotes.TabIndex = 18
        Me.calNotes.UseMnemonic = False
        '
        'lblLine1
        '
        Me.lblLine1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLine1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.lblLine1.Location = New System.Drawing.Point(0, 66)
        Me.lblLine1.Name = "lblLine1"
        Me.lblLine1.Size = New System.Drawing.Size(345, 1)
        Me.lblLine1.TabIndex = 17
        Me.lblLine1.Visible = False
        '
        'calContactPic
        '
        Me.calContactPic.BackColor = System.Drawing.Color.Transparent
        Me.calContactPic.Cursor = System.Windows.Forms.Cursors.Default
        Me.calContactPic.Location = New System.Drawing.Point(13, 43)
        Me.calContactPic.Name = "calContactPic"
        Me.calContactPic.Size = New System.Drawing.Size(19, 18)
        Me.calContactPic.TabIndex = 16
        Me.calContactPic.TabStop = False
        '
        'calContactTel
        '
        Me.calContactTel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calContactTel.BackColor = System.Drawing.Color.Transparent
        Me.calContactTel.Cursor = System.Windows.Forms.Cursors.Default
        Me.calContactTel.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calContactTel.ForeColor = System.Drawing.Color.Navy
        Me.calContactTel.Location = New System.Drawing.Point(32, 38)
        Me.calContactTel.Name = "calContactTel"
        Me.calContactTel.Size = New System.Drawing.Size(248, 21)
        Me.calContactTel.TabIndex = 15
        Me.calContactTel.UseMnemonic = False
        '
        'calContactName
        '
        Me.calContactName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.calContactName.AutoEllipsis = True
        Me.calContactName.BackColor = System.Drawing.Color.Transparent
        Me.calContactName.Cursor = System.Windows.Forms.Cursors.Default
        Me.calContactName.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calContactName.ForeColor = System.Drawing.Color.Navy
        Me.calContactName.Location = New System.Drawing.Point(3, 6)
        Me.calContactName.Name = "calContactName"
        Me.calContactName.Size = New System.Drawing.Size(273, 21)
        Me.calContactName.TabIndex = 14
        Me.calContactName.UseMnemonic = False
        '
        'pnlLocation
        '
        Me.pnlLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlLocation.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.pnlLocation.BackgroundImage = My.Resources.Resources.PresencePanel
        Me.pnlLocation.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlLocation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLocation.Controls.Add(Me.calTime)
        Me.pnlLocation.Controls.Add(Me.calTimeLabel)
        Me.pnlLocation.Controls.Add(Me.calLocation)
        Me.pnlLocation.Controls.Add(Me.Label1)
        Me.pnlLocation.Location = New System.Drawing.Point(-1, 281)
        Me.pnlLocation.Name = "pnlLocation"
        Me.pnlLocation.Size = New System.Drawing.Size(347, 50)
        Me.pnlLocation.TabIndex = 15
        '
        'pnlData
        '
        Me.pnlData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlData.AutoScroll = True
        Me.pnlData.BackColor = System.Drawing.Color.White
        Me.pnlData.Controls.Add(Me.ctlData8)
        Me.pnlData.Controls.Add(Me.ctlData7)
        Me.pnlData.Controls.Add(Me.ctlData6)
        Me.pnlData.Controls.Add(Me.ctlData5)
        Me.pnlData.Controls.Add(Me.ctlData4)
        Me.pnlData.Controls.Add(Me.ctlData3)
        Me.pnlData.Controls.Add(Me.ctlData2)
        Me.pnlData.Controls.Add(Me.ctlData1)
        Me.pnlData.Controls.Add(Me.Label3)
        Me.pnlData.Location = New System.Drawing.Point(0, 28)
        Me.pnlData.Name = "pnlData"
        Me.pnlData.Size = New System.Drawing.Size(345, 184)
        Me.pnlData.TabIndex = 17
        '
        'ctlData8
        '
        Me.ctlData8.BackColor = System.Drawing.Color.White
        Me.ctlData8.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlData8.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ctlData8.Location = New System.Drawing.Point(0, 138)
        Me.ctlData8.Name = "ctlData8"
        Me.ctlData8.Size = New System.Drawing.Size(345, 19)
        Me.ctlData8.TabIndex = 7
        '
        'ctlData7
        '
        Me.ctlData7.BackColor = System.Drawing.Color.White
        Me.ctlData7.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlData7.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ctlData7.Location = New System.Drawing.Point(0, 119)
        Me.ctlData7.Name = "ctlData7"
        Me.ctlData7.Size = New System.Drawing.Size(345, 19)
        Me.ctlData7.TabIndex = 6
        '
        'ctlData6
        '
        Me.ctlData6.BackColor = System.Drawing.Color.White
        Me.ctlData6.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlData6.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ctlData6.Location = New System.Drawing.Point(0, 100)
        Me.ctlData6.Name = "ctlData6"
        Me.ctlData6.Size = New System.Drawing.Size(345, 19)
        Me.ctlData6.TabIndex = 5
        '
        'ctlData5
        '
        Me.ctlData5.BackColor = System.Drawing.Color.White
        Me.ctlData5.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlData5.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ctlData5.Location = New System.Drawing.Point(0, 81)
        Me.ctlData5.Name = "ctlData5"
        Me.ctlData5.Size = New System.Drawing.Size(345, 19)
        Me.ctlData5.TabIndex = 4
        '
        'ctlData4
        '
        Me.ctlData4.BackColor = System.Drawing.Color.White
        Me.ctlData4.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlData4.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ctlData4.Location = New System.Drawing.Point(0, 62)
        Me.ctlData4.Name = "ctlData4"
        Me.ctlData4.Size = New System.Drawing.Size(345, 19)
        Me.ctlData4.TabIndex = 3
        '
        'ctlData3
        '
        Me.ctlData3.BackColor = System.Drawing.Color.White
        Me.ctlData3.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlData3.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ctlData3.Location = New System.Drawing.Point(0, 43)
        Me.ctlData3.Name = "ctlData3"
        Me.ctlData3.Size = New System.Drawing.Size(345, 19)
        Me.ctlData3.TabIndex = 2
        '
        'ctlData2
        '
        Me.ctlData2.BackColor = System.Drawing.Color.White
        Me.ctlData2.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlData2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ctlData2.Location = New System.Drawing.Point(0, 24)
        Me.ctlData2.Name = "ctlData2"
        Me.ctlData2.Size = New System.Drawing.Size(345, 19)
        Me.ctlData2.TabIndex = 1
        '
        'ctlData1
        '
        Me.ctlData1.BackColor = System.Drawing.Color.White
        Me.ctlData1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlData1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ctlData1.Location = New System.Drawing.Point(0, 5)
        Me.ctlData1.Name = "ctlData1"
        Me.ctlData1.Size = New System.Drawing.Size(345, 19)
        Me.ctlData1.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(345, 5)
        Me.Label3.TabIndex = 8
        '
        'pnlShow
        '
        Me.pnlShow.BackColor = System.Drawing.Color.White
        Me.pnlShow.Controls.Add(Me.pnlTabArea)
        Me.pnlShow.Controls.Add(Me.calContact)
        Me.pnlShow.Controls.Add(Me.pnlCreate)
        Me.pnlShow.Controls.Add(Me.pnlLocation)
        Me.pnlShow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlShow.Location = New System.Drawing.Point(0, 0)
        Me.pnlShow.Name = "pnlShow"
        Me.pnlShow.Size = New System.Drawing.Size(345, 330)
        Me.pnlShow.TabIndex = 4
        '
        'pnlTabArea
        '
        Me.pnlTabArea.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTabArea.Controls.Add(Me.grdCalls)
        Me.pnlTabArea.Controls.Add(Me.pnlTabs)
        Me.pnlTabArea.Controls.Add(Me.lblShadow)
        Me.pnlTabArea.Controls.Add(Me.pnlData)
        Me.pnlTabArea.Location = New System.Drawing.Point(0, 67)
        Me.pnlTabArea.Name = "pnlTabArea"
        Me.pnlTabArea.Size = New System.Drawing.Size(345, 214)
        Me.pnlTabArea.TabIndex = 8
        '
        'grdCalls
        '
        Me.grdCalls.AllowUserToAddRows = False
        Me.grdCalls.AllowUserToDeleteRows = False
        Me.grdCalls.AllowUserToOrderColumns = True
        Me.grdCalls.AllowUserToResizeRows = False
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.grdCalls.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle8
        Me.grdCalls.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdCalls.BackgroundColor = System.Drawing.Color.White
        Me.grdCalls.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdCalls.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdCalls.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.grdCalls.ColumnHeadersHeight = 24
        Me.grdCalls.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdCalls.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn2, Me.DataGridViewImageColumn3, Me.DataGridViewTextBoxColumn2, Me.Column2, Me.DataGridViewTextBoxColumn3, Me.Column1, Me.DataGridViewTextBoxColumn4, Me.DataGridViewTextBoxColumn5})
        Me.grdCalls.Cursor = System.Windows.Forms.Cursors.Arrow
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(245, Byte), Integer))
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdCalls.DefaultCellStyle = DataGridViewCellStyle9
        Me.grdCalls.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.grdCalls.Location = New System.Drawing.Point(4, 28)
        Me.grdCalls.MultiSelect = False
        Me.grdCalls.Name = "grdCalls"
        Me.grdCalls.RowHeadersVisible = False
        Me.grdCalls.RowTemplate.Height = 18
        Me.grdCalls.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdCalls.ShowCellErrors = False
        Me.grdCalls.ShowCellToolTips = False
        Me.grdCalls.ShowEditingIcon = False
        Me.grdCalls.ShowRowErrors = False
        Me.grdCalls.Size = New System.Drawing.Size(337, 184)
        Me.grdCalls.TabIndex = 36
        Me.grdCalls.Visible = False
        '
        'DataGridViewImageColumn2
        '
        Me.DataGridViewImageColumn2.HeaderText = ""
        Me.DataGridViewImageColumn2.Name = "DataGridViewImageColumn2"
        Me.DataGridViewImageColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewImageColumn2.Width = 30
        '
        'DataGridViewImageColumn3
        '
        Me.DataGridViewImageColumn3.HeaderText = ""
        Me.DataGridViewImageColumn3.Name = "DataGridViewImageColumn3"
        Me.DataGridViewImageColumn3.Visible = False
        Me.DataGridViewImageColumn3.Width = 20
        '
        'DataGridViewTextBoxColumn2
        '
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn2.DefaultCellStyle = DataGridViewCellStyle10
        Me.DataGridViewTextBoxColumn2.HeaderText = "Date/Time"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn2.Width = 80
        '
        'Column2
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.Column2.DefaultCellStyle = DataGridViewCellStyle6
        Me.Column2.HeaderText = "Devices"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn3
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn3.DefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridViewTextBoxColumn3.HeaderText = "Caller"
        Me.DataGridViewTextBoxColumn3.MinimumWidth = 50
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn3.Visible = False
        Me.DataGridViewTextBoxColumn3.Width = 120
        '
        'Column1
        '
        Me.Column1.HeaderText = "Called"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column1.Visible = False
        Me.Column1.Width = 120
        '
        'DataGridViewTextBoxColumn4
        '
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn4.DefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridViewTextBoxColumn4.HeaderText = "Direction"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn4.Width = 80
        '
        'DataGridViewTextBoxColumn5
        '
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DataGridViewTextBoxColumn5.DefaultCellStyle = DataGridViewCellStyle12
        Me.DataGridViewTextBoxColumn5.HeaderText = "Duration"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'pnlTabs
        '
        Me.pnlTabs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTabs.BackColor = System.Drawing.Color.Transparent
        Me.pnlTabs.Controls.Add(Me.lTab2)
        Me.pnlTabs.Controls.Add(Me.lTab1)
        Me.pnlTabs.Location = New System.Drawing.Point(0, 0)
        Me.pnlTabs.Name = "pnlTabs"
        Me.pnlTabs.Size = New System.Drawing.Size(346, 21)
        Me.pnlTabs.TabIndex = 8
        '
        'lTab2
        '
        Me.lTab2.AutoSize = True
        Me.lTab2.Location = New System.Drawing.Point(51, 0)
        Me.lTab2.Name = "lTab2"
        Me.lTab2.Padding = New System.Windows.Forms.Padding(3)
        Me.lTab2.Size = New System.Drawing.Size(74, 21)
        Me.lTab2.TabIndex = 1
        Me.lTab2.Text = "Call History"
        '
        'lTab1
        '
        Me.lTab1.AutoSize = True
        Me.lTab1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lTab1.Location = New System.Drawing.Point(0, 0)
        Me.lTab1.Name = "lTab1"
        Me.lTab1.Padding = New System.Windows.Forms.Padding(3)
        Me.lTab1.Size = New System.Drawing.Size(48, 21)
        Me.lTab1.TabIndex = 0
        Me.lTab1.Text = "Details"
        '
        'lblShadow
        '
        Me.lblShadow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblShadow.Image = My.Resources.Resources.PanelBack
        Me.lblShadow.Location = New System.Drawing.Point(0, 0)
        Me.lblShadow.Name = "lblShadow"
        Me.lblShadow.Size = New System.Drawing.Size(345, 13)
        Me.lblShadow.TabIndex = 18
        '
        'pnlNone
        '
        Me.pnlNone.Controls.Add(Me.Label2)
        Me.pnlNone.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlNone.Location = New System.Drawing.Point(0, 0)
        Me.pnlNone.Name = "pnlNone"
        Me.pnlNone.Size = New System.Drawing.Size(345, 330)
        Me.pnlNone.TabIndex = 32
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(345, 51)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "(There is no active contact to display)"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Contact
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pnlShow)
        Me.Controls.Add(Me.pnlNone)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "Contact"
        Me.Size = New System.Drawing.Size(345, 330)
        Me.pnlCreate.ResumeLayout(False)
        CType(Me.conResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.calPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPicture.ResumeLayout(False)
        Me.calContact.ResumeLayout(False)
        CType(Me.calContactPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLocation.ResumeLayout(False)
        Me.pnlLocation.PerformLayout()
        Me.pnlData.ResumeLayout(False)
        Me.pnlShow.ResumeLayout(False)
        Me.pnlTabArea.ResumeLayout(False)
        CType(Me.grdCalls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTabs.ResumeLayout(False)
        Me.pnlTabs.PerformLayout()
        Me.pnlNone.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents calLocation As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents calTime As System.Windows.Forms.Label
    Friend WithEvents calTimeLabel As System.Windows.Forms.Label
    Friend WithEvents pnlCreate As System.Windows.Forms.Panel
    Friend WithEvents conBtnCreate As System.Windows.Forms.Button
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents conResults As System.Windows.Forms.DataGridView
    Friend WithEvents conBtnShow As System.Windows.Forms.Button
    Friend WithEvents conBtnAddTel As System.Windows.Forms.Button
    Friend WithEvents calPicture As System.Windows.Forms.PictureBox
    Friend WithEvents pnlPicture As System.Windows.Forms.Panel
    Friend WithEvents calContact As System.Windows.Forms.Panel
    Friend WithEvents calContactPic As System.Windows.Forms.PictureBox
    Friend WithEvents calContactTel As System.Windows.Forms.Label
    Friend WithEvents calContactName As System.Windows.Forms.Label
    Friend WithEvents pnlLocation As System.Windows.Forms.Panel
    Friend WithEvents pnlData As System.Windows.Forms.Panel
    Friend WithEvents lblLine1 As System.Windows.Forms.Label
    Friend WithEvents ctlData8 As ctlDataItem
    Friend WithEvents ctlData7 As ctlDataItem
    Friend WithEvents ctlData6 As ctlDataItem
    Friend WithEvents ctlData5 As ctlDataItem
    Friend WithEvents ctlData4 As ctlDataItem
    Friend WithEvents ctlData3 As ctlDataItem
    Friend WithEvents ctlData2 As ctlDataItem
    Friend WithEvents ctlData1 As ctlDataItem
    Friend WithEvents pnlShow As System.Windows.Forms.Panel
    Friend WithEvents pnlNone As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblShadow As System.Windows.Forms.Label
    Friend WithEvents conLblCreate As System.Windows.Forms.Label
    Friend WithEvents DataGridViewImageColumn1 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewLinkColumn1 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents Tel As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents DataGridViewLinkColumn2 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents grdCalls As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewImageColumn2 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewImageColumn3 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlTabs As System.Windows.Forms.Panel
    Friend WithEvents lTab2 As System.Windows.Forms.Label
    Friend WithEvents lTab1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents calNotes As System.Windows.Forms.Label
    Friend WithEvents pnlTabArea As System.Windows.Forms.Panel

End Class
