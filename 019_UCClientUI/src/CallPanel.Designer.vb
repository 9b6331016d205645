<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CallPanel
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
        Me.Caption = New System.Windows.Forms.Label()
        Me.Back = New System.Windows.Forms.Panel()
        Me.pnlCalls = New System.Windows.Forms.Panel()
        Me.lblShadow = New System.Windows.Forms.Label()
        Me.Back.SuspendLayout()
        Me.pnlCalls.SuspendLayout()
        Me.SuspendLayout()
        '
        'Caption
        '
        Me.Caption.BackColor = System.Drawing.Color.Transparent
        Me.Caption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Caption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption.Location = New System.Drawing.Point(0, 0)
        Me.Caption.Name = "Caption"
        Me.Caption.Size = New System.Drawing.Size(257, 36)
        Me.Caption.TabIndex = 31
        Me.Caption.Text = "Call"
        Me.Caption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Back
        '
        Me.Back.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Back.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.Back.BackgroundImage = Global.UCClientUI.My.Resources.Resources.PresenceOps
        Me.Back.Controls.Add(Me.Caption)
        Me.Back.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Back.Location = New System.Drawing.Point(0, 0)
        Me.Back.Name = "Back"
        Me.Back.Size = New System.Drawing.Size(257, 36)
        Me.Back.TabIndex = 32
        '
        'pnlCalls
        '
        Me.pnlCalls.AllowDrop = True
        Me.pnlCalls.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCalls.AutoScroll = True
        Me.pnlCalls.BackColor = System.Drawing.Color.Transparent
        Me.pnlCalls.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pnlCalls.Controls.Add(Me.lblShadow)
        Me.pnlCalls.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlCalls.Location = New System.Drawing.Point(0, 36)
        Me.pnlCalls.Name = "pnlCalls"
        Me.pnlCalls.Size = New System.Drawing.Size(257, 250)
        Me.pnlCalls.TabIndex = 33
        '
        'lblShadow
        '
        Me.lblShadow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblShadow.Image = Global.UCClientUI.My.Resources.Resources.PanelBack
        Me.lblShadow.Location = New System.Drawing.Point(1, 0)
        Me.lblShadow.Name = "lblShadow"
        Me.lblShadow.Size = New System.Drawing.Size(254, 15)
        Me.lblShadow.TabIndex = 0
        '
        'CallPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Controls.Add(Me.pnlCalls)
        Me.Controls.Add(Me.Back)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Name = "CallPanel"
        Me.Size = New System.Drawing.Size(257, 286)
        Me.Back.ResumeLayout(False)
        Me.pnlCalls.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Caption As System.Windows.Forms.Label
    Friend WithEvents Back As System.Windows.Forms.Panel
    Friend WithEvents pnlCalls As System.Windows.Forms.Panel
    Friend WithEvents lblShadow As System.Windows.Forms.Label

End Class
