<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDataItem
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
        Me.lExpand = New System.Windows.Forms.Label()
        Me.lName = New System.Windows.Forms.Label()
        Me.HLine = New System.Windows.Forms.Label()
        Me.lPic = New System.Windows.Forms.PictureBox()
        Me.pnlData = New System.Windows.Forms.Panel()
        CType(Me.lPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lExpand
        '
        Me.lExpand.Image = My.Resources.Resources.minus
        Me.lExpand.Location = New System.Drawing.Point(0, 0)
        Me.lExpand.Name = "lExpand"
        Me.lExpand.Size = New System.Drawing.Size(16, 16)
        Me.lExpand.TabIndex = 0
        '
        'lName
        '
        Me.lName.AutoSize = True
        Me.lName.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lName.ForeColor = System.Drawing.Color.Navy
        Me.lName.Location = New System.Drawing.Point(36, 0)
        Me.lName.Name = "lName"
        Me.lName.Size = New System.Drawing.Size(0, 15)
        Me.lName.TabIndex = 1
        '
        'HLine
        '
        Me.HLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HLine.BackColor = System.Drawing.Color.LightSteelBlue
        Me.HLine.Location = New System.Drawing.Point(36, 8)
        Me.HLine.Name = "HLine"
        Me.HLine.Size = New System.Drawing.Size(259, 1)
        Me.HLine.TabIndex = 2
        '
        'lPic
        '
        Me.lPic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lPic.Location = New System.Drawing.Point(18, 0)
        Me.lPic.Name = "lPic"
        Me.lPic.Size = New System.Drawing.Size(16, 16)
        Me.lPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.lPic.TabIndex = 3
        Me.lPic.TabStop = False
        '
        'pnlData
        '
        Me.pnlData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlData.Location = New System.Drawing.Point(0, 23)
        Me.pnlData.Name = "pnlData"
        Me.pnlData.Size = New System.Drawing.Size(300, 75)
        Me.pnlData.TabIndex = 4
        '
        'ctlDataItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pnlData)
        Me.Controls.Add(Me.lName)
        Me.Controls.Add(Me.lPic)
        Me.Controls.Add(Me.lExpand)
        Me.Controls.Add(Me.HLine)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "ctlDataItem"
        Me.Size = New System.Drawing.Size(300, 98)
        CType(Me.lPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lExpand As System.Windows.Forms.Label
    Friend WithEvents lName As System.Windows.Forms.Label
    Friend WithEvents HLine As System.Windows.Forms.Label
    Friend WithEvents lPic As System.Windows.Forms.PictureBox
    Friend WithEvents pnlData As System.Windows.Forms.Panel
End Class
