<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlHomePagePhoto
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
        Me.MenuPanel = New System.Windows.Forms.Panel
        Me.InfoTitle = New System.Windows.Forms.Label
        Me.InfoPanel = New System.Windows.Forms.Panel
        Me.InfoBody = New System.Windows.Forms.Label
        Me.InfoPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuPanel
        '
        Me.MenuPanel.BackColor = System.Drawing.Color.Transparent
        Me.MenuPanel.Location = New System.Drawing.Point(274, 6)
        Me.MenuPanel.Name = "MenuPanel"
        Me.MenuPanel.Size = New System.Drawing.Size(170, 210)
        Me.MenuPanel.TabIndex = 0
        '
        'InfoTitle
        '
        Me.InfoTitle.AutoSize = True
        Me.InfoTitle.BackColor = System.Drawing.Color.Transparent
        Me.InfoTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.InfoTitle.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoTitle.ForeColor = System.Drawing.Color.Black
        Me.InfoTitle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.InfoTitle.Location = New System.Drawing.Point(3, 3)
        Me.InfoTitle.Name = "InfoTitle"
        Me.InfoTitle.Size = New System.Drawing.Size(0, 20)
        Me.InfoTitle.TabIndex = 2
        Me.InfoTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'InfoPanel
        '
        Me.InfoPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.InfoPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.InfoPanel.Controls.Add(Me.InfoBody)
        Me.InfoPanel.Controls.Add(Me.InfoTitle)
        Me.InfoPanel.Location = New System.Drawing.Point(3, 6)
        Me.InfoPanel.Name = "InfoPanel"
        Me.InfoPanel.Size = New System.Drawing.Size(265, 210)
        Me.InfoPanel.TabIndex = 3
        '
        'InfoBody
        '
        Me.InfoBody.AutoEllipsis = True
        Me.InfoBody.BackColor = System.Drawing.Color.Transparent
        Me.InfoBody.Cursor = System.Windows.Forms.Cursors.Default
        Me.InfoBody.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoBody.ForeColor = System.Drawing.Color.Black
        Me.InfoBody.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.InfoBody.Location = New System.Drawing.Point(3, 32)
        Me.InfoBody.Name = "InfoBody"
        Me.InfoBody.Size = New System.Drawing.Size(257, 178)
        Me.InfoBody.TabIndex = 3
        '
        'ctlHomePagePhoto
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Controls.Add(Me.InfoPanel)
        Me.Controls.Add(Me.MenuPanel)
        Me.Name = "ctlHomePagePhoto"
        Me.Size = New System.Drawing.Size(450, 220)
        Me.InfoPanel.ResumeLayout(False)
        Me.InfoPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InfoTitle As System.Windows.Forms.Label
    Public WithEvents MenuPanel As System.Windows.Forms.Panel
    Public WithEvents InfoPanel As System.Windows.Forms.Panel
    Friend WithEvents InfoBody As System.Windows.Forms.Label

End Class
