<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Chat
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
        Me.pnlMessages = New System.Windows.Forms.Panel()
        Me.pnlDestination = New System.Windows.Forms.Panel()
        Me.lDest = New System.Windows.Forms.Label()
        Me.btnDest = New System.Windows.Forms.Button()
        Me.rtbDestination = New System.Windows.Forms.RichTextBox()
        Me.msgCreate = New ctlMessage3()
        Me.pnlDestination.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMessages
        '
        Me.pnlMessages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMessages.AutoScroll = True
        Me.pnlMessages.BackColor = System.Drawing.Color.White
        Me.pnlMessages.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlMessages.Location = New System.Drawing.Point(0, 0)
        Me.pnlMessages.Name = "pnlMessages"
        Me.pnlMessages.Size = New System.Drawing.Size(301, 272)
        Me.pnlMessages.TabIndex = 11
        '
        'pnlDestination
        '
        Me.pnlDestination.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDestination.BackColor = System.Drawing.Color.White
        Me.pnlDestination.Controls.Add(Me.lDest)
        Me.pnlDestination.Controls.Add(Me.btnDest)
        Me.pnlDestination.Controls.Add(Me.rtbDestination)
        Me.pnlDestination.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlDestination.Location = New System.Drawing.Point(0, 273)
        Me.pnlDestination.Name = "pnlDestination"
        Me.pnlDestination.Size = New System.Drawing.Size(301, 27)
        Me.pnlDestination.TabIndex = 13
        '
        'lDest
        '
        Me.lDest.AutoSize = True
        Me.lDest.BackColor = System.Drawing.Color.White
        Me.lDest.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lDest.Location = New System.Drawing.Point(3, 5)
        Me.lDest.Name = "lDest"
        Me.lDest.Size = New System.Drawing.Size(24, 15)
        Me.lDest.TabIndex = 0
        Me.lDest.Text = "&To:"
        '
        'btnDest
        '
        Me.btnDest.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDest.BackColor = System.Drawing.Color.White
        Me.btnDest.FlatAppearance.BorderSize = 0
        Me.btnDest.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.btnDest.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnDest.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDest.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDest.Image = My.Resources.Resources.ContactSearch16
        Me.btnDest.Location = New System.Drawing.Point(277, 2)
        Me.btnDest.Name = "btnDest"
        Me.btnDest.Size = New System.Drawing.Size(23, 22)
        Me.btnDest.TabIndex = 3
        Me.btnDest.UseVisualStyleBackColor = False
        '
        'rtbDestination
        '
        Me.rtbDestination.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbDestination.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbDestination.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbDestination.Location = New System.Drawing.Point(56, 5)
        Me.rtbDestination.Multiline = False
        Me.rtbDestination.Name = "rtbDestination"
        Me.rtbDestination.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtbDestination.Size = New System.Drawing.Size(222, 17)
        Me.rtbDestination.TabIndex = 1
        Me.rtbDestination.Text = ""
        Me.rtbDestination.WordWrap = False
        '
        'msgCreate
        '
        Me.msgCreate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.msgCreate.BackColor = System.Drawing.Color.White
        Me.msgCreate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.msgCreate.FromText = "From"
        Me.msgCreate.Location = New System.Drawing.Point(0, 295)
        Me.msgCreate.MessageColor = System.Drawing.SystemColors.Window
        Me.msgCreate.Name = "msgCreate"
        Me.msgCreate.Readonly = False
        Me.msgCreate.Rtf = "{\rtf1\ansi\ansicpg1252\deff0\deflang2057{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}" & _
    "}" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "\viewkind4\uc1\pard\f0\fs18\par" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "}" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.msgCreate.Size = New System.Drawing.Size(301, 84)
        Me.msgCreate.TabIndex = 2
        '
        'Chat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.pnlDestination)
        Me.Controls.Add(Me.msgCreate)
        Me.Controls.Add(Me.pnlMessages)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "Message thread"
        Me.Size = New System.Drawing.Size(301, 380)
        Me.pnlDestination.ResumeLayout(False)
        Me.pnlDestination.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents msgCreate As ctlMessage3
    Friend WithEvents pnlMessages As System.Windows.Forms.Panel
    Friend WithEvents pnlDestination As System.Windows.Forms.Panel
    Public WithEvents rtbDestination As System.Windows.Forms.RichTextBox
    Friend WithEvents lDest As System.Windows.Forms.Label
    Friend WithEvents btnDest As System.Windows.Forms.Button

End Class
