<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlMenu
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
        Me.pnlScreensaver = New System.Windows.Forms.Panel()
        Me.savPicture = New System.Windows.Forms.PictureBox()
        Me.savTransparent = New ctlTransparent()
        Me.savBrowser = New ctlBrowser()
        Me.pnlAbout = New System.Windows.Forms.Panel()
        Me.AboutLabel = New System.Windows.Forms.Label()
        Me.AboutPic = New System.Windows.Forms.PictureBox()
        Me.pnlMenu = New System.Windows.Forms.Panel()
        Me.menuButton6 = New ctlButton()
        Me.menuButton5 = New ctlButton()
        Me.menuButton4 = New ctlButton()
        Me.menuButton3 = New ctlButton()
        Me.menuButton2 = New ctlButton()
        Me.menuButton1 = New ctlButton()
        Me.HomePage = New ctlHomePagePhoto()
        Me.chTime = New System.Windows.Forms.ColumnHeader()
        Me.chDetails = New System.Windows.Forms.ColumnHeader()
        Me.TabPage22 = New System.Windows.Forms.TabPage()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.TabPage23 = New System.Windows.Forms.TabPage()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.TabPage24 = New System.Windows.Forms.TabPage()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.TabPage25 = New System.Windows.Forms.TabPage()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage32 = New System.Windows.Forms.TabPage()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.Label87 = New System.Windows.Forms.Label()
        Me.TabPage33 = New System.Windows.Forms.TabPage()
        Me.DataGridViewTextBoxColumn14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage44 = New System.Windows.Forms.TabPage()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.Label108 = New System.Windows.Forms.Label()
        Me.TabPage45 = New System.Windows.Forms.TabPage()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.Label117 = New System.Windows.Forms.Label()
        Me.ComboBox4 = New System.Windows.Forms.ComboBox()
        Me.Label121 = New System.Windows.Forms.Label()
        Me.TabPage51 = New System.Windows.Forms.TabPage()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Label122 = New System.Windows.Forms.Label()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.Label125 = New System.Windows.Forms.Label()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.Label126 = New System.Windows.Forms.Label()
        Me.pnlBanner = New System.Windows.Forms.Panel()
        Me.banCallPanel = New System.Windows.Forms.Panel()
        Me.banCallRight = New ctlButton()
        Me.banCallLeft = New ctlButton()
        Me.banCallLabel = New System.Windows.Forms.Label()
        Me.banPnlButtons = New System.Windows.Forms.Panel()
        Me.BannerButtonBack = New ctlButton()
        Me.BannerLabel = New System.Windows.Forms.Label()
        Me.BannerButton2 = New ctlButton()
        Me.BannerButton1 = New ctlButton()
        Me.pnlScreensaver.SuspendLayout()
        CType(Me.savPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAbout.SuspendLayout()
        CType(Me.AboutPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMenu.SuspendLayout()
        Me.TabPage22.SuspendLayout()
        Me.TabPage23.SuspendLayout()
        Me.TabPage24.SuspendLayout()
        Me.TabPage32.SuspendLayout()
        Me.TabPage44.SuspendLayout()
        Me.TabPage45.SuspendLayout()
        Me.TabPage51.SuspendLayout()
        Me.pnlBanner.SuspendLayout()
        Me.banCallPanel.SuspendLayout()
        Me.banPnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlScreensaver
        '
        Me.pnlScreensaver.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlScreensaver.Controls.Add(Me.savPicture)
        Me.pnlScreensaver.Controls.Add(Me.savTransparent)
        Me.pnlScreensaver.Controls.Add(Me.savBrowser)
        Me.pnlScreensaver.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlScreensaver.Location = New System.Drawing.Point(0, 0)
        Me.pnlScreensaver.Name = "pnlScreensaver"
        Me.pnlScreensaver.Size = New System.Drawing.Size(450, 250)
        Me.pnlScreensaver.TabIndex = 6
        Me.pnlScreensaver.Visible = False
        '
        'savPicture
        '
        Me.savPicture.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.savPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.savPicture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.savPicture.ErrorImage = My.Resources.Resources.Blank1
        Me.savPicture.InitialImage = My.Resources.Resources.Blank1
        Me.savPicture.Location = New System.Drawing.Point(0, 35)
        Me.savPicture.Name = "savPicture"
        Me.savPicture.Size = New System.Drawing.Size(450, 215)
        Me.savPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.savPicture.TabIndex = 1
        Me.savPicture.TabStop = False
        '
        'savTransparent
        '
        Me.savTransparent.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.savTransparent.Dock = System.Windows.Forms.DockStyle.Top
        Me.savTransparent.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.savTransparent.ForeColor = System.Drawing.Color.Black
        Me.savTransparent.Location = New System.Drawing.Point(0, 0)
        Me.savTransparent.Name = "savTransparent"
        Me.savTransparent.ShowLine = True
        Me.savTransparent.Size = New System.Drawing.Size(450, 35)
        Me.savTransparent.TabIndex = 2
        '
        'savBrowser
        '
        Me.savBrowser.AllowWebBrowserDrop = False
        Me.savBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.savBrowser.Location = New System.Drawing.Point(0, 0)
        Me.savBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.savBrowser.Name = "savBrowser"
        Me.savBrowser.ScriptErrorsSuppressed = True
        Me.savBrowser.ScrollBarsEnabled = False
        Me.savBrowser.Size = New System.Drawing.Size(450, 250)
        Me.savBrowser.TabIndex = 0
        Me.savBrowser.Visible = False
        '
        'pnlAbout
        '
        Me.pnlAbout.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlAbout.Controls.Add(Me.AboutLabel)
        Me.pnlAbout.Controls.Add(Me.AboutPic)
        Me.pnlAbout.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlAbout.Location = New System.Drawing.Point(0, 30)
        Me.pnlAbout.Name = "pnlAbout"
        Me.pnlAbout.Size = New System.Drawing.Size(450, 220)
        Me.pnlAbout.TabIndex = 5
        Me.pnlAbout.Visible = False
        '
        'AboutLabel
        '
        Me.AboutLabel.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AboutLabel.Location = New System.Drawing.Point(133, 76)
        Me.AboutLabel.Name = "AboutLabel"
        Me.AboutLabel.Size = New System.Drawing.Size(235, 54)
        Me.AboutLabel.TabIndex = 1
        Me.AboutLabel.Text = "Label1"
        '
        'AboutPic
        '
        Me.AboutPic.Location = New System.Drawing.Point(57, 76)
        Me.AboutPic.Name = "AboutPic"
        Me.AboutPic.Size = New System.Drawing.Size(53, 54)
        Me.AboutPic.TabIndex = 0
        Me.AboutPic.TabStop = False
        '
        'pnlMenu
        '
        Me.pnlMenu.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlMenu.BackgroundImage = My.Resources.Resources.Gradient
        Me.pnlMenu.Controls.Add(Me.menuButton6)
        Me.pnlMenu.Controls.Add(Me.menuButton5)
        Me.pnlMenu.Controls.Add(Me.menuButton4)
        Me.pnlMenu.Controls.Add(Me.menuButton3)
        Me.pnlMenu.Controls.Add(Me.menuButton2)
        Me.pnlMenu.Controls.Add(Me.menuButton1)
        Me.pnlMenu.Controls.Add(Me.HomePage)
        Me.pnlMenu.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlMenu.Location = New System.Drawing.Point(0, 30)
        Me.pnlMenu.Name = "pnlMenu"
        Me.pnlMenu.Size = New System.Drawing.Size(450, 220)
        Me.pnlMenu.TabIndex = 8
        Me.pnlMenu.Visible = False
        '
        'menuButton6
        '
        Me.menuButton6.BackColor = System.Drawing.Color.Transparent
        Me.menuButton6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.menuButton6.Description = ""
        Me.menuButton6.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.menuButton6.FlatAppearance.BorderSize = 0
        Me.menuButton6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.menuButton6.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.menuButton6.ForeColor = System.Drawing.Color.Navy
        Me.menuButton6.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.menuButton6.Location = New System.Drawing.Point(233, 144)
        Me.menuButton6.Name = "menuButton6"
        Me.menuButton6.Size = New System.Drawing.Size(200, 60)
        Me.menuButton6.Style = ctlButton.ButtonStyles.Menu
        Me.menuButton6.TabIndex = 5
        Me.menuButton6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.menuButton6.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.menuButton6.UseVisualStyleBackColor = False
        '
        'menuButton5
        '
        Me.menuButton5.BackColor = System.Drawing.Color.Transparent
        Me.menuButton5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.menuButton5.Description = ""
        Me.menuButton5.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.menuButton5.FlatAppearance.BorderSize = 0
        Me.menuButton5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.menuButton5.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.menuButton5.ForeColor = System.Drawing.Color.Navy
        Me.menuButton5.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.menuButton5.Location = New System.Drawing.Point(17, 144)
        Me.menuButton5.Name = "menuButton5"
        Me.menuButton5.Size = New System.Drawing.Size(200, 60)
        Me.menuButton5.Style = ctlButton.ButtonStyles.Menu
        Me.menuButton5.TabIndex = 4
        Me.menuButton5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.menuButton5.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.menuButton5.UseVisualStyleBackColor = False
        '
        'menuButton4
        '
        Me.menuButton4.BackColor = System.Drawing.Color.Transparent
        Me.menuButton4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.menuButton4.Description = ""
        Me.menuButton4.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.menuButton4.FlatAppearance.BorderSize = 0
        Me.menuButton4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.menuButton4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.menuButton4.ForeColor = System.Drawing.Color.Navy
        Me.menuButton4.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.menuButton4.Location = New System.Drawing.Point(233, 78)
        Me.menuButton4.Name = "menuButton4"
        Me.menuButton4.Size = New System.Drawing.Size(200, 60)
        Me.menuButton4.Style = ctlButton.ButtonStyles.Menu
        Me.menuButton4.TabIndex = 3
        Me.menuButton4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.menuButton4.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.menuButton4.UseVisualStyleBackColor = False
        '
        'menuButton3
        '
        Me.menuButton3.BackColor = System.Drawing.Color.Transparent
        Me.menuButton3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.menuButton3.Description = ""
        Me.menuButton3.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.menuButton3.FlatAppearance.BorderSize = 0
        Me.menuButton3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.menuButton3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.menuButton3.ForeColor = System.Drawing.Color.Navy
        Me.menuButton3.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.menuButton3.Location = New System.Drawing.Point(17, 78)
        Me.menuButton3.Name = "menuButton3"
        Me.menuButton3.Size = New System.Drawing.Size(200, 60)
        Me.menuButton3.Style = ctlButton.ButtonStyles.Menu
        Me.menuButton3.TabIndex = 2
        Me.menuButton3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.menuButton3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.menuButton3.UseVisualStyleBackColor = False
        '
        'menuButton2
        '
        Me.menuButton2.BackColor = System.Drawing.Color.Transparent
        Me.menuButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.menuButton2.Description = ""
        Me.menuButton2.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.menuButton2.FlatAppearance.BorderSize = 0
        Me.menuButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.menuButton2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.menuButton2.ForeColor = System.Drawing.Color.Navy
        Me.menuButton2.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.menuButton2.Location = New System.Drawing.Point(233, 12)
        Me.menuButton2.Name = "menuButton2"
        Me.menuButton2.Size = New System.Drawing.Size(200, 60)
        Me.menuButton2.Style = ctlButton.ButtonStyles.Menu
        Me.menuButton2.TabIndex = 1
        Me.menuButton2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.menuButton2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.menuButton2.UseVisualStyleBackColor = False
        '
        'menuButton1
        '
        Me.menuButton1.BackColor = System.Drawing.Color.Transparent
        Me.menuButton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.menuButton1.Description = ""
        Me.menuButton1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.menuButton1.FlatAppearance.BorderSize = 0
        Me.menuButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.menuButton1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.menuButton1.ForeColor = System.Drawing.Color.Navy
        Me.menuButton1.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.menuButton1.Location = New System.Drawing.Point(17, 12)
        Me.menuButton1.Name = "menuButton1"
        Me.menuButton1.Size = New System.Drawing.Size(200, 60)
        Me.menuButton1.Style = ctlButton.ButtonStyles.Menu
        Me.menuButton1.TabIndex = 0
        Me.menuButton1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.menuButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.menuButton1.UseVisualStyleBackColor = False
        '
        'HomePage
        '
        Me.HomePage.BackColor = System.Drawing.Color.LightSteelBlue
        Me.HomePage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.HomePage.Location = New System.Drawing.Point(0, 0)
        Me.HomePage.Name = "HomePage"
        Me.HomePage.Size = New System.Drawing.Size(450, 220)
        Me.HomePage.TabIndex = 6
        Me.HomePage.Visible = False
        '
        'chTime
        '
        Me.chTime.Tag = "Time"
        Me.chTime.Text = "Time"
        Me.chTime.Width = 80
        '
        'chDetails
        '
        Me.chDetails.Tag = "Data"
        Me.chDetails.Text = "Details"
        Me.chDetails.Width = 248
        '
        'TabPage22
        '
        Me.TabPage22.BackColor = System.Drawing.Color.White
        Me.TabPage22.Controls.Add(Me.LinkLabel1)
        Me.TabPage22.Controls.Add(Me.ComboBox1)
        Me.TabPage22.Controls.Add(Me.Label71)
        Me.TabPage22.Controls.Add(Me.CheckBox1)
        Me.TabPage22.Controls.Add(Me.TextBox1)
        Me.TabPage22.Controls.Add(Me.TextBox2)
        Me.TabPage22.Controls.Add(Me.Label72)
        Me.TabPage22.Controls.Add(Me.Label73)
        Me.TabPage22.Location = New System.Drawing.Point(104, 4)
        Me.TabPage22.Name = "TabPage22"
        Me.TabPage22.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage22.Size = New System.Drawing.Size(342, 212)
        Me.TabPage22.TabIndex = 0
        Me.TabPage22.Tag = "Live16"
        Me.TabPage22.Text = "Account"
        Me.TabPage22.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(14, 162)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(188, 13)
        Me.LinkLabel1.TabIndex = 28
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "&Sign up for a Windows Live account..."
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"Online/Offline only", "All states"})
        Me.ComboBox1.Location = New System.Drawing.Point(123, 103)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(203, 21)
        Me.ComboBox1.TabIndex = 27
        '
        'Label71
        '
        Me.Label71.AutoSize = True
        Me.Label71.Location = New System.Drawing.Point(13, 106)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(72, 13)
        Me.Label71.TabIndex = 26
        Me.Label71.Text = "&Publish status"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(16, 21)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(181, 17)
        Me.CheckBox1.TabIndex = 21
        Me.CheckBox1.Text = "&Enable Windows Live integration"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(123, 75)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(203, 20)
        Me.TextBox1.TabIndex = 25
        Me.TextBox1.UseSystemPasswordChar = True
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(123, 47)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(203, 20)
        Me.TextBox2.TabIndex = 23
        '
        'Label72
        '
        Me.Label72.AutoSize = True
        Me.Label72.Location = New System.Drawing.Point(13, 79)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(53, 13)
        Me.Label72.TabIndex = 24
        Me.Label72.Text = "&Password"
        '
        'Label73
        '
        Me.Label73.AutoSize = True
        Me.Label73.Location = New System.Drawing.Point(13, 50)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(55, 13)
        Me.Label73.TabIndex = 22
        Me.Label73.Text = "&Username"
        '
        'TabPage23
        '
        Me.TabPage23.Controls.Add(Me.Label74)
        Me.TabPage23.Controls.Add(Me.TextBox3)
        Me.TabPage23.Controls.Add(Me.Label75)
        Me.TabPage23.Controls.Add(Me.TextBox4)
        Me.TabPage23.Controls.Add(Me.Label76)
        Me.TabPage23.Controls.Add(Me.TextBox5)
        Me.TabPage23.Controls.Add(Me.Label77)
        Me.TabPage23.Location = New System.Drawing.Point(104, 4)
        Me.TabPage23.Name = "TabPage23"
        Me.TabPage23.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage23.Size = New System.Drawing.Size(342, 212)
        Me.TabPage23.TabIndex = 2
        Me.TabPage23.Tag = "LiveStatus16"
        Me.TabPage23.Text = "Status"
        Me.TabPage23.UseVisualStyleBackColor = True
        '
        'Label74
        '
        Me.Label74.Location = New System.Drawing.Point(15, 149)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(309, 41)
        Me.Label74.TabIndex = 32
        Me.Label74.Text = "These values are set by software. They are displayed here as confirmation of the " & _
    "information that is being shown to external contacts."
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(94, 73)
        Me.TextBox3.Multiline = True
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.Size = New System.Drawing.Size(232, 45)
        Me.TextBox3.TabIndex = 31
        Me.TextBox3.Text = "(Uninitialized)"
        '
        'Label75
        '
        Me.Label75.AutoSize = True
        Me.Label75.Location = New System.Drawing.Point(13, 77)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(50, 13)
        Me.Label75.TabIndex = 30
        Me.Label75.Text = "&Message"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(94, 45)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.ReadOnly = True
        Me.TextBox4.Size = New System.Drawing.Size(232, 20)
        Me.TextBox4.TabIndex = 29
        Me.TextBox4.Text = "(Uninitialized)"
        '
        'Label76
        '
        Me.Label76.AutoSize = True
        Me.Label76.Location = New System.Drawing.Point(13, 49)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(55, 13)
        Me.Label76.TabIndex = 28
        Me.Label76.Text = "&User state"
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(94, 19)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.ReadOnly = True
        Me.TextBox5.Size = New System.Drawing.Size(232, 20)
        Me.TextBox5.TabIndex = 27
        Me.TextBox5.Text = "(Uninitialized)"
        '
        'Label77
        '
        Me.Label77.AutoSize = True
        Me.Label77.Location = New System.Drawing.Point(13, 23)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(44, 13)
        Me.Label77.TabIndex = 26
        Me.Label77.Text = "&Session"
        '
        'TabPage24
        '
        Me.TabPage24.Controls.Add(Me.Button1)
        Me.TabPage24.Controls.Add(Me.ListView1)
        Me.TabPage24.Controls.Add(Me.Button2)
        Me.TabPage24.Controls.Add(Me.Button3)
        Me.TabPage24.Location = New System.Drawing.Point(104, 4)
        Me.TabPage24.Name = "TabPage24"
        Me.TabPage24.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage24.Size = New System.Drawing.Size(342, 212)
        Me.TabPage24.TabIndex = 3
        Me.TabPage24.Tag = "LiveContacts16"
        Me.TabPage24.Text = "Contacts"
        Me.TabPage24.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Image = My.Resources.Resources.Edit16
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.Location = New System.Drawing.Point(92, 186)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(79, 24)
        Me.Button1.TabIndex = 13
        Me.Button1.Text = "&Edit"
        Me.Button1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.AllowColumnReorder = True
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader7, Me.ColumnHeader8, Me.ColumnHeader9})
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.LabelWrap = False
        Me.ListView1.Location = New System.Drawing.Point(7, 3)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(332, 177)
        Me.ListView1.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListView1.TabIndex = 12
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Name"
        Me.ColumnHeader7.Width = 75
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Email address"
        Me.ColumnHeader8.Width = 148
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "Type"
        Me.ColumnHeader9.Width = 101
        '
        'Button2
        '
        Me.Button2.Enabled = False
        Me.Button2.Image = My.Resources.Resources.Delete16
        Me.Button2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button2.Location = New System.Drawing.Point(177, 186)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(79, 24)
        Me.Button2.TabIndex = 11
        Me.Button2.Text = "&Remove"
        Me.Button2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Image = My.Resources.Resources.Add16
        Me.Button3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button3.Location = New System.Drawing.Point(7, 186)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(79, 24)
        Me.Button3.TabIndex = 10
        Me.Button3.Text = "&Add"
        Me.Button3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button3.UseVisualStyleBackColor = True
        '
        'TabPage25
        '
        Me.TabPage25.BackColor = System.Drawing.Color.White
        Me.TabPage25.Location = New System.Drawing.Point(104, 4)
        Me.TabPage25.Name = "TabPage25"
        Me.TabPage25.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage25.Size = New System.Drawing.Size(342, 212)
        Me.TabPage25.TabIndex = 1
        Me.TabPage25.Tag = "History16"
        Me.TabPage25.Text = "Log"
        Me.TabPage25.UseVisualStyleBackColor = True
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.DataPropertyName = "Time"
        Me.DataGridViewTextBoxColumn8.HeaderText = "Time"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.Width = 90
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.DataPropertyName = "Data"
        Me.DataGridViewTextBoxColumn9.HeaderText = "Details"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        Me.DataGridViewTextBoxColumn9.Width = 250
        '
        'TabPage32
        '
        Me.TabPage32.BackColor = System.Drawing.Color.White
        Me.TabPage32.Controls.Add(Me.LinkLabel2)
        Me.TabPage32.Controls.Add(Me.CheckBox2)
        Me.TabPage32.Controls.Add(Me.TextBox6)
        Me.TabPage32.Controls.Add(Me.TextBox7)
        Me.TabPage32.Controls.Add(Me.Label86)
        Me.TabPage32.Controls.Add(Me.Label87)
        Me.TabPage32.Location = New System.Drawing.Point(104, 4)
        Me.TabPage32.Name = "TabPage32"
        Me.TabPage32.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage32.Size = New System.Drawing.Size(342, 212)
        Me.TabPage32.TabIndex = 0
        Me.TabPage32.Tag = "Meeting16"
        Me.TabPage32.Text = "Account"
        Me.TabPage32.UseVisualStyleBackColor = True
        '
        'LinkLabel2
        '
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Location = New System.Drawing.Point(14, 162)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(156, 13)
        Me.LinkLabel2.TabIndex = 28
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "&Sign up for a WebEx account..."
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(16, 21)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(189, 17)
        Me.CheckBox2.TabIndex = 21
        Me.CheckBox2.Text = "&Enable WebEx meeting integration"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(123, 75)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(203, 20)
        Me.TextBox6.TabIndex = 25
        Me.TextBox6.UseSystemPasswordChar = True
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(123, 47)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(203, 20)
        Me.TextBox7.TabIndex = 23
        '
        'Label86
        '
        Me.Label86.AutoSize = True
        Me.Label86.Location = New System.Drawing.Point(13, 79)
        Me.Label86.Name = "Label86"
        Me.Label86.Size = New System.Drawing.Size(53, 13)
        Me.Label86.TabIndex = 24
        Me.Label86.Text = "&Password"
        '
        'Label87
        '
        Me.Label87.AutoSize = True
        Me.Label87.Location = New System.Drawing.Point(13, 50)
        Me.Label87.Name = "Label87"
        Me.Label87.Size = New System.Drawing.Size(55, 13)
        Me.Label87.TabIndex = 22
        Me.Label87.Text = "&Username"
        '
        'TabPage33
        '
        Me.TabPage33.BackColor = System.Drawing.Color.White
        Me.TabPage33.Location = New System.Drawing.Point(104, 4)
        Me.TabPage33.Name = "TabPage33"
        Me.TabPage33.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage33.Size = New System.Drawing.Size(342, 212)
        Me.TabPage33.TabIndex = 1
        Me.TabPage33.Tag = "History16"
        Me.TabPage33.Text = "Log"
        Me.TabPage33.UseVisualStyleBackColor = True
        '
        'DataGridViewTextBoxColumn14
        '
        Me.DataGridViewTextBoxColumn14.DataPropertyName = "Time"
        Me.DataGridViewTextBoxColumn14.HeaderText = "Time"
        Me.DataGridViewTextBoxColumn14.Name = "DataGridViewTextBoxColumn14"
        Me.DataGridViewTextBoxColumn14.ReadOnly = True
        Me.DataGridViewTextBoxColumn14.Width = 90
        '
        'DataGridViewTextBoxColumn15
        '
        Me.DataGridViewTextBoxColumn15.DataPropertyName = "Data"
        Me.DataGridViewTextBoxColumn15.HeaderText = "Details"
        Me.DataGridViewTextBoxColumn15.Name = "DataGridViewTextBoxColumn15"
        Me.DataGridViewTextBoxColumn15.ReadOnly = True
        Me.DataGridViewTextBoxColumn15.Width = 250
        '
        'TabPage44
        '
        Me.TabPage44.BackColor = System.Drawing.Color.White
        Me.TabPage44.Controls.Add(Me.RichTextBox1)
        Me.TabPage44.Controls.Add(Me.CheckBox3)
        Me.TabPage44.Controls.Add(Me.TextBox8)
        Me.TabPage44.Controls.Add(Me.Label108)
        Me.TabPage44.Location = New System.Drawing.Point(104, 4)
        Me.TabPage44.Name = "TabPage44"
        Me.TabPage44.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage44.Size = New System.Drawing.Size(342, 212)
        Me.TabPage44.TabIndex = 0
        Me.TabPage44.Tag = "Absence16"
        Me.TabPage44.Text = "Out of office"
        '
        'RichTextBox1
        '
        Me.RichTextBox1.AutoWordSelection = True
        Me.RichTextBox1.BackColor = System.Drawing.Color.White
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.RichTextBox1.DetectUrls = False
        Me.RichTextBox1.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.RichTextBox1.Location = New System.Drawing.Point(16, 17)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.RichTextBox1.Size = New System.Drawing.Size(300, 43)
        Me.RichTextBox1.TabIndex = 7
        Me.RichTextBox1.Text = "The state 'state' will be shown to other users. Add a personal message that will " & _
    "also display below, if required."
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(78, 162)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(101, 17)
        Me.CheckBox3.TabIndex = 2
        Me.CheckBox3.Text = "Message &active"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(78, 67)
        Me.TextBox8.Multiline = True
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(238, 84)
        Me.TextBox8.TabIndex = 1
        '
        'Label108
        '
        Me.Label108.AutoSize = True
        Me.Label108.Location = New System.Drawing.Point(13, 70)
        Me.Label108.Name = "Label108"
        Me.Label108.Size = New System.Drawing.Size(50, 13)
        Me.Label108.TabIndex = 0
        Me.Label108.Text = "&Message"
        '
        'TabPage45
        '
        Me.TabPage45.BackColor = System.Drawing.Color.White
        Me.TabPage45.Controls.Add(Me.ComboBox2)
        Me.TabPage45.Controls.Add(Me.Label110)
        Me.TabPage45.Controls.Add(Me.ComboBox3)
        Me.TabPage45.Controls.Add(Me.Label117)
        Me.TabPage45.Controls.Add(Me.ComboBox4)
        Me.TabPage45.Controls.Add(Me.Label121)
        Me.TabPage45.Location = New System.Drawing.Point(104, 4)
        Me.TabPage45.Name = "TabPage45"
        Me.TabPage45.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage45.Size = New System.Drawing.Size(342, 212)
        Me.TabPage45.TabIndex = 1
        Me.TabPage45.Tag = "Interface16"
        Me.TabPage45.Text = "Interface"
        '
        'ComboBox2
        '
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Items.AddRange(New Object() {"Show phone window", "(None)"})
        Me.ComboBox2.Location = New System.Drawing.Point(129, 71)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(197, 21)
        Me.ComboBox2.TabIndex = 13
        '
        'Label110
        '
        Me.Label110.AutoSize = True
        Me.Label110.Location = New System.Drawing.Point(13, 74)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(56, 13)
        Me.Label110.TabIndex = 12
        Me.Label110.Text = "On startup"
        '
        'ComboBox3
        '
        Me.ComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox3.FormattingEnabled = True
        Me.ComboBox3.Items.AddRange(New Object() {"Show phone window", "Show preview window", "(None)"})
        Me.ComboBox3.Location = New System.Drawing.Point(129, 45)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(197, 21)
        Me.ComboBox3.TabIndex = 11
        '
        'Label117
        '
        Me.Label117.AutoSize = True
        Me.Label117.Location = New System.Drawing.Point(13, 48)
        Me.Label117.Name = "Label117"
        Me.Label117.Size = New System.Drawing.Size(89, 13)
        Me.Label117.TabIndex = 10
        Me.Label117.Text = "On &new message"
        '
        'ComboBox4
        '
        Me.ComboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox4.FormattingEnabled = True
        Me.ComboBox4.Items.AddRange(New Object() {"Show phone window", "Show preview window", "(None)"})
        Me.ComboBox4.Location = New System.Drawing.Point(129, 19)
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Size = New System.Drawing.Size(197, 21)
        Me.ComboBox4.TabIndex = 7
        '
        'Label121
        '
        Me.Label121.AutoSize = True
        Me.Label121.Location = New System.Drawing.Point(13, 22)
        Me.Label121.Name = "Label121"
        Me.Label121.Size = New System.Drawing.Size(85, 13)
        Me.Label121.TabIndex = 6
        Me.Label121.Text = "On incoming &call"
        '
        'TabPage51
        '
        Me.TabPage51.BackColor = System.Drawing.Color.White
        Me.TabPage51.Controls.Add(Me.Button4)
        Me.TabPage51.Controls.Add(Me.Button5)
        Me.TabPage51.Controls.Add(Me.Button6)
        Me.TabPage51.Controls.Add(Me.CheckBox4)
        Me.TabPage51.Controls.Add(Me.Button7)
        Me.TabPage51.Controls.Add(Me.TextBox9)
        Me.TabPage51.Controls.Add(Me.Label122)
        Me.TabPage51.Controls.Add(Me.Button8)
        Me.TabPage51.Controls.Add(Me.TextBox10)
        Me.TabPage51.Controls.Add(Me.Label125)
        Me.TabPage51.Controls.Add(Me.Button9)
        Me.TabPage51.Controls.Add(Me.TextBox11)
        Me.TabPage51.Controls.Add(Me.Label126)
        Me.TabPage51.Location = New System.Drawing.Point(104, 4)
        Me.TabPage51.Name = "TabPage51"
        Me.TabPage51.Size = New System.Drawing.Size(342, 212)
        Me.TabPage51.TabIndex = 2
        Me.TabPage51.Tag = "Sounds16"
        Me.TabPage51.Text = "Sounds"
        '
        'Button4
        '
        Me.Button4.Image = My.Resources.Resources.Play16
        Me.Button4.Location = New System.Drawing.Point(287, 75)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(24, 22)
        Me.Button4.TabIndex = 18
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Image = My.Resources.Resources.Play16
        Me.Button5.Location = New System.Drawing.Point(287, 46)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(24, 22)
        Me.Button5.TabIndex = 14
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Image = My.Resources.Resources.Play16
        Me.Button6.Location = New System.Drawing.Point(287, 17)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(24, 22)
        Me.Button6.TabIndex = 10
        Me.Button6.UseVisualStyleBackColor = True
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(16, 142)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(193, 17)
        Me.CheckBox4.TabIndex = 20
        Me.CheckBox4.Text = "&Mute speaker when call in progress"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(312, 75)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(24, 22)
        Me.Button7.TabIndex = 19
        Me.Button7.Text = "..."
        Me.Button7.UseVisualStyleBackColor = True
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(105, 75)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(180, 20)
        Me.TextBox9.TabIndex = 17
        '
        'Label122
        '
        Me.Label122.AutoSize = True
        Me.Label122.Location = New System.Drawing.Point(13, 79)
        Me.Label122.Name = "Label122"
        Me.Label122.Size = New System.Drawing.Size(74, 13)
        Me.Label122.TabIndex = 16
        Me.Label122.Text = "New &message"
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(312, 46)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(24, 22)
        Me.Button8.TabIndex = 15
        Me.Button8.Text = "..."
        Me.Button8.UseVisualStyleBackColor = True
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(105, 46)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(180, 20)
        Me.TextBox10.TabIndex = 13
        '
        'Label125
        '
        Me.Label125.AutoSize = True
        Me.Label125.Location = New System.Drawing.Point(13, 50)
        Me.Label125.Name = "Label125"
        Me.Label125.Size = New System.Drawing.Size(60, 13)
        Me.Label125.TabIndex = 12
        Me.Label125.Text = "Call &waiting"
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(312, 17)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(24, 22)
        Me.Button9.TabIndex = 11
        Me.Button9.Text = "..."
        Me.Button9.UseVisualStyleBackColor = True
        '
        'TextBox11
        '
        Me.TextBox11.Location = New System.Drawing.Point(105, 17)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(180, 20)
        Me.TextBox11.TabIndex = 9
        '
        'Label126
        '
        Me.Label126.AutoSize = True
        Me.Label126.Location = New System.Drawing.Point(13, 21)
        Me.Label126.Name = "Label126"
        Me.Label126.Size = New System.Drawing.Size(58, 13)
        Me.Label126.TabIndex = 8
        Me.Label126.Text = "Call &ringing"
        '
        'pnlBanner
        '
        Me.pnlBanner.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlBanner.BackgroundImage = My.Resources.Resources.BannerM
        Me.pnlBanner.Controls.Add(Me.banPnlButtons)
        Me.pnlBanner.Controls.Add(Me.banCallPanel)
        Me.pnlBanner.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlBanner.Location = New System.Drawing.Point(0, 0)
        Me.pnlBanner.Name = "pnlBanner"
        Me.pnlBanner.Size = New System.Drawing.Size(450, 30)
        Me.pnlBanner.TabIndex = 118
        '
        'banCallPanel
        '
        Me.banCallPanel.BackColor = System.Drawing.Color.Transparent
        Me.banCallPanel.Controls.Add(Me.banCallRight)
        Me.banCallPanel.Controls.Add(Me.banCallLeft)
        Me.banCallPanel.Controls.Add(Me.banCallLabel)
        Me.banCallPanel.Location = New System.Drawing.Point(377, 2)
        Me.banCallPanel.Name = "banCallPanel"
        Me.banCallPanel.Size = New System.Drawing.Size(69, 25)
        Me.banCallPanel.TabIndex = 18
        Me.banCallPanel.Visible = False
        '
        'banCallRight
        '
        Me.banCallRight.Cursor = System.Windows.Forms.Cursors.Hand
        Me.banCallRight.Description = ""
        Me.banCallRight.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.banCallRight.FlatAppearance.BorderSize = 0
        Me.banCallRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.banCallRight.Image = My.Resources.Resources.CallRight
        Me.banCallRight.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.banCallRight.Location = New System.Drawing.Point(50, 4)
        Me.banCallRight.Name = "banCallRight"
        Me.banCallRight.Size = New System.Drawing.Size(16, 16)
        Me.banCallRight.Style = ctlButton.ButtonStyles.Flat
        Me.banCallRight.TabIndex = 1
        Me.banCallRight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.banCallRight.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.banCallRight.UseVisualStyleBackColor = True
        '
        'banCallLeft
        '
        Me.banCallLeft.Cursor = System.Windows.Forms.Cursors.Hand
        Me.banCallLeft.Description = ""
        Me.banCallLeft.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(10, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.banCallLeft.FlatAppearance.BorderSize = 0
        Me.banCallLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.banCallLeft.Image = My.Resources.Resources.CallLeft
        Me.banCallLeft.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.banCallLeft.Location = New System.Drawing.Point(3, 4)
        Me.banCallLeft.Name = "banCallLeft"
        Me.banCallLeft.Size = New System.Drawing.Size(16, 16)
        Me.banCallLeft.Style = ctlButton.ButtonStyles.Flat
        Me.banCallLeft.TabIndex = 0
        Me.banCallLeft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.banCallLeft.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.banCallLeft.UseVisualStyleBackColor = True
        '
        'banCallLabel
        '
        Me.banCallLabel.ForeColor = System.Drawing.Color.White
        Me.banCallLabel.Location = New System.Drawing.Point(14, 5)
        Me.banCallLabel.Name = "banCallLabel"
        Me.banCallLabel.Size = New System.Drawing.Size(44, 18)
        Me.banCallLabel.TabIndex = 2
        Me.banCallLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'banPnlButtons
        '
        Me.banPnlButtons.BackColor = System.Drawing.Color.Transparent
        Me.banPnlButtons.Controls.Add(Me.BannerButtonBack)
        Me.banPnlButtons.Controls.Add(Me.BannerLabel)
        Me.banPnlButtons.Controls.Add(Me.BannerButton2)
        Me.banPnlButtons.Controls.Add(Me.BannerButton1)
        Me.banPnlButtons.Location = New System.Drawing.Point(3, 3)
        Me.banPnlButtons.Name = "banPnlButtons"
        Me.banPnlButtons.Size = New System.Drawing.Size(446, 23)
        Me.banPnlButtons.TabIndex = 17
        '
        'BannerButtonBack
        '
        Me.BannerButtonBack.AutoSize = True
        Me.BannerButtonBack.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BannerButtonBack.BackColor = System.Drawing.Color.Transparent
        Me.BannerButtonBack.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BannerButtonBack.Description = ""
        Me.BannerButtonBack.Dock = System.Windows.Forms.DockStyle.Left
        Me.BannerButtonBack.FlatAppearance.BorderSize = 0
        Me.BannerButtonBack.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.BannerButtonBack.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BannerButtonBack.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BannerButtonBack.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BannerButtonBack.ForeColor = System.Drawing.Color.White
        Me.BannerButtonBack.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BannerButtonBack.Location = New System.Drawing.Point(0, 0)
        Me.BannerButtonBack.Name = "BannerButtonBack"
        Me.BannerButtonBack.Size = New System.Drawing.Size(6, 23)
        Me.BannerButtonBack.Style = ctlButton.ButtonStyles.BannerCenter
        Me.BannerButtonBack.TabIndex = 7
        Me.BannerButtonBack.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BannerButtonBack.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BannerButtonBack.UseVisualStyleBackColor = False
        Me.BannerButtonBack.Visible = False
        '
        'BannerLabel
        '
        Me.BannerLabel.BackColor = System.Drawing.Color.Transparent
        Me.BannerLabel.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BannerLabel.ForeColor = System.Drawing.Color.White
        Me.BannerLabel.Location = New System.Drawing.Point(130, -4)
        Me.BannerLabel.Name = "BannerLabel"
        Me.BannerLabel.Size = New System.Drawing.Size(194, 30)
        Me.BannerLabel.TabIndex = 6
        Me.BannerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BannerButton2
        '
        Me.BannerButton2.AutoSize = True
        Me.BannerButton2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BannerButton2.BackColor = System.Drawing.Color.Transparent
        Me.BannerButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BannerButton2.Description = ""
        Me.BannerButton2.Dock = System.Windows.Forms.DockStyle.Right
        Me.BannerButton2.FlatAppearance.BorderSize = 0
        Me.BannerButton2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.BannerButton2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BannerButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BannerButton2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BannerButton2.ForeColor = System.Drawing.Color.White
        Me.BannerButton2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BannerButton2.Location = New System.Drawing.Point(434, 0)
        Me.BannerButton2.Name = "BannerButton2"
        Me.BannerButton2.Size = New System.Drawing.Size(6, 23)
        Me.BannerButton2.Style = ctlButton.ButtonStyles.BannerRight
        Me.BannerButton2.TabIndex = 5
        Me.BannerButton2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BannerButton2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BannerButton2.UseVisualStyleBackColor = False
        Me.BannerButton2.Visible = False
        '
        'BannerButton1
        '
        Me.BannerButton1.AutoSize = True
        Me.BannerButton1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BannerButton1.BackColor = System.Drawing.Color.Transparent
        Me.BannerButton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BannerButton1.Description = ""
        Me.BannerButton1.Dock = System.Windows.Forms.DockStyle.Right
        Me.BannerButton1.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.BannerButton1.FlatAppearance.BorderSize = 0
        Me.BannerButton1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.BannerButton1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BannerButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BannerButton1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BannerButton1.ForeColor = System.Drawing.Color.White
        Me.BannerButton1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BannerButton1.Location = New System.Drawing.Point(440, 0)
        Me.BannerButton1.Name = "BannerButton1"
        Me.BannerButton1.Size = New System.Drawing.Size(6, 23)
        Me.BannerButton1.Style = ctlButton.ButtonStyles.BannerRight
        Me.BannerButton1.TabIndex = 4
        Me.BannerButton1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BannerButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BannerButton1.UseVisualStyleBackColor = False
        Me.BannerButton1.Visible = False
        '
        'ctlMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Controls.Add(Me.pnlBanner)
        Me.Controls.Add(Me.pnlMenu)
        Me.Controls.Add(Me.pnlAbout)
        Me.Controls.Add(Me.pnlScreensaver)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ctlMenu"
        Me.Size = New System.Drawing.Size(450, 250)
        Me.pnlScreensaver.ResumeLayout(False)
        CType(Me.savPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAbout.ResumeLayout(False)
        CType(Me.AboutPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMenu.ResumeLayout(False)
        Me.TabPage22.ResumeLayout(False)
        Me.TabPage22.PerformLayout()
        Me.TabPage23.ResumeLayout(False)
        Me.TabPage23.PerformLayout()
        Me.TabPage24.ResumeLayout(False)
        Me.TabPage32.ResumeLayout(False)
        Me.TabPage32.PerformLayout()
        Me.TabPage44.ResumeLayout(False)
        Me.TabPage44.PerformLayout()
        Me.TabPage45.ResumeLayout(False)
        Me.TabPage45.PerformLayout()
        Me.TabPage51.ResumeLayout(False)
        Me.TabPage51.PerformLayout()
        Me.pnlBanner.ResumeLayout(False)
        Me.banCallPanel.ResumeLayout(False)
        Me.banPnlButtons.ResumeLayout(False)
        Me.banPnlButtons.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlAbout As System.Windows.Forms.Panel
    Friend WithEvents AboutLabel As System.Windows.Forms.Label
    Friend WithEvents AboutPic As System.Windows.Forms.PictureBox
    Friend WithEvents pnlMenu As System.Windows.Forms.Panel
    Friend WithEvents menuButton6 As ctlButton
    Friend WithEvents menuButton5 As ctlButton
    Friend WithEvents menuButton4 As ctlButton
    Friend WithEvents menuButton3 As ctlButton
    Friend WithEvents menuButton2 As ctlButton
    Friend WithEvents menuButton1 As ctlButton
    Friend WithEvents chTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDetails As System.Windows.Forms.ColumnHeader
    Friend WithEvents pnlScreensaver As System.Windows.Forms.Panel
    Friend WithEvents savBrowser As ctlBrowser
    Friend WithEvents savPicture As System.Windows.Forms.PictureBox
    Friend WithEvents savTransparent As ctlTransparent
    Friend WithEvents TabPage22 As System.Windows.Forms.TabPage
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label71 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label72 As System.Windows.Forms.Label
    Friend WithEvents Label73 As System.Windows.Forms.Label
    Friend WithEvents TabPage23 As System.Windows.Forms.TabPage
    Friend WithEvents Label74 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label75 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label76 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label77 As System.Windows.Forms.Label
    Friend WithEvents TabPage24 As System.Windows.Forms.TabPage
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents TabPage25 As System.Windows.Forms.TabPage
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents HomePage As ctlHomePagePhoto
    Friend WithEvents TabPage32 As System.Windows.Forms.TabPage
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents Label86 As System.Windows.Forms.Label
    Friend WithEvents Label87 As System.Windows.Forms.Label
    Friend WithEvents TabPage33 As System.Windows.Forms.TabPage
    Friend WithEvents DataGridViewTextBoxColumn14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn15 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TabPage44 As System.Windows.Forms.TabPage
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents Label108 As System.Windows.Forms.Label
    Friend WithEvents TabPage45 As System.Windows.Forms.TabPage
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label110 As System.Windows.Forms.Label
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label117 As System.Windows.Forms.Label
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents Label121 As System.Windows.Forms.Label
    Friend WithEvents TabPage51 As System.Windows.Forms.TabPage
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents Label122 As System.Windows.Forms.Label
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents Label125 As System.Windows.Forms.Label
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents Label126 As System.Windows.Forms.Label
    Friend WithEvents pnlBanner As System.Windows.Forms.Panel
    Friend WithEvents banPnlButtons As System.Windows.Forms.Panel
    Friend WithEvents BannerButtonBack As ctlButton
    Friend WithEvents BannerLabel As System.Windows.Forms.Label
    Friend WithEvents BannerButton2 As ctlButton
    Friend WithEvents BannerButton1 As ctlButton
    Friend WithEvents banCallPanel As System.Windows.Forms.Panel
    Friend WithEvents banCallRight As ctlButton
    Friend WithEvents banCallLeft As ctlButton
    Friend WithEvents banCallLabel As System.Windows.Forms.Label
End Class
