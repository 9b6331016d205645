<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlMessage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlMessage))
        Me.Quote = New System.Windows.Forms.Panel()
        Me.ToLabel = New System.Windows.Forms.Label()
        Me.txtBody = New System.Windows.Forms.TextBox()
        Me.txtDest = New System.Windows.Forms.RichTextBox()
        Me.Body = New System.Windows.Forms.Label()
        Me.picTR = New System.Windows.Forms.PictureBox()
        Me.picBL = New System.Windows.Forms.PictureBox()
        Me.picTl = New System.Windows.Forms.PictureBox()
        Me.picBR = New System.Windows.Forms.PictureBox()
        Me.picR = New System.Windows.Forms.PictureBox()
        Me.picL = New System.Windows.Forms.PictureBox()
        Me.From = New System.Windows.Forms.Label()
        Me.DateTime = New System.Windows.Forms.Label()
        Me.Quote.SuspendLayout()
        CType(Me.picTR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Quote
        '
        Me.Quote.BackColor = System.Drawing.Color.White
        Me.Quote.Controls.Add(Me.ToLabel)
        Me.Quote.Controls.Add(Me.txtBody)
        Me.Quote.Controls.Add(Me.txtDest)
        Me.Quote.Controls.Add(Me.Body)
        Me.Quote.Controls.Add(Me.picTR)
        Me.Quote.Controls.Add(Me.picBL)
        Me.Quote.Controls.Add(Me.picTl)
        Me.Quote.Controls.Add(Me.picBR)
        Me.Quote.Location = New System.Drawing.Point(0, 0)
        Me.Quote.Name = "Quote"
        Me.Quote.Size = New System.Drawing.Size(105, 77)
        Me.Quote.TabIndex = 6
        '
        'ToLabel
        '
        Me.ToLabel.AutoSize = True
        Me.ToLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.ToLabel.Location = New System.Drawing.Point(5, 3)
        Me.ToLabel.Name = "ToLabel"
        Me.ToLabel.Size = New System.Drawing.Size(22, 13)
        Me.ToLabel.TabIndex = 8
        Me.ToLabel.Text = "To:"
        '
        'txtBody
        '
        Me.txtBody.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtBody.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.txtBody.Location = New System.Drawing.Point(5, 25)
        Me.txtBody.Multiline = True
        Me.txtBody.Name = "txtBody"
        Me.txtBody.Size = New System.Drawing.Size(101, 23)
        Me.txtBody.TabIndex = 7
        '
        'txtDest
        '
        Me.txtDest.AutoWordSelection = True
        Me.txtDest.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDest.DetectUrls = False
        Me.txtDest.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.txtDest.Location = New System.Drawing.Point(40, 3)
        Me.txtDest.Multiline = False
        Me.txtDest.Name = "txtDest"
        Me.txtDest.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.txtDest.Size = New System.Drawing.Size(69, 17)
        Me.txtDest.TabIndex = 6
        Me.txtDest.Text = ""
        Me.txtDest.WordWrap = False
        '
        'Body
        '
        Me.Body.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Body.AutoSize = True
        Me.Body.BackColor = System.Drawing.Color.White
        Me.Body.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Body.Location = New System.Drawing.Point(3, 3)
        Me.Body.Name = "Body"
        Me.Body.Size = New System.Drawing.Size(0, 13)
        Me.Body.TabIndex = 5
        '
        'picTR
        '
        Me.picTR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picTR.BackColor = System.Drawing.Color.Transparent
        Me.picTR.Image = CType(resources.GetObject("picTR.Image"), System.Drawing.Image)
        Me.picTR.Location = New System.Drawing.Point(103, 0)
        Me.picTR.Name = "picTR"
        Me.picTR.Size = New System.Drawing.Size(2, 2)
        Me.picTR.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picTR.TabIndex = 1
        Me.picTR.TabStop = False
        '
        'picBL
        '
        Me.picBL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picBL.BackColor = System.Drawing.Color.Transparent
        Me.picBL.Image = CType(resources.GetObject("picBL.Image"), System.Drawing.Image)
        Me.picBL.Location = New System.Drawing.Point(0, 75)
        Me.picBL.Name = "picBL"
        Me.picBL.Size = New System.Drawing.Size(2, 2)
        Me.picBL.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picBL.TabIndex = 2
        Me.picBL.TabStop = False
        '
        'picTl
        '
        Me.picTl.BackColor = System.Drawing.Color.Transparent
        Me.picTl.Image = CType(resources.GetObject("picTl.Image"), System.Drawing.Image)
        Me.picTl.Location = New System.Drawing.Point(0, 0)
        Me.picTl.Name = "picTl"
        Me.picTl.Size = New System.Drawing.Size(2, 2)
        Me.picTl.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picTl.TabIndex = 0
        Me.picTl.TabStop = False
        '
        'picBR
        '
        Me.picBR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picBR.BackColor = System.Drawing.Color.Transparent
        Me.picBR.Image = CType(resources.GetObject("picBR.Image"), System.Drawing.Image)
        Me.picBR.Location = New System.Drawing.Point(103, 75)
        Me.picBR.Name = "picBR"
        Me.picBR.Size = New System.Drawing.Size(2, 2)
        Me.picBR.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picBR.TabIndex = 4
        Me.picBR.TabStop = False
        '
        'picR
        '
        Me.picR.BackColor = System.Drawing.Color.Transparent
        Me.picR.Image = CType(resources.GetObject("picR.Image"), System.Drawing.Image)
        Me.picR.Location = New System.Drawing.Point(0, 8)
        Me.picR.Name = "picR"
        Me.picR.Size = New System.Drawing.Size(8, 7)
        Me.picR.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picR.TabIndex = 3
        Me.picR.TabStop = False
        Me.picR.Visible = False
        '
        'picL
        '
        Me.picL.BackColor = System.Drawing.Color.Transparent
        Me.picL.Image = CType(resources.GetObject("picL.Image"), System.Drawing.Image)
        Me.picL.Location = New System.Drawing.Point(0, 8)
        Me.picL.Name = "picL"
        Me.picL.Size = New System.Drawing.Size(8, 7)
        Me.picL.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picL.TabIndex = 5
        Me.picL.TabStop = False
        Me.picL.Visible = False
        '
        'From
        '
        Me.From.AutoSize = True
        Me.From.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.From.Location = New System.Drawing.Point(112, 0)
        Me.From.Name = "From"
        Me.From.Size = New System.Drawing.Size(0, 13)
        Me.From.TabIndex = 7
        '
        'DateTime
        '
        Me.DateTime.AutoSize = True
        Me.DateTime.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DateTime.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.DateTime.Location = New System.Drawing.Point(113, 13)
        Me.DateTime.Name = "DateTime"
        Me.DateTime.Size = New System.Drawing.Size(0, 12)
        Me.DateTime.TabIndex = 8
        '
        'ctlMessage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.picR)
        Me.Controls.Add(Me.picL)
        Me.Controls.Add(Me.From)
        Me.Controls.Add(Me.DateTime)
        Me.Controls.Add(Me.Quote)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "ctlMessage"
        Me.Size = New System.Drawing.Size(338, 69)
        Me.Quote.ResumeLayout(False)
        Me.Quote.PerformLayout()
        CType(Me.picTR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picTl As System.Windows.Forms.PictureBox
    Friend WithEvents picTR As System.Windows.Forms.PictureBox
    Friend WithEvents picBL As System.Windows.Forms.PictureBox
    Friend WithEvents picR As System.Windows.Forms.PictureBox
    Friend WithEvents picBR As System.Windows.Forms.PictureBox
    Friend WithEvents picL As System.Windows.Forms.PictureBox
    Friend WithEvents Quote As System.Windows.Forms.Panel
    Friend WithEvents Body As System.Windows.Forms.Label
    Friend WithEvents From As System.Windows.Forms.Label
    Friend WithEvents DateTime As System.Windows.Forms.Label
    Friend WithEvents txtBody As System.Windows.Forms.TextBox
    Friend WithEvents txtDest As System.Windows.Forms.RichTextBox
    Friend WithEvents ToLabel As System.Windows.Forms.Label

End Class
