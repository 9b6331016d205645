<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSessMonitor
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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


    'Requerido por el Diseñador de Windows Forms
   Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container()
      Me.Grid = New System.Windows.Forms.DataGridView()
      Me.Timer = New System.Windows.Forms.Timer(Me.components)
      Me.ColorTimer = New System.Windows.Forms.Timer(Me.components)
      Me.Label6 = New System.Windows.Forms.Label()
      Me.lblId = New System.Windows.Forms.Label()
      Me.lblApplication = New System.Windows.Forms.Label()
      Me.Label3 = New System.Windows.Forms.Label()
      Me.lblStart = New System.Windows.Forms.Label()
      Me.Label5 = New System.Windows.Forms.Label()
      Me.lblUser = New System.Windows.Forms.Label()
      Me.Label8 = New System.Windows.Forms.Label()
      Me.txtDetail = New System.Windows.Forms.TextBox()
      Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
      Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
      Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
      Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
      Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
      CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'Grid
      '
      Me.Grid.AllowUserToAddRows = False
      Me.Grid.AllowUserToDeleteRows = False
      Me.Grid.AllowUserToOrderColumns = True
      Me.Grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
      Me.Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column4, Me.Column5, Me.Column3})
      Me.Grid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
      Me.Grid.Location = New System.Drawing.Point(0, 93)
      Me.Grid.Name = "Grid"
      Me.Grid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
      Me.Grid.Size = New System.Drawing.Size(631, 214)
      Me.Grid.TabIndex = 0
      '
      'Timer
      '
      Me.Timer.Interval = 3000
      '
      'ColorTimer
      '
      Me.ColorTimer.Enabled = True
      Me.ColorTimer.Interval = 1000
      '
      'Label6
      '
      Me.Label6.AutoSize = True
      Me.Label6.Location = New System.Drawing.Point(12, 9)
      Me.Label6.Name = "Label6"
      Me.Label6.Size = New System.Drawing.Size(19, 13)
      Me.Label6.TabIndex = 1
      Me.Label6.Text = "Id:"
      '
      'lblId
      '
      Me.lblId.AutoSize = True
      Me.lblId.Location = New System.Drawing.Point(97, 9)
      Me.lblId.Name = "lblId"
      Me.lblId.Size = New System.Drawing.Size(22, 13)
      Me.lblId.TabIndex = 2
      Me.lblId.Text = "(Id)"
      '
      'lblApplication
      '
      Me.lblApplication.AutoSize = True
      Me.lblApplication.Location = New System.Drawing.Point(97, 27)
      Me.lblApplication.Name = "lblApplication"
      Me.lblApplication.Size = New System.Drawing.Size(65, 13)
      Me.lblApplication.TabIndex = 4
      Me.lblApplication.Text = "(Application)"
      '
      'Label3
      '
      Me.Label3.AutoSize = True
      Me.Label3.Location = New System.Drawing.Point(12, 27)
      Me.Label3.Name = "Label3"
      Me.Label3.Size = New System.Drawing.Size(62, 13)
      Me.Label3.TabIndex = 3
      Me.Label3.Text = "Application:"
      '
      'lblStart
      '
      Me.lblStart.AutoSize = True
      Me.lblStart.Location = New System.Drawing.Point(97, 46)
      Me.lblStart.Name = "lblStart"
      Me.lblStart.Size = New System.Drawing.Size(35, 13)
      Me.lblStart.TabIndex = 6
      Me.lblStart.Text = "(Start)"
      '
      'Label5
      '
      Me.Label5.AutoSize = True
      Me.Label5.Location = New System.Drawing.Point(12, 46)
      Me.Label5.Name = "Label5"
      Me.Label5.Size = New System.Drawing.Size(32, 13)
      Me.Label5.TabIndex = 5
      Me.Label5.Text = "Start:"
      '
      'lblUser
      '
      Me.lblUser.AutoSize = True
      Me.lblUser.Location = New System.Drawing.Point(97, 64)
      Me.lblUser.Name = "lblUser"
      Me.lblUser.Size = New System.Drawing.Size(35, 13)
      Me.lblUser.TabIndex = 8
      Me.lblUser.Text = "(User)"
      '
      'Label8
      '
      Me.Label8.AutoSize = True
      Me.Label8.Location = New System.Drawing.Point(12, 64)
      Me.Label8.Name = "Label8"
      Me.Label8.Size = New System.Drawing.Size(32, 13)
      Me.Label8.TabIndex = 7
      Me.Label8.Text = "User:"
      '
      'txtDetail
      '
      Me.txtDetail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.txtDetail.Location = New System.Drawing.Point(0, 308)
      Me.txtDetail.Multiline = True
      Me.txtDetail.Name = "txtDetail"
      Me.txtDetail.ReadOnly = True
      Me.txtDetail.Size = New System.Drawing.Size(631, 74)
      Me.txtDetail.TabIndex = 9
      '
      'Column1
      '
      Me.Column1.HeaderText = "Time"
      Me.Column1.Name = "Column1"
      '
      'Column2
      '
      Me.Column2.HeaderText = "RequestId"
      Me.Column2.Name = "Column2"
      '
      'Column4
      '
      Me.Column4.HeaderText = "MonitorId"
      Me.Column4.Name = "Column4"
      '
      'Column5
      '
      Me.Column5.HeaderText = "Entity"
      Me.Column5.Name = "Column5"
      '
      'Column3
      '
      Me.Column3.HeaderText = "Data"
      Me.Column3.Name = "Column3"
      Me.Column3.Width = 1000
      '
      'frmSessMonitor
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(630, 381)
      Me.Controls.Add(Me.txtDetail)
      Me.Controls.Add(Me.lblUser)
      Me.Controls.Add(Me.Label8)
      Me.Controls.Add(Me.lblStart)
      Me.Controls.Add(Me.Label5)
      Me.Controls.Add(Me.lblApplication)
      Me.Controls.Add(Me.Label3)
      Me.Controls.Add(Me.lblId)
      Me.Controls.Add(Me.Label6)
      Me.Controls.Add(Me.Grid)
      Me.Name = "frmSessMonitor"
      Me.ShowIcon = False
      Me.Text = "Session"
      CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
   Friend WithEvents Grid As DataGridView
   Friend WithEvents Timer As System.Windows.Forms.Timer
   Friend WithEvents ColorTimer As System.Windows.Forms.Timer
   Friend WithEvents Label6 As System.Windows.Forms.Label
   Friend WithEvents lblId As System.Windows.Forms.Label
   Friend WithEvents lblApplication As System.Windows.Forms.Label
   Friend WithEvents Label3 As System.Windows.Forms.Label
   Friend WithEvents lblStart As System.Windows.Forms.Label
   Friend WithEvents Label5 As System.Windows.Forms.Label
   Friend WithEvents lblUser As System.Windows.Forms.Label
   Friend WithEvents Label8 As System.Windows.Forms.Label
   Friend WithEvents txtDetail As System.Windows.Forms.TextBox
   Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
   Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
   Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
   Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
   Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
