<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class editDeviceDA
    Inherits frmEdit

    'Form overrides dispose to clean up the component list.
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmbTenantId = New System.Windows.Forms.ComboBox()
        Me.lcmbTenant = New System.Windows.Forms.Label()
        Me.chkHide = New System.Windows.Forms.CheckBox()
        Me.txtDDI = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbDepartment = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtState = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtShortName = New System.Windows.Forms.TextBox()
        Me.chkUsePbxName = New System.Windows.Forms.CheckBox()
        Me.chkDontMonitor = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.cmbTenantId)
        Me.Panel1.Controls.Add(Me.lcmbTenant)
        Me.Panel1.Controls.Add(Me.chkHide)
        Me.Panel1.Controls.Add(Me.txtDDI)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.cmbDepartment)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label30)
        Me.Panel1.Controls.Add(Me.txtState)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.txtName)
        Me.Panel1.Controls.Add(Me.txtShortName)
        Me.Panel1.Controls.Add(Me.chkUsePbxName)
        Me.Panel1.Controls.Add(Me.chkDontMonitor)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Location = New System.Drawing.Point(8, 33)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(466, 268)
        Me.Panel1.TabIndex = 5
        '
        'cmbTenantId
        '
        Me.cmbTenantId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmbTenantId.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbTenantId.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbTenantId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTenantId.FormattingEnabled = true
        Me.cmbTenantId.Location = New System.Drawing.Point(122, 143)
        Me.cmbTenantId.Name = "cmbTenantId"
        Me.cmbTenantId.Size = New System.Drawing.Size(330, 21)
        Me.cmbTenantId.TabIndex = 44
        Me.cmbTenantId.Visible = false
        '
        'lcmbTenant
        '
        Me.lcmbTenant.AutoSize = true
        Me.lcmbTenant.Location = New System.Drawing.Point(20, 146)
        Me.lcmbTenant.Name = "lcmbTenant"
        Me.lcmbTenant.Size = New System.Drawing.Size(44, 13)
        Me.lcmbTenant.TabIndex = 43
        Me.lcmbTenant.Text = "&Tenant:"
        Me.lcmbTenant.Visible = false
        '
        'chkHide
        '
        Me.chkHide.AutoSize = true
        Me.chkHide.Checked = true
        Me.chkHide.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHide.Location = New System.Drawing.Point(23, 233)
        Me.chkHide.Name = "chkHide"
        Me.chkHide.Size = New System.Drawing.Size(79, 17)
        Me.chkHide.TabIndex = 41
        Me.chkHide.Text = "&Hide status"
        Me.chkHide.UseVisualStyleBackColor = true
        '
        'txtDDI
        '
        Me.txtDDI.Location = New System.Drawing.Point(122, 117)
        Me.txtDDI.Name = "txtDDI"
        Me.txtDDI.Size = New System.Drawing.Size(139, 20)
        Me.txtDDI.TabIndex = 39
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(20, 120)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "&DDI number:"
        '
        'Label4
        '
        Me.Label4.AutoSize = true
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label4.Location = New System.Drawing.Point(20, 189)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(50, 13)
        Me.Label4.TabIndex = 39
        Me.Label4.Text = "Options"
        '
        'cmbDepartment
        '
        Me.cmbDepartment.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbDepartment.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbDepartment.FormattingEnabled = true
        Me.cmbDepartment.Location = New System.Drawing.Point(122, 90)
        Me.cmbDepartment.Name = "cmbDepartment"
        Me.cmbDepartment.Size = New System.Drawing.Size(330, 21)
        Me.cmbDepartment.TabIndex = 37
        '
        'Label10
        '
        Me.Label10.AutoSize = true
        Me.Label10.Location = New System.Drawing.Point(20, 93)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 13)
        Me.Label10.TabIndex = 36
        Me.Label10.Text = "Depa&rtment:"
        '
        'Label30
        '
        Me.Label30.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Label30.Image = My.Resources.Resources.DeviceDA32
        Me.Label30.Location = New System.Drawing.Point(422, 13)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(32, 32)
        Me.Label30.TabIndex = 35
        '
        'txtState
        '
        Me.txtState.Enabled = false
        Me.txtState.Location = New System.Drawing.Point(122, 13)
        Me.txtState.Name = "txtState"
        Me.txtState.Size = New System.Drawing.Size(139, 20)
        Me.txtState.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.AutoSize = true
        Me.Label5.Location = New System.Drawing.Point(20, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "State:"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(122, 64)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(330, 20)
        Me.txtName.TabIndex = 3
        '
        'txtShortName
        '
        Me.txtShortName.Location = New System.Drawing.Point(122, 39)
        Me.txtShortName.Name = "txtShortName"
        Me.txtShortName.Size = New System.Drawing.Size(139, 20)
        Me.txtShortName.TabIndex = 1
        '
        'chkUsePbxName
        '
        Me.chkUsePbxName.AutoSize = true
        Me.chkUsePbxName.Checked = true
        Me.chkUsePbxName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUsePbxName.Location = New System.Drawing.Point(23, 210)
        Me.chkUsePbxName.Name = "chkUsePbxName"
        Me.chkUsePbxName.Size = New System.Drawing.Size(182, 17)
        Me.chkUsePbxName.TabIndex = 40
        Me.chkUsePbxName.Text = "Use &name from telephone system"
        Me.chkUsePbxName.UseVisualStyleBackColor = true
        '
        'chkDontMonitor
        '
        Me.chkDontMonitor.AutoSize = true
        Me.chkDontMonitor.Location = New System.Drawing.Point(243, 210)
        Me.chkDontMonitor.Name = "chkDontMonitor"
        Me.chkDontMonitor.Size = New System.Drawing.Size(95, 17)
        Me.chkDontMonitor.TabIndex = 42
        Me.chkDontMonitor.Text = "Do not &monitor"
        Me.chkDontMonitor.UseVisualStyleBackColor = true
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Location = New System.Drawing.Point(20, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "&Name:"
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(20, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "N&umber:"
        '
        'editDeviceDA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 422)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "editDeviceDA"
        Me.Text = "Agent"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(false)
        Me.Panel1.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtState As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents cmbDepartment As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents txtShortName As System.Windows.Forms.TextBox
    Public WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDDI As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkUsePbxName As System.Windows.Forms.CheckBox
    Friend WithEvents chkDontMonitor As System.Windows.Forms.CheckBox
    Friend WithEvents chkHide As System.Windows.Forms.CheckBox
    Friend WithEvents cmbTenantId As System.Windows.Forms.ComboBox
    Friend WithEvents lcmbTenant As System.Windows.Forms.Label
End Class
