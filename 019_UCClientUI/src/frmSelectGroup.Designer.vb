<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectGroup
    Inherits System.Windows.Forms.Form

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
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectGroup))
        Me.btnGroupDelete = New System.Windows.Forms.Button()
        Me.btnGroupAdd = New System.Windows.Forms.Button()
        Me.btnGroupEdit = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.cmbGroup = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OK = New System.Windows.Forms.Button()
        Me.colDepartment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGroup = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDirection = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAvailability = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDndState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMessage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colContactState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colForwardState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Grid = New System.Windows.Forms.DataGridView()
        Me.colPicture = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colCurrentTel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnMemberAdd = New System.Windows.Forms.Button()
        Me.btnMemberEdit = New System.Windows.Forms.Button()
        Me.btnMemberDelete = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnGroupDelete
        '
        Me.btnGroupDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGroupDelete.Image = Global.UCClientUI.My.Resources.Resources.Delete16
        Me.btnGroupDelete.Location = New System.Drawing.Point(390, 47)
        Me.btnGroupDelete.Name = "btnGroupDelete"
        Me.btnGroupDelete.Size = New System.Drawing.Size(87, 25)
        Me.btnGroupDelete.TabIndex = 12
        Me.btnGroupDelete.Text = "De&lete"
        Me.btnGroupDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnGroupDelete.UseVisualStyleBackColor = True
        '
        'btnGroupAdd
        '
        Me.btnGroupAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGroupAdd.Image = Global.UCClientUI.My.Resources.Resources.Add16
        Me.btnGroupAdd.Location = New System.Drawing.Point(201, 47)
        Me.btnGroupAdd.Name = "btnGroupAdd"
        Me.btnGroupAdd.Size = New System.Drawing.Size(87, 25)
        Me.btnGroupAdd.TabIndex = 10
        Me.btnGroupAdd.Text = "&Add"
        Me.btnGroupAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnGroupAdd.UseVisualStyleBackColor = True
        '
        'btnGroupEdit
        '
        Me.btnGroupEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGroupEdit.Image = Global.UCClientUI.My.Resources.Resources.Edit16
        Me.btnGroupEdit.Location = New System.Drawing.Point(295, 47)
        Me.btnGroupEdit.Name = "btnGroupEdit"
        Me.btnGroupEdit.Size = New System.Drawing.Size(87, 25)
        Me.btnGroupEdit.TabIndex = 11
        Me.btnGroupEdit.Text = "&Edit"
        Me.btnGroupEdit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnGroupEdit.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Cancel)
        Me.Panel1.Controls.Add(Me.btnGroupAdd)
        Me.Panel1.Controls.Add(Me.cmbGroup)
        Me.Panel1.Controls.Add(Me.btnGroupEdit)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.btnGroupDelete)
        Me.Panel1.Controls.Add(Me.OK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(603, 87)
        Me.Panel1.TabIndex = 26
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Gray
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label4.Location = New System.Drawing.Point(0, 86)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(603, 1)
        Me.Label4.TabIndex = 15
        '
        'Cancel
        '
        Me.Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(502, 47)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(87, 25)
        Me.Cancel.TabIndex = 28
        Me.Cancel.Text = "Cancel"
        Me.Cancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'cmbGroup
        '
        Me.cmbGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGroup.FormattingEnabled = True
        Me.cmbGroup.Location = New System.Drawing.Point(83, 16)
        Me.cmbGroup.Name = "cmbGroup"
        Me.cmbGroup.Size = New System.Drawing.Size(393, 23)
        Me.cmbGroup.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 15)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "&Name:"
        '
        'OK
        '
        Me.OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK.Location = New System.Drawing.Point(502, 14)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(87, 25)
        Me.OK.TabIndex = 27
        Me.OK.Text = "OK"
        Me.OK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.OK.UseVisualStyleBackColor = True
        '
        'colDepartment
        '
        Me.colDepartment.DataPropertyName = "Department"
        Me.colDepartment.HeaderText = "Department"
        Me.colDepartment.Name = "colDepartment"
        Me.colDepartment.ReadOnly = True
        Me.colDepartment.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colDepartment.Width = 80
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.DataGridViewTextBoxColumn1.Width = 110
        '
        'colGroup
        '
        Me.colGroup.HeaderText = "Group"
        Me.colGroup.Name = "colGroup"
        Me.colGroup.ReadOnly = True
        Me.colGroup.Visible = False
        '
        'colDirection
        '
        Me.colDirection.DataPropertyName = "DirectionState"
        Me.colDirection.HeaderText = "Direction"
        Me.colDirection.Name = "colDirection"
        Me.colDirection.ReadOnly = True
        Me.colDirection.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colDirection.Width = 60
        '
        'colAvailability
        '
        Me.colAvailability.DataPropertyName = "Availability"
        Me.colAvailability.HeaderText = "Availability"
        Me.colAvailability.Name = "colAvailability"
        Me.colAvailability.ReadOnly = True
        Me.colAvailability.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'colDndState
        '
        Me.colDndState.DataPropertyName = "DndState"
        Me.colDndState.HeaderText = "DND"
        Me.colDndState.Name = "colDndState"
        Me.colDndState.ReadOnly = True
        '
        'colMessage
        '
        Me.colMessage.DataPropertyName = "Message"
        Me.colMessage.HeaderText = "Message"
        Me.colMessage.Name = "colMessage"
        Me.colMessage.ReadOnly = True
        Me.colMessage.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colMessage.Width = 250
        '
        'colContactState
        '
        Me.colContactState.DataPropertyName = "ContactState"
        Me.colContactState.HeaderText = "Contact"
        Me.colContactState.Name = "colContactState"
        Me.colContactState.ReadOnly = True
        Me.colContactState.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.colContactState.Width = 140
        '
        'colForwardState
        '
        Me.colForwardState.DataPropertyName = "ForwardState"
        Me.colForwardState.HeaderText = "Forward"
        Me.colForwardState.Name = "colForwardState"
        Me.colForwardState.ReadOnly = True
        '
        'Grid
        '
        Me.Grid.AllowUserToAddRows = False
        Me.Grid.AllowUserToDeleteRows = False
        Me.Grid.AllowUserToOrderColumns = True
        Me.Grid.AllowUserToResizeRows = False
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Grid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.Grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid.BackgroundColor = System.Drawing.Color.White
        Me.Grid.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Grid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Grid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.Grid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.Grid.ColumnHeadersHeight = 25
        Me.Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPicture, Me.colCurrentTel, Me.colName})
        Me.Grid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.Grid.Location = New System.Drawing.Point(17, 124)
        Me.Grid.Name = "Grid"
        Me.Grid.ReadOnly = True
        Me.Grid.RowHeadersVisible = False
        Me.Grid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Grid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Grid.ShowCellErrors = False
        Me.Grid.ShowRowErrors = False
        Me.Grid.Size = New System.Drawing.Size(572, 246)
        Me.Grid.StandardTab = True
        Me.Grid.TabIndex = 25
        '
        'colPicture
        '
        Me.colPicture.Frozen = True
        Me.colPicture.HeaderText = ""
        Me.colPicture.Name = "colPicture"
        Me.colPicture.ReadOnly = True
        Me.colPicture.Width = 25
        '
        'colCurrentTel
        '
        Me.colCurrentTel.HeaderText = "Tel/Short name"
        Me.colCurrentTel.Name = "colCurrentTel"
        Me.colCurrentTel.ReadOnly = True
        Me.colCurrentTel.Width = 120
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label1.Location = New System.Drawing.Point(14, 106)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 15)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "&Members"
        '
        'btnMemberAdd
        '
        Me.btnMemberAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMemberAdd.Image = Global.UCClientUI.My.Resources.Resources.Add16
        Me.btnMemberAdd.Location = New System.Drawing.Point(313, 376)
        Me.btnMemberAdd.Name = "btnMemberAdd"
        Me.btnMemberAdd.Size = New System.Drawing.Size(87, 25)
        Me.btnMemberAdd.TabIndex = 28
        Me.btnMemberAdd.Text = "A&dd"
        Me.btnMemberAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnMemberAdd.UseVisualStyleBackColor = True
        '
        'btnMemberEdit
        '
        Me.btnMemberEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMemberEdit.Image = Global.UCClientUI.My.Resources.Resources.Edit16
        Me.btnMemberEdit.Location = New System.Drawing.Point(407, 376)
        Me.btnMemberEdit.Name = "btnMemberEdit"
        Me.btnMemberEdit.Size = New System.Drawing.Size(87, 25)
        Me.btnMemberEdit.TabIndex = 29
        Me.btnMemberEdit.Text = "Ed&it"
        Me.btnMemberEdit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnMemberEdit.UseVisualStyleBackColor = True
        '
        'btnMemberDelete
        '
        Me.btnMemberDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMemberDelete.Image = Global.UCClientUI.My.Resources.Resources.Delete16
        Me.btnMemberDelete.Location = New System.Drawing.Point(502, 376)
        Me.btnMemberDelete.Name = "btnMemberDelete"
        Me.btnMemberDelete.Size = New System.Drawing.Size(87, 25)
        Me.btnMemberDelete.TabIndex = 30
        Me.btnMemberDelete.Text = "Dele&te"
        Me.btnMemberDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnMemberDelete.UseVisualStyleBackColor = True
        '
        'frmSelectGroup
        '
        Me.AcceptButton = Me.OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(603, 410)
        Me.Controls.Add(Me.btnMemberAdd)
        Me.Controls.Add(Me.btnMemberEdit)
        Me.Controls.Add(Me.btnMemberDelete)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Grid)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(522, 340)
        Me.Name = "frmSelectGroup"
        Me.Text = "Group"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnGroupDelete As System.Windows.Forms.Button
    Friend WithEvents btnGroupAdd As System.Windows.Forms.Button
    Friend WithEvents btnGroupEdit As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents cmbGroup As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OK As System.Windows.Forms.Button
    Friend WithEvents colDepartment As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colGroup As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDirection As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAvailability As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDndState As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMessage As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colContactState As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colForwardState As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Grid As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnMemberAdd As System.Windows.Forms.Button
    Friend WithEvents btnMemberEdit As System.Windows.Forms.Button
    Friend WithEvents btnMemberDelete As System.Windows.Forms.Button
    Friend WithEvents colPicture As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colCurrentTel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
