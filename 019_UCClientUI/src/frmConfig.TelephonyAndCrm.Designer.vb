Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Me.btnCamera.Text = "..."
        Me.btnCamera.UseVisualStyleBackColor = True
        Me.btnCamera.Visible = False
        '
        'setCamera
        '
        Me.setCamera.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setCamera.Location = New System.Drawing.Point(154, 155)
        Me.setCamera.Name = "setCamera"
        Me.setCamera.ReadOnly = True
        Me.setCamera.Size = New System.Drawing.Size(323, 23)
        Me.setCamera.TabIndex = 62
        Me.setCamera.Visible = False
        '
        'Label94
        '
        Me.Label94.AutoSize = True
        Me.Label94.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label94.Location = New System.Drawing.Point(6, 161)
        Me.Label94.Name = "Label94"
        Me.Label94.Size = New System.Drawing.Size(51, 15)
        Me.Label94.TabIndex = 61
        Me.Label94.Text = "&Camera:"
        Me.Label94.Visible = False
        '
        'btnRinger
        '
        Me.btnRinger.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRinger.Location = New System.Drawing.Point(478, 98)
        Me.btnRinger.Name = "btnRinger"
        Me.btnRinger.Size = New System.Drawing.Size(25, 25)
        Me.btnRinger.TabIndex = 60
        Me.btnRinger.Text = "..."
        Me.btnRinger.UseVisualStyleBackColor = True
        '
        'btnSpeaker
        '
        Me.btnSpeaker.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSpeaker.Location = New System.Drawing.Point(478, 69)
        Me.btnSpeaker.Name = "btnSpeaker"
        Me.btnSpeaker.Size = New System.Drawing.Size(25, 25)
        Me.btnSpeaker.TabIndex = 57
        Me.btnSpeaker.Text = "..."
        Me.btnSpeaker.UseVisualStyleBackColor = True
        '
        'btnMicrophone
        '
        Me.btnMicrophone.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMicrophone.Location = New System.Drawing.Point(478, 40)
        Me.btnMicrophone.Name = "btnMicrophone"
        Me.btnMicrophone.Size = New System.Drawing.Size(25, 25)
        Me.btnMicrophone.TabIndex = 54
        Me.btnMicrophone.Text = "..."
        Me.btnMicrophone.UseVisualStyleBackColor = True
        '
        'setRinger
        '
        Me.setRinger.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setRinger.Location = New System.Drawing.Point(154, 99)
        Me.setRinger.Name = "setRinger"
        Me.setRinger.ReadOnly = True
        Me.setRinger.Size = New System.Drawing.Size(323, 23)
        Me.setRinger.TabIndex = 59
        '
        'setSpeaker
        '
        Me.setSpeaker.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setSpeaker.Location = New System.Drawing.Point(154, 70)
        Me.setSpeaker.Name = "setSpeaker"
        Me.setSpeaker.ReadOnly = True
        Me.setSpeaker.Size = New System.Drawing.Size(323, 23)
        Me.setSpeaker.TabIndex = 56
        '
        'setMicrophone
        '
        Me.setMicrophone.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setMicrophone.Location = New System.Drawing.Point(154, 41)
        Me.setMicrophone.Name = "setMicrophone"
        Me.setMicrophone.ReadOnly = True
        Me.setMicrophone.Size = New System.Drawing.Size(323, 23)
        Me.setMicrophone.TabIndex = 53
        '
        'Label93
        '
        Me.Label93.AutoSize = True
        Me.Label93.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label93.Location = New System.Drawing.Point(8, 44)
        Me.Label93.Name = "Label93"
        Me.Label93.Size = New System.Drawing.Size(75, 15)
        Me.Label93.TabIndex = 52
        Me.Label93.Text = "&Microphone:"
        '
        'Label91
        '
        Me.Label91.AutoSize = True
        Me.Label91.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label91.Location = New System.Drawing.Point(7, 76)
        Me.Label91.Name = "Label91"
        Me.Label91.Size = New System.Drawing.Size(53, 15)
        Me.Label91.TabIndex = 55
        Me.Label91.Text = "&Headset:"
        '
        'Label92
        '
        Me.Label92.AutoSize = True
        Me.Label92.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label92.Location = New System.Drawing.Point(6, 105)
        Me.Label92.Name = "Label92"
        Me.Label92.Size = New System.Drawing.Size(44, 15)
        Me.Label92.TabIndex = 58
        Me.Label92.Text = "&Ringer:"
        '
        'Label90
        '
        Me.Label90.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label90.Location = New System.Drawing.Point(8, 14)
        Me.Label90.Name = "Label90"
        Me.Label90.Size = New System.Drawing.Size(466, 30)
        Me.Label90.TabIndex = 53
        Me.Label90.Text = "Select the devices to use:"
        '
        'pnlTelephony
        '
        Me.pnlTelephony.AutoScroll = True
        Me.pnlTelephony.Controls.Add(Me.pnlUserMode)
        Me.pnlTelephony.Controls.Add(Me.pnlOperator)
        Me.pnlTelephony.Controls.Add(Me.pnlDevUC)
        Me.pnlTelephony.Controls.Add(Me.pnldevOther)
        Me.pnlTelephony.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTelephony.Location = New System.Drawing.Point(0, 0)
        Me.pnlTelephony.Name = "pnlTelephony"
        Me.pnlTelephony.Size = New System.Drawing.Size(528, 495)
        Me.pnlTelephony.TabIndex = 0
        Me.pnlTelephony.Visible = False
        '
        'pnlUserMode
        '
        Me.pnlUserMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlUserMode.BackColor = System.Drawing.Color.White
        Me.pnlUserMode.Controls.Add(Me.Label9)
        Me.pnlUserMode.Controls.Add(Me.Panel1)
        Me.pnlUserMode.Controls.Add(Me.Label20)
        Me.pnlUserMode.Location = New System.Drawing.Point(8, 274)
        Me.pnlUserMode.Name = "pnlUserMode"
        Me.pnlUserMode.Size = New System.Drawing.Size(511, 137)
        Me.pnlUserMode.TabIndex = 49
        '
        'Label9
        '
        Me.Label9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.BackColor = System.Drawing.Color.Silver
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label9.Location = New System.Drawing.Point(5, 4)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(506, 1)
        Me.Label9.TabIndex = 46
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.setDeviceMode2)
        Me.Panel1.Controls.Add(Me.setDeviceMode1)
        Me.Panel1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Panel1.Location = New System.Drawing.Point(82, 42)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(428, 83)
        Me.Panel1.TabIndex = 43
        '
        'setDeviceMode2
        '
        Me.setDeviceMode2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setDeviceMode2.AutoEllipsis = True
        Me.setDeviceMode2.Location = New System.Drawing.Point(25, 44)
        Me.setDeviceMode2.Name = "setDeviceMode2"
        Me.setDeviceMode2.Size = New System.Drawing.Size(400, 35)
        Me.setDeviceMode2.TabIndex = 42
        Me.setDeviceMode2.Text = "Everyone using this computer uses a different telephone or this is a &Terminal Se" & _
            "rvices/Citrix installation"
        Me.setDeviceMode2.UseVisualStyleBackColor = True
        '
        'setDeviceMode1
        '
        Me.setDeviceMode1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setDeviceMode1.AutoEllipsis = True
        Me.setDeviceMode1.Checked = True
        Me.setDeviceMode1.Location = New System.Drawing.Point(25, 2)
        Me.setDeviceMode1.Name = "setDeviceMode1"
        Me.setDeviceMode1.Size = New System.Drawing.Size(400, 38)
        Me.setDeviceMode1.TabIndex = 41
        Me.setDeviceMode1.TabStop = True
        Me.setDeviceMode1.Text = "Everyone who uses this &computer uses the same telephone"
        Me.setDeviceMode1.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label20.Location = New System.Drawing.Point(5, 18)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(324, 15)
        Me.Label20.TabIndex = 40
        Me.Label20.Text = "Select the description that best matches your method of use"
        '
        'pnlOperator
        '
        Me.pnlOperator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlOperator.BackColor = System.Drawing.Color.White
        Me.pnlOperator.Controls.Add(Me.setKbLayout)
        Me.pnlOperator.Controls.Add(Me.setKbActive)
        Me.pnlOperator.Controls.Add(Me.Label74)
        Me.pnlOperator.Controls.Add(Me.Label73)
        Me.pnlOperator.Controls.Add(Me.Label72)
        Me.pnlOperator.Controls.Add(Me.setRingingExts)
        Me.pnlOperator.Controls.Add(Me.Label66)
        Me.pnlOperator.Controls.Add(Me.Label64)
        Me.pnlOperator.Controls.Add(Me.Label65)
        Me.pnlOperator.Location = New System.Drawing.Point(8, 303)
        Me.pnlOperator.Name = "pnlOperator"
        Me.pnlOperator.Size = New System.Drawing.Size(511, 183)
        Me.pnlOperator.TabIndex = 50
        '
        'setKbLayout
        '
        Me.setKbLayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setKbLayout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setKbLayout.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setKbLayout.FormattingEnabled = True
        Me.setKbLayout.Location = New System.Drawing.Point(108, 67)
        Me.setKbLayout.Name = "setKbLayout"
        Me.setKbLayout.Size = New System.Drawing.Size(229, 23)
        Me.setKbLayout.TabIndex = 50
        Me.setKbLayout.Visible = False
        '
        'setKbActive
        '
        Me.setKbActive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setKbActive.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setKbActive.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setKbActive.FormattingEnabled = True
        Me.setKbActive.Location = New System.Drawing.Point(108, 41)
        Me.setKbActive.Name = "setKbActive"
        Me.setKbActive.Size = New System.Drawing.Size(229, 23)
        Me.setKbActive.TabIndex = 48
        '
        'Label74
        '
        Me.Label74.AutoSize = True
        Me.Label74.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label74.Location = New System.Drawing.Point(6, 70)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(46, 15)
        Me.Label74.TabIndex = 49
        Me.Label74.Text = "&Layout:"
        Me.Label74.Visible = False
        '
        'Label73
        '
        Me.Label73.AutoSize = True
        Me.Label73.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label73.Location = New System.Drawing.Point(6, 44)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(43, 15)
        Me.Label73.TabIndex = 47
        Me.Label73.Text = "&Active:"
        '
        'Label72
        '
        Me.Label72.AutoSize = True
        Me.Label72.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label72.Location = New System.Drawing.Point(6, 15)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(293, 15)
        Me.Label72.TabIndex = 49
        Me.Label72.Text = "Select the method of operation of the numeric keypad"
        '
        'setRingingExts
        '
        Me.setRingingExts.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setRingingExts.Location = New System.Drawing.Point(107, 140)
        Me.setRingingExts.Name = "setRingingExts"
        Me.setRingingExts.Size = New System.Drawing.Size(375, 23)
        Me.setRingingExts.TabIndex = 52
        '
        'Label66
        '
        Me.Label66.AutoSize = True
        Me.Label66.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label66.Location = New System.Drawing.Point(6, 143)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(65, 15)
        Me.Label66.TabIndex = 51
        Me.Label66.Text = "E&xtensions:"
        '
        'Label64
        '
        Me.Label64.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label64.BackColor = System.Drawing.Color.Silver
        Me.Label64.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label64.Location = New System.Drawing.Point(5, 4)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(506, 1)
        Me.Label64.TabIndex = 46
        '
        'Label65
        '
        Me.Label65.AutoSize = True
        Me.Label65.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label65.Location = New System.Drawing.Point(6, 111)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(451, 15)
        Me.Label65.TabIndex = 40
        Me.Label65.Text = "Enter any additional extensions to monitor for ringing calls, separated by commas" & _
            " (,)"
        '
        'pnlDevUC
        '
        Me.pnlDevUC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDevUC.Controls.Add(Me.pnlEmailDdi)
        Me.pnlDevUC.Controls.Add(Me.pnlPassword)
        Me.pnlDevUC.Controls.Add(Me.setSoftphone)
        Me.pnlDevUC.Controls.Add(Me.setDeviceAddress)
        Me.pnlDevUC.Controls.Add(Me.Label30)
        Me.pnlDevUC.Controls.Add(Me.setServerDetect)
        Me.pnlDevUC.Controls.Add(Me.setServer)
        Me.pnlDevUC.Controls.Add(Me.Label4)
        Me.pnlDevUC.Controls.Add(Me.Label5)
        Me.pnlDevUC.Controls.Add(Me.pnlLogin)
        Me.pnlDevUC.Location = New System.Drawing.Point(8, 9)
        Me.pnlDevUC.Name = "pnlDevUC"
        Me.pnlDevUC.Size = New System.Drawing.Size(511, 266)
        Me.pnlDevUC.TabIndex = 47
        '
        'pnlEmailDdi
        '
        Me.pnlEmailDdi.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlEmailDdi.Controls.Add(Me.setSurnameWarn)
        Me.pnlEmailDdi.Controls.Add(Me.Label125)
        Me.pnlEmailDdi.Controls.Add(Me.setSurname)
        Me.pnlEmailDdi.Controls.Add(Me.setForenameWarn)
        Me.pnlEmailDdi.Controls.Add(Me.Label115)
        Me.pnlEmailDdi.Controls.Add(Me.setForename)
        Me.pnlEmailDdi.Controls.Add(Me.setDdiWarn)
        Me.pnlEmailDdi.Controls.Add(Me.Label98)
        Me.pnlEmailDdi.Controls.Add(Me.setDdi)
        Me.pnlEmailDdi.Controls.Add(Me.setEmailWarn)
        Me.pnlEmailDdi.Controls.Add(Me.Label95)
        Me.pnlEmailDdi.Controls.Add(Me.Label96)
        Me.pnlEmailDdi.Controls.Add(Me.setEmail)
        Me.pnlEmailDdi.Location = New System.Drawing.Point(0, 116)
        Me.pnlEmailDdi.Name = "pnlEmailDdi"
        Me.pnlEmailDdi.Size = New System.Drawing.Size(511, 115)
        Me.pnlEmailDdi.TabIndex = 47
        Me.pnlEmailDdi.Visible = False
        '
        'setSurnameWarn
        '
        Me.setSurnameWarn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setSurnameWarn.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setSurnameWarn.Image = My.Resources.Resources.Cross16
        Me.setSurnameWarn.Location = New System.Drawing.Point(485, 41)
        Me.setSurnameWarn.Name = "setSurnameWarn"
        Me.setSurnameWarn.Size = New System.Drawing.Size(16, 16)
        Me.setSurnameWarn.TabIndex = 55
        '
        'Label125
        '
        Me.Label125.AutoSize = True
        Me.Label125.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label125.Location = New System.Drawing.Point(6, 41)
        Me.Label125.Name = "Label125"
        Me.Label125.Size = New System.Drawing.Size(57, 15)
        Me.Label125.TabIndex = 16
        Me.Label125.Text = "Sur&name:"
        '
        'setSurname
        '
        Me.setSurname.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setSurname.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.setSurname.Location = New System.Drawing.Point(107, 38)
        Me.setSurname.Name = "setSurname"
        Me.setSurname.Size = New System.Drawing.Size(395, 22)
        Me.setSurname.TabIndex = 17
        '
        'setForenameWarn
        '
        Me.setForenameWarn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setForenameWarn.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setForenameWarn.Image = My.Resources.Resources.Cross16
        Me.setForenameWarn.Location = New System.Drawing.Point(485, 15)
        Me.setForenameWarn.Name = "setForenameWarn"
        Me.setForenameWarn.Size = New System.Drawing.Size(16, 16)
        Me.setForenameWarn.TabIndex = 52
        '
        'Label115
        '
        Me.Label115.AutoSize = True
        Me.Label115.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label115.Location = New System.Drawing.Point(6, 15)
        Me.Label115.Name = "Label115"
        Me.Label115.Size = New System.Drawing.Size(76, 15)
        Me.Label115.TabIndex = 14
        Me.Label115.Text = "&Forename(s):"
        '
        'setForename
        '
        Me.setForename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setForename.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.setForename.Location = New System.Drawing.Point(107, 12)
        Me.setForename.Name = "setForename"
        Me.setForename.Size = New System.Drawing.Size(395, 22)
        Me.setForename.TabIndex = 15
        '
        'setDdiWarn
        '
        Me.setDdiWarn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setDdiWarn.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDdiWarn.Image = My.Resources.Resources.Cross16
        Me.setDdiWarn.Location = New System.Drawing.Point(485, 93)
        Me.setDdiWarn.Name = "setDdiWarn"
        Me.setDdiWarn.Size = New System.Drawing.Size(16, 16)
        Me.setDdiWarn.TabIndex = 49
        '
        'Label98
        '
        Me.Label98.AutoSize = True
        Me.Label98.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label98.Location = New System.Drawing.Point(6, 93)
        Me.Label98.Name = "Label98"
        Me.Label98.Size = New System.Drawing.Size(29, 15)
        Me.Label98.TabIndex = 20
        Me.Label98.Text = "&Phone:"
        '
        'setDdi
        '
        Me.setDdi.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setDdi.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.setDdi.Location = New System.Drawing.Point(107, 90)
        Me.setDdi.Name = "setDdi"
        Me.setDdi.Size = New System.Drawing.Size(395, 22)
        Me.setDdi.TabIndex = 21
        '
        'setEmailWarn
        '
        Me.setEmailWarn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setEmailWarn.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setEmailWarn.Image = My.Resources.Resources.Cross16
        Me.setEmailWarn.Location = New System.Drawing.Point(485, 67)
        Me.setEmailWarn.Name = "setEmailWarn"
        Me.setEmailWarn.Size = New System.Drawing.Size(16, 16)
        Me.setEmailWarn.TabIndex = 46
        '
        'Label95
        '
        Me.Label95.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label95.BackColor = System.Drawing.Color.Silver
        Me.Label95.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label95.Location = New System.Drawing.Point(6, 4)
        Me.Label95.Name = "Label95"
        Me.Label95.Size = New System.Drawing.Size(501, 1)
        Me.Label95.TabIndex = 45
        '
        'Label96
        '
        Me.Label96.AutoSize = True
        Me.Label96.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label96.Location = New System.Drawing.Point(6, 67)
        Me.Label96.Name = "Label96"
        Me.Label96.Size = New System.Drawing.Size(39, 15)
        Me.Label96.TabIndex = 18
        Me.Label96.Text = "&Email:"
        '
        'setEmail
        '
        Me.setEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.setEmail.Location = New System.Drawing.Point(107, 64)
        Me.setEmail.Name = "setEmail"
        Me.setEmail.Size = New System.Drawing.Size(395, 22)
        Me.setEmail.TabIndex = 19
        '
        'pnlPassword
        '
        Me.pnlPassword.Controls.Add(Me.setDeviceUser)
        Me.pnlPassword.Controls.Add(Me.Label126)
        Me.pnlPassword.Controls.Add(Me.setDevicePassword)
        Me.pnlPassword.Controls.Add(Me.Label86)
        Me.pnlPassword.Location = New System.Drawing.Point(3, 94)
        Me.pnlPassword.Name = "pnlPassword"
        Me.pnlPassword.Size = New System.Drawing.Size(499, 30)
        Me.pnlPassword.TabIndex = 12
        Me.pnlPassword.Visible = False
        '
        'setDeviceUser
        '
        Me.setDeviceUser.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDeviceUser.Location = New System.Drawing.Point(104, 4)
        Me.setDeviceUser.Name = "setDeviceUser"
        Me.setDeviceUser.Size = New System.Drawing.Size(128, 23)
        Me.setDeviceUser.TabIndex = 13
        '
        'Label126
        '
        Me.Label126.AutoSize = True
        Me.Label126.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label126.Location = New System.Drawing.Point(3, 7)
        Me.Label126.Name = "Label126"
        Me.Label126.Size = New System.Drawing.Size(33, 15)
        Me.Label126.TabIndex = 12
        Me.Label126.Text = "&User:"
        '
        'setDevicePassword
        '
        Me.setDevicePassword.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDevicePassword.Location = New System.Drawing.Point(343, 4)
        Me.setDevicePassword.Name = "setDevicePassword"
        Me.setDevicePassword.Size = New System.Drawing.Size(128, 23)
        Me.setDevicePassword.TabIndex = 15
        Me.setDevicePassword.UseSystemPasswordChar = True
        '
        'Label86
        '
        Me.Label86.AutoSize = True
        Me.Label86.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label86.Location = New System.Drawing.Point(242, 7)
        Me.Label86.Name = "Label86"
        Me.Label86.Size = New System.Drawing.Size(60, 15)
        Me.Label86.TabIndex = 14
        Me.Label86.Text = "&Password:"
        '
        'setSoftphone
        '
        Me.setSoftphone.AutoSize = True
        Me.setSoftphone.Location = New System.Drawing.Point(248, 74)
        Me.setSoftphone.Name = "setSoftphone"
        Me.setSoftphone.Size = New System.Drawing.Size(102, 19)
        Me.setSoftphone.TabIndex = 11
        Me.setSoftphone.Text = "Use so&ftphone"
        Me.setSoftphone.UseVisualStyleBackColor = True
        Me.setSoftphone.Visible = False
        '
        'setDeviceAddress
        '
        Me.setDeviceAddress.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setDeviceAddress.Location = New System.Drawing.Point(107, 71)
        Me.setDeviceAddress.Name = "setDeviceAddress"
        Me.setDeviceAddress.Size = New System.Drawing.Size(128, 23)
        Me.setDeviceAddress.TabIndex = 10
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label30.Location = New System.Drawing.Point(6, 74)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(60, 15)
        Me.Label30.TabIndex = 9
        Me.Label30.Text = "E&xtension:"
        '
        'setServerDetect
        '
        Me.setServerDetect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setServerDetect.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setServerDetect.Image = My.Resources.Resources.Search16
        Me.setServerDetect.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setServerDetect.Location = New System.Drawing.Point(414, 12)
        Me.setServerDetect.Name = "setServerDetect"
        Me.setServerDetect.Size = New System.Drawing.Size(97, 25)
        Me.setServerDetect.TabIndex = 2
        Me.setServerDetect.Text = "&Detect"
        Me.setServerDetect.UseVisualStyleBackColor = True
        '
        'setServer
        '
        Me.setServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setServer.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setServer.Location = New System.Drawing.Point(107, 13)
        Me.setServer.Name = "setServer"
        Me.setServer.Size = New System.Drawing.Size(301, 23)
        Me.setServer.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label4.Location = New System.Drawing.Point(104, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(401, 29)
        Me.Label4.TabIndex = 27
        Me.Label4.Text = "Enter the machine name or IP address"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label5.Location = New System.Drawing.Point(6, 18)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(42, 15)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Ser&ver:"
        '
        'pnlLogin
        '
        Me.pnlLogin.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlLogin.Controls.Add(Me.Panel2)
        Me.pnlLogin.Controls.Add(Me.Label8)
        Me.pnlLogin.Controls.Add(Me.Label11)
        Me.pnlLogin.Location = New System.Drawing.Point(0, 123)
        Me.pnlLogin.Name = "pnlLogin"
        Me.pnlLogin.Size = New System.Drawing.Size(511, 141)
        Me.pnlLogin.TabIndex = 46
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.setUserMode3)
        Me.Panel2.Controls.Add(Me.setUserMode2)
        Me.Panel2.Controls.Add(Me.TableLayoutPanel1)
        Me.Panel2.Controls.Add(Me.setUserMode1)
        Me.Panel2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Panel2.Location = New System.Drawing.Point(83, 13)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(427, 127)
        Me.Panel2.TabIndex = 44
        '
        'setUserMode3
        '
        Me.setUserMode3.AutoSize = True
        Me.setUserMode3.Location = New System.Drawing.Point(24, 103)
        Me.setUserMode3.Name = "setUserMode3"
        Me.setUserMode3.Size = New System.Drawing.Size(91, 19)
        Me.setUserMode3.TabIndex = 39
        Me.setUserMode3.Text = "Do &not login"
        Me.setUserMode3.UseVisualStyleBackColor = True
        '
        'setUserMode2
        '
        Me.setUserMode2.AutoSize = True
        Me.setUserMode2.Location = New System.Drawing.Point(24, 24)
        Me.setUserMode2.Name = "setUserMode2"
        Me.setUserMode2.Size = New System.Drawing.Size(204, 19)
        Me.setUserMode2.TabIndex = 33
        Me.setUserMode2.Text = "Specified &username and password"
        Me.setUserMode2.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 113.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label10, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.setUserPassword, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.setUserName, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(37, 46)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(363, 50)
        Me.TableLayoutPanel1.TabIndex = 40
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label10.Location = New System.Drawing.Point(3, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(107, 25)
        Me.Label10.TabIndex = 35
        Me.Label10.Text = "&Username:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'setUserPassword
        '
        Me.setUserPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setUserPassword.Enabled = False
        Me.setUserPassword.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.setUserPassword.Location = New System.Drawing.Point(116, 28)
        Me.setUserPassword.Name = "setUserPassword"
        Me.setUserPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.setUserPassword.Size = New System.Drawing.Size(244, 22)
        Me.setUserPassword.TabIndex = 38
        Me.setUserPassword.UseSystemPasswordChar = True
        '
        'setUserName
        '
        Me.setUserName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setUserName.Enabled = False
        Me.setUserName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.setUserName.Location = New System.Drawing.Point(116, 3)
        Me.setUserName.Name = "setUserName"
        Me.setUserName.Size = New System.Drawing.Size(244, 22)
        Me.setUserName.TabIndex = 36
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Location = New System.Drawing.Point(3, 25)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(107, 25)
        Me.Label7.TabIndex = 37
        Me.Label7.Text = "&Password:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'setUserMode1
        '
        Me.setUserMode1.AutoSize = True
        Me.setUserMode1.Checked = True
        Me.setUserMode1.Location = New System.Drawing.Point(24, 1)
        Me.setUserMode1.Name = "setUserMode1"
        Me.setUserMode1.Size = New System.Drawing.Size(104, 19)
        Me.setUserMode1.TabIndex = 32
        Me.setUserMode1.TabStop = True
        Me.setUserMode1.Text = "&Windows login"
        Me.setUserMode1.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.BackColor = System.Drawing.Color.Silver
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label8.Location = New System.Drawing.Point(6, 4)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(501, 1)
        Me.Label8.TabIndex = 45
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label11.Location = New System.Drawing.Point(6, 21)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(40, 15)
        Me.Label11.TabIndex = 31
        Me.Label11.Text = "Login:"
        '
        'pnldevOther
        '
        Me.pnldevOther.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnldevOther.BackColor = System.Drawing.Color.White
        Me.pnldevOther.Location = New System.Drawing.Point(8, 16)
        Me.pnldevOther.Name = "pnldevOther"
        Me.pnldevOther.Size = New System.Drawing.Size(511, 250)
        Me.pnldevOther.TabIndex = 48
        Me.pnldevOther.Visible = False
        '
        'pnlCRM
        '
        Me.pnlCRM.AutoScroll = True
        Me.pnlCRM.Controls.Add(Me.pnlCRMMode)
        Me.pnlCRM.Controls.Add(Me.setAppName)
        Me.pnlCRM.Controls.Add(Me.Label28)
        Me.pnlCRM.Controls.Add(Me.pnlCRMOptions)
        Me.pnlCRM.Controls.Add(Me.pnlCRMTest)
        Me.pnlCRM.Controls.Add(Me.Label27)
        Me.pnlCRM.Controls.Add(Me.setAppEnable)
        Me.pnlCRM.Controls.Add(Me.Label107)
        Me.pnlCRM.Controls.Add(Me.setAppType)
        Me.pnlCRM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCRM.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.pnlCRM.Location = New System.Drawing.Point(0, 0)
        Me.pnlCRM.Name = "pnlCRM"
        Me.pnlCRM.Size = New System.Drawing.Size(528, 495)
        Me.pnlCRM.TabIndex = 5
        Me.pnlCRM.Visible = False
        '
        'pnlCRMMode
        '
        Me.pnlCRMMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCRMMode.Controls.Add(Me.Label85)
        Me.pnlCRMMode.Controls.Add(Me.Label84)
        Me.pnlCRMMode.Controls.Add(Me.setAppFrequency)
        Me.pnlCRMMode.Controls.Add(Me.Label83)
        Me.pnlCRMMode.Controls.Add(Me.setAppCache)
        Me.pnlCRMMode.Controls.Add(Me.Label39)
        Me.pnlCRMMode.Controls.Add(Me.Label82)
        Me.pnlCRMMode.Location = New System.Drawing.Point(8, 171)
        Me.pnlCRMMode.Name = "pnlCRMMode"
        Me.pnlCRMMode.Size = New System.Drawing.Size(509, 82)
        Me.pnlCRMMode.TabIndex = 58
        '
        'Label85
        '
        Me.Label85.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label85.BackColor = System.Drawing.Color.Silver
        Me.Label85.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label85.Location = New System.Drawing.Point(3, 1)
        Me.Label85.Name = "Label85"
        Me.Label85.Size = New System.Drawing.Size(507, 1)
        Me.Label85.TabIndex = 60
        '
        'Label84
        '
        Me.Label84.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label84.Location = New System.Drawing.Point(133, 49)
        Me.Label84.Name = "Label84"
        Me.Label84.Size = New System.Drawing.Size(130, 15)
        Me.Label84.TabIndex = 43
        Me.Label84.Text = "&Frequency:"
        Me.Label84.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'setAppFrequency
        '
        Me.setAppFrequency.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setAppFrequency.Location = New System.Drawing.Point(302, 46)
        Me.setAppFrequency.Name = "setAppFrequency"
        Me.setAppFrequency.Size = New System.Drawing.Size(60, 23)
        Me.setAppFrequency.TabIndex = 44
        '
        'Label83
        '
        Me.Label83.AutoSize = True
        Me.Label83.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label83.Location = New System.Drawing.Point(366, 49)
        Me.Label83.Name = "Label83"
        Me.Label83.Size = New System.Drawing.Size(50, 15)
        Me.Label83.TabIndex = 59
        Me.Label83.Text = "minutes"
        '
        'setAppCache
        '
        Me.setAppCache.AutoSize = True
        Me.setAppCache.Location = New System.Drawing.Point(109, 48)
        Me.setAppCache.Name = "setAppCache"
        Me.setAppCache.Size = New System.Drawing.Size(15, 14)
        Me.setAppCache.TabIndex = 42
        Me.setAppCache.UseVisualStyleBackColor = True
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(6, 5)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(118, 20)
        Me.Label39.TabIndex = 56
        Me.Label39.Text = "Data connection"
        '
        'Label82
        '
        Me.Label82.AutoSize = True
        Me.Label82.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label82.Location = New System.Drawing.Point(7, 49)
        Me.Label82.Name = "Label82"
        Me.Label82.Size = New System.Drawing.Size(43, 15)
        Me.Label82.TabIndex = 41
        Me.Label82.Text = "&Cache:"
        '
        'setAppName
        '
        Me.setAppName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setAppName.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setAppName.Location = New System.Drawing.Point(115, 81)
        Me.setAppName.Name = "setAppName"
        Me.setAppName.Size = New System.Drawing.Size(390, 23)
        Me.setAppName.TabIndex = 59
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label28.Location = New System.Drawing.Point(14, 84)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(42, 15)
        Me.Label28.TabIndex = 58
        Me.Label28.Text = "&Name:"
        '
        'pnlCRMOptions
        '
        Me.pnlCRMOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCRMOptions.Location = New System.Drawing.Point(8, 124)
        Me.pnlCRMOptions.Name = "pnlCRMOptions"
        Me.pnlCRMOptions.Size = New System.Drawing.Size(509, 39)
        Me.pnlCRMOptions.TabIndex = 57
        '
        'pnlCRMTest
        '
        Me.pnlCRMTest.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCRMTest.Controls.Add(Me.setAppTestResult)
        Me.pnlCRMTest.Controls.Add(Me.Label106)
        Me.pnlCRMTest.Controls.Add(Me.Label25)
        Me.pnlCRMTest.Controls.Add(Me.setAppTestShow)
        Me.pnlCRMTest.Controls.Add(Me.Label26)
        Me.pnlCRMTest.Controls.Add(Me.Label109)
        Me.pnlCRMTest.Controls.Add(Me.setAppTestSearch)
        Me.pnlCRMTest.Controls.Add(Me.setAppTestTel)
        Me.pnlCRMTest.Controls.Add(Me.Label112)
        Me.pnlCRMTest.Location = New System.Drawing.Point(7, 263)
        Me.pnlCRMTest.Name = "pnlCRMTest"
        Me.pnlCRMTest.Size = New System.Drawing.Size(510, 184)
        Me.pnlCRMTest.TabIndex = 56
        '
        'setAppTestResult
        '
        Me.setAppTestResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setAppTestResult.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setAppTestResult.Location = New System.Drawing.Point(108, 75)
        Me.setAppTestResult.Multiline = True
        Me.setAppTestResult.Name = "setAppTestResult"
        Me.setAppTestResult.ReadOnly = True
        Me.setAppTestResult.Size = New System.Drawing.Size(390, 74)
        Me.setAppTestResult.TabIndex = 51
        '
        'Label106
        '
        Me.Label106.AutoSize = True
        Me.Label106.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label106.Location = New System.Drawing.Point(7, 78)
        Me.Label106.Name = "Label106"
        Me.Label106.Size = New System.Drawing.Size(42, 15)
        Me.Label106.TabIndex = 50
        Me.Label106.Text = "&Result:"
        '
        'Label25
        '
        Me.Label25.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label25.BackColor = System.Drawing.Color.Silver
        Me.Label25.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label25.Location = New System.Drawing.Point(3, 1)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(507, 1)
        Me.Label25.TabIndex = 54
        '
        'setAppTestShow
        '
        Me.setAppTestShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.setAppTestShow.Enabled = False
        Me.setAppTestShow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.setAppTestShow.Location = New System.Drawing.Point(108, 154)
        Me.setAppTestShow.Name = "setAppTestShow"
        Me.setAppTestShow.Size = New System.Drawing.Size(149, 24)
        Me.setAppTestShow.TabIndex = 49
        Me.setAppTestShow.Text = "Show &contact"
        Me.setAppTestShow.UseVisualStyleBackColor = True
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(6, 5)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(110, 20)
        Me.Label26.TabIndex = 53
        Me.Label26.Text = "Integration test"
        '
        'Label109
        '
        Me.Label109.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label109.AutoSize = True
        Me.Label109.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label109.Location = New System.Drawing.Point(6, 160)
        Me.Label109.Name = "Label109"
        Me.Label109.Size = New System.Drawing.Size(50, 15)
        Me.Label109.TabIndex = 47
        Me.Label109.Text = "Actions:"
        '
        'setAppTestSearch
        '
        Me.setAppTestSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setAppTestSearch.Enabled = False
        Me.setAppTestSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setAppTestSearch.Location = New System.Drawing.Point(425, 44)
        Me.setAppTestSearch.Name = "setAppTestSearch"
        Me.setAppTestSearch.Size = New System.Drawing.Size(73, 25)
        Me.setAppTestSearch.TabIndex = 48
        Me.setAppTestSearch.Text = "Searc&h"
        Me.setAppTestSearch.UseVisualStyleBackColor = True
        '
        'setAppTestTel
        '
        Me.setAppTestTel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setAppTestTel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.setAppTestTel.Location = New System.Drawing.Point(108, 46)
        Me.setAppTestTel.Name = "setAppTestTel"
        Me.setAppTestTel.Size = New System.Drawing.Size(311, 23)
        Me.setAppTestTel.TabIndex = 46
        '
        'Label112
        '
        Me.Label112.AutoSize = True
        Me.Label112.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label112.Location = New System.Drawing.Point(7, 49)
        Me.Label112.Name = "Label112"
        Me.Label112.Size = New System.Drawing.Size(65, 15)
        Me.Label112.TabIndex = 45
        Me.Label112.Text = "Teleph&one:"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(14, 20)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(238, 15)
        Me.Label27.TabIndex = 55
        Me.Label27.Text = "Select the type of application to integrate to"
        '
        'setAppEnable
        '
        Me.setAppEnable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setAppEnable.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.setAppEnable.Location = New System.Drawing.Point(420, 52)
        Me.setAppEnable.Name = "setAppEnable"
        Me.setAppEnable.Size = New System.Drawing.Size(85, 25)
        Me.setAppEnable.TabIndex = 36
        Me.setAppEnable.Text = "S&et"
        Me.setAppEnable.UseVisualStyleBackColor = True
        '
        'Label107
        '
        Me.Label107.AutoSize = True
        Me.Label107.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label107.Location = New System.Drawing.Point(14, 57)
        Me.Label107.Name = "Label107"
        Me.Label107.Size = New System.Drawing.Size(35, 15)
        Me.Label107.TabIndex = 33
        Me.Label107.Text = "&Type:"
        '
        'setAppType
        '
        Me.setAppType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.setAppType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.setAppType.Enabled = False
        Me.setAppType.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.setAppType.FormattingEnabled = True
        Me.setAppType.Location = New System.Drawing.Point(115, 53)
        Me.setAppType.Name = "setAppType"
        Me.setAppType.Size = New System.Drawing.Size(299, 23)
        Me.setAppType.Sorted = True
        Me.setAppType.TabIndex = 35
        '
        'pnlVersions
        '
        Me.pnlVersions.Controls.Add(Me.btnNotice)
        Me.pnlVersions.Controls.Add(Me.PrivacyUrl)
        Me.pnlVersions.Controls.Add(Me.btnEula)
        Me.pnlVersions.Controls.Add(Me.Panel5)
        Me.pnlVersions.Controls.Add(Me.Label16)
        Me.pnlVersions.Controls.Add(Me.verCopy)
        Me.pnlVersions.Controls.Add(Me.verGrid)
        Me.pnlVersions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlVersions.Location = New System.Drawing.Point(0, 0)
        Me.pnlVersions.Name = "pnlVersions"
        Me.pnlVersions.Size = New System.Drawing.Size(528, 495)
        Me.pnlVersions.TabIndex = 4
        Me.pnlVersions.Visible = False
        '
        'btnNotice
        '
        Me.btnNotice.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNotice.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnNotice.Image = My.Resources.Resources.Versions16
        Me.btnNotice.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNotice.Location = New System.Drawing.Point(20, 454)
        Me.btnNotice.Name = "btnNotice"
        Me.btnNotice.Size = New System.Drawing.Size(106, 25)
        Me.btnNotice.TabIndex = 65
        Me.btnNotice.Text = "&Notices"
        Me.btnNotice.UseVisualStyleBackColor = True
        '
        'PrivacyUrl
        '
        Me.PrivacyUrl.ActiveLinkColor = System.Drawing.Color.Blue
        Me.PrivacyUrl.AutoSize = True
        Me.PrivacyUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrivacyUrl.LinkColor = System.Drawing.Color.Blue
        Me.PrivacyUrl.Location = New System.Drawing.Point(24, 458)
        Me.PrivacyUrl.Name = "PrivacyUrl"
        Me.PrivacyUrl.Size = New System.Drawing.Size(79, 15)
        Me.PrivacyUrl.TabIndex = 66
        Me.PrivacyUrl.TabStop = True
        Me.PrivacyUrl.Text = "Privacy policy"
        Me.PrivacyUrl.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'btnEula
        '
        Me.btnEula.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEula.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnEula.Image = My.Resources.Resources.License16
        Me.btnEula.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEula.Location = New System.Drawing.Point(133, 454)
        Me.btnEula.Name = "btnEula"
        Me.btnEula.Size = New System.Drawing.Size(220, 25)
        Me.btnEula.TabIndex = 65
        Me.btnEula.Text = "&End User License Agreement (EULA)"
        Me.btnEula.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEula.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.Label111)
        Me.Panel5.Controls.Add(Me.lSubversion)
        Me.Panel5.Controls.Add(Me.lUpdate)
        Me.Panel5.Controls.Add(Me.btnVerUpdate)
        Me.Panel5.Controls.Add(Me.verUrl)
        Me.Panel5.Controls.Add(Me.lCopyright)
    End Sub
End Class
