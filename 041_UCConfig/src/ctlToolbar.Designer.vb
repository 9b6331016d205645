<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlToolbar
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlToolbar))
        Me.tsTools = New System.Windows.Forms.ToolStrip()
        Me.tsAdd = New System.Windows.Forms.ToolStripButton()
        Me.tsEdit = New System.Windows.Forms.ToolStripButton()
        Me.tsDuplicate = New System.Windows.Forms.ToolStripButton()
        Me.tsRemove = New System.Windows.Forms.ToolStripButton()
        Me.tsShowDisabled = New System.Windows.Forms.ToolStripButton()
        Me.tsPrint = New System.Windows.Forms.ToolStripButton()
        Me.tsCustom1 = New System.Windows.Forms.ToolStripButton()
        Me.tsCustom2 = New System.Windows.Forms.ToolStripButton()
        Me.tsTasks = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsTask1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsTask2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsTask3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsTask4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsLabel = New System.Windows.Forms.ToolStripLabel()
        Me.tsSearch = New System.Windows.Forms.ToolStripTextBox()
        Me.tsTools.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsTools
        '
        Me.tsTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsAdd, Me.tsEdit, Me.tsDuplicate, Me.tsRemove, Me.tsShowDisabled, Me.tsPrint, Me.tsCustom1, Me.tsCustom2, Me.tsTasks, Me.tsLabel, Me.tsSearch})
        Me.tsTools.Location = New System.Drawing.Point(0, 0)
        Me.tsTools.Name = "tsTools"
        Me.tsTools.Size = New System.Drawing.Size(759, 25)
        Me.tsTools.TabIndex = 17
        '
        'tsAdd
        '
        Me.tsAdd.Image = My.Resources.Resources.ToolbarNew
        Me.tsAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsAdd.Name = "tsAdd"
        Me.tsAdd.Size = New System.Drawing.Size(49, 22)
        Me.tsAdd.Text = "&Add"
        '
        'tsEdit
        '
        Me.tsEdit.Image = My.Resources.Resources.ToolbarEdit
        Me.tsEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsEdit.Name = "tsEdit"
        Me.tsEdit.Size = New System.Drawing.Size(47, 22)
        Me.tsEdit.Text = "&Edit"
        '
        'tsDuplicate
        '
        Me.tsDuplicate.Image = My.Resources.Resources.ToolbarDuplicate
        Me.tsDuplicate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsDuplicate.Name = "tsDuplicate"
        Me.tsDuplicate.Size = New System.Drawing.Size(77, 22)
        Me.tsDuplicate.Text = "&Duplicate"
        '
        'tsRemove
        '
        Me.tsRemove.Image = My.Resources.Resources.ToolbarRemove
        Me.tsRemove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsRemove.Name = "tsRemove"
        Me.tsRemove.Size = New System.Drawing.Size(70, 22)
        Me.tsRemove.Text = "&Remove"
        '
        'tsShowDisabled
        '
        Me.tsShowDisabled.Image = My.Resources.Resources.CheckOff
        Me.tsShowDisabled.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsShowDisabled.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsShowDisabled.Name = "tsShowDisabled"
        Me.tsShowDisabled.Size = New System.Drawing.Size(100, 22)
        Me.tsShowDisabled.Text = "&Show disabled"
        '
        'tsPrint
        '
        Me.tsPrint.Image = My.Resources.Resources.ToolbarPrint
        Me.tsPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsPrint.Name = "tsPrint"
        Me.tsPrint.Size = New System.Drawing.Size(52, 22)
        Me.tsPrint.Text = "&Print"
        '
        'tsCustom1
        '
        Me.tsCustom1.Image = My.Resources.Resources.ToolbarPrint
        Me.tsCustom1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsCustom1.Name = "tsCustom1"
        Me.tsCustom1.Size = New System.Drawing.Size(23, 22)
        '
        'tsCustom2
        '
        Me.tsCustom2.Image = My.Resources.Resources.ToolbarPrint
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
        'ctlToolbar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.tsTools)
        Me.Name = "ctlToolbar"
        Me.Size = New System.Drawing.Size(759, 22)
        Me.tsTools.ResumeLayout(False)
        Me.tsTools.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tsTools As System.Windows.Forms.ToolStrip
    Friend WithEvents tsAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsDuplicate As System.Windows.Forms.ToolStripButton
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
    Friend WithEvents tsRemove As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsShowDisabled As System.Windows.Forms.ToolStripButton

End Class
