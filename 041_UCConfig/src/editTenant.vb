' Edits a tenant and how its licenses are shared out. DrawValues fills grdLicenses from the main
' form's license grid, showing this tenant's allocation and its usage, taken from the
' LICENSEALLOCATION records. SaveValues writes the edited allocations into m_NewValues. The text
' and check handlers store fields named after their controls. CellEndEdit limits each allocation
' using the "Base" value saved in each row's Tag during DrawValues.
Imports UCClient

Public Class editTenant
    Inherits frmEdit


    Private Sub editTenant_DrawValues() Handles Me.DrawValues
        ' When an error occurs, control jumps to L0, which reports it and resumes at the next
        ' statement. Otherwise the code jumps past the handler to L1.
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  editTenant.DrawValues") : Resume Next
L1:

        Dim rRows As Integer
        Dim lRow As Integer
        Dim rCount As Integer

        ' These are the allocation records for this tenant only. Their counts give the usage
        ' column.
        Dim lResults As dbResult = gSession.dbGet("LICENSEALLOCATION", New dbFilter("TenantId", m_Entity.Id))

        Panel1.Parent = TabPage1 : Panel1.Location = New Point(0, 0)
        Panel2.Parent = TabPage2 : Panel2.Location = New Point(0, 0)

        TabPage1.Text = QT("Tenant")

        Dim rType As String
        Dim lPacket As dbPacket, rPacket As dbPacket
        Dim rRow As DataGridViewRow
        For Each rRow In gfrmMain.grdLicenses.Rows

            rType = DirectCast(rRow.Tag, dbPacket).Value("Type")

            Select Case rType
                ' License types in this list never get a row in the tenant grid.
                Case "SDK", "PBX", "FED", "OCS", "DIRECTORY", "CALENDAR", "MATCHING", "VERSION", "ASSURANCE", "TENANT"
                    Continue For
            End Select

            'Check usage
            rCount = 0
            ' Usage is the sum of "Count" over every record whose Code matches the type. A record
            ' with no Count adds 0.
            For Each rPacket In lResults.Entities
                If rType = rPacket.Value("Code") Then
                    rCount = rCount + rPacket.Value("Count", 0)
                End If
            Next

            ' A row is added only when column 1 of the main grid has a value.
            If Len(rRow.Cells(1).Value) > 0 Then
                rRows = Val(m_Entity.Value("Allocated\" & rType))

                'Check total allocated to all tenants
                Dim rAllocated As Integer = 0
                For Each rPacket In gTenants
                    rAllocated = rAllocated + Val(rPacket.Value("Allocated\" & rType))
                Next

                lRow = grdLicenses.Rows.Add(rRow.Cells(0).Value, rRow.Cells(1).Value, rRows, rCount)

                lPacket = DirectCast(rRow.Tag, dbPacket).Clone

                ' Base is the sum over gTenants minus this tenant's own allocation. For example, a
                ' total of 9 with this tenant holding 2 gives Base 7.
                lPacket.Value("Base") = rAllocated - rRows

                grdLicenses.Rows(lRow).Tag = lPacket
            End If
        Next


    End Sub

    Private Sub editTenant_SaveValues() Handles Me.SaveValues
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  editTenant.SaveValues") : Resume Next
L1:

        Dim rCode As String

        For Each lRow As DataGridViewRow In grdLicenses.Rows
            rCode = DirectCast(lRow.Tag, dbPacket).Value("Type")
            ' Column 2 is stored under "Allocated\" plus the type, the same key DrawValues reads.
            m_NewValues.Value("Allocated\" & rCode) = lRow.Cells(2).Value
        Next

    End Sub

    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShortName.TextChanged, txtName.TextChanged, txtDISA.TextChanged
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  editTenant.txt_TextChanged") : Resume Next
L1:

        ' Drops the first three characters of the control name, so txtShortName sets the field
        ' ShortName.
        Dim rField As String = Mid(sender.name, 4)
        m_NewValues.Value(rField, True) = sender.text

    End Sub

    Private Sub chk_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDisabled.CheckStateChanged
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  editTenant.chk_CheckStateChanged") : Resume Next
L1:

        Dim rField As String = Mid(sender.name, 4)
        ' Checked stores "1" and unchecked stores an empty string.
        m_NewValues.Value(rField, True) = IIf(sender.checked, "1", "")

    End Sub

    Private Sub grdLicenses_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdLicenses.CellEndEdit
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  editTenant.grdLicenses_CellLeave") : Resume Next
L1:

        If e.ColumnIndex <> 2 Then Exit Sub

        Dim rRow As DataGridViewRow = grdLicenses.Rows(e.RowIndex)

        Dim rBase As Integer = DirectCast(grdLicenses.Rows(e.RowIndex).Tag, dbPacket).Value("Base")

        ' Limits the entry to between 0 and column 1 minus Base. With 10 in column 1 and Base 7,
        ' typing 5 gives 3 and typing -2 gives 0.
        rRow.Cells(2).Value = Math.Max(0, Math.Min(Val(rRow.Cells(1).Value) - rBase, Val(rRow.Cells(2).Value)))

    End Sub

    Private Sub grdLicenses_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdLicenses.CellEnter
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  editTenant.grdLicenses_CellEnter") : Resume Next
L1:

        If e.ColumnIndex = 2 Then
            ' Entering the allocation column starts editing straight away.
            grdLicenses.BeginEdit(False)
        End If

    End Sub


End Class
