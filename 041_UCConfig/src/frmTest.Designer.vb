<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmTest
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

    Friend WithEvents sitePnlTest As System.Windows.Forms.Panel
    Friend WithEvents siteTestDesc As System.Windows.Forms.Label
    Friend WithEvents siteTestCheck As System.Windows.Forms.Button
    Friend WithEvents Label158 As System.Windows.Forms.Label
    Friend WithEvents Label155 As System.Windows.Forms.Label
    Friend WithEvents siteTestTel As System.Windows.Forms.TextBox
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it with the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTest))
        Me.sitePnlTest = New System.Windows.Forms.Panel()
        Me.siteTestDesc = New System.Windows.Forms.Label()
        Me.siteTestCheck = New System.Windows.Forms.Button()
        Me.Label158 = New System.Windows.Forms.Label()
        Me.Label155 = New System.Windows.Forms.Label()
        Me.siteTestTel = New System.Windows.Forms.TextBox()
        Me.sitePnlTest.SuspendLayout()
        Me.SuspendLayout()
        '
        'sitePnlTest
        '
        Me.sitePnlTest.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sitePnlTest.Controls.Add(Me.siteTestDesc)
        Me.sitePnlTest.Controls.Add(Me.siteTestCheck)
        Me.sitePnlTest.Controls.Add(Me.Label158)
        Me.sitePnlTest.Controls.Add(Me.Label155)
        Me.sitePnlTest.Controls.Add(Me.siteTestTel)
        Me.sitePnlTest.Location = New System.Drawing.Point(12, 12)
        Me.sitePnlTest.Name = "sitePnlTest"
        Me.sitePnlTest.Size = New System.Drawing.Size(477, 121)
        Me.sitePnlTest.TabIndex = 108
        '
        'siteTestDesc
        '
        Me.siteTestDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteTestDesc.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.siteTestDesc.Location = New System.Drawing.Point(114, 54)
        Me.siteTestDesc.Name = "siteTestDesc"
        Me.siteTestDesc.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.siteTestDesc.Size = New System.Drawing.Size(362, 55)
        Me.siteTestDesc.TabIndex = 107
        Me.siteTestDesc.Text = "Enter a telephone number to see what would be dialed from this site."
        '
        'siteTestCheck
        '
        Me.siteTestCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteTestCheck.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.siteTestCheck.Enabled = False
        Me.siteTestCheck.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.siteTestCheck.Location = New System.Drawing.Point(385, 23)
        Me.siteTestCheck.Margin = New System.Windows.Forms.Padding(0)
        Me.siteTestCheck.Name = "siteTestCheck"
        Me.siteTestCheck.Size = New System.Drawing.Size(91, 25)
        Me.siteTestCheck.TabIndex = 18
        Me.siteTestCheck.Text = "&Check"
        '
        'Label158
        '
        Me.Label158.AutoSize = True
        Me.Label158.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label158.Location = New System.Drawing.Point(0, 0)
        Me.Label158.Name = "Label158"
        Me.Label158.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label158.Size = New System.Drawing.Size(31, 18)
        Me.Label158.TabIndex = 21
        Me.Label158.Text = "Test"
        '
        'Label155
        '
        Me.Label155.AutoSize = True
        Me.Label155.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label155.Location = New System.Drawing.Point(0, 24)
        Me.Label155.Name = "Label155"
        Me.Label155.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Label155.Size = New System.Drawing.Size(111, 18)
        Me.Label155.TabIndex = 16
        Me.Label155.Text = "&Telephone number:"
        '
        'siteTestTel
        '
        Me.siteTestTel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.siteTestTel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.siteTestTel.Location = New System.Drawing.Point(114, 24)
        Me.siteTestTel.Name = "siteTestTel"
        Me.siteTestTel.Size = New System.Drawing.Size(268, 23)
        Me.siteTestTel.TabIndex = 17
        '
        'frmTest
        '
        Me.AcceptButton = Me.siteTestCheck
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(504, 149)
        Me.Controls.Add(Me.sitePnlTest)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTest"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Number Test"
        Me.TopMost = True
        Me.sitePnlTest.ResumeLayout(False)
        Me.sitePnlTest.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
