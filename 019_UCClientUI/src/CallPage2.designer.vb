Partial Class CallPage2
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CallPage2))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlCall = New System.Windows.Forms.Panel()
        Me.btnCallLeft = New System.Windows.Forms.Button()
        Me.btnCallRight = New System.Windows.Forms.Button()
        Me.pnlLocal = New System.Windows.Forms.Panel()
        Me.calRecordPic = New System.Windows.Forms.PictureBox()
        Me.calDuration = New System.Windows.Forms.Label()
        Me.calDirection = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.HLine2 = New System.Windows.Forms.Label()
        Me.calLocal = New System.Windows.Forms.Label()
        Me.calLocalLabel = New System.Windows.Forms.Label()
        Me.conState = New System.Windows.Forms.Label()
        Me.VLine = New System.Windows.Forms.Label()
        Me.pnlPicture = New System.Windows.Forms.Panel()
        Me.calPicture = New System.Windows.Forms.PictureBox()
        Me.callContact = New System.Windows.Forms.Panel()
        Me.HLine1 = New System.Windows.Forms.Label()
        Me.calContactPic = New System.Windows.Forms.PictureBox()
        Me.calContactTel = New System.Windows.Forms.Label()
        Me.calContactName = New System.Windows.Forms.Label()
        Me.calActionsPanel = New System.Windows.Forms.Panel()
        Me.calActionDigits = New System.Windows.Forms.Button()
        Me.calAction3 = New System.Windows.Forms.Button()
        Me.calAction2 = New System.Windows.Forms.Button()
        Me.calAction1 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.calAction8 = New System.Windows.Forms.Button()
        Me.calAction7 = New System.Windows.Forms.Button()
        Me.calAction6 = New System.Windows.Forms.Button()
        Me.calAction5 = New System.Windows.Forms.Button()
        Me.calAction4 = New System.Windows.Forms.Button()
        Me.calDigitsPanel = New System.Windows.Forms.Panel()
        Me.calActionsHangup = New System.Windows.Forms.Button()
        Me.calActionsDigitH = New System.Windows.Forms.Label()
        Me.calActionsDigit0 = New System.Windows.Forms.Label()
        Me.calActionsDigitS = New System.Windows.Forms.Label()
        Me.calActionsDigit9 = New System.Windows.Forms.Label()
        Me.calActionsDigit8 = New System.Windows.Forms.Label()
        Me.calActionsDigit7 = New System.Windows.Forms.Label()
        Me.calActionsDigit6 = New System.Windows.Forms.Label()
        Me.calActionsDigit5 = New System.Windows.Forms.Label()
        Me.calActionsDigit4 = New System.Windows.Forms.Label()
        Me.calActionsDigit3 = New System.Windows.Forms.Label()
        Me.calActionsDigit2 = New System.Windows.Forms.Label()
        Me.calActionsDigit1 = New System.Windows.Forms.Label()
        Me.calActionActions = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.pnlInfo = New System.Windows.Forms.Panel()
        Me.pnlInfo2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.calType = New System.Windows.Forms.Label()
        Me.calTimeLabel = New System.Windows.Forms.Label()
        Me.calTypeLabel = New System.Windows.Forms.Label()
        Me.calWeb = New System.Windows.Forms.Label()
        Me.calWebLabel = New System.Windows.Forms.Label()
        Me.calLocation = New System.Windows.Forms.Label()
        Me.calTime = New System.Windows.Forms.Label()
        Me.calNotes = New System.Windows.Forms.Label()
        Me.pnlCreate = New System.Windows.Forms.Panel()
        Me.conPnlCreate = New System.Windows.Forms.Panel()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.conBtnCreate = New System.Windows.Forms.Button()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.conBtnCancel = New System.Windows.Forms.Button()
        Me.conBtnFindContact = New System.Windows.Forms.Button()
        Me.conLblCreate = New System.Windows.Forms.Label()
        Me.conPnlCreate2 = New System.Windows.Forms.Panel()
        Me.conBtnCancel2 = New System.Windows.Forms.Button()
        Me.conResults = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn1 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewLinkColumn1 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.DataGridViewLinkColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.conBtnCreate2 = New System.Windows.Forms.Button()
        Me.conBtnShow = New System.Windows.Forms.Button()
        Me.conBtnAddTel = New System.Windows.Forms.Button()
        Me.conBtnSearch = New System.Windows.Forms.Button()
        Me.conSearch = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.Column1 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chR1 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.chR2 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.chR3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chR4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chF1 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.chF2 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.chF3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chF4 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.pnlMakeCall = New System.Windows.Forms.Panel()
        Me.DataGridViewLinkColumn3 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewImageColumn2 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewLinkColumn4 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewImageColumn3 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewLinkColumn5 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewLinkColumn6 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.makTabs = New Global.UCClientUI.ctlTabs()
        Me.makTabs1 = New System.Windows.Forms.TabPage()
        Me.makDigitH = New System.Windows.Forms.Label()
        Me.makDigit0 = New System.Windows.Forms.Label()
        Me.makDigitS = New System.Windows.Forms.Label()
        Me.makDigit9 = New System.Windows.Forms.Label()
        Me.makDigit8 = New System.Windows.Forms.Label()
        Me.makDigit7 = New System.Windows.Forms.Label()
        Me.makDigit6 = New System.Windows.Forms.Label()
        Me.makDigit5 = New System.Windows.Forms.Label()
        Me.makDigit4 = New System.Windows.Forms.Label()
        Me.makDigit3 = New System.Windows.Forms.Label()
        Me.makDigit2 = New System.Windows.Forms.Label()
        Me.makDigit1 = New System.Windows.Forms.Label()
        Me.makDial = New Global.UCClientUI.ctlButton()
        Me.makTel = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.makTabs2 = New System.Windows.Forms.TabPage()
        Me.makFeatH = New System.Windows.Forms.Label()
        Me.makFeat0 = New System.Windows.Forms.Label()
        Me.makFeatS = New System.Windows.Forms.Label()
        Me.makFEat9 = New System.Windows.Forms.Label()
        Me.makFeat8 = New System.Windows.Forms.Label()
        Me.makFeat7 = New System.Windows.Forms.Label()
        Me.makFeat6 = New System.Windows.Forms.Label()
        Me.makFeat5 = New System.Windows.Forms.Label()
        Me.makFeat4 = New System.Windows.Forms.Label()
        Me.makFEat3 = New System.Windows.Forms.Label()
        Me.makFeat2 = New System.Windows.Forms.Label()
        Me.makFeat1 = New System.Windows.Forms.Label()
        Me.makFeature = New Global.UCClientUI.ctlButton()
        Me.makFeatTel = New System.Windows.Forms.TextBox()
        Me.Label144 = New System.Windows.Forms.Label()
        Me.Label145 = New System.Windows.Forms.Label()
        Me.makTabs3 = New System.Windows.Forms.TabPage()
        Me.makSearchLabel = New System.Windows.Forms.Label()
        Me.makSearch = New Global.UCClientUI.ctlButton()
        Me.makText = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.makSearchResults = New Global.UCClientUI.ctlTable()
        Me.DataGridViewLinkColumn7 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.makTabs4 = New System.Windows.Forms.TabPage()
        Me.makRecent = New Global.UCClientUI.ctlTable()
        Me.DataGridViewImageColumn4 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewLinkColumn8 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.makTabs5 = New System.Windows.Forms.TabPage()
        Me.makFavorite = New Global.UCClientUI.ctlTable()
        Me.DataGridViewImageColumn5 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewLinkColumn9 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewLinkColumn10 = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.makPnlFavorite = New System.Windows.Forms.Panel()
        Me.makFavDelete = New System.Windows.Forms.Button()
        Me.makFavNotes = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.makFavLabel = New System.Windows.Forms.Label()
        Me.makFavCancel = New System.Windows.Forms.Button()
        Me.makFavSave = New System.Windows.Forms.Button()
        Me.makFavDial = New System.Windows.Forms.Button()
        Me.makFavName = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.makFavTel = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.pnlTransparent = New Global.UCClientUI.ctlTransparent()
        Me.pnlCall.SuspendLayout()
        Me.pnlLocal.SuspendLayout()
        CType(Me.calRecordPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPicture.SuspendLayout()
        CType(Me.calPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.callContact.SuspendLayout()
        CType(Me.calContactPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.calActionsPanel.SuspendLayout()
        Me.calDigitsPanel.SuspendLayout()
        Me.pnlInfo.SuspendLayout()
        Me.pnlInfo2.SuspendLayout()
        Me.pnlCreate.SuspendLayout()
        Me.conPnlCreate.SuspendLayout()
        Me.conPnlCreate2.SuspendLayout()
        CType(Me.conResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        Me.pnlMakeCall.SuspendLayout()
        Me.makTabs.SuspendLayout()
        Me.makTabs1.SuspendLayout()
        Me.makTabs2.SuspendLayout()
        Me.makTabs3.SuspendLayout()
        CType(Me.makSearchResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.makTabs4.SuspendLayout()
        CType(Me.makRecent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.makTabs5.SuspendLayout()
        CType(Me.makFavorite, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.makPnlFavorite.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCall
        '
        Me.pnlCall.BackColor = System.Drawing.Color.FromArgb(240, 240, 245)
        Me.pnlCall.Controls.Add(Me.btnCallLeft)
        Me.pnlCall.Controls.Add(Me.btnCallRight)
        Me.pnlCall.Controls.Add(Me.pnlLocal)
        Me.pnlCall.Controls.Add(Me.VLine)
        Me.pnlCall.Controls.Add(Me.pnlPicture)
        Me.pnlCall.Controls.Add(Me.callContact)
        Me.pnlCall.Controls.Add(Me.calActionsPanel)
        Me.pnlCall.Controls.Add(Me.calDigitsPanel)
        Me.pnlCall.Controls.Add(Me.pnlInfo)
        Me.pnlCall.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlCall.Location = New System.Drawing.Point(0, 0)
        Me.pnlCall.Name = "pnlCall"
        Me.pnlCall.Size = New System.Drawing.Size(450, 220)
        Me.pnlCall.TabIndex = 9
        '
        'btnCallLeft
        '
        Me.btnCallLeft.BackColor = System.Drawing.Color.White
        Me.btnCallLeft.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCallLeft.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.btnCallLeft.FlatAppearance.BorderSize = 0
        Me.btnCallLeft.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnCallLeft.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnCallLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCallLeft.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnCallLeft.ForeColor = System.Drawing.Color.Black
        Me.btnCallLeft.Image = Global.UCClientUI.My.Resources.Resources.CallLeft
        Me.btnCallLeft.Location = New System.Drawing.Point(336, 3)
        Me.btnCallLeft.Name = "btnCallLeft"
        Me.btnCallLeft.Size = New System.Drawing.Size(16, 16)
        Me.btnCallLeft.TabIndex = 25
        Me.btnCallLeft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCallLeft.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCallLeft.UseVisualStyleBackColor = False
        '
        'btnCallRight
        '
        Me.btnCallRight.BackColor = System.Drawing.Color.White
        Me.btnCallRight.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCallRight.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.btnCallRight.FlatAppearance.BorderSize = 0
        Me.btnCallRight.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.btnCallRight.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.btnCallRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCallRight.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnCallRight.ForeColor = System.Drawing.Color.Black
        Me.btnCallRight.Image = Global.UCClientUI.My.Resources.Resources.CallRight
        Me.btnCallRight.Location = New System.Drawing.Point(426, 3)
        Me.btnCallRight.Name = "btnCallRight"
        Me.btnCallRight.Size = New System.Drawing.Size(16, 16)
        Me.btnCallRight.TabIndex = 26
        Me.btnCallRight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCallRight.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCallRight.UseVisualStyleBackColor = False
        '
        'pnlLocal
        '
        Me.pnlLocal.BackColor = System.Drawing.Color.GhostWhite
        Me.pnlLocal.Controls.Add(Me.calRecordPic)
        Me.pnlLocal.Controls.Add(Me.calDuration)
        Me.pnlLocal.Controls.Add(Me.calDirection)
        Me.pnlLocal.Controls.Add(Me.Label8)
        Me.pnlLocal.Controls.Add(Me.HLine2)
        Me.pnlLocal.Controls.Add(Me.calLocal)
        Me.pnlLocal.Controls.Add(Me.calLocalLabel)
        Me.pnlLocal.Controls.Add(Me.conState)
        Me.pnlLocal.Location = New System.Drawing.Point(0, 167)
        Me.pnlLocal.Name = "pnlLocal"
        Me.pnlLocal.Size = New System.Drawing.Size(329, 53)
        Me.pnlLocal.TabIndex = 17
        '
        'calRecordPic
        '
        Me.calRecordPic.BackColor = System.Drawing.Color.Transparent
        Me.calRecordPic.Cursor = System.Windows.Forms.Cursors.Default
        Me.calRecordPic.Image = Global.UCClientUI.My.Resources.Resources.Record10
        Me.calRecordPic.Location = New System.Drawing.Point(316, 4)
        Me.calRecordPic.Name = "calRecordPic"
        Me.calRecordPic.Size = New System.Drawing.Size(MaxFavorites, MaxFavorites)
        Me.calRecordPic.TabIndex = 17
        Me.calRecordPic.TabStop = False
        '
        'calDuration
        '
        Me.calDuration.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.calDuration.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calDuration.Location = New System.Drawing.Point(239, 28)
        Me.calDuration.Name = "calDuration"
        Me.calDuration.Size = New System.Drawing.Size(84, 21)
        Me.calDuration.TabIndex = 22
        Me.calDuration.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'calDirection
        '
        Me.calDirection.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.calDirection.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calDirection.Location = New System.Drawing.Point(95, 28)
        Me.calDirection.Name = "calDirection"
        Me.calDirection.Size = New System.Drawing.Size(224, 21)
        Me.calDirection.TabIndex = 20
        Me.calDirection.Text = "(None)"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(7, 28)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 15)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "Direction:"
        '
        'HLine2
        '
        Me.HLine2.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.HLine2.BackColor = System.Drawing.Color.FromArgb(223, 223, 223)
        Me.HLine2.Location = New System.Drawing.Point(0, 0)
        Me.HLine2.Name = "HLine2"
        Me.HLine2.Size = New System.Drawing.Size(329, 1)
        Me.HLine2.TabIndex = 18
        '
        'calLocal
        '
        Me.calLocal.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.calLocal.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calLocal.Location = New System.Drawing.Point(95, 7)
        Me.calLocal.Name = "calLocal"
        Me.calLocal.Size = New System.Drawing.Size(228, 19)
        Me.calLocal.TabIndex = 9
        Me.calLocal.Text = "(Unknown)"
        '
        'calLocalLabel
        '
        Me.calLocalLabel.AutoSize = True
        Me.calLocalLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calLocalLabel.Location = New System.Drawing.Point(7, 7)
        Me.calLocalLabel.Name = "calLocalLabel"
        Me.calLocalLabel.Size = New System.Drawing.Size(40, 15)
        Me.calLocalLabel.TabIndex = 7
        Me.calLocalLabel.Text = "Caller:"
        '
        'conState
        '
        Me.conState.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.conState.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conState.Location = New System.Drawing.Point(223, 7)
        Me.conState.Name = "conState"
        Me.conState.Size = New System.Drawing.Size(100, 21)
        Me.conState.TabIndex = 21
        Me.conState.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'VLine
        '
        Me.VLine.BackColor = System.Drawing.Color.FromArgb(223, 223, 223)
        Me.VLine.Location = New System.Drawing.Point(329, 0)
        Me.VLine.Name = "VLine"
        Me.VLine.Size = New System.Drawing.Size(1, 220)
        Me.VLine.TabIndex = 17
        '
        'pnlPicture
        '
        Me.pnlPicture.BackColor = System.Drawing.Color.FromArgb(240, 240, 255)
        Me.pnlPicture.Controls.Add(Me.calPicture)
        Me.pnlPicture.Location = New System.Drawing.Point(9, 68)
        Me.pnlPicture.Name = "pnlPicture"
        Me.pnlPicture.Size = New System.Drawing.Size(90, 90)
        Me.pnlPicture.TabIndex = 16
        '
        'calPicture
        '
        Me.calPicture.Location = New System.Drawing.Point(4, 4)
        Me.calPicture.Name = "calPicture"
        Me.calPicture.Size = New System.Drawing.Size(80, 80)
        Me.calPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.calPicture.TabIndex = 0
        Me.calPicture.TabStop = False
        '
        'callContact
        '
        Me.callContact.BackColor = System.Drawing.Color.GhostWhite
        Me.callContact.Controls.Add(Me.HLine1)
        Me.callContact.Controls.Add(Me.calContactPic)
        Me.callContact.Controls.Add(Me.calContactTel)
        Me.callContact.Controls.Add(Me.calContactName)
        Me.callContact.Location = New System.Drawing.Point(0, 0)
        Me.callContact.Name = "callContact"
        Me.callContact.Size = New System.Drawing.Size(329, 60)
        Me.callContact.TabIndex = 14
        '
        'HLine1
        '
        Me.HLine1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.HLine1.BackColor = System.Drawing.Color.FromArgb(223, 223, 223)
        Me.HLine1.Location = New System.Drawing.Point(0, 59)
        Me.HLine1.Name = "HLine1"
        Me.HLine1.Size = New System.Drawing.Size(329, 1)
        Me.HLine1.TabIndex = 17
        '
        'calContactPic
        '
        Me.calContactPic.BackColor = System.Drawing.Color.GhostWhite
        Me.calContactPic.Cursor = System.Windows.Forms.Cursors.Default
        Me.calContactPic.Location = New System.Drawing.Point(11, 32)
        Me.calContactPic.Name = "calContactPic"
        Me.calContactPic.Size = New System.Drawing.Size(16, 16)
        Me.calContactPic.TabIndex = 16
        Me.calContactPic.TabStop = False
        '
        'calContactTel
        '
        Me.calContactTel.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.calContactTel.AutoEllipsis = True
        Me.calContactTel.BackColor = System.Drawing.Color.GhostWhite
        Me.calContactTel.Cursor = System.Windows.Forms.Cursors.Default
        Me.calContactTel.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calContactTel.ForeColor = System.Drawing.Color.Navy
        Me.calContactTel.Location = New System.Drawing.Point(27, 29)
        Me.calContactTel.Name = "calContactTel"
        Me.calContactTel.Size = New System.Drawing.Size(291, 24)
        Me.calContactTel.TabIndex = 15
        Me.calContactTel.UseMnemonic = False
        '
        'calContactName
        '
        Me.calContactName.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.calContactName.AutoEllipsis = True
        Me.calContactName.BackColor = System.Drawing.Color.GhostWhite
        Me.calContactName.Cursor = System.Windows.Forms.Cursors.Default
        Me.calContactName.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calContactName.ForeColor = System.Drawing.Color.Navy
        Me.calContactName.Location = New System.Drawing.Point(3, 5)
        Me.calContactName.Name = "calContactName"
        Me.calContactName.Size = New System.Drawing.Size(313, 24)
        Me.calContactName.TabIndex = 14
        Me.calContactName.UseMnemonic = False
        '
        'calActionsPanel
        '
        Me.calActionsPanel.BackColor = System.Drawing.Color.White
        Me.calActionsPanel.Controls.Add(Me.calActionDigits)
        Me.calActionsPanel.Controls.Add(Me.calAction3)
        Me.calActionsPanel.Controls.Add(Me.calAction2)
        Me.calActionsPanel.Controls.Add(Me.calAction1)
        Me.calActionsPanel.Controls.Add(Me.Label4)
        Me.calActionsPanel.Controls.Add(Me.calAction8)
        Me.calActionsPanel.Controls.Add(Me.calAction7)
        Me.calActionsPanel.Controls.Add(Me.calAction6)
        Me.calActionsPanel.Controls.Add(Me.calAction5)
        Me.calActionsPanel.Controls.Add(Me.calAction4)
        Me.calActionsPanel.Location = New System.Drawing.Point(330, -1)
        Me.calActionsPanel.Name = "calActionsPanel"
        Me.calActionsPanel.Size = New System.Drawing.Size(120, 223)
        Me.calActionsPanel.TabIndex = MaxFavorites
        '
        'calActionDigits
        '
        Me.calActionDigits.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calActionDigits.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.calActionDigits.FlatAppearance.BorderSize = 0
        Me.calActionDigits.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.calActionDigits.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.calActionDigits.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.calActionDigits.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.calActionDigits.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calActionDigits.Image = CType(resources.GetObject("calActionDigits.Image"), System.Drawing.Image)
        Me.calActionDigits.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calActionDigits.Location = New System.Drawing.Point(-1, 192)
        Me.calActionDigits.Margin = New System.Windows.Forms.Padding(0)
        Me.calActionDigits.Name = "calActionDigits"
        Me.calActionDigits.Size = New System.Drawing.Size(140, 27)
        Me.calActionDigits.TabIndex = 9
        Me.calActionDigits.Text = "Send digits"
        Me.calActionDigits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calActionDigits.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.calActionDigits.UseVisualStyleBackColor = True
        '
        'calAction3
        '
        Me.calAction3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calAction3.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.calAction3.FlatAppearance.BorderSize = 0
        Me.calAction3.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.calAction3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.calAction3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.calAction3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.calAction3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calAction3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction3.Location = New System.Drawing.Point(-1, 65)
        Me.calAction3.Name = "calAction3"
        Me.calAction3.Size = New System.Drawing.Size(140, 27)
        Me.calAction3.TabIndex = 3
        Me.calAction3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.calAction3.UseVisualStyleBackColor = True
        '
        'calAction2
        '
        Me.calAction2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calAction2.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.calAction2.FlatAppearance.BorderSize = 0
        Me.calAction2.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.calAction2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.calAction2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.calAction2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.calAction2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calAction2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction2.Location = New System.Drawing.Point(-1, 44)
        Me.calAction2.Name = "calAction2"
        Me.calAction2.Size = New System.Drawing.Size(140, 27)
        Me.calAction2.TabIndex = 2
        Me.calAction2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.calAction2.UseVisualStyleBackColor = True
        '
        'calAction1
        '
        Me.calAction1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calAction1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.calAction1.FlatAppearance.BorderSize = 0
        Me.calAction1.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.calAction1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.calAction1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.calAction1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.calAction1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calAction1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction1.Location = New System.Drawing.Point(-1, 23)
        Me.calAction1.Name = "calAction1"
        Me.calAction1.Size = New System.Drawing.Size(140, 27)
        Me.calAction1.TabIndex = 1
        Me.calAction1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.calAction1.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(20, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 19)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Actions"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'calAction8
        '
        Me.calAction8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calAction8.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.calAction8.FlatAppearance.BorderSize = 0
        Me.calAction8.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.calAction8.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.calAction8.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.calAction8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.calAction8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calAction8.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction8.Location = New System.Drawing.Point(-1, 170)
        Me.calAction8.Name = "calAction8"
        Me.calAction8.Size = New System.Drawing.Size(140, 27)
        Me.calAction8.TabIndex = 8
        Me.calAction8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.calAction8.UseVisualStyleBackColor = True
        '
        'calAction7
        '
        Me.calAction7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calAction7.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.calAction7.FlatAppearance.BorderSize = 0
        Me.calAction7.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.calAction7.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.calAction7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.calAction7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.calAction7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calAction7.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction7.Location = New System.Drawing.Point(-1, 149)
        Me.calAction7.Name = "calAction7"
        Me.calAction7.Size = New System.Drawing.Size(140, 27)
        Me.calAction7.TabIndex = 7
        Me.calAction7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction7.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.calAction7.UseVisualStyleBackColor = True
        '
        'calAction6
        '
        Me.calAction6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calAction6.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.calAction6.FlatAppearance.BorderSize = 0
        Me.calAction6.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.calAction6.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.calAction6.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.calAction6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.calAction6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calAction6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction6.Location = New System.Drawing.Point(-1, 128)
        Me.calAction6.Name = "calAction6"
        Me.calAction6.Size = New System.Drawing.Size(140, 27)
        Me.calAction6.TabIndex = 6
        Me.calAction6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction6.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.calAction6.UseVisualStyleBackColor = True
        '
        'calAction5
        '
        Me.calAction5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calAction5.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.calAction5.FlatAppearance.BorderSize = 0
        Me.calAction5.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.calAction5.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.calAction5.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.calAction5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.calAction5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calAction5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction5.Location = New System.Drawing.Point(-1, 107)
        Me.calAction5.Name = "calAction5"
        Me.calAction5.Size = New System.Drawing.Size(140, 27)
        Me.calAction5.TabIndex = 5
        Me.calAction5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction5.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.calAction5.UseVisualStyleBackColor = True
        '
        'calAction4
        '
        Me.calAction4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calAction4.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.calAction4.FlatAppearance.BorderSize = 0
        Me.calAction4.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.calAction4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.calAction4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.calAction4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.calAction4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calAction4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction4.Location = New System.Drawing.Point(-1, 86)
        Me.calAction4.Name = "calAction4"
        Me.calAction4.Size = New System.Drawing.Size(140, 27)
        Me.calAction4.TabIndex = 4
        Me.calAction4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calAction4.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.calAction4.UseVisualStyleBackColor = True
        '
        'calDigitsPanel
        '
        Me.calDigitsPanel.BackColor = System.Drawing.Color.White
        Me.calDigitsPanel.Controls.Add(Me.calActionsHangup)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigitH)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigit0)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigitS)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigit9)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigit8)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigit7)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigit6)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigit5)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigit4)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigit3)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigit2)
        Me.calDigitsPanel.Controls.Add(Me.calActionsDigit1)
        Me.calDigitsPanel.Controls.Add(Me.calActionActions)
        Me.calDigitsPanel.Controls.Add(Me.Label5)
        Me.calDigitsPanel.Location = New System.Drawing.Point(330, -1)
        Me.calDigitsPanel.Name = "calDigitsPanel"
        Me.calDigitsPanel.Size = New System.Drawing.Size(120, 220)
        Me.calDigitsPanel.TabIndex = 11
        '
        'calActionsHangup
        '
        Me.calActionsHangup.BackColor = System.Drawing.Color.White
        Me.calActionsHangup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calActionsHangup.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.calActionsHangup.FlatAppearance.BorderSize = 0
        Me.calActionsHangup.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.calActionsHangup.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.calActionsHangup.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.calActionsHangup.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsHangup.ForeColor = System.Drawing.Color.Black
        Me.calActionsHangup.Image = CType(resources.GetObject("calActionsHangup.Image"), System.Drawing.Image)
        Me.calActionsHangup.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calActionsHangup.Location = New System.Drawing.Point(2, 150)
        Me.calActionsHangup.Name = "calActionsHangup"
        Me.calActionsHangup.Size = New System.Drawing.Size(115, 27)
        Me.calActionsHangup.TabIndex = 24
        Me.calActionsHangup.Text = "Hangup"
        Me.calActionsHangup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calActionsHangup.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.calActionsHangup.UseVisualStyleBackColor = False
        '
        'calActionsDigitH
        '
        Me.calActionsDigitH.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigitH.Image = CType(resources.GetObject("calActionsDigitH.Image"), System.Drawing.Image)
        Me.calActionsDigitH.Location = New System.Drawing.Point(78, 123)
        Me.calActionsDigitH.Name = "calActionsDigitH"
        Me.calActionsDigitH.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigitH.TabIndex = 23
        '
        'calActionsDigit0
        '
        Me.calActionsDigit0.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigit0.Image = CType(resources.GetObject("calActionsDigit0.Image"), System.Drawing.Image)
        Me.calActionsDigit0.Location = New System.Drawing.Point(42, 123)
        Me.calActionsDigit0.Name = "calActionsDigit0"
        Me.calActionsDigit0.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigit0.TabIndex = 22
        '
        'calActionsDigitS
        '
        Me.calActionsDigitS.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigitS.Image = CType(resources.GetObject("calActionsDigitS.Image"), System.Drawing.Image)
        Me.calActionsDigitS.Location = New System.Drawing.Point(7, 123)
        Me.calActionsDigitS.Name = "calActionsDigitS"
        Me.calActionsDigitS.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigitS.TabIndex = 21
        '
        'calActionsDigit9
        '
        Me.calActionsDigit9.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigit9.Image = CType(resources.GetObject("calActionsDigit9.Image"), System.Drawing.Image)
        Me.calActionsDigit9.Location = New System.Drawing.Point(78, 97)
        Me.calActionsDigit9.Name = "calActionsDigit9"
        Me.calActionsDigit9.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigit9.TabIndex = 20
        '
        'calActionsDigit8
        '
        Me.calActionsDigit8.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigit8.Image = CType(resources.GetObject("calActionsDigit8.Image"), System.Drawing.Image)
        Me.calActionsDigit8.Location = New System.Drawing.Point(42, 97)
        Me.calActionsDigit8.Name = "calActionsDigit8"
        Me.calActionsDigit8.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigit8.TabIndex = 19
        '
        'calActionsDigit7
        '
        Me.calActionsDigit7.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigit7.Image = CType(resources.GetObject("calActionsDigit7.Image"), System.Drawing.Image)
        Me.calActionsDigit7.Location = New System.Drawing.Point(7, 97)
        Me.calActionsDigit7.Name = "calActionsDigit7"
        Me.calActionsDigit7.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigit7.TabIndex = 18
        '
        'calActionsDigit6
        '
        Me.calActionsDigit6.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigit6.Image = CType(resources.GetObject("calActionsDigit6.Image"), System.Drawing.Image)
        Me.calActionsDigit6.Location = New System.Drawing.Point(79, 71)
        Me.calActionsDigit6.Name = "calActionsDigit6"
        Me.calActionsDigit6.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigit6.TabIndex = 17
        '
        'calActionsDigit5
        '
        Me.calActionsDigit5.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigit5.Image = CType(resources.GetObject("calActionsDigit5.Image"), System.Drawing.Image)
        Me.calActionsDigit5.Location = New System.Drawing.Point(43, 71)
        Me.calActionsDigit5.Name = "calActionsDigit5"
        Me.calActionsDigit5.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigit5.TabIndex = 16
        '
        'calActionsDigit4
        '
        Me.calActionsDigit4.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigit4.Image = CType(resources.GetObject("calActionsDigit4.Image"), System.Drawing.Image)
        Me.calActionsDigit4.Location = New System.Drawing.Point(8, 71)
        Me.calActionsDigit4.Name = "calActionsDigit4"
        Me.calActionsDigit4.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigit4.TabIndex = 15
        '
        'calActionsDigit3
        '
        Me.calActionsDigit3.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigit3.Image = CType(resources.GetObject("calActionsDigit3.Image"), System.Drawing.Image)
        Me.calActionsDigit3.Location = New System.Drawing.Point(79, 45)
        Me.calActionsDigit3.Name = "calActionsDigit3"
        Me.calActionsDigit3.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigit3.TabIndex = 14
        '
        'calActionsDigit2
        '
        Me.calActionsDigit2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigit2.Image = CType(resources.GetObject("calActionsDigit2.Image"), System.Drawing.Image)
        Me.calActionsDigit2.Location = New System.Drawing.Point(43, 45)
        Me.calActionsDigit2.Name = "calActionsDigit2"
        Me.calActionsDigit2.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigit2.TabIndex = 13
        '
        'calActionsDigit1
        '
        Me.calActionsDigit1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionsDigit1.Image = CType(resources.GetObject("calActionsDigit1.Image"), System.Drawing.Image)
        Me.calActionsDigit1.Location = New System.Drawing.Point(8, 45)
        Me.calActionsDigit1.Name = "calActionsDigit1"
        Me.calActionsDigit1.Size = New System.Drawing.Size(34, 24)
        Me.calActionsDigit1.TabIndex = 12
        '
        'calActionActions
        '
        Me.calActionActions.BackColor = System.Drawing.Color.White
        Me.calActionActions.Cursor = System.Windows.Forms.Cursors.Hand
        Me.calActionActions.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.calActionActions.FlatAppearance.BorderSize = 0
        Me.calActionActions.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.calActionActions.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.calActionActions.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.calActionActions.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.calActionActions.ForeColor = System.Drawing.Color.Black
        Me.calActionActions.Image = CType(resources.GetObject("calActionActions.Image"), System.Drawing.Image)
        Me.calActionActions.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calActionActions.Location = New System.Drawing.Point(2, 192)
        Me.calActionActions.Name = "calActionActions"
        Me.calActionActions.Size = New System.Drawing.Size(115, 27)
        Me.calActionActions.TabIndex = 11
        Me.calActionActions.Text = "Actions"
        Me.calActionActions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.calActionActions.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.calActionActions.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(20, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 15)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Digits"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pnlInfo
        '
        Me.pnlInfo.Controls.Add(Me.pnlInfo2)
        Me.pnlInfo.Controls.Add(Me.calNotes)
        Me.pnlInfo.Location = New System.Drawing.Point(100, 60)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(229, 107)
        Me.pnlInfo.TabIndex = 15
        '
        'pnlInfo2
        '
        Me.pnlInfo2.ColumnCount = 2
        Me.pnlInfo2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.pnlInfo2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlInfo2.Controls.Add(Me.Label1, 0, 1)
        Me.pnlInfo2.Controls.Add(Me.calType, 1, 4)
        Me.pnlInfo2.Controls.Add(Me.calTimeLabel, 0, 2)
        Me.pnlInfo2.Controls.Add(Me.calTypeLabel, 0, 4)
        Me.pnlInfo2.Controls.Add(Me.calWeb, 1, 3)
        Me.pnlInfo2.Controls.Add(Me.calWebLabel, 0, 3)
        Me.pnlInfo2.Controls.Add(Me.calLocation, 1, 1)
        Me.pnlInfo2.Controls.Add(Me.calTime, 1, 2)
        Me.pnlInfo2.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlInfo2.Location = New System.Drawing.Point(0, 0)
        Me.pnlInfo2.Name = "pnlInfo2"
        Me.pnlInfo2.RowCount = 5
        Me.pnlInfo2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 4.0!))
        Me.pnlInfo2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlInfo2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlInfo2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlInfo2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.pnlInfo2.Size = New System.Drawing.Size(229, 80)
        Me.pnlInfo2.TabIndex = 23
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 20)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Location:"
        '
        'calType
        '
        Me.calType.AutoEllipsis = True
        Me.calType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.calType.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.calType.Location = New System.Drawing.Point(74, 64)
        Me.calType.Name = "calType"
        Me.calType.Size = New System.Drawing.Size(152, 20)
        Me.calType.TabIndex = 12
        '
        'calTimeLabel
        '
        Me.calTimeLabel.AutoSize = True
        Me.calTimeLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.calTimeLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calTimeLabel.Location = New System.Drawing.Point(3, 24)
        Me.calTimeLabel.Name = "calTimeLabel"
        Me.calTimeLabel.Size = New System.Drawing.Size(65, 20)
        Me.calTimeLabel.TabIndex = 6
        Me.calTimeLabel.Text = "Local time:"
        '
        'calTypeLabel
        '
        Me.calTypeLabel.AutoSize = True
        Me.calTypeLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.calTypeLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calTypeLabel.Location = New System.Drawing.Point(3, 64)
        Me.calTypeLabel.Name = "calTypeLabel"
        Me.calTypeLabel.Size = New System.Drawing.Size(65, 20)
        Me.calTypeLabel.TabIndex = 11
        Me.calTypeLabel.Text = "Type:"
        '
        'calWeb
        '
        Me.calWeb.AutoEllipsis = True
        Me.calWeb.Dock = System.Windows.Forms.DockStyle.Fill
        Me.calWeb.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calWeb.ForeColor = System.Drawing.SystemColors.ControlText
        Me.calWeb.Location = New System.Drawing.Point(74, 44)
        Me.calWeb.Name = "calWeb"
        Me.calWeb.Size = New System.Drawing.Size(152, 20)
        Me.calWeb.TabIndex = MaxFavorites
        '
        'calWebLabel
        '
        Me.calWebLabel.AutoSize = True
        Me.calWebLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.calWebLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calWebLabel.Location = New System.Drawing.Point(3, 44)
        Me.calWebLabel.Name = "calWebLabel"
        Me.calWebLabel.Size = New System.Drawing.Size(65, 20)
        Me.calWebLabel.TabIndex = 9
        Me.calWebLabel.Text = "Web site:"
        '
        'calLocation
        '
        Me.calLocation.AutoEllipsis = True
        Me.calLocation.AutoSize = True
        Me.calLocation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.calLocation.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calLocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.calLocation.Location = New System.Drawing.Point(74, 4)
        Me.calLocation.Name = "calLocation"
        Me.calLocation.Size = New System.Drawing.Size(152, 20)
        Me.calLocation.TabIndex = 5
        Me.calLocation.Text = "(Unknown)"
        '
        'calTime
        '
        Me.calTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.calTime.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calTime.Location = New System.Drawing.Point(74, 24)
        Me.calTime.Name = "calTime"
        Me.calTime.Size = New System.Drawing.Size(152, 20)
        Me.calTime.TabIndex = 7
        '
        'calNotes
        '
        Me.calNotes.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.calNotes.AutoEllipsis = True
        Me.calNotes.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.calNotes.Location = New System.Drawing.Point(3, 83)
        Me.calNotes.Name = "calNotes"
        Me.calNotes.Size = New System.Drawing.Size(220, 31)
        Me.calNotes.TabIndex = 8
        Me.calNotes.UseMnemonic = False
        '
        'pnlCreate
        '
        Me.pnlCreate.BackColor = System.Drawing.Color.White
        Me.pnlCreate.Controls.Add(Me.conPnlCreate)
        Me.pnlCreate.Controls.Add(Me.conPnlCreate2)
        Me.pnlCreate.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlCreate.Location = New System.Drawing.Point(0, 0)
        Me.pnlCreate.Name = "pnlCreate"
        Me.pnlCreate.Size = New System.Drawing.Size(450, 220)
        Me.pnlCreate.TabIndex = 27
        Me.pnlCreate.Visible = False
        '
        'conPnlCreate
        '
        Me.conPnlCreate.Controls.Add(Me.Label67)
        Me.conPnlCreate.Controls.Add(Me.Label66)
        Me.conPnlCreate.Controls.Add(Me.conBtnCreate)
        Me.conPnlCreate.Controls.Add(Me.Label68)
        Me.conPnlCreate.Controls.Add(Me.Label63)
        Me.conPnlCreate.Controls.Add(Me.Label65)
        Me.conPnlCreate.Controls.Add(Me.Label64)
        Me.conPnlCreate.Controls.Add(Me.conBtnCancel)
        Me.conPnlCreate.Controls.Add(Me.conBtnFindContact)
        Me.conPnlCreate.Controls.Add(Me.conLblCreate)
        Me.conPnlCreate.Location = New System.Drawing.Point(16, 16)
        Me.conPnlCreate.Name = "conPnlCreate"
        Me.conPnlCreate.Size = New System.Drawing.Size(418, 186)
        Me.conPnlCreate.TabIndex = 3
        Me.conPnlCreate.Visible = False
        '
        'Label67
        '
        Me.Label67.Image = Global.UCClientUI.My.Resources.Resources.Add32
        Me.Label67.Location = New System.Drawing.Point(13, 42)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(51, 34)
        Me.Label67.TabIndex = 25
        '
        'Label66
        '
        Me.Label66.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label66.Location = New System.Drawing.Point(76, 54)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(222, 22)
        Me.Label66.TabIndex = 24
        Me.Label66.Text = "Create a new contact:"
        '
        'conBtnCreate
        '
        Me.conBtnCreate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conBtnCreate.Image = Global.UCClientUI.My.Resources.Resources.ContactNew16
        Me.conBtnCreate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.conBtnCreate.Location = New System.Drawing.Point(314, 48)
        Me.conBtnCreate.Name = "conBtnCreate"
        Me.conBtnCreate.Size = New System.Drawing.Size(105, 24)
        Me.conBtnCreate.TabIndex = 23
        Me.conBtnCreate.Text = "&Create new"
        Me.conBtnCreate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.conBtnCreate.UseVisualStyleBackColor = True
        '
        'Label68
        '
        Me.Label68.Image = Global.UCClientUI.My.Resources.Resources.Search32
        Me.Label68.Location = New System.Drawing.Point(11, 124)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(51, 34)
        Me.Label68.TabIndex = 22
        '
        'Label63
        '
        Me.Label63.BackColor = System.Drawing.Color.FromArgb(192, 192, 255)
        Me.Label63.Location = New System.Drawing.Point(0, 91)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(418, 1)
        Me.Label63.TabIndex = 20
        '
        'Label65
        '
        Me.Label65.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label65.Location = New System.Drawing.Point(71, 148)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(225, 30)
        Me.Label65.TabIndex = 18
        Me.Label65.Text = "Return to the call:"
        '
        'Label64
        '
        Me.Label64.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label64.Location = New System.Drawing.Point(71, 108)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(232, 38)
        Me.Label64.TabIndex = 17
        Me.Label64.Text = "Search for an existing contact listed with under another number:"
        '
        'conBtnCancel
        '
        Me.conBtnCancel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conBtnCancel.Image = Global.UCClientUI.My.Resources.Resources.Back16
        Me.conBtnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.conBtnCancel.Location = New System.Drawing.Point(314, 150)
        Me.conBtnCancel.Name = "conBtnCancel"
        Me.conBtnCancel.Size = New System.Drawing.Size(105, 24)
        Me.conBtnCancel.TabIndex = 15
        Me.conBtnCancel.Text = "&Cancel"
        Me.conBtnCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.conBtnCancel.UseVisualStyleBackColor = True
        '
        'conBtnFindContact
        '
        Me.conBtnFindContact.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conBtnFindContact.Image = Global.UCClientUI.My.Resources.Resources.ContactSearch16
        Me.conBtnFindContact.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.conBtnFindContact.Location = New System.Drawing.Point(314, 110)
        Me.conBtnFindContact.Name = "conBtnFindContact"
        Me.conBtnFindContact.Size = New System.Drawing.Size(105, 24)
        Me.conBtnFindContact.TabIndex = 14
        Me.conBtnFindContact.Text = "&Find contact"
        Me.conBtnFindContact.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.conBtnFindContact.UseVisualStyleBackColor = True
        '
        'conLblCreate
        '
        Me.conLblCreate.Dock = System.Windows.Forms.DockStyle.Top
        Me.conLblCreate.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conLblCreate.ForeColor = System.Drawing.Color.DarkSlateBlue
        Me.conLblCreate.Location = New System.Drawing.Point(0, 0)
        Me.conLblCreate.Name = "conLblCreate"
        Me.conLblCreate.Size = New System.Drawing.Size(418, 46)
        Me.conLblCreate.TabIndex = 3
        Me.conLblCreate.Text = "The number '<1>' was not found. What would you like to do:"
        '
        'conPnlCreate2
        '
        Me.conPnlCreate2.Controls.Add(Me.conBtnCancel2)
        Me.conPnlCreate2.Controls.Add(Me.conResults)
        Me.conPnlCreate2.Controls.Add(Me.conBtnCreate2)
        Me.conPnlCreate2.Controls.Add(Me.conBtnShow)
        Me.conPnlCreate2.Controls.Add(Me.conBtnAddTel)
        Me.conPnlCreate2.Controls.Add(Me.conBtnSearch)
        Me.conPnlCreate2.Controls.Add(Me.conSearch)
        Me.conPnlCreate2.Controls.Add(Me.Label26)
        Me.conPnlCreate2.Location = New System.Drawing.Point(16, 16)
        Me.conPnlCreate2.Name = "conPnlCreate2"
        Me.conPnlCreate2.Size = New System.Drawing.Size(418, 194)
        Me.conPnlCreate2.TabIndex = 1
        Me.conPnlCreate2.Visible = False
        '
        'conBtnCancel2
        '
        Me.conBtnCancel2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conBtnCancel2.Image = Global.UCClientUI.My.Resources.Resources.Back16
        Me.conBtnCancel2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.conBtnCancel2.Location = New System.Drawing.Point(335, 170)
        Me.conBtnCancel2.Name = "conBtnCancel2"
        Me.conBtnCancel2.Size = New System.Drawing.Size(84, 24)
        Me.conBtnCancel2.TabIndex = 17
        Me.conBtnCancel2.Text = "&Cancel"
        Me.conBtnCancel2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.conBtnCancel2.UseVisualStyleBackColor = True
        '
        'conResults
        '
        Me.conResults.AllowUserToAddRows = False
        Me.conResults.AllowUserToDeleteRows = False
        Me.conResults.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(238, 238, 255)
        Me.conResults.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.conResults.BackgroundColor = System.Drawing.Color.White
        Me.conResults.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.conResults.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.conResults.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True
        Me.conResults.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.conResults.ColumnHeadersHeight = 25
        Me.conResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.conResults.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn1, Me.DataGridViewLinkColumn1, Me.DataGridViewLinkColumn2, Me.DataGridViewTextBoxColumn1})
        Me.conResults.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.conResults.Location = New System.Drawing.Point(0, 27)
        Me.conResults.MultiSelect = False
        Me.conResults.Name = "conResults"
        Me.conResults.RowHeadersVisible = False
        Me.conResults.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.conResults.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.conResults.RowTemplate.Height = 15
        Me.conResults.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.conResults.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.conResults.ShowEditingIcon = False
        Me.conResults.Size = New System.Drawing.Size(418, 137)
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
        Me.DataGridViewLinkColumn1.HeaderText = "Name"
        Me.DataGridViewLinkColumn1.Name = "DataGridViewLinkColumn1"
        Me.DataGridViewLinkColumn1.ReadOnly = True
        Me.DataGridViewLinkColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.DataGridViewLinkColumn1.VisitedLinkColor = System.Drawing.Color.Blue
        Me.DataGridViewLinkColumn1.Width = 140
        '
        'DataGridViewLinkColumn2
        '
        Me.DataGridViewLinkColumn2.DataPropertyName = "Name"
        Me.DataGridViewLinkColumn2.HeaderText = "Type"
        Me.DataGridViewLinkColumn2.Name = "DataGridViewLinkColumn2"
        Me.DataGridViewLinkColumn2.ReadOnly = True
        Me.DataGridViewLinkColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.True
        Me.DataGridViewLinkColumn2.Width = 120
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Town"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 120
        '
        'conBtnCreate2
        '
        Me.conBtnCreate2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conBtnCreate2.Image = Global.UCClientUI.My.Resources.Resources.ContactNew16
        Me.conBtnCreate2.Location = New System.Drawing.Point(222, 170)
        Me.conBtnCreate2.Name = "conBtnCreate2"
        Me.conBtnCreate2.Size = New System.Drawing.Size(105, 24)
        Me.conBtnCreate2.TabIndex = 16
        Me.conBtnCreate2.Text = "&Create new"
        Me.conBtnCreate2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.conBtnCreate2.UseVisualStyleBackColor = True
        '
        'conBtnShow
        '
        Me.conBtnShow.Enabled = False
        Me.conBtnShow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conBtnShow.Image = Global.UCClientUI.My.Resources.Resources.Contact16
        Me.conBtnShow.Location = New System.Drawing.Point(0, 170)
        Me.conBtnShow.Name = "conBtnShow"
        Me.conBtnShow.Size = New System.Drawing.Size(105, 24)
        Me.conBtnShow.TabIndex = 15
        Me.conBtnShow.Text = "S&how contact"
        Me.conBtnShow.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.conBtnShow.UseVisualStyleBackColor = True
        '
        'conBtnAddTel
        '
        Me.conBtnAddTel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conBtnAddTel.Image = Global.UCClientUI.My.Resources.Resources.Add16
        Me.conBtnAddTel.Location = New System.Drawing.Point(111, 170)
        Me.conBtnAddTel.Name = "conBtnAddTel"
        Me.conBtnAddTel.Size = New System.Drawing.Size(105, 24)
        Me.conBtnAddTel.TabIndex = 14
        Me.conBtnAddTel.Text = "&Add number"
        Me.conBtnAddTel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.conBtnAddTel.UseVisualStyleBackColor = True
        '
        'conBtnSearch
        '
        Me.conBtnSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conBtnSearch.Image = Global.UCClientUI.My.Resources.Resources.Search16
        Me.conBtnSearch.Location = New System.Drawing.Point(340, -1)
        Me.conBtnSearch.Name = "conBtnSearch"
        Me.conBtnSearch.Size = New System.Drawing.Size(78, 24)
        Me.conBtnSearch.TabIndex = 12
        Me.conBtnSearch.Text = "&Search"
        Me.conBtnSearch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.conBtnSearch.UseVisualStyleBackColor = True
        '
        'conSearch
        '
        Me.conSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.conSearch.Location = New System.Drawing.Point(63, 0)
        Me.conSearch.Name = "conSearch"
        Me.conSearch.Size = New System.Drawing.Size(271, 23)
        Me.conSearch.TabIndex = 4
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(-2, 4)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(32, 15)
        Me.Label26.TabIndex = 3
        Me.Label26.Text = "&Text:"
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.pnlCreate)
        Me.pnlMain.Controls.Add(Me.pnlCall)
        Me.pnlMain.Controls.Add(Me.pnlTransparent)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(450, 220)
        Me.pnlMain.TabIndex = 28
        '
        'Column1
        '
        Me.Column1.HeaderText = "Number"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column2
        '
        Me.Column2.HeaderText = "Name"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 230
        '
        'chR1
        '
        Me.chR1.DataPropertyName = "Picture"
        Me.chR1.HeaderText = ""
        Me.chR1.Name = "chR1"
        Me.chR1.ReadOnly = True
        Me.chR1.Width = 25
        '
        'chR2
        '
        Me.chR2.DataPropertyName = "Number"
        Me.chR2.HeaderText = "Number"
        Me.chR2.Name = "chR2"
        Me.chR2.ReadOnly = True
        Me.chR2.Width = 90
        '
        'chR3
        '
        Me.chR3.DataPropertyName = "Name"
        Me.chR3.HeaderText = "Name"
        Me.chR3.Name = "chR3"
        Me.chR3.ReadOnly = True
        Me.chR3.Resizable = System.Windows.Forms.DataGridViewTriState.True
        Me.chR3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.chR3.Width = 130
        '
        'chR4
        '
        Me.chR4.DataPropertyName = "LastCall"
        Me.chR4.HeaderText = "Last call"
        Me.chR4.Name = "chR4"
        Me.chR4.ReadOnly = True
        Me.chR4.Width = 101
        '
        'chF1
        '
        Me.chF1.DataPropertyName = "Picture"
        Me.chF1.HeaderText = ""
        Me.chF1.Name = "chF1"
        Me.chF1.ReadOnly = True
        Me.chF1.Width = 25
        '
        'chF2
        '
        Me.chF2.DataPropertyName = "Number"
        Me.chF2.HeaderText = "Number"
        Me.chF2.Name = "chF2"
        Me.chF2.ReadOnly = True
        Me.chF2.Width = 90
        '
        'chF3
        '
        Me.chF3.DataPropertyName = "Name"
        Me.chF3.HeaderText = "Name"
        Me.chF3.Name = "chF3"
        Me.chF3.ReadOnly = True
        Me.chF3.Resizable = System.Windows.Forms.DataGridViewTriState.True
        Me.chF3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.chF3.Width = 150
        '
        'chF4
        '
        Me.chF4.DataPropertyName = "Edit"
        Me.chF4.HeaderText = ""
        Me.chF4.Name = "chF4"
        Me.chF4.ReadOnly = True
        Me.chF4.Resizable = System.Windows.Forms.DataGridViewTriState.True
        Me.chF4.Width = 81
        '
        'pnlMakeCall
        '
        Me.pnlMakeCall.BackColor = System.Drawing.Color.White
        Me.pnlMakeCall.Controls.Add(Me.makTabs)
        Me.pnlMakeCall.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlMakeCall.Location = New System.Drawing.Point(0, 0)
        Me.pnlMakeCall.Name = "pnlMakeCall"
        Me.pnlMakeCall.Size = New System.Drawing.Size(450, 220)
        Me.pnlMakeCall.TabIndex = 29
        Me.pnlMakeCall.Visible = False
        '
        'DataGridViewLinkColumn3
        '
        Me.DataGridViewLinkColumn3.HeaderText = "Number"
        Me.DataGridViewLinkColumn3.Name = "DataGridViewLinkColumn3"
        Me.DataGridViewLinkColumn3.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Width = 230
        '
        'DataGridViewImageColumn2
        '
        Me.DataGridViewImageColumn2.DataPropertyName = "Picture"
        Me.DataGridViewImageColumn2.HeaderText = ""
        Me.DataGridViewImageColumn2.Name = "DataGridViewImageColumn2"
        Me.DataGridViewImageColumn2.ReadOnly = True
        Me.DataGridViewImageColumn2.Width = 25
        '
        'DataGridViewLinkColumn4
        '
        Me.DataGridViewLinkColumn4.DataPropertyName = "Number"
        Me.DataGridViewLinkColumn4.HeaderText = "Number"
        Me.DataGridViewLinkColumn4.Name = "DataGridViewLinkColumn4"
        Me.DataGridViewLinkColumn4.ReadOnly = True
        Me.DataGridViewLinkColumn4.Width = 90
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn3.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Resizable = System.Windows.Forms.DataGridViewTriState.True
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn3.Width = 130
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.DataPropertyName = "LastCall"
        Me.DataGridViewTextBoxColumn4.HeaderText = "Last call"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.Width = 101
        '
        'DataGridViewImageColumn3
        '
        Me.DataGridViewImageColumn3.DataPropertyName = "Picture"
        Me.DataGridViewImageColumn3.HeaderText = ""
        Me.DataGridViewImageColumn3.Name = "DataGridViewImageColumn3"
        Me.DataGridViewImageColumn3.ReadOnly = True
        Me.DataGridViewImageColumn3.Width = 25
        '
        'DataGridViewLinkColumn5
        '
        Me.DataGridViewLinkColumn5.DataPropertyName = "Number"
        Me.DataGridViewLinkColumn5.HeaderText = "Number"
        Me.DataGridViewLinkColumn5.Name = "DataGridViewLinkColumn5"
        Me.DataGridViewLinkColumn5.ReadOnly = True
        Me.DataGridViewLinkColumn5.Width = 90
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn5.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Resizable = System.Windows.Forms.DataGridViewTriState.True
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn5.Width = 150
        '
        'DataGridViewLinkColumn6
        '
        Me.DataGridViewLinkColumn6.DataPropertyName = "Edit"
        Me.DataGridViewLinkColumn6.HeaderText = ""
        Me.DataGridViewLinkColumn6.Name = "DataGridViewLinkColumn6"
        Me.DataGridViewLinkColumn6.ReadOnly = True
        Me.DataGridViewLinkColumn6.Resizable = System.Windows.Forms.DataGridViewTriState.True
        Me.DataGridViewLinkColumn6.Width = 81
        '
        'makTabs
        '
        Me.makTabs.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.makTabs.Controls.Add(Me.makTabs1)
        Me.makTabs.Controls.Add(Me.makTabs2)
        Me.makTabs.Controls.Add(Me.makTabs3)
        Me.makTabs.Controls.Add(Me.makTabs4)
        Me.makTabs.Controls.Add(Me.makTabs5)
        Me.makTabs.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.makTabs.ItemSize = New System.Drawing.Size(30, 80)
        Me.makTabs.Location = New System.Drawing.Point(-1, 0)
        Me.makTabs.Multiline = True
        Me.makTabs.Name = "makTabs"
        Me.makTabs.SelectedIndex = 0
        Me.makTabs.Size = New System.Drawing.Size(450, 220)
        Me.makTabs.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.makTabs.TabBackColor = System.Drawing.Color.White
        Me.makTabs.TabIndex = 0
        Me.makTabs.Tag = ""
        '
        'makTabs1
        '
        Me.makTabs1.Controls.Add(Me.makDigitH)
        Me.makTabs1.Controls.Add(Me.makDigit0)
        Me.makTabs1.Controls.Add(Me.makDigitS)
        Me.makTabs1.Controls.Add(Me.makDigit9)
        Me.makTabs1.Controls.Add(Me.makDigit8)
        Me.makTabs1.Controls.Add(Me.makDigit7)
        Me.makTabs1.Controls.Add(Me.makDigit6)
        Me.makTabs1.Controls.Add(Me.makDigit5)
        Me.makTabs1.Controls.Add(Me.makDigit4)
        Me.makTabs1.Controls.Add(Me.makDigit3)
        Me.makTabs1.Controls.Add(Me.makDigit2)
        Me.makTabs1.Controls.Add(Me.makDigit1)
        Me.makTabs1.Controls.Add(Me.makDial)
        Me.makTabs1.Controls.Add(Me.makTel)
        Me.makTabs1.Controls.Add(Me.Label2)
        Me.makTabs1.Controls.Add(Me.Label3)
        Me.makTabs1.Location = New System.Drawing.Point(84, 4)
        Me.makTabs1.Name = "makTabs1"
        Me.makTabs1.Padding = New System.Windows.Forms.Padding(3)
        Me.makTabs1.Size = New System.Drawing.Size(362, 212)
        Me.makTabs1.TabIndex = 0
        Me.makTabs1.Tag = "Digits16"
        Me.makTabs1.Text = "Dial"
        Me.makTabs1.UseVisualStyleBackColor = True
        '
        'makDigitH
        '
        Me.makDigitH.Image = Global.UCClientUI.My.Resources.Resources.DigitH
        Me.makDigitH.Location = New System.Drawing.Point(315, 101)
        Me.makDigitH.Name = "makDigitH"
        Me.makDigitH.Size = New System.Drawing.Size(34, 24)
        Me.makDigitH.TabIndex = 35
        '
        'makDigit0
        '
        Me.makDigit0.Image = Global.UCClientUI.My.Resources.Resources.Digit0
        Me.makDigit0.Location = New System.Drawing.Point(281, 101)
        Me.makDigit0.Name = "makDigit0"
        Me.makDigit0.Size = New System.Drawing.Size(34, 24)
        Me.makDigit0.TabIndex = 34
        '
        'makDigitS
        '
        Me.makDigitS.Image = Global.UCClientUI.My.Resources.Resources.DigitS
        Me.makDigitS.Location = New System.Drawing.Point(247, 101)
        Me.makDigitS.Name = "makDigitS"
        Me.makDigitS.Size = New System.Drawing.Size(34, 24)
        Me.makDigitS.TabIndex = 33
        '
        'makDigit9
        '
        Me.makDigit9.Image = Global.UCClientUI.My.Resources.Resources.Digit9
        Me.makDigit9.Location = New System.Drawing.Point(315, 75)
        Me.makDigit9.Name = "makDigit9"
        Me.makDigit9.Size = New System.Drawing.Size(34, 24)
        Me.makDigit9.TabIndex = 32
        '
        'makDigit8
        '
        Me.makDigit8.Image = Global.UCClientUI.My.Resources.Resources.Digit8
        Me.makDigit8.Location = New System.Drawing.Point(281, 75)
        Me.makDigit8.Name = "makDigit8"
        Me.makDigit8.Size = New System.Drawing.Size(34, 24)
        Me.makDigit8.TabIndex = 31
        '
        'makDigit7
        '
        Me.makDigit7.Image = Global.UCClientUI.My.Resources.Resources.Digit7
        Me.makDigit7.Location = New System.Drawing.Point(247, 75)
        Me.makDigit7.Name = "makDigit7"
        Me.makDigit7.Size = New System.Drawing.Size(34, 24)
        Me.makDigit7.TabIndex = 30
        '
        'makDigit6
        '
        Me.makDigit6.Image = Global.UCClientUI.My.Resources.Resources.Digit6
        Me.makDigit6.Location = New System.Drawing.Point(315, 49)
        Me.makDigit6.Name = "makDigit6"
        Me.makDigit6.Size = New System.Drawing.Size(34, 24)
        Me.makDigit6.TabIndex = 29
        '
        'makDigit5
        '
        Me.makDigit5.Image = Global.UCClientUI.My.Resources.Resources.Digit5
        Me.makDigit5.Location = New System.Drawing.Point(281, 49)
        Me.makDigit5.Name = "makDigit5"
        Me.makDigit5.Size = New System.Drawing.Size(34, 24)
        Me.makDigit5.TabIndex = 28
        '
        'makDigit4
        '
        Me.makDigit4.Image = Global.UCClientUI.My.Resources.Resources.Digit4
        Me.makDigit4.Location = New System.Drawing.Point(247, 49)
        Me.makDigit4.Name = "makDigit4"
        Me.makDigit4.Size = New System.Drawing.Size(34, 24)
        Me.makDigit4.TabIndex = 27
        '
        'makDigit3
        '
        Me.makDigit3.Image = Global.UCClientUI.My.Resources.Resources.Digit3
        Me.makDigit3.Location = New System.Drawing.Point(315, 23)
        Me.makDigit3.Name = "makDigit3"
        Me.makDigit3.Size = New System.Drawing.Size(34, 24)
        Me.makDigit3.TabIndex = 26
        '
        'makDigit2
        '
        Me.makDigit2.Image = Global.UCClientUI.My.Resources.Resources.Digit2
        Me.makDigit2.Location = New System.Drawing.Point(281, 23)
        Me.makDigit2.Name = "makDigit2"
        Me.makDigit2.Size = New System.Drawing.Size(34, 24)
        Me.makDigit2.TabIndex = 25
        '
        'makDigit1
        '
        Me.makDigit1.Image = Global.UCClientUI.My.Resources.Resources.Digit1
        Me.makDigit1.Location = New System.Drawing.Point(247, 23)
        Me.makDigit1.Name = "makDigit1"
        Me.makDigit1.Size = New System.Drawing.Size(34, 24)
        Me.makDigit1.TabIndex = 24
        '
        'makDial
        '
        Me.makDial.BackColor = System.Drawing.Color.Transparent
        Me.makDial.Cursor = System.Windows.Forms.Cursors.Hand
        Me.makDial.Description = ""
        Me.makDial.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.makDial.FlatAppearance.BorderSize = 0
        Me.makDial.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(20, 255, 255, 255)
        Me.makDial.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(20, 0, 0, 0)
        Me.makDial.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.makDial.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makDial.ForeColor = System.Drawing.Color.White
        Me.makDial.Image = Global.UCClientUI.My.Resources.Resources.digitsEnter
        Me.makDial.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.makDial.Location = New System.Drawing.Point(246, 117)
        Me.makDial.Margin = New System.Windows.Forms.Padding(0)
        Me.makDial.Name = "makDial"
        Me.makDial.Size = New System.Drawing.Size(102, 35)
        Me.makDial.Style = Global.UCClientUI.ctlButton.ButtonStyles.Flat
        Me.makDial.TabIndex = 3
        Me.makDial.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.makDial.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.makDial.UseVisualStyleBackColor = False
        '
        'makTel
        '
        Me.makTel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makTel.Location = New System.Drawing.Point(88, 48)
        Me.makTel.Name = "makTel"
        Me.makTel.Size = New System.Drawing.Size(146, 25)
        Me.makTel.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(85, 81)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(149, 65)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Enter the number to dial. This may include numbers (0-9), or extra symbols. (*, #)"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(MaxFavorites, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Number:"
        '
        'makTabs2
        '
        Me.makTabs2.Controls.Add(Me.makFeatH)
        Me.makTabs2.Controls.Add(Me.makFeat0)
        Me.makTabs2.Controls.Add(Me.makFeatS)
        Me.makTabs2.Controls.Add(Me.makFEat9)
        Me.makTabs2.Controls.Add(Me.makFeat8)
        Me.makTabs2.Controls.Add(Me.makFeat7)
        Me.makTabs2.Controls.Add(Me.makFeat6)
        Me.makTabs2.Controls.Add(Me.makFeat5)
        Me.makTabs2.Controls.Add(Me.makFeat4)
        Me.makTabs2.Controls.Add(Me.makFEat3)
        Me.makTabs2.Controls.Add(Me.makFeat2)
        Me.makTabs2.Controls.Add(Me.makFeat1)
        Me.makTabs2.Controls.Add(Me.makFeature)
        Me.makTabs2.Controls.Add(Me.makFeatTel)
        Me.makTabs2.Controls.Add(Me.Label144)
        Me.makTabs2.Controls.Add(Me.Label145)
        Me.makTabs2.Location = New System.Drawing.Point(84, 4)
        Me.makTabs2.Name = "makTabs2"
        Me.makTabs2.Padding = New System.Windows.Forms.Padding(3)
        Me.makTabs2.Size = New System.Drawing.Size(362, 212)
        Me.makTabs2.TabIndex = 4
        Me.makTabs2.Tag = "Feature16"
        Me.makTabs2.Text = "Feature"
        Me.makTabs2.UseVisualStyleBackColor = True
        '
        'makFeatH
        '
        Me.makFeatH.Image = Global.UCClientUI.My.Resources.Resources.DigitH
        Me.makFeatH.Location = New System.Drawing.Point(315, 101)
        Me.makFeatH.Name = "makFeatH"
        Me.makFeatH.Size = New System.Drawing.Size(34, 24)
        Me.makFeatH.TabIndex = 51
        '
        'makFeat0
        '
        Me.makFeat0.Image = Global.UCClientUI.My.Resources.Resources.Digit0
        Me.makFeat0.Location = New System.Drawing.Point(281, 101)
        Me.makFeat0.Name = "makFeat0"
        Me.makFeat0.Size = New System.Drawing.Size(34, 24)
        Me.makFeat0.TabIndex = 50
        '
        'makFeatS
        '
        Me.makFeatS.Image = Global.UCClientUI.My.Resources.Resources.DigitS
        Me.makFeatS.Location = New System.Drawing.Point(247, 101)
        Me.makFeatS.Name = "makFeatS"
        Me.makFeatS.Size = New System.Drawing.Size(34, 24)
        Me.makFeatS.TabIndex = 49
        '
        'makFEat9
        '
        Me.makFEat9.Image = Global.UCClientUI.My.Resources.Resources.Digit9
        Me.makFEat9.Location = New System.Drawing.Point(315, 75)
        Me.makFEat9.Name = "makFEat9"
        Me.makFEat9.Size = New System.Drawing.Size(34, 24)
        Me.makFEat9.TabIndex = 48
        '
        'makFeat8
        '
        Me.makFeat8.Image = Global.UCClientUI.My.Resources.Resources.Digit8
        Me.makFeat8.Location = New System.Drawing.Point(281, 75)
        Me.makFeat8.Name = "makFeat8"
        Me.makFeat8.Size = New System.Drawing.Size(34, 24)
        Me.makFeat8.TabIndex = 47
        '
        'makFeat7
        '
        Me.makFeat7.Image = Global.UCClientUI.My.Resources.Resources.Digit7
        Me.makFeat7.Location = New System.Drawing.Point(247, 75)
        Me.makFeat7.Name = "makFeat7"
        Me.makFeat7.Size = New System.Drawing.Size(34, 24)
        Me.makFeat7.TabIndex = 46
        '
        'makFeat6
        '
        Me.makFeat6.Image = Global.UCClientUI.My.Resources.Resources.Digit6
        Me.makFeat6.Location = New System.Drawing.Point(315, 49)
        Me.makFeat6.Name = "makFeat6"
        Me.makFeat6.Size = New System.Drawing.Size(34, 24)
        Me.makFeat6.TabIndex = 45
        '
        'makFeat5
        '
        Me.makFeat5.Image = Global.UCClientUI.My.Resources.Resources.Digit5
        Me.makFeat5.Location = New System.Drawing.Point(281, 49)
        Me.makFeat5.Name = "makFeat5"
        Me.makFeat5.Size = New System.Drawing.Size(34, 24)
        Me.makFeat5.TabIndex = 44
        '
        'makFeat4
        '
        Me.makFeat4.Image = Global.UCClientUI.My.Resources.Resources.Digit4
        Me.makFeat4.Location = New System.Drawing.Point(247, 49)
        Me.makFeat4.Name = "makFeat4"
        Me.makFeat4.Size = New System.Drawing.Size(34, 24)
        Me.makFeat4.TabIndex = 43
        '
        'makFEat3
        '
        Me.makFEat3.Image = Global.UCClientUI.My.Resources.Resources.Digit3
        Me.makFEat3.Location = New System.Drawing.Point(315, 23)
        Me.makFEat3.Name = "makFEat3"
        Me.makFEat3.Size = New System.Drawing.Size(34, 24)
        Me.makFEat3.TabIndex = 42
        '
        'makFeat2
        '
        Me.makFeat2.Image = Global.UCClientUI.My.Resources.Resources.Digit2
        Me.makFeat2.Location = New System.Drawing.Point(281, 23)
        Me.makFeat2.Name = "makFeat2"
        Me.makFeat2.Size = New System.Drawing.Size(34, 24)
        Me.makFeat2.TabIndex = 41
        '
        'makFeat1
        '
        Me.makFeat1.Image = Global.UCClientUI.My.Resources.Resources.Digit1
        Me.makFeat1.Location = New System.Drawing.Point(247, 23)
        Me.makFeat1.Name = "makFeat1"
        Me.makFeat1.Size = New System.Drawing.Size(34, 24)
        Me.makFeat1.TabIndex = 40
        '
        'makFeature
        '
        Me.makFeature.BackColor = System.Drawing.Color.Transparent
        Me.makFeature.Cursor = System.Windows.Forms.Cursors.Hand
        Me.makFeature.Description = ""
        Me.makFeature.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.makFeature.FlatAppearance.BorderSize = 0
        Me.makFeature.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(20, 255, 255, 255)
        Me.makFeature.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(20, 0, 0, 0)
        Me.makFeature.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.makFeature.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makFeature.ForeColor = System.Drawing.Color.White
        Me.makFeature.Image = Global.UCClientUI.My.Resources.Resources.digitsEnter
        Me.makFeature.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.makFeature.Location = New System.Drawing.Point(246, 117)
        Me.makFeature.Name = "makFeature"
        Me.makFeature.Size = New System.Drawing.Size(102, 35)
        Me.makFeature.Style = Global.UCClientUI.ctlButton.ButtonStyles.Flat
        Me.makFeature.TabIndex = 39
        Me.makFeature.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.makFeature.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.makFeature.UseVisualStyleBackColor = False
        '
        'makFeatTel
        '
        Me.makFeatTel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makFeatTel.Location = New System.Drawing.Point(88, 48)
        Me.makFeatTel.Name = "makFeatTel"
        Me.makFeatTel.Size = New System.Drawing.Size(146, 25)
        Me.makFeatTel.TabIndex = 38
        '
        'Label144
        '
        Me.Label144.Location = New System.Drawing.Point(85, 81)
        Me.Label144.Name = "Label144"
        Me.Label144.Size = New System.Drawing.Size(149, 70)
        Me.Label144.TabIndex = 37
        Me.Label144.Text = "Enter the feature code to dial. This may include numbers (0-9), or extra symbols. (*, #)"
        '
        'Label145
        '
        Me.Label145.AutoSize = True
        Me.Label145.Location = New System.Drawing.Point(MaxFavorites, 54)
        Me.Label145.Name = "Label145"
        Me.Label145.Size = New System.Drawing.Size(51, 13)
        Me.Label145.TabIndex = 36
        Me.Label145.Text = "Number:"
        '
        'makTabs3
        '
        Me.makTabs3.Controls.Add(Me.makSearchLabel)
        Me.makTabs3.Controls.Add(Me.makSearch)
        Me.makTabs3.Controls.Add(Me.makText)
        Me.makTabs3.Controls.Add(Me.Label16)
        Me.makTabs3.Controls.Add(Me.makSearchResults)
        Me.makTabs3.Location = New System.Drawing.Point(84, 4)
        Me.makTabs3.Name = "makTabs3"
        Me.makTabs3.Padding = New System.Windows.Forms.Padding(3)
        Me.makTabs3.Size = New System.Drawing.Size(362, 212)
        Me.makTabs3.TabIndex = 1
        Me.makTabs3.Tag = "Search16"
        Me.makTabs3.Text = "Search"
        Me.makTabs3.UseVisualStyleBackColor = True
        '
        'makSearchLabel
        '
        Me.makSearchLabel.Location = New System.Drawing.Point(88, 81)
        Me.makSearchLabel.Name = "makSearchLabel"
        Me.makSearchLabel.Size = New System.Drawing.Size(149, 42)
        Me.makSearchLabel.TabIndex = 5
        Me.makSearchLabel.Text = "Enter the text to search for"
        '
        'makSearch
        '
        Me.makSearch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.makSearch.Description = ""
        Me.makSearch.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(MaxFavorites, 0, 0, 0)
        Me.makSearch.FlatAppearance.BorderSize = 0
        Me.makSearch.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.makSearch.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.makSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.makSearch.Image = Global.UCClientUI.My.Resources.Resources.SearchText
        Me.makSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.makSearch.Location = New System.Drawing.Point(273, 30)
        Me.makSearch.Name = "makSearch"
        Me.makSearch.Size = New System.Drawing.Size(86, 57)
        Me.makSearch.Style = Global.UCClientUI.ctlButton.ButtonStyles.Flat
        Me.makSearch.TabIndex = 7
        Me.makSearch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.makSearch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.makSearch.UseVisualStyleBackColor = True
        '
        'makText
        '
        Me.makText.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makText.Location = New System.Drawing.Point(88, 48)
        Me.makText.Name = "makText"
        Me.makText.Size = New System.Drawing.Size(146, 25)
        Me.makText.TabIndex = 6
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(MaxFavorites, 54)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(30, 13)
        Me.Label16.TabIndex = 4
        Me.Label16.Text = "Text:"
        '
        'makSearchResults
        '
        Me.makSearchResults.AllowUserToAddRows = False
        Me.makSearchResults.AllowUserToDeleteRows = False
        Me.makSearchResults.AllowUserToResizeRows = False
        Me.makSearchResults.BackgroundColor = System.Drawing.Color.White
        Me.makSearchResults.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.makSearchResults.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.makSearchResults.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.makSearchResults.ColumnHeadersHeight = 22
        Me.makSearchResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.makSearchResults.ColumnHeadersVisible = False
        Me.makSearchResults.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewLinkColumn7, Me.DataGridViewTextBoxColumn6})
        Me.makSearchResults.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.makSearchResults.Location = New System.Drawing.Point(20, 91)
        Me.makSearchResults.MultiSelect = False
        Me.makSearchResults.Name = "makSearchResults"
        Me.makSearchResults.ReadOnly = True
        Me.makSearchResults.RowHeadersVisible = False
        Me.makSearchResults.RowHeadersWidth = 20
        Me.makSearchResults.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.Black
        Me.makSearchResults.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.makSearchResults.RowTemplate.Height = 18
        Me.makSearchResults.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.makSearchResults.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.makSearchResults.ShowEditingIcon = False
        Me.makSearchResults.Size = New System.Drawing.Size(327, 106)
        Me.makSearchResults.TabIndex = MaxFavorites
        Me.makSearchResults.Visible = False
        '
        'DataGridViewLinkColumn7
        '
        Me.DataGridViewLinkColumn7.HeaderText = "Number"
        Me.DataGridViewLinkColumn7.Name = "DataGridViewLinkColumn7"
        Me.DataGridViewLinkColumn7.ReadOnly = True
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.Width = 230
        '
        'makTabs4
        '
        Me.makTabs4.Controls.Add(Me.makRecent)
        Me.makTabs4.Location = New System.Drawing.Point(84, 4)
        Me.makTabs4.Name = "makTabs4"
        Me.makTabs4.Padding = New System.Windows.Forms.Padding(3)
        Me.makTabs4.Size = New System.Drawing.Size(362, 212)
        Me.makTabs4.TabIndex = 2
        Me.makTabs4.Tag = "Recent16"
        Me.makTabs4.Text = "Recent"
        Me.makTabs4.UseVisualStyleBackColor = True
        '
        'makRecent
        '
        Me.makRecent.AllowUserToAddRows = False
        Me.makRecent.AllowUserToDeleteRows = False
        Me.makRecent.AllowUserToResizeRows = False
        Me.makRecent.BackgroundColor = System.Drawing.Color.White
        Me.makRecent.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.makRecent.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.makRecent.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.True
        Me.makRecent.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.makRecent.ColumnHeadersHeight = 25
        Me.makRecent.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.makRecent.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn4, Me.DataGridViewLinkColumn8, Me.DataGridViewTextBoxColumn7, Me.DataGridViewTextBoxColumn8})
        Me.makRecent.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.makRecent.Location = New System.Drawing.Point(9, MaxFavorites)
        Me.makRecent.MultiSelect = False
        Me.makRecent.Name = "makRecent"
        Me.makRecent.RowHeadersVisible = False
        Me.makRecent.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.Color.Black
        Me.makRecent.RowsDefaultCellStyle = DataGridViewCellStyle6
        Me.makRecent.RowTemplate.Height = 15
        Me.makRecent.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.makRecent.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.makRecent.ShowEditingIcon = False
        Me.makRecent.Size = New System.Drawing.Size(346, 192)
        Me.makRecent.TabIndex = 11
        '
        'DataGridViewImageColumn4
        '
        Me.DataGridViewImageColumn4.DataPropertyName = "Picture"
        Me.DataGridViewImageColumn4.HeaderText = ""
        Me.DataGridViewImageColumn4.Name = "DataGridViewImageColumn4"
        Me.DataGridViewImageColumn4.ReadOnly = True
        Me.DataGridViewImageColumn4.Width = 25
        '
        'DataGridViewLinkColumn8
        '
        Me.DataGridViewLinkColumn8.ActiveLinkColor = System.Drawing.Color.Blue
        Me.DataGridViewLinkColumn8.DataPropertyName = "DisplayTel"
        Me.DataGridViewLinkColumn8.HeaderText = "Number"
        Me.DataGridViewLinkColumn8.Name = "DataGridViewLinkColumn8"
        Me.DataGridViewLinkColumn8.ReadOnly = True
        Me.DataGridViewLinkColumn8.VisitedLinkColor = System.Drawing.Color.Blue
        Me.DataGridViewLinkColumn8.Width = 90
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.DataPropertyName = "DisplayName"
        Me.DataGridViewTextBoxColumn7.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.Resizable = System.Windows.Forms.DataGridViewTriState.True
        Me.DataGridViewTextBoxColumn7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn7.Width = 130
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.DataPropertyName = "Start"
        Me.DataGridViewTextBoxColumn8.HeaderText = "Last call"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.Width = 101
        '
        'makTabs5
        '
        Me.makTabs5.Controls.Add(Me.makFavorite)
        Me.makTabs5.Controls.Add(Me.makPnlFavorite)
        Me.makTabs5.Location = New System.Drawing.Point(84, 4)
        Me.makTabs5.Name = "makTabs5"
        Me.makTabs5.Padding = New System.Windows.Forms.Padding(3)
        Me.makTabs5.Size = New System.Drawing.Size(362, 212)
        Me.makTabs5.TabIndex = 3
        Me.makTabs5.Tag = "Favorite16"
        Me.makTabs5.Text = "Favorites"
        Me.makTabs5.UseVisualStyleBackColor = True
        '
        'makFavorite
        '
        Me.makFavorite.AllowUserToAddRows = False
        Me.makFavorite.AllowUserToDeleteRows = False
        Me.makFavorite.AllowUserToResizeRows = False
        Me.makFavorite.BackgroundColor = System.Drawing.Color.White
        Me.makFavorite.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.makFavorite.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.makFavorite.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.makFavorite.ColumnHeadersHeight = 25
        Me.makFavorite.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.makFavorite.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn5, Me.DataGridViewLinkColumn9, Me.DataGridViewTextBoxColumn9, Me.DataGridViewLinkColumn10})
        Me.makFavorite.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.makFavorite.Location = New System.Drawing.Point(9, MaxFavorites)
        Me.makFavorite.MultiSelect = False
        Me.makFavorite.Name = "makFavorite"
        Me.makFavorite.RowHeadersVisible = False
        Me.makFavorite.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle7.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.Color.Black
        Me.makFavorite.RowsDefaultCellStyle = DataGridViewCellStyle7
        Me.makFavorite.RowTemplate.Height = 15
        Me.makFavorite.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.makFavorite.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.makFavorite.ShowEditingIcon = False
        Me.makFavorite.Size = New System.Drawing.Size(346, 192)
        Me.makFavorite.TabIndex = 12
        '
        'DataGridViewImageColumn5
        '
        Me.DataGridViewImageColumn5.DataPropertyName = "Picture"
        Me.DataGridViewImageColumn5.HeaderText = ""
        Me.DataGridViewImageColumn5.Name = "DataGridViewImageColumn5"
        Me.DataGridViewImageColumn5.ReadOnly = True
        Me.DataGridViewImageColumn5.Width = 25
        '
        'DataGridViewLinkColumn9
        '
        Me.DataGridViewLinkColumn9.DataPropertyName = "Number"
        Me.DataGridViewLinkColumn9.HeaderText = "Number"
        Me.DataGridViewLinkColumn9.Name = "DataGridViewLinkColumn9"
        Me.DataGridViewLinkColumn9.ReadOnly = True
        Me.DataGridViewLinkColumn9.Width = 90
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn9.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        Me.DataGridViewTextBoxColumn9.Resizable = System.Windows.Forms.DataGridViewTriState.True
        Me.DataGridViewTextBoxColumn9.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn9.Width = 150
        '
        'DataGridViewLinkColumn10
        '
        Me.DataGridViewLinkColumn10.DataPropertyName = "Edit"
        Me.DataGridViewLinkColumn10.HeaderText = ""
        Me.DataGridViewLinkColumn10.Name = "DataGridViewLinkColumn10"
        Me.DataGridViewLinkColumn10.ReadOnly = True
        Me.DataGridViewLinkColumn10.Resizable = System.Windows.Forms.DataGridViewTriState.True
        Me.DataGridViewLinkColumn10.Width = 81
        '
        'makPnlFavorite
        '
        Me.makPnlFavorite.Controls.Add(Me.makFavDelete)
        Me.makPnlFavorite.Controls.Add(Me.makFavNotes)
        Me.makPnlFavorite.Controls.Add(Me.Label21)
        Me.makPnlFavorite.Controls.Add(Me.makFavLabel)
        Me.makPnlFavorite.Controls.Add(Me.makFavCancel)
        Me.makPnlFavorite.Controls.Add(Me.makFavSave)
        Me.makPnlFavorite.Controls.Add(Me.makFavDial)
        Me.makPnlFavorite.Controls.Add(Me.makFavName)
        Me.makPnlFavorite.Controls.Add(Me.Label19)
        Me.makPnlFavorite.Controls.Add(Me.makFavTel)
        Me.makPnlFavorite.Controls.Add(Me.Label15)
        Me.makPnlFavorite.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makPnlFavorite.Location = New System.Drawing.Point(9, MaxFavorites)
        Me.makPnlFavorite.Name = "makPnlFavorite"
        Me.makPnlFavorite.Size = New System.Drawing.Size(346, 192)
        Me.makPnlFavorite.TabIndex = 3
        Me.makPnlFavorite.Visible = False
        '
        'makFavDelete
        '
        Me.makFavDelete.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makFavDelete.Location = New System.Drawing.Point(100, 154)
        Me.makFavDelete.Name = "makFavDelete"
        Me.makFavDelete.Size = New System.Drawing.Size(71, 24)
        Me.makFavDelete.TabIndex = MaxFavorites
        Me.makFavDelete.Text = "&Delete"
        Me.makFavDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.makFavDelete.UseVisualStyleBackColor = True
        '
        'makFavNotes
        '
        Me.makFavNotes.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makFavNotes.Location = New System.Drawing.Point(75, 96)
        Me.makFavNotes.Multiline = True
        Me.makFavNotes.Name = "makFavNotes"
        Me.makFavNotes.Size = New System.Drawing.Size(250, 43)
        Me.makFavNotes.TabIndex = 9
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(13, 99)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(38, 15)
        Me.Label21.TabIndex = 8
        Me.Label21.Text = "No&tes"
        '
        'makFavLabel
        '
        Me.makFavLabel.AutoSize = True
        Me.makFavLabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makFavLabel.Location = New System.Drawing.Point(13, 14)
        Me.makFavLabel.Name = "makFavLabel"
        Me.makFavLabel.Size = New System.Drawing.Size(53, 15)
        Me.makFavLabel.TabIndex = 37
        Me.makFavLabel.Text = "Favorite"
        '
        'makFavCancel
        '
        Me.makFavCancel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makFavCancel.Location = New System.Drawing.Point(177, 154)
        Me.makFavCancel.Name = "makFavCancel"
        Me.makFavCancel.Size = New System.Drawing.Size(71, 24)
        Me.makFavCancel.TabIndex = 11
        Me.makFavCancel.Text = "&Cancel"
        Me.makFavCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.makFavCancel.UseVisualStyleBackColor = True
        '
        'makFavSave
        '
        Me.makFavSave.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makFavSave.Location = New System.Drawing.Point(254, 154)
        Me.makFavSave.Name = "makFavSave"
        Me.makFavSave.Size = New System.Drawing.Size(71, 24)
        Me.makFavSave.TabIndex = 12
        Me.makFavSave.Text = "&Save"
        Me.makFavSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.makFavSave.UseVisualStyleBackColor = True
        '
        'makFavDial
        '
        Me.makFavDial.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.makFavDial.Image = Global.UCClientUI.My.Resources.Resources.Dial16
        Me.makFavDial.Location = New System.Drawing.Point(300, 37)
        Me.makFavDial.Name = "makFavDial"
        Me.makFavDial.Size = New System.Drawing.Size(25, 24)
        Me.makFavDial.TabIndex = 5
        Me.makFavDial.UseVisualStyleBackColor = True
        '
        'makFavName
        '
        Me.makFavName.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makFavName.Location = New System.Drawing.Point(75, 68)
        Me.makFavName.Name = "makFavName"
        Me.makFavName.Size = New System.Drawing.Size(250, 23)
        Me.makFavName.TabIndex = 7
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(13, 71)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(39, 15)
        Me.Label19.TabIndex = 6
        Me.Label19.Text = "N&ame"
        '
        'makFavTel
        '
        Me.makFavTel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.makFavTel.Location = New System.Drawing.Point(75, 38)
        Me.makFavTel.Name = "makFavTel"
        Me.makFavTel.Size = New System.Drawing.Size(222, 23)
        Me.makFavTel.TabIndex = 4
        Me.makFavTel.Text = "Number"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(13, 41)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(51, 15)
        Me.Label15.TabIndex = 3
        Me.Label15.Text = "&Number"
        '
        'pnlTransparent
        '
        Me.pnlTransparent.BackColor = System.Drawing.Color.FromArgb(238, 238, 238)
        Me.pnlTransparent.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.pnlTransparent.ForeColor = System.Drawing.Color.Black
        Me.pnlTransparent.Location = New System.Drawing.Point(0, 185)
        Me.pnlTransparent.Name = "pnlTransparent"
        Me.pnlTransparent.ShowLine = True
        Me.pnlTransparent.Size = New System.Drawing.Size(450, 35)
        Me.pnlTransparent.TabIndex = 16
        Me.pnlTransparent.Visible = False
        '
        'CallPage2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.pnlMakeCall)
        Me.Controls.Add(Me.pnlMain)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "CallPage2"
        Me.Size = New System.Drawing.Size(450, 220)
        Me.pnlCall.ResumeLayout(False)
        Me.pnlLocal.ResumeLayout(False)
        Me.pnlLocal.PerformLayout()
        CType(Me.calRecordPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPicture.ResumeLayout(False)
        CType(Me.calPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.callContact.ResumeLayout(False)
        CType(Me.calContactPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.calActionsPanel.ResumeLayout(False)
        Me.calDigitsPanel.ResumeLayout(False)
        Me.pnlInfo.ResumeLayout(False)
        Me.pnlInfo2.ResumeLayout(False)
        Me.pnlInfo2.PerformLayout()
        Me.pnlCreate.ResumeLayout(False)
        Me.conPnlCreate.ResumeLayout(False)
        Me.conPnlCreate2.ResumeLayout(False)
        Me.conPnlCreate2.PerformLayout()
        CType(Me.conResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMakeCall.ResumeLayout(False)
        Me.makTabs.ResumeLayout(False)
        Me.makTabs1.ResumeLayout(False)
        Me.makTabs1.PerformLayout()
        Me.makTabs2.ResumeLayout(False)
        Me.makTabs2.PerformLayout()
        Me.makTabs3.ResumeLayout(False)
        Me.makTabs3.PerformLayout()
        CType(Me.makSearchResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.makTabs4.ResumeLayout(False)
        CType(Me.makRecent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.makTabs5.ResumeLayout(False)
        CType(Me.makFavorite, System.ComponentModel.ISupportInitialize).EndInit()
        Me.makPnlFavorite.ResumeLayout(False)
        Me.makPnlFavorite.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
