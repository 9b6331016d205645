<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlSection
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
        Me.ItemPanel = New System.Windows.Forms.Panel
        Me.Panel = New System.Windows.Forms.Panel
        Me.picR = New System.Windows.Forms.PictureBox
        Me.picL = New System.Windows.Forms.PictureBox
        Me.Pic = New System.Windows.Forms.PictureBox
        Me.Label = New System.Windows.Forms.Label
        Me.Panel.SuspendLayout()
        CType(Me.picR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ItemPanel
        '
        Me.ItemPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemPanel.BackColor = System.Drawing.Color.White
        Me.ItemPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ItemPanel.Location = New System.Drawing.Point(0, 31)
        Me.ItemPanel.Name = "ItemPanel"
        Me.ItemPanel.Size = New System.Drawing.Size(164, 63)
        Me.ItemPanel.TabIndex = 1
        '
        'Panel
        '
        Me.Panel.BackColor = System.Drawing.Color.Transparent
        Me.Panel.BackgroundImage = My.Resources.Resources.Section
        Me.Panel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel.Controls.Add(Me.picR)
        Me.Panel.Controls.Add(Me.picL)
        Me.Panel.Controls.Add(Me.Pic)
        Me.Panel.Controls.Add(Me.Label)
        Me.Panel.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel.Location = New System.Drawing.Point(0, 0)
        Me.Panel.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel.Name = "Panel"
        Me.Panel.Size = New System.Drawing.Size(164, 32)
        Me.Panel.TabIndex = 0
        '
        'picR
        '
        Me.picR.BackColor = System.Drawing.Color.White
        Me.picR.Dock = System.Windows.Forms.DockStyle.Right
        Me.picR.Image = My.Resources.Resources.SectionR
        Me.picR.Location = New System.Drawing.Point(161, 0)
        Me.picR.Name = "picR"
        Me.picR.Size = New System.Drawing.Size(3, 32)
        Me.picR.TabIndex = 3
        Me.picR.TabStop = False
        '
        'picL
        '
        Me.picL.BackColor = System.Drawing.Color.White
        Me.picL.Dock = System.Windows.Forms.DockStyle.Left
        Me.picL.Image = My.Resources.Resources.SectionL
        Me.picL.Location = New System.Drawing.Point(0, 0)
        Me.picL.Name = "picL"
        Me.picL.Size = New System.Drawing.Size(3, 32)
        Me.picL.TabIndex = 2
        Me.picL.TabStop = False
        '
        'Pic
        '
        Me.Pic.BackColor = System.Drawing.Color.Transparent
        Me.Pic.Location = New System.Drawing.Point(4, 4)
        Me.Pic.Name = "Pic"
        Me.Pic.Size = New System.Drawing.Size(24, 24)
        Me.Pic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Pic.TabIndex = 1
        Me.Pic.TabStop = False
        '
        'Label
        '
        Me.Label.AutoSize = True
        Me.Label.BackColor = System.Drawing.Color.Transparent
        Me.Label.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label.Location = New System.Drawing.Point(32, 8)
        Me.Label.Name = "Label"
        Me.Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label.Size = New System.Drawing.Size(0, 19)
        Me.Label.TabIndex = 0
        '
        'ctlSection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.ItemPanel)
        Me.Controls.Add(Me.Panel)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ForeColor = System.Drawing.Color.Black
        Me.Name = "ctlSection"
        Me.Size = New System.Drawing.Size(164, 100)
        Me.Panel.ResumeLayout(False)
        Me.Panel.PerformLayout()
        CType(Me.picR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label As System.Windows.Forms.Label
    Public WithEvents Pic As System.Windows.Forms.PictureBox
    Friend WithEvents picL As System.Windows.Forms.PictureBox
    Friend WithEvents picR As System.Windows.Forms.PictureBox
    Friend WithEvents Panel As System.Windows.Forms.Panel
    Friend WithEvents ItemPanel As System.Windows.Forms.Panel

End Class
