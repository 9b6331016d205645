Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.NavPanel = New System.Windows.Forms.Panel()
        Me.HeaderSection = New Global.UCClientUI.ctlSection()
        Me.PagePanel = New System.Windows.Forms.Panel()
        Me.pnlInterface = New System.Windows.Forms.Panel()
        Me.pnlLicense = New System.Windows.Forms.Panel()
        Me.cmbMode = New System.Windows.Forms.ComboBox()
        Me.lMode = New System.Windows.Forms.Label()
        Me.pnlInterface1 = New System.Windows.Forms.Panel()
        Me.setHomePageTasks = New System.Windows.Forms.CheckBox()
        Me.setHomePageAppointments = New System.Windows.Forms.CheckBox()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.btnHomePagePhotos = New System.Windows.Forms.Button()
        Me.setHomePagePhotos = New System.Windows.Forms.TextBox()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.pnlSkin = New System.Windows.Forms.Panel()
        Me.cmbBranding = New System.Windows.Forms.ComboBox()
        Me.lcmbBranding = New System.Windows.Forms.Label()
        Me.pnlInterface2 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnClearHistory = New System.Windows.Forms.Button()
        Me.btnClearRecent = New System.Windows.Forms.Button()
        Me.btnClearHints = New System.Windows.Forms.Button()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.setHotKeyHold = New System.Windows.Forms.ComboBox()
        Me.setHotKeyHangup = New System.Windows.Forms.ComboBox()
        Me.setHotKeyAnswer = New System.Windows.Forms.ComboBox()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.setHotKeyDial = New System.Windows.Forms.ComboBox()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.cmbLanguage = New System.Windows.Forms.ComboBox()
        Me.setSysStartup = New System.Windows.Forms.CheckBox()
        Me.lcmbLanguage = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.pnlPreview = New System.Windows.Forms.Panel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.setPreviewMsg = New System.Windows.Forms.CheckBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.setPreviewCall = New System.Windows.Forms.CheckBox()
        Me.pnlDialing = New System.Windows.Forms.Panel()
        Me.setDialAdvanced = New System.Windows.Forms.Button()
        Me.setDialFocus = New System.Windows.Forms.CheckBox()
        Me.setDialAppExport = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.setDialValidStart = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.setDialValidMax = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.setDialValidMin = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.setDialTapi = New System.Windows.Forms.CheckBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.grdDialing = New System.Windows.Forms.DataGridView()
        Me.Column10 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.setDialWebLink = New System.Windows.Forms.CheckBox()
        Me.setDialApp = New System.Windows.Forms.CheckBox()
        Me.setDialAppImport = New System.Windows.Forms.Button()
        Me.setDialAppEdit = New System.Windows.Forms.Button()
        Me.setDialAppDelete = New System.Windows.Forms.Button()
        Me.setDialAppAdd = New System.Windows.Forms.Button()
        Me.setDialClipboard = New System.Windows.Forms.CheckBox()
        Me.btnDialHelper = New System.Windows.Forms.Button()
        Me.pnlEvents = New System.Windows.Forms.Panel()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.pnlEventsMessage = New System.Windows.Forms.Panel()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.btnMessagePlay = New System.Windows.Forms.Button()
        Me.btnMessageLoad = New System.Windows.Forms.Button()
        Me.setMessageSound = New System.Windows.Forms.TextBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.pnlEventsCall = New System.Windows.Forms.Panel()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.setRingingSound = New System.Windows.Forms.TextBox()
        Me.btnRingingLoad = New System.Windows.Forms.Button()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.setWaitingSound = New System.Windows.Forms.TextBox()
        Me.btnWaitingLoad = New System.Windows.Forms.Button()
        Me.setSoundMute = New System.Windows.Forms.CheckBox()
        Me.btnRingingPlay = New System.Windows.Forms.Button()
        Me.btnWaitingPlay = New System.Windows.Forms.Button()
        Me.pnlEvents2 = New System.Windows.Forms.Panel()
        Me.setEventExport = New System.Windows.Forms.Button()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.grdEvents = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn7 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn18 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn17 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.setEventImport = New System.Windows.Forms.Button()
        Me.setEventEdit = New System.Windows.Forms.Button()
        Me.setEventDelete = New System.Windows.Forms.Button()
        Me.setEventAdd = New System.Windows.Forms.Button()
        Me.setRingingAction = New System.Windows.Forms.ComboBox()
        Me.setAnswerAction = New System.Windows.Forms.ComboBox()
        Me.setOutboundAction = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.pnlMobility = New System.Windows.Forms.Panel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.mobEnable2 = New System.Windows.Forms.CheckBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.mobDevice2 = New System.Windows.Forms.TextBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.pnlPassword2 = New System.Windows.Forms.Panel()
        Me.mobUser = New System.Windows.Forms.TextBox()
        Me.Label127 = New System.Windows.Forms.Label()
        Me.mobPassword = New System.Windows.Forms.TextBox()
        Me.Label87 = New System.Windows.Forms.Label()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.mobSoftphone = New System.Windows.Forms.CheckBox()
        Me.mobEnable = New System.Windows.Forms.CheckBox()
        Me.mobDevice = New System.Windows.Forms.TextBox()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.pnlAudio = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.LstCodecs = New System.Windows.Forms.CheckedListBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmbNR = New System.Windows.Forms.ComboBox()
        Me.cmbAGC = New System.Windows.Forms.ComboBox()
        Me.cmbEcho = New System.Windows.Forms.ComboBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label88 = New System.Windows.Forms.Label()
        Me.Label89 = New System.Windows.Forms.Label()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.setNetwork = New System.Windows.Forms.ComboBox()
        Me.Label114 = New System.Windows.Forms.Label()
        Me.btnCamera = New System.Windows.Forms.Button()
        Me.setCamera = New System.Windows.Forms.TextBox()
        Me.Label94 = New System.Windows.Forms.Label()
        Me.btnRinger = New System.Windows.Forms.Button()
        Me.btnSpeaker = New System.Windows.Forms.Button()
        Me.btnMicrophone = New System.Windows.Forms.Button()
        Me.setRinger = New System.Windows.Forms.TextBox()
        Me.setSpeaker = New System.Windows.Forms.TextBox()
        Me.setMicrophone = New System.Windows.Forms.TextBox()
        Me.Label93 = New System.Windows.Forms.Label()
        Me.Label91 = New System.Windows.Forms.Label()
        Me.Label92 = New System.Windows.Forms.Label()
        Me.Label90 = New System.Windows.Forms.Label()
        Me.pnlTelephony = New System.Windows.Forms.Panel()
        Me.pnlUserMode = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.setDeviceMode2 = New System.Windows.Forms.RadioButton()
        Me.setDeviceMode1 = New System.Windows.Forms.RadioButton()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.pnlOperator = New System.Windows.Forms.Panel()
        Me.setKbLayout = New System.Windows.Forms.ComboBox()
        Me.setKbActive = New System.Windows.Forms.ComboBox()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.setRingingExts = New System.Windows.Forms.TextBox()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.pnlDevUC = New System.Windows.Forms.Panel()
        Me.pnlEmailDdi = New System.Windows.Forms.Panel()
        Me.setSurnameWarn = New System.Windows.Forms.Label()
        Me.Label125 = New System.Windows.Forms.Label()
        Me.setSurname = New System.Windows.Forms.TextBox()
        Me.setForenameWarn = New System.Windows.Forms.Label()
        Me.Label115 = New System.Windows.Forms.Label()
        Me.setForename = New System.Windows.Forms.TextBox()
        Me.setDdiWarn = New System.Windows.Forms.Label()
        Me.Label98 = New System.Windows.Forms.Label()
        Me.setDdi = New System.Windows.Forms.TextBox()
        Me.setEmailWarn = New System.Windows.Forms.Label()
        Me.Label95 = New System.Windows.Forms.Label()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.setEmail = New System.Windows.Forms.TextBox()
        Me.pnlPassword = New System.Windows.Forms.Panel()
        Me.setDeviceUser = New System.Windows.Forms.TextBox()
        Me.Label126 = New System.Windows.Forms.Label()
        Me.setDevicePassword = New System.Windows.Forms.TextBox()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.setSoftphone = New System.Windows.Forms.CheckBox()
        Me.setDeviceAddress = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.setServerDetect = New System.Windows.Forms.Button()
        Me.setServer = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.pnlLogin = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.setUserMode3 = New System.Windows.Forms.RadioButton()
        Me.setUserMode2 = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.setUserPassword = New System.Windows.Forms.TextBox()
        Me.setUserName = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.setUserMode1 = New System.Windows.Forms.RadioButton()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.pnldevOther = New System.Windows.Forms.Panel()
        Me.pnlCRM = New System.Windows.Forms.Panel()
        Me.pnlCRMMode = New System.Windows.Forms.Panel()
        Me.Label85 = New System.Windows.Forms.Label()
        Me.Label84 = New System.Windows.Forms.Label()
        Me.setAppFrequency = New System.Windows.Forms.TextBox()
        Me.Label83 = New System.Windows.Forms.Label()
        Me.setAppCache = New System.Windows.Forms.CheckBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label82 = New System.Windows.Forms.Label()
        Me.setAppName = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.pnlCRMOptions = New System.Windows.Forms.Panel()
        Me.pnlCRMTest = New System.Windows.Forms.Panel()
        Me.setAppTestResult = New System.Windows.Forms.TextBox()
        Me.Label106 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.setAppTestShow = New System.Windows.Forms.Button()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label109 = New System.Windows.Forms.Label()
        Me.setAppTestSearch = New System.Windows.Forms.Button()
        Me.setAppTestTel = New System.Windows.Forms.TextBox()
        Me.Label112 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.setAppEnable = New System.Windows.Forms.Button()
        Me.Label107 = New System.Windows.Forms.Label()
        Me.setAppType = New System.Windows.Forms.ComboBox()
        Me.pnlVersions = New System.Windows.Forms.Panel()
        Me.btnNotice = New System.Windows.Forms.Button()
        Me.PrivacyUrl = New System.Windows.Forms.LinkLabel()
        Me.btnEula = New System.Windows.Forms.Button()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.lSubversion = New System.Windows.Forms.Label()
        Me.lUpdate = New System.Windows.Forms.Label()
        Me.btnVerUpdate = New System.Windows.Forms.Button()
        Me.verUrl = New System.Windows.Forms.LinkLabel()
        Me.lCopyright = New System.Windows.Forms.Label()
        Me.AboutLogo_NORTL = New System.Windows.Forms.PictureBox()
        Me.lVersion = New System.Windows.Forms.Label()
        Me.lProduct = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.verCopy = New System.Windows.Forms.Button()
        Me.verGrid = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn3 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlLog = New System.Windows.Forms.Panel()
        Me.btnSupport = New System.Windows.Forms.Button()
        Me.logSIP = New System.Windows.Forms.Button()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.logDevices = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn5 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.logCopy = New System.Windows.Forms.Button()
        Me.logGrid = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn4 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlAvailability = New System.Windows.Forms.Panel()
        Me.pnlAvailability2 = New System.Windows.Forms.Panel()
        Me.Label108 = New System.Windows.Forms.Label()
        Me.grdAvailability = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn9 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colAvailableState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAvailableEnter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colButtonEnter = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colAvailableExit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colButtonExit = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.pnlAvailOptions = New System.Windows.Forms.Panel()
        Me.pnlHandset = New System.Windows.Forms.Panel()
        Me.Label119 = New System.Windows.Forms.Label()
        Me.setPbxAvailability = New System.Windows.Forms.CheckBox()
        Me.Label120 = New System.Windows.Forms.Label()
        Me.Label121 = New System.Windows.Forms.Label()
        Me.pnlBusylight = New System.Windows.Forms.Panel()
        Me.lBusyLight = New System.Windows.Forms.Label()
        Me.Label104 = New System.Windows.Forms.Label()
        Me.Label100 = New System.Windows.Forms.Label()
        Me.Label101 = New System.Windows.Forms.Label()
        Me.pnlLync = New System.Windows.Forms.Panel()
        Me.Label102 = New System.Windows.Forms.Label()
        Me.SetLyncExperimental = New System.Windows.Forms.CheckBox()
        Me.setLync = New System.Windows.Forms.CheckBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.pnlTriggers = New System.Windows.Forms.Panel()
        Me.pnlTriggers2 = New System.Windows.Forms.Panel()
        Me.pnlOfficePresence = New System.Windows.Forms.Panel()
        Me.Label122 = New System.Windows.Forms.Label()
        Me.setOfficePresence = New System.Windows.Forms.CheckBox()
        Me.Label123 = New System.Windows.Forms.Label()
        Me.Label124 = New System.Windows.Forms.Label()
        Me.pnlCalendar = New System.Windows.Forms.Panel()
        Me.setCalendarSubject = New System.Windows.Forms.CheckBox()
        Me.picCalendar = New System.Windows.Forms.Label()
        Me.setCalendarAvailability = New System.Windows.Forms.CheckBox()
        Me.lCalendar = New System.Windows.Forms.Label()
        Me.Label129 = New System.Windows.Forms.Label()
        Me.Panel16 = New System.Windows.Forms.Panel()
        Me.setLockedState = New System.Windows.Forms.ComboBox()
        Me.picLocked = New System.Windows.Forms.Label()
        Me.lLocked = New System.Windows.Forms.Label()
        Me.Label116 = New System.Windows.Forms.Label()
        Me.Label118 = New System.Windows.Forms.Label()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.setInactivityTime = New System.Windows.Forms.ComboBox()
        Me.Label117 = New System.Windows.Forms.Label()
        Me.picInactivity = New System.Windows.Forms.Label()
        Me.lInactivity = New System.Windows.Forms.Label()
        Me.Label113 = New System.Windows.Forms.Label()
        Me.pnlMeeting = New System.Windows.Forms.Panel()
        Me.setMeetingState = New System.Windows.Forms.ComboBox()
        Me.picMeeting = New System.Windows.Forms.Label()
        Me.setMeetingDetect = New System.Windows.Forms.CheckBox()
        Me.lMeeting = New System.Windows.Forms.Label()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.lsetMeetingState = New System.Windows.Forms.Label()
        Me.pnlCommPilot = New System.Windows.Forms.Panel()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Label97 = New System.Windows.Forms.Label()
        Me.pnlRecording = New System.Windows.Forms.Panel()
        Me.setRecExport = New System.Windows.Forms.Button()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.setRecResumeDelay = New System.Windows.Forms.TextBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.grdRecording = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn6 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.setRecImport = New System.Windows.Forms.Button()
        Me.setRecEdit = New System.Windows.Forms.Button()
        Me.setRecDelete = New System.Windows.Forms.Button()
        Me.setRecAdd = New System.Windows.Forms.Button()
        Me.setRecEnable = New System.Windows.Forms.CheckBox()
        Me.setRecMute = New System.Windows.Forms.CheckBox()
        Me.pnlSocial = New System.Windows.Forms.Panel()
        Me.pnlNet35 = New System.Windows.Forms.Panel()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.grdSocial = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn8 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn19 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn20 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.setSocEdit = New System.Windows.Forms.Button()
        Me.setSocDelete = New System.Windows.Forms.Button()
        Me.setSocAdd = New System.Windows.Forms.Button()
        Me.DataGridViewImageColumn2 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewImageColumn1 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.dlgExport = New System.Windows.Forms.SaveFileDialog()
        Me.dlgImport = New System.Windows.Forms.OpenFileDialog()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.RadioButton7 = New System.Windows.Forms.RadioButton()
        Me.RadioButton6 = New System.Windows.Forms.RadioButton()
        Me.Panel10 = New System.Windows.Forms.Panel()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.PagePanel.SuspendLayout()
        Me.pnlInterface.SuspendLayout()
        Me.pnlLicense.SuspendLayout()
        Me.pnlInterface1.SuspendLayout()
        Me.pnlSkin.SuspendLayout()
        Me.pnlInterface2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.pnlPreview.SuspendLayout()
        Me.pnlDialing.SuspendLayout()
        CType(Me.grdDialing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlEvents.SuspendLayout()
        Me.pnlEventsMessage.SuspendLayout()
        Me.pnlEventsCall.SuspendLayout()
        Me.pnlEvents2.SuspendLayout()
        CType(Me.grdEvents, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMobility.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.pnlPassword2.SuspendLayout()
        Me.pnlAudio.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.pnlTelephony.SuspendLayout()
        Me.pnlUserMode.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlOperator.SuspendLayout()
        Me.pnlDevUC.SuspendLayout()
        Me.pnlEmailDdi.SuspendLayout()
        Me.pnlPassword.SuspendLayout()
        Me.pnlLogin.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlCRM.SuspendLayout()
        Me.pnlCRMMode.SuspendLayout()
        Me.pnlCRMTest.SuspendLayout()
        Me.pnlVersions.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.AboutLogo_NORTL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.verGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLog.SuspendLayout()
        CType(Me.logDevices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.logGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAvailability.SuspendLayout()
        Me.pnlAvailability2.SuspendLayout()
        CType(Me.grdAvailability, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAvailOptions.SuspendLayout()
        Me.pnlHandset.SuspendLayout()
        Me.pnlBusylight.SuspendLayout()
        Me.pnlLync.SuspendLayout()
        Me.pnlTriggers.SuspendLayout()
        Me.pnlTriggers2.SuspendLayout()
        Me.pnlOfficePresence.SuspendLayout()
        Me.pnlCalendar.SuspendLayout()
        Me.Panel16.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.pnlMeeting.SuspendLayout()
        Me.pnlCommPilot.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.pnlRecording.SuspendLayout()
        CType(Me.grdRecording, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSocial.SuspendLayout()
        Me.pnlNet35.SuspendLayout()
        CType(Me.grdSocial, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.SplitContainer1.Panel1.Controls.Add(Me.NavPanel)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.SplitContainer1.Panel2.Controls.Add(Me.HeaderSection)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PagePanel)
        Me.SplitContainer1.Size = New System.Drawing.Size(775, 540)
        Me.SplitContainer1.SplitterDistance = 230
        Me.SplitContainer1.TabIndex = 0
        '
        'NavPanel
        '
        Me.NavPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.NavPanel.AutoScroll = True
        Me.NavPanel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.NavPanel.Location = New System.Drawing.Point(8, 8)
        Me.NavPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.NavPanel.Name = "NavPanel"
        Me.NavPanel.Size = New System.Drawing.Size(217, 528)
        Me.NavPanel.TabIndex = 1
        '
        'HeaderSection
        '
        Me.HeaderSection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.HeaderSection.BackColor = System.Drawing.Color.Transparent
        Me.HeaderSection.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.HeaderSection.ForeColor = System.Drawing.Color.Black
        Me.HeaderSection.Location = New System.Drawing.Point(8, 8)
        Me.HeaderSection.Name = "HeaderSection"
        Me.HeaderSection.PictureName = Nothing
        Me.HeaderSection.Size = New System.Drawing.Size(530, 32)
        Me.HeaderSection.TabIndex = 47
        '
        'PagePanel
        '
        Me.PagePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PagePanel.BackColor = System.Drawing.Color.White
        Me.PagePanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PagePanel.Controls.Add(Me.pnlVersions)
        Me.PagePanel.Controls.Add(Me.pnlInterface)
        Me.PagePanel.Controls.Add(Me.pnlDialing)
        Me.PagePanel.Controls.Add(Me.pnlEvents)
        Me.PagePanel.Controls.Add(Me.pnlMobility)
        Me.PagePanel.Controls.Add(Me.pnlAudio)
        Me.PagePanel.Controls.Add(Me.pnlTelephony)
        Me.PagePanel.Controls.Add(Me.pnlCRM)
        Me.PagePanel.Controls.Add(Me.pnlLog)
        Me.PagePanel.Controls.Add(Me.pnlAvailability)
        Me.PagePanel.Controls.Add(Me.pnlTriggers)
        Me.PagePanel.Controls.Add(Me.pnlRecording)
        Me.PagePanel.Controls.Add(Me.pnlSocial)
        Me.PagePanel.Location = New System.Drawing.Point(8, 39)
        Me.PagePanel.Name = "PagePanel"
        Me.PagePanel.Size = New System.Drawing.Size(530, 497)
        Me.PagePanel.TabIndex = 40
        '
        'pnlInterface
        '
        Me.pnlInterface.AutoScroll = True
        Me.pnlInterface.BackColor = System.Drawing.Color.White
        Me.pnlInterface.Controls.Add(Me.pnlLicense)
        Me.pnlInterface.Controls.Add(Me.pnlInterface1)
        Me.pnlInterface.Controls.Add(Me.pnlSkin)
        Me.pnlInterface.Controls.Add(Me.pnlInterface2)
        Me.pnlInterface.Controls.Add(Me.cmbLanguage)
        Me.pnlInterface.Controls.Add(Me.setSysStartup)
        Me.pnlInterface.Controls.Add(Me.lcmbLanguage)
        Me.pnlInterface.Controls.Add(Me.Label13)
        Me.pnlInterface.Controls.Add(Me.pnlPreview)
        Me.pnlInterface.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlInterface.Location = New System.Drawing.Point(0, 0)
        Me.pnlInterface.Name = "pnlInterface"
        Me.pnlInterface.Size = New System.Drawing.Size(528, 495)
        Me.pnlInterface.TabIndex = 9
        Me.pnlInterface.Visible = False
        '
        'pnlLicense
        '
        Me.pnlLicense.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlLicense.Controls.Add(Me.cmbMode)
        Me.pnlLicense.Controls.Add(Me.lMode)
        Me.pnlLicense.Location = New System.Drawing.Point(11, 14)
        Me.pnlLicense.Name = "pnlLicense"
        Me.pnlLicense.Size = New System.Drawing.Size(510, 29)
        Me.pnlLicense.TabIndex = 74
        '
        'cmbMode
        '
        Me.cmbMode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.cmbMode.FormattingEnabled = True
        Me.cmbMode.Location = New System.Drawing.Point(113, 3)
        Me.cmbMode.Name = "cmbMode"
        Me.cmbMode.Size = New System.Drawing.Size(391, 23)
        Me.cmbMode.TabIndex = 0
        '
        'lMode
        '
        Me.lMode.AutoSize = True
        Me.lMode.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lMode.Location = New System.Drawing.Point(3, 6)
        Me.lMode.Name = "lMode"
        Me.lMode.Size = New System.Drawing.Size(75, 15)
        Me.lMode.TabIndex = 0
        Me.lMode.Text = "&License type:"
        '
        'pnlInterface1
        '
        Me.pnlInterface1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlInterface1.Controls.Add(Me.setHomePageTasks)
        Me.pnlInterface1.Controls.Add(Me.setHomePageAppointments)
        Me.pnlInterface1.Controls.Add(Me.Label103)
        Me.pnlInterface1.Controls.Add(Me.btnHomePagePhotos)
        Me.pnlInterface1.Controls.Add(Me.setHomePagePhotos)
        Me.pnlInterface1.Controls.Add(Me.Label110)
        Me.pnlInterface1.Location = New System.Drawing.Point(10, 200)
        Me.pnlInterface1.Name = "pnlInterface1"
        Me.pnlInterface1.Size = New System.Drawing.Size(512, 104)
        Me.pnlInterface1.TabIndex = 73
        '
        'setHomePageTasks
        '
        Me.setHomePageTasks.AutoSize = True
        Me.setHomePageTasks.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setHomePageTasks.Location = New System.Drawing.Point(114, 33)
        Me.setHomePageTasks.Name = "setHomePageTasks"
        Me.setHomePageTasks.Size = New System.Drawing.Size(84, 19)
        Me.setHomePageTasks.TabIndex = 9
        Me.setHomePageTasks.Text = "Show &tasks"
        Me.setHomePageTasks.UseVisualStyleBackColor = True
        '
        'setHomePageAppointments
        '
        Me.setHomePageAppointments.AutoSize = True
        Me.setHomePageAppointments.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setHomePageAppointments.Location = New System.Drawing.Point(114, 10)
        Me.setHomePageAppointments.Name = "setHomePageAppointments"
        Me.setHomePageAppointments.Size = New System.Drawing.Size(132, 19)
        Me.setHomePageAppointments.TabIndex = 8
        Me.setHomePageAppointments.Text = "Show &appointments"
        Me.setHomePageAppointments.UseVisualStyleBackColor = True
        '
        'Label103
        '
        Me.Label103.AutoSize = True
        Me.Label103.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label103.Location = New System.Drawing.Point(4, 11)
        Me.Label103.Name = "Label103"
        Me.Label103.Size = New System.Drawing.Size(89, 15)
        Me.Label103.TabIndex = 70
        Me.Label103.Text = "Phone window:"
        '
        'btnHomePagePhotos
        '
        Me.btnHomePagePhotos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHomePagePhotos.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnHomePagePhotos.Location = New System.Drawing.Point(481, 58)
        Me.btnHomePagePhotos.Name = "btnHomePagePhotos"
        Me.btnHomePagePhotos.Size = New System.Drawing.Size(24, 22)
        Me.btnHomePagePhotos.TabIndex = 12
        Me.btnHomePagePhotos.Text = "..."
        Me.btnHomePagePhotos.UseVisualStyleBackColor = True
        '
        'setHomePagePhotos
        '
        Me.setHomePagePhotos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.setHomePagePhotos.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setHomePagePhotos.Location = New System.Drawing.Point(114, 58)
        Me.setHomePagePhotos.Name = "setHomePagePhotos"
        Me.setHomePagePhotos.Size = New System.Drawing.Size(360, 23)
        Me.setHomePagePhotos.TabIndex = 11
        '
        'Label110
        '
        Me.Label110.AutoSize = True
        Me.Label110.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label110.Location = New System.Drawing.Point(4, 62)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(80, 15)
        Me.Label110.TabIndex = 10
        Me.Label110.Text = "&Photo source:"
        '
        'pnlSkin
        '
        Me.pnlSkin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlSkin.BackColor = System.Drawing.Color.White
        Me.pnlSkin.Controls.Add(Me.cmbBranding)
        Me.pnlSkin.Controls.Add(Me.lcmbBranding)
        Me.pnlSkin.Location = New System.Drawing.Point(11, 100)
        Me.pnlSkin.Name = "pnlSkin"
        Me.pnlSkin.Size = New System.Drawing.Size(511, 31)
        Me.pnlSkin.TabIndex = 58
        '
        'cmbBranding
        '
        Me.cmbBranding.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmbBranding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBranding.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.cmbBranding.FormattingEnabled = True
        Me.cmbBranding.Location = New System.Drawing.Point(113, 3)
        Me.cmbBranding.Name = "cmbBranding"
        Me.cmbBranding.Size = New System.Drawing.Size(391, 23)
        Me.cmbBranding.TabIndex = 5
        '
        'lcmbBranding
        '
        Me.lcmbBranding.AutoSize = True
        Me.lcmbBranding.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lcmbBranding.Location = New System.Drawing.Point(3, 6)
        Me.lcmbBranding.Name = "lcmbBranding"
        Me.lcmbBranding.Size = New System.Drawing.Size(82, 15)
        Me.lcmbBranding.TabIndex = 4
        Me.lcmbBranding.Text = "Main &window:"
        '
        'pnlInterface2
        '
        Me.pnlInterface2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlInterface2.Controls.Add(Me.TableLayoutPanel3)
        Me.pnlInterface2.Controls.Add(Me.Label75)
        Me.pnlInterface2.Controls.Add(Me.Label80)
        Me.pnlInterface2.Controls.Add(Me.setHotKeyHold)
        Me.pnlInterface2.Controls.Add(Me.setHotKeyHangup)
        Me.pnlInterface2.Controls.Add(Me.setHotKeyAnswer)
        Me.pnlInterface2.Controls.Add(Me.Label78)
        Me.pnlInterface2.Controls.Add(Me.setHotKeyDial)
        Me.pnlInterface2.Controls.Add(Me.Label77)
        Me.pnlInterface2.Controls.Add(Me.Label34)
        Me.pnlInterface2.Controls.Add(Me.Label35)
        Me.pnlInterface2.Controls.Add(Me.Label79)
        Me.pnlInterface2.Controls.Add(Me.Label81)
        Me.pnlInterface2.Location = New System.Drawing.Point(5, 305)
        Me.pnlInterface2.Name = "pnlInterface2"
        Me.pnlInterface2.Size = New System.Drawing.Size(518, 160)
        Me.pnlInterface2.TabIndex = 8
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel3.Controls.Add(Me.btnClearHistory, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnClearRecent, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnClearHints, 2, 0)
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(117, 122)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(396, 31)
        Me.TableLayoutPanel3.TabIndex = 66
        '
        'btnClearHistory
        '
        Me.btnClearHistory.AutoEllipsis = True
        Me.btnClearHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnClearHistory.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearHistory.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClearHistory.Location = New System.Drawing.Point(3, 3)
        Me.btnClearHistory.Name = "btnClearHistory"
        Me.btnClearHistory.Size = New System.Drawing.Size(126, 25)
        Me.btnClearHistory.TabIndex = 15
        Me.btnClearHistory.Text = "&Contact history"
        Me.btnClearHistory.UseVisualStyleBackColor = True
        '
        'btnClearRecent
        '
        Me.btnClearRecent.AutoEllipsis = True
        Me.btnClearRecent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnClearRecent.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearRecent.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClearRecent.Location = New System.Drawing.Point(135, 3)
        Me.btnClearRecent.Name = "btnClearRecent"
        Me.btnClearRecent.Size = New System.Drawing.Size(126, 25)
        Me.btnClearRecent.TabIndex = 16
        Me.btnClearRecent.Text = "R&ecent"
        Me.btnClearRecent.UseVisualStyleBackColor = True
        '
        'btnClearHints
        '
        Me.btnClearHints.AutoEllipsis = True
        Me.btnClearHints.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnClearHints.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearHints.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClearHints.Location = New System.Drawing.Point(267, 3)
        Me.btnClearHints.Name = "btnClearHints"
        Me.btnClearHints.Size = New System.Drawing.Size(126, 25)
        Me.btnClearHints.TabIndex = 17
        Me.btnClearHints.Text = "&Hints"
        Me.btnClearHints.UseVisualStyleBackColor = True
        '
        'Label75
        '
        Me.Label75.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Label75.BackColor = System.Drawing.Color.Silver
        Me.Label75.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label75.Location = New System.Drawing.Point(10, 0)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(503, 1)
        Me.Label75.TabIndex = 65
        '
        'Label80
        '
        Me.Label80.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label80.Location = New System.Drawing.Point(345, 13)
        Me.Label80.Name = "Label80"
        Me.Label80.Size = New System.Drawing.Size(68, 15)
        Me.Label80.TabIndex = 61
        Me.Label80.Text = "Hold:"
        Me.Label80.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label80.Visible = False
        '
        'setHotKeyHold
        '
        Me.setHotKeyHold.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setHotKeyHold.FormattingEnabled = True
        Me.setHotKeyHold.Location = New System.Drawing.Point(421, 8)
        Me.setHotKeyHold.Name = "setHotKeyHold"
        Me.setHotKeyHold.Size = New System.Drawing.Size(62, 23)
        Me.setHotKeyHold.TabIndex = 60
        Me.setHotKeyHold.Visible = False
        '
        'setHotKeyHangup
        '
        Me.setHotKeyHangup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setHotKeyHangup.FormattingEnabled = True
        Me.setHotKeyHangup.Location = New System.Drawing.Point(421, 41)
        Me.setHotKeyHangup.Name = "setHotKeyHangup"
        Me.setHotKeyHangup.Size = New System.Drawing.Size(70, 23)
        Me.setHotKeyHangup.TabIndex = 18
        '
        'setHotKeyAnswer
        '
        Me.setHotKeyAnswer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setHotKeyAnswer.FormattingEnabled = True
        Me.setHotKeyAnswer.Location = New System.Drawing.Point(269, 41)
        Me.setHotKeyAnswer.Name = "setHotKeyAnswer"
        Me.setHotKeyAnswer.Size = New System.Drawing.Size(70, 23)
        Me.setHotKeyAnswer.TabIndex = 16
        '
        'Label78
        '
        Me.Label78.AutoSize = True
        Me.Label78.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label78.Location = New System.Drawing.Point(9, 44)
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(60, 15)
        Me.Label78.TabIndex = 13
        Me.Label78.Text = "Make call:"
        '
        'setHotKeyDial
        '
        Me.setHotKeyDial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setHotKeyDial.FormattingEnabled = True
        Me.setHotKeyDial.Location = New System.Drawing.Point(119, 41)
        Me.setHotKeyDial.Name = "setHotKeyDial"
        Me.setHotKeyDial.Size = New System.Drawing.Size(70, 23)
        Me.setHotKeyDial.TabIndex = 14
        '
        'Label77
        '
        Me.Label77.AutoSize = True
        Me.Label77.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label77.Location = New System.Drawing.Point(9, 17)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(53, 15)
        Me.Label77.TabIndex = 51
        Me.Label77.Text = "Hot keys"
        '
        'Label34
        '
        Me.Label34.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Label34.BackColor = System.Drawing.Color.Silver
        Me.Label34.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label34.Location = New System.Drawing.Point(13, 86)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(498, 1)
        Me.Label34.TabIndex = 50
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label35.Location = New System.Drawing.Point(9, 98)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(198, 15)
        Me.Label35.TabIndex = 49
        Me.Label35.Text = "Clear the following cached histories:"
        '
        'Label79
        '
        Me.Label79.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label79.Location = New System.Drawing.Point(181, 44)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(86, 15)
        Me.Label79.TabIndex = 15
        Me.Label79.Text = "Answer:"
        Me.Label79.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label81
        '
        Me.Label81.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label81.Location = New System.Drawing.Point(333, 44)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(86, 15)
        Me.Label81.TabIndex = 17
        Me.Label81.Text = "Hangup:"
        Me.Label81.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbLanguage
        '
        Me.cmbLanguage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLanguage.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.cmbLanguage.FormattingEnabled = True
        Me.cmbLanguage.Location = New System.Drawing.Point(124, 76)
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.Size = New System.Drawing.Size(391, 23)
        Me.cmbLanguage.TabIndex = 3
        '
        'setSysStartup
        '
        Me.setSysStartup.AutoSize = True
        Me.setSysStartup.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setSysStartup.Location = New System.Drawing.Point(124, 49)
        Me.setSysStartup.Name = "setSysStartup"
        Me.setSysStartup.Size = New System.Drawing.Size(203, 19)
        Me.setSysStartup.TabIndex = 1
        Me.setSysStartup.Text = "S&tart automatically with Windows"
        Me.setSysStartup.UseVisualStyleBackColor = True
        '
        'lcmbLanguage
        '
        Me.lcmbLanguage.AutoSize = True
        Me.lcmbLanguage.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lcmbLanguage.Location = New System.Drawing.Point(14, 79)
        Me.lcmbLanguage.Name = "lcmbLanguage"
        Me.lcmbLanguage.Size = New System.Drawing.Size(62, 15)
        Me.lcmbLanguage.TabIndex = 2
        Me.lcmbLanguage.Text = "Language:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label13.Location = New System.Drawing.Point(14, 50)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(97, 15)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Application load:"
        '
        'pnlPreview
        '
        Me.pnlPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlPreview.Controls.Add(Me.Label17)
        Me.pnlPreview.Controls.Add(Me.setPreviewMsg)
        Me.pnlPreview.Controls.Add(Me.Label37)
        Me.pnlPreview.Controls.Add(Me.setPreviewCall)
        Me.pnlPreview.Location = New System.Drawing.Point(10, 140)
        Me.pnlPreview.Name = "pnlPreview"
        Me.pnlPreview.Size = New System.Drawing.Size(512, 61)
        Me.pnlPreview.TabIndex = 72
        '
        'Label17
        '
        Me.Label17.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Label17.BackColor = System.Drawing.Color.Silver
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label17.Location = New System.Drawing.Point(4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(498, 1)
        Me.Label17.TabIndex = 64
        '
        'setPreviewMsg
        '
        Me.setPreviewMsg.AutoSize = True
        Me.setPreviewMsg.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setPreviewMsg.Location = New System.Drawing.Point(114, 39)
        Me.setPreviewMsg.Name = "setPreviewMsg"
        Me.setPreviewMsg.Size = New System.Drawing.Size(230, 19)
        Me.setPreviewMsg.TabIndex = 7
        Me.setPreviewMsg.Text = "Show preview for &message notification"
        Me.setPreviewMsg.UseVisualStyleBackColor = True
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label37.Location = New System.Drawing.Point(4, 17)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(96, 15)
        Me.Label37.TabIndex = 63
        Me.Label37.Text = "Preview window:"
        '
        'setPreviewCall
        '
        Me.setPreviewCall.AutoSize = True
        Me.setPreviewCall.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setPreviewCall.Location = New System.Drawing.Point(114, 16)
        Me.setPreviewCall.Name = "setPreviewCall"
        Me.setPreviewCall.Size = New System.Drawing.Size(202, 19)
        Me.setPreviewCall.TabIndex = 6
        Me.setPreviewCall.Text = "Show &preview for call notification"
        Me.setPreviewCall.UseVisualStyleBackColor = True
        '
        'pnlDialing
        '
        Me.pnlDialing.AutoScroll = True
        Me.pnlDialing.Controls.Add(Me.setDialAdvanced)
        Me.pnlDialing.Controls.Add(Me.setDialFocus)
        Me.pnlDialing.Controls.Add(Me.setDialAppExport)
        Me.pnlDialing.Controls.Add(Me.Label1)
        Me.pnlDialing.Controls.Add(Me.setDialValidStart)
        Me.pnlDialing.Controls.Add(Me.Label2)
        Me.pnlDialing.Controls.Add(Me.setDialValidMax)
        Me.pnlDialing.Controls.Add(Me.Label3)
        Me.pnlDialing.Controls.Add(Me.setDialValidMin)
        Me.pnlDialing.Controls.Add(Me.Label22)
        Me.pnlDialing.Controls.Add(Me.Label23)
        Me.pnlDialing.Controls.Add(Me.Label21)
        Me.pnlDialing.Controls.Add(Me.setDialTapi)
        Me.pnlDialing.Controls.Add(Me.Label18)
        Me.pnlDialing.Controls.Add(Me.Label19)
        Me.pnlDialing.Controls.Add(Me.grdDialing)
        Me.pnlDialing.Controls.Add(Me.setDialWebLink)
        Me.pnlDialing.Controls.Add(Me.setDialApp)
        Me.pnlDialing.Controls.Add(Me.setDialAppImport)
        Me.pnlDialing.Controls.Add(Me.setDialAppEdit)
        Me.pnlDialing.Controls.Add(Me.setDialAppDelete)
        Me.pnlDialing.Controls.Add(Me.setDialAppAdd)
        Me.pnlDialing.Controls.Add(Me.setDialClipboard)
        Me.pnlDialing.Controls.Add(Me.btnDialHelper)
        Me.pnlDialing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDialing.Location = New System.Drawing.Point(0, 0)
        Me.pnlDialing.Name = "pnlDialing"
        Me.pnlDialing.Size = New System.Drawing.Size(528, 495)
        Me.pnlDialing.TabIndex = 7
        Me.pnlDialing.Visible = False
        '
        'setDialAdvanced
        '
        Me.setDialAdvanced.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.setDialAdvanced.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialAdvanced.Image = My.Resources.Resources.Rule16
        Me.setDialAdvanced.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setDialAdvanced.Location = New System.Drawing.Point(279, 456)
        Me.setDialAdvanced.Name = "setDialAdvanced"
        Me.setDialAdvanced.Size = New System.Drawing.Size(191, 24)
        Me.setDialAdvanced.TabIndex = 68
        Me.setDialAdvanced.Text = "Ad&vanced rules..."
        Me.setDialAdvanced.UseVisualStyleBackColor = True
        '
        'setDialFocus
        '
        Me.setDialFocus.AutoSize = True
        Me.setDialFocus.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDialFocus.Location = New System.Drawing.Point(46, 73)
        Me.setDialFocus.Name = "setDialFocus"
        Me.setDialFocus.Size = New System.Drawing.Size(96, 19)
        Me.setDialFocus.TabIndex = 50
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
    End Sub

End Class
