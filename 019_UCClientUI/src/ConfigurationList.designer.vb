<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigurationList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConfigurationList))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.tsTools = New System.Windows.Forms.ToolStrip
        Me.tsAdd = New System.Windows.Forms.ToolStripButton
        Me.tsEdit = New System.Windows.Forms.ToolStripButton
        Me.tsDuplicate = New System.Windows.Forms.ToolStripButton
        Me.tsRemove = New System.Windows.Forms.ToolStripButton
        Me.tsPrint = New System.Windows.Forms.ToolStripButton
        Me.tsCustom1 = New System.Windows.Forms.ToolStripButton
        Me.tsCustom2 = New System.Windows.Forms.ToolStripButton
        Me.tsTasks = New System.Windows.Forms.ToolStripDropDownButton
        Me.tsTask1 = New System.Windows.Forms.ToolStripMenuItem
        Me.tsTask2 = New System.Windows.Forms.ToolStripMenuItem
        Me.tsTask3 = New System.Windows.Forms.ToolStripMenuItem
        Me.tsTask4 = New System.Windows.Forms.ToolStripMenuItem
        Me.tsLabel = New System.Windows.Forms.ToolStripLabel
        Me.tsSearch = New System.Windows.Forms.ToolStripTextBox
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column21 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Grid = New System.Windows.Forms.DataGridView
        Me.colId = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colIcon = New System.Windows.Forms.DataGridViewImageColumn
        Me.colShortName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colState = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.tsTools.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tsTools
        '
        Me.tsTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsAdd, Me.tsEdit, Me.tsDuplicate, Me.tsRemove, Me.tsPrint, Me.tsCustom1, Me.tsCustom2, Me.tsTasks, Me.tsLabel, Me.tsSearch})
        Me.tsTools.Location = New System.Drawing.Point(0, 0)
        Me.tsTools.Name = "tsTools"
        Me.tsTools.Size = New System.Drawing.Size(681, 25)
        Me.tsTools.TabIndex = 17
        '
        'tsAdd
        '
        Me.tsAdd.Image = My.Resources.Resources.Add16
        Me.tsAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsAdd.Name = "tsAdd"
        Me.tsAdd.Size = New System.Drawing.Size(49, 22)
        Me.tsAdd.Text = "&Add"
        '
        'tsEdit
        '
        Me.tsEdit.Image = My.Resources.Resources.Edit16
        Me.tsEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsEdit.Name = "tsEdit"
        Me.tsEdit.Size = New System.Drawing.Size(47, 22)
        Me.tsEdit.Text = "&Edit"
        '
        'tsDuplicate
        '
        Me.tsDuplicate.Image = My.Resources.Resources.Duplicate16
        Me.tsDuplicate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsDuplicate.Name = "tsDuplicate"
        Me.tsDuplicate.Size = New System.Drawing.Size(77, 22)
        Me.tsDuplicate.Text = "&Duplicate"
        '
        'tsRemove
        '
        Me.tsRemove.Image = My.Resources.Resources.Remove16
        Me.tsRemove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsRemove.Name = "tsRemove"
        Me.tsRemove.Size = New System.Drawing.Size(70, 22)
        Me.tsRemove.Text = "&Remove"
        '
        'tsPrint
        '
        Me.tsPrint.Image = My.Resources.Resources.Print16
        Me.tsPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsPrint.Name = "tsPrint"
        Me.tsPrint.Size = New System.Drawing.Size(52, 22)
        Me.tsPrint.Text = "&Print"
        '
        'tsCustom1
        '
        Me.tsCustom1.Image = My.Resources.Resources.Blank1
        Me.tsCustom1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsCustom1.Name = "tsCustom1"
        Me.tsCustom1.Size = New System.Drawing.Size(23, 22)
        '
        'tsCustom2
        '
        Me.tsCustom2.Image = My.Resources.Resources.Blank1
        Me.tsCustom2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsCustom2.Name = "tsCustom2"
        Me.tsCustom2.Size = New System.Drawing.Size(23, 22)
        '
        'tsTasks
        '
        Me.tsTasks.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsTasks.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsTask1, Me.tsTask2, Me.tsTask3, Me.tsTask4})
        Me.tsTasks.Image = CType(resources.GetObject("tsTasks.Image"), System.Drawing.Image)
        Me.tsTasks.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsTasks.Name = "tsTasks"
        Me.tsTasks.Size = New System.Drawing.Size(49, 22)
        Me.tsTasks.Text = "&Tasks"
        '
        'tsTask1
        '
        Me.tsTask1.Name = "tsTask1"
        Me.tsTask1.Size = New System.Drawing.Size(112, 22)
        Me.tsTask1.Text = "{Task1}"
        '
        'tsTask2
        '
        Me.tsTask2.Name = "tsTask2"
        Me.tsTask2.Size = New System.Drawing.Size(112, 22)
        Me.tsTask2.Text = "{Task2}"
        '
        'tsTask3
        '
        Me.tsTask3.Name = "tsTask3"
        Me.tsTask3.Size = New System.Drawing.Size(112, 22)
        Me.tsTask3.Text = "{Task3}"
        '
        'tsTask4
        '
        Me.tsTask4.Name = "tsTask4"
        Me.tsTask4.Size = New System.Drawing.Size(112, 22)
        Me.tsTask4.Text = "{Task4}"
        '
        'tsLabel
        '
        Me.tsLabel.Name = "tsLabel"
        Me.tsLabel.Size = New System.Drawing.Size(45, 22)
        Me.tsLabel.Text = "Searc&h:"
        '
        'tsSearch
        '
        Me.tsSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Italic)
        Me.tsSearch.ForeColor = System.Drawing.Color.LightGray
        Me.tsSearch.Name = "tsSearch"
        Me.tsSearch.Size = New System.Drawing.Size(150, 25)
        Me.tsSearch.Text = "(Enter search text)"
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.DataPropertyName = "Id"
        Me.DataGridViewTextBoxColumn5.HeaderText = "Id"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Visible = False
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.DataPropertyName = "ShortName"
        Me.DataGridViewTextBoxColumn7.HeaderText = "Number"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.DataPropertyName = "Name"
        Me.DataGridViewTextBoxColumn8.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.Width = 160
        '
        'Column21
        '
        Me.Column21.DataPropertyName = "Department"
        Me.Column21.HeaderText = "Department"
        Me.Column21.Name = "Column21"
        Me.Column21.Width = 120
        '
        'Column6
        '
        Me.Column6.DataPropertyName = "State"
        Me.Column6.HeaderText = "State"
        Me.Column6.Name = "Column6"
        Me.Column6.Width = 80
        '
        'Grid
        '
        Me.Grid.AllowUserToAddRows = False
        Me.Grid.AllowUserToDeleteRows = False
        Me.Grid.AllowUserToOrderColumns = True
        Me.Grid.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black
        Me.Grid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.Grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Grid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.Grid.ColumnHeadersHeight = 25
        Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colId, Me.colIcon, Me.colShortName, Me.colName, Me.colState})
        Me.Grid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnF2
        Me.Grid.Location = New System.Drawing.Point(-1, 29)
        Me.Grid.Name = "Grid"
        Me.Grid.RowHeadersWidth = 15
        Me.Grid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Grid.Size = New System.Drawing.Size(684, 202)
        Me.Grid.TabIndex = 101
        '
        'colId
        '
        Me.colId.DataPropertyName = "Id"
        Me.colId.HeaderText = "Id"
        Me.colId.Name = "colId"
        Me.colId.ReadOnly = True
        Me.colId.Visible = False
        '
        'colIcon
        '
        Me.colIcon.DataPropertyName = "Icon"
        Me.colIcon.HeaderText = ""
        Me.colIcon.Name = "colIcon"
        Me.colIcon.Width = 20
        '
        'colShortName
        '
        Me.colShortName.DataPropertyName = "ShortName"
        Me.colShortName.HeaderText = "Number"
        Me.colShortName.Name = "colShortName"
        Me.colShortName.Width = 75
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colName.DataPropertyName = "Name"
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        '
        'colState
        '
        Me.colState.DataPropertyName = "State"
        Me.colState.HeaderText = "State"
        Me.colState.Name = "colState"
        Me.colState.Width = 80
        '
        'ConfigurationList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.tsTools)
        Me.Controls.Add(Me.Grid)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "ConfigurationList"
        Me.Size = New System.Drawing.Size(681, 230)
        Me.tsTools.ResumeLayout(False)
        Me.tsTools.PerformLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tsTools As System.Windows.Forms.ToolStrip
    Friend WithEvents tsAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsDuplicate As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsRemove As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsPrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsTasks As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsTask1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsTask2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsTask3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsTask4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsSearch As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tsCustom1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsCustom2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column21 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Grid As System.Windows.Forms.DataGridView
    Friend WithEvents colId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIcon As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colShortName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colState As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
