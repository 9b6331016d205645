<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlCalendar2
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
        Me.calMon = New System.Windows.Forms.MonthCalendar()
        Me.InfoBody = New System.Windows.Forms.RichTextBox()
        Me.lnkCreate = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'calMon
        '
        Me.calMon.Location = New System.Drawing.Point(0, 8)
        Me.calMon.Name = "calMon"
        Me.calMon.TabIndex = 6
        Me.calMon.Visible = False
        '
        'InfoBody
        '
        Me.InfoBody.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.InfoBody.BackColor = System.Drawing.Color.White
        Me.InfoBody.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InfoBody.Location = New System.Drawing.Point(0, 196)
        Me.InfoBody.Name = "InfoBody"
        Me.InfoBody.ReadOnly = True
        Me.InfoBody.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.InfoBody.Size = New System.Drawing.Size(451, 120)
        Me.InfoBody.TabIndex = 7
        Me.InfoBody.Text = ""
        '
        'lnkCreate
        '
        Me.lnkCreate.ActiveLinkColor = System.Drawing.Color.Navy
        Me.lnkCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkCreate.AutoEllipsis = True
        Me.lnkCreate.ForeColor = System.Drawing.Color.Navy
        Me.lnkCreate.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkCreate.LinkColor = System.Drawing.Color.Navy
        Me.lnkCreate.Location = New System.Drawing.Point(0, 170)
        Me.lnkCreate.Name = "lnkCreate"
        Me.lnkCreate.Size = New System.Drawing.Size(227, 15)
        Me.lnkCreate.TabIndex = 14
        Me.lnkCreate.TabStop = True
        Me.lnkCreate.Text = "New appointment"
        Me.lnkCreate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lnkCreate.Visible = False
        '
        'ctlCalendar2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.lnkCreate)
        Me.Controls.Add(Me.InfoBody)
        Me.Controls.Add(Me.calMon)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "ctlCalendar2"
        Me.Size = New System.Drawing.Size(451, 316)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents calMon As System.Windows.Forms.MonthCalendar
    Friend WithEvents InfoBody As System.Windows.Forms.RichTextBox
    Friend WithEvents lnkCreate As System.Windows.Forms.LinkLabel

End Class
