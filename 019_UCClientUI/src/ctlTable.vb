' Shows a dbPacket list as a read-only grid with one row per sub-packet. Each column's
' DataPropertyName picks the value to show from that packet. Render fills rows and stores each
' packet on its row, and extra packet values become per-cell actions that CellClick sends through
' DoAction. GetValues reads the text columns back into a new packet. The constructor sets white
' selection colours and full-row single select, so clicks signal actions rather than show a
' highlight.
Option Strict Off
Option Explicit On

Imports UCClient.Common

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ctlTable
    Inherits System.Windows.Forms.DataGridView

    Private Label1 As New Label
    Private Label2 As New Label
    Private Label3 As New Label

    ''' <summary>
    ''' A cell's action string comes with Nothing, while a plain row click sends "Click" with that
    ''' row's packet.
    ''' </summary>
    Public Event DoAction(ByVal sCommand As String, ByVal pPacket As UCClient.dbPacket)

    Public Sub Render(ByVal xValues As UCClient.dbPacket)

        On Error GoTo DoneError

        Dim dr As DataGridViewRow = Nothing
        Dim bShowIcons As Boolean = False
        Dim lv As ListViewGroup = Nothing

        Dim sImage As String
        Dim cs As New DataGridViewCellStyle

        ' Rows are cleared before the Nothing check, so Render(Nothing) empties the grid.
        Rows.Clear()
        If xValues Is Nothing Then Exit Sub

        ' One bold italic style is shared by every cell of rows whose "Bold" value is true.
        cs.Font = New Font(Font, Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic)

        ' Cells are filled by position, with counter i kept in step with the Columns order, so the
        ' column collection defines the cell layout.
        For Each xItem As UCClient.dbPacket In xValues.SubPackets

            Dim i As Integer = 0
            dr = New DataGridViewRow
            dr.CreateCells(Me)
            dr.Height = 16
            For Each c As DataGridViewColumn In Columns
                sImage = xItem.Value(c.DataPropertyName)

                ' A column bound to "Start", in any case, is formatted through NiceDateTime before
                ' display.
                If UCase(c.DataPropertyName) = "START" Then
                    sImage = NiceDateTime(sImage, False)
                End If

                Select Case UCase(c.CellType.ToString)
                    Case "SYSTEM.WINDOWS.FORMS.DATAGRIDVIEWIMAGECELL"
                        ' Image columns look up a branding image by name and fall back to
                        ' "Blank1", so a missing name still leaves an image in the cell.
                        Dim p As Bitmap = libBranding.GetBrandingImage(xItem.Value("Picture", c.DataPropertyName))
                        If p Is Nothing Then
                            dr.Cells(i).Value = libBranding.GetBrandingImage("Blank1")
                        Else
                            dr.Cells(i).Value = p
                        End If
                    Case "SYSTEM.WINDOWS.FORMS.DATAGRIDVIEWLINKCELL"
                        dr.Cells(i).Value = sImage
                    Case Else
                        dr.Cells(i).Value = sImage
                End Select

                ' For a column bound to X, the packet's "XAction" value becomes the cell's click
                ' action. An empty value makes a click fall back to the row event.
                dr.Cells(i).Tag = xItem.Value(c.DataPropertyName & "Action")
                If IsTrue(xItem.Value("Bold")) Then dr.Cells(i).Style = cs
                i += 1
            Next

            ' The row keeps its source packet so CellClick can pass it on.
            dr.Tag = xItem
            Rows.Add(dr)
            sImage = xItem.Value("Picture")
        Next

        'Does this space on the left, if so it means that we're hiding the table
        'and need to leave a gap for the border line.
        If BorderStyle = Windows.Forms.BorderStyle.None And Me.Left <> 0 Then
            ' Three 1 px silver lines are drawn: one across the top and one down each side, ending
            ' 2 px above the bottom of the header row.
            Dim iHeight As Integer = Me.ColumnHeadersHeight - 2

            Label1.Parent = Me
            Label2.Parent = Me
            Label3.Parent = Me

            Label1.BackColor = Color.Silver
            Label2.BackColor = Color.Silver
            Label3.BackColor = Color.Silver

            Label1.Top = 0
            Label1.Left = 0
            Label1.Width = Me.Width
            Label1.Height = 1

            Label2.Top = 0
            Label2.Left = 0
            Label2.Width = 1
            Label2.Height = iHeight

            Label3.Top = 0
            Label3.Left = Me.Width - 1
            Label3.Width = 1
            Label3.Height = iHeight

            Label1.Visible = True
            Label2.Visible = True
            Label3.Visible = True
        Else
            Label1.Visible = False
            Label2.Visible = False
            Label3.Visible = False
        End If

        ' Clearing the selection stops the grid showing its first row as selected after a refill.
        ClearSelection()

        Exit Sub

DoneError:
        DealError(Err.Description & "  @  ctlTable.Render")

        Resume Next

    End Sub


    Public Sub New()
        ' Any error is logged through DealError, and Resume Next continues with the statement
        ' after the failing one.
        On Error GoTo DoneError

        Me.BackgroundColor = System.Drawing.Color.White
        Me.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CellBorderStyle = DataGridViewCellBorderStyle.None
        Me.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.ColumnHeadersHeight = 25
        Me.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing

        Me.AllowUserToResizeRows = False
        Me.AllowUserToAddRows = False
        Me.AllowUserToDeleteRows = False
        Me.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.EditMode = DataGridViewEditMode.EditProgrammatically
        Me.RowHeadersVisible = False
        Me.RowsDefaultCellStyle.BackColor = Color.White
        ' Selection colours equal the normal colours, so a selected row looks the same as an
        ' unselected one.
        Me.RowsDefaultCellStyle.SelectionBackColor = Color.White
        Me.RowsDefaultCellStyle.SelectionForeColor = Color.Black
        Me.RowsDefaultCellStyle.ForeColor = Color.Black
        Me.MultiSelect = False
        Me.ScrollBars = ScrollBars.Vertical
        Me.ShowEditingIcon = False

        Exit Sub
DoneError:
        DealError(Err.Description & "  @  ctlTable.New")
        Resume Next
    End Sub


    Private Sub ctlTable_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellClick
        On Error GoTo DoneError
        ' Row index -1 is the column header, which raises nothing.
        If e.RowIndex = -1 Then Exit Sub

        Dim c As DataGridViewCell = Me.Rows(e.RowIndex).Cells(e.ColumnIndex)
        ' A cell's own action wins over the row click. Only cells with an empty tag send "Click"
        ' with the row packet.
        If Len(c.Tag) > 0 Then
            RaiseEvent DoAction(c.Tag, Nothing)
        Else
            RaiseEvent DoAction("Click", Me.Rows(e.RowIndex).Tag)
        End If

        Exit Sub
DoneError:
        DealError(Err.Description & "  @  ctlTable.New")
        Resume Next
    End Sub


    Public Function GetValues(Optional ByVal sItem As String = "Item") As UCClient.dbPacket
        On Error GoTo DoneError

        ' The result is named sItem plus "s", with one child per row named sItem plus a number
        ' from 1. With the default this gives "Items" containing "Item1", "Item2" and so on.
        GetValues = New UCClient.dbPacket(sItem & "s")

        Dim i As Integer = 1
        For Each r As DataGridViewRow In Rows
            Dim x As New UCClient.dbPacket(sItem & i)
            For Each c As DataGridViewColumn In Columns
                ' Only text-box columns with a bound name are copied back. Image and link columns
                ' are left out.
                If TypeOf c.CellTemplate Is DataGridViewTextBoxCell Then
                    If Len(c.DataPropertyName) > 0 Then
                        x.Value(c.DataPropertyName) = r.Cells(c.Index).Value
                    End If
                End If
            Next
            GetValues.Append(x)
            i += 1
        Next

        Exit Function
DoneError:
        DealError(Err.Description & "  @  ctlTable.GetValues")
        Resume Next
    End Function

End Class
