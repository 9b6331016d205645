''' <summary>
''' A modal dialog for editing the eight statistic settings held by a frmStatistic. Init copies the
''' parent's values into the controls, shows the form with ShowDialog, and writes the edited values
''' back only if the dialog was closed with OK. The OK and Cancel handlers set DialogResult before
''' closing, so Init can read the outcome once ShowDialog returns.
''' </summary>
Public Class StatisticConfig
    Private m_Parent As frmStatistic

    Private Sub OK_Click(sender As System.Object, e As System.EventArgs) Handles OK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As System.Object, e As System.EventArgs) Handles Cancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub StatisticConfig_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    End Sub

    Public Function Init(frmParent As frmStatistic) As Boolean
        On Error GoTo L0

        m_Parent = frmParent
        cmbEntity.Items.Add("Call")
        cmbEntity.Items.Add("Connection")
        cmbEntity.Items.Add("Session")
        ' If Table is empty, the box keeps no text and the check below falls back to the first
        ' item. For example, an empty Table selects "Call".
        cmbEntity.Text = m_Parent.Table
        If cmbEntity.Text.Length = 0 Then
            cmbEntity.SelectedItem = cmbEntity.Items.Item(0)
        End If
        cmbType.Text = m_Parent.StatType
        txtFilter.Text = m_Parent.Filter
        txtStates.Text = m_Parent.States
        cmbPeriod.Text = m_Parent.PeriodType
        txtPeriod.Text = m_Parent.PeriodValue
        cmbDivisions.Text = m_Parent.DivisionsType
        txtDivisions.Text = m_Parent.DivisionsValue

        Me.ShowDialog()

        ' Cancel, or closing the window any other way, leaves every parent value as it was and
        ' returns False.
        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            m_Parent.Table = cmbEntity.Text
            m_Parent.StatType = cmbType.Text
            m_Parent.Filter = txtFilter.Text
            m_Parent.States = txtStates.Text
            m_Parent.PeriodType = cmbPeriod.Text
            m_Parent.PeriodValue = txtPeriod.Text
            m_Parent.DivisionsType = cmbDivisions.Text
            m_Parent.DivisionsValue = txtDivisions.Text
            Init = True
        Else
            Init = False
        End If

        cmbEntity.Focus()
        Exit Function
' Any error is reported through Common.DealError, and Resume Next continues after the failing
' statement. A failed field copy skips only that field, and the dialog is still shown.
L0:
        Common.DealError(Err.Description & "  @  StatisticConfig.Init")
        Resume Next
    End Function
End Class
