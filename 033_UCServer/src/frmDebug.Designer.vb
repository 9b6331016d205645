<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDebug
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
        Me.components = New System.ComponentModel.Container()
        Me.grdSessions = New System.Windows.Forms.DataGridView()
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cntMaster = New System.Windows.Forms.Label()
        Me.cmdMaster = New System.Windows.Forms.TextBox()
        Me.cmdEvent = New System.Windows.Forms.TextBox()
        Me.cntEvent = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdPriority = New System.Windows.Forms.TextBox()
        Me.cntPriority = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.grdSessions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdSessions
        '
        Me.grdSessions.AllowUserToAddRows = False
        Me.grdSessions.AllowUserToDeleteRows = False
        Me.grdSessions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdSessions.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column2, Me.Column5, Me.Column10, Me.Column6, Me.Column3, Me.Column7, Me.Column12, Me.Column4, Me.Column11, Me.Column8, Me.Column9, Me.Column1})
        Me.grdSessions.Location = New System.Drawing.Point(0, 43)
        Me.grdSessions.MultiSelect = False
        Me.grdSessions.Name = "grdSessions"
        Me.grdSessions.ReadOnly = True
        Me.grdSessions.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdSessions.Size = New System.Drawing.Size(863, 415)
        Me.grdSessions.TabIndex = 0
        '
        'Timer
        '
        Me.Timer.Enabled = True
        Me.Timer.Interval = 4000
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Master:"
        '
        'cntMaster
        '
        Me.cntMaster.Location = New System.Drawing.Point(62, 9)
        Me.cntMaster.Name = "cntMaster"
        Me.cntMaster.Size = New System.Drawing.Size(30, 13)
        Me.cntMaster.TabIndex = 2
        Me.cntMaster.Text = "0"
        Me.cntMaster.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdMaster
        '
        Me.cmdMaster.Location = New System.Drawing.Point(98, 6)
        Me.cmdMaster.Name = "cmdMaster"
        Me.cmdMaster.Size = New System.Drawing.Size(189, 20)
        Me.cmdMaster.TabIndex = 3
        '
        'cmdEvent
        '
        Me.cmdEvent.Location = New System.Drawing.Point(382, 6)
        Me.cmdEvent.Name = "cmdEvent"
        Me.cmdEvent.Size = New System.Drawing.Size(189, 20)
        Me.cmdEvent.TabIndex = 6
        '
        'cntEvent
        '
        Me.cntEvent.Location = New System.Drawing.Point(346, 9)
        Me.cntEvent.Name = "cntEvent"
        Me.cntEvent.Size = New System.Drawing.Size(30, 13)
        Me.cntEvent.TabIndex = 5
        Me.cntEvent.Text = "0"
        Me.cntEvent.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(296, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Event:"
        '
        'cmdPriority
        '
        Me.cmdPriority.Location = New System.Drawing.Point(674, 6)
        Me.cmdPriority.Name = "cmdPriority"
        Me.cmdPriority.Size = New System.Drawing.Size(189, 20)
        Me.cmdPriority.TabIndex = 9
        '
        'cntPriority
        '
        Me.cntPriority.Location = New System.Drawing.Point(638, 9)
        Me.cntPriority.Name = "cntPriority"
        Me.cntPriority.Size = New System.Drawing.Size(30, 13)
        Me.cntPriority.TabIndex = 8
        Me.cntPriority.Text = "0"
        Me.cntPriority.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(588, 9)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(44, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Priority: "
        '
        'Column2
        '
        Me.Column2.HeaderText = "Id"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 40
        '
        'Column5
        '
        Me.Column5.HeaderText = "Start"
        Me.Column5.Name = "Column5"
        Me.Column5.ReadOnly = True
        '
        'Column10
        '
        Me.Column10.HeaderText = "RemoteHost"
        Me.Column10.Name = "Column10"
        Me.Column10.ReadOnly = True
        '
        'Column6
        '
        Me.Column6.HeaderText = "User"
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        Me.Column6.Width = 70
        '
        'Column3
        '
        Me.Column3.HeaderText = "Application"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        '
        'Column7
        '
        Me.Column7.HeaderText = "Resources"
        Me.Column7.Name = "Column7"
        Me.Column7.ReadOnly = True
        '
        'Column12
        '
        Me.Column12.HeaderText = "Tenant"
        Me.Column12.Name = "Column12"
        Me.Column12.ReadOnly = True
        '
        'Column4
        '
        Me.Column4.HeaderText = "Queue Size"
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.Width = 70
        '
        'Column11
        '
        Me.Column11.HeaderText = "Ave Speed"
        Me.Column11.Name = "Column11"
        Me.Column11.ReadOnly = True
        Me.Column11.Width = 70
        '
        'Column8
        '
        Me.Column8.HeaderText = "Delay"
        Me.Column8.Name = "Column8"
        Me.Column8.ReadOnly = True
        Me.Column8.Width = 60
        '
        'Column9
        '
        Me.Column9.HeaderText = "Last command"
        Me.Column9.Name = "Column9"
        Me.Column9.ReadOnly = True
        '
        'Column1
        '
        Me.Column1.HeaderText = "Debug"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'frmDebug
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(863, 458)
        Me.Controls.Add(Me.cmdPriority)
        Me.Controls.Add(Me.cntPriority)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmdEvent)
        Me.Controls.Add(Me.cntEvent)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmdMaster)
        Me.Controls.Add(Me.cntMaster)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.grdSessions)
        Me.Name = "frmDebug"
        Me.Text = "Debug"
        CType(Me.grdSessions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grdSessions As System.Windows.Forms.DataGridView
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cntMaster As System.Windows.Forms.Label
    Friend WithEvents cmdMaster As System.Windows.Forms.TextBox
    Friend WithEvents cmdEvent As System.Windows.Forms.TextBox
    Friend WithEvents cntEvent As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdPriority As System.Windows.Forms.TextBox
    Friend WithEvents cntPriority As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
