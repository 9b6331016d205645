' Hosts one add/edit dialog for a configuration entity of a given type, such as DEVICE, USER or
' TENANT. ShowAdd or ShowEdit must run first: they set m_Type and m_Filter, load the stored entity
' into m_Entity, build a property grid from its sub-packets, fill Panel controls by naming
' convention, raise DrawValues and show the form. Grid edits go to both m_Entity and m_NewValues.
' OK raises SaveValues, then creates the entity when m_Filter is Nothing or updates it through
' m_Filter otherwise. A DEVICE short name holding "-" or "," expands into one device per number in
' each range.
Imports System.Windows.Forms
Imports UCClient
Public Class frmEdit
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Entity as loaded by ShowEdit; grid reads and edits and the checkbox drawing all go through
    ''' it.
    ''' </summary>
    Friend m_Entity As dbPacket
    ''' <summary>
    ''' Type name without any "_" suffix, passed to every gSession call.
    ''' </summary>
    Friend m_Type As String
    ''' <summary>
    ''' Nothing means add mode, so OK creates; once set, OK updates the matching entity instead.
    ''' </summary>
    Friend m_Filter As dbFilter = Nothing
    ''' <summary>
    ''' Only the fields handed to dbCreate or dbSet on OK, so unchanged fields are not written.
    ''' </summary>
    Friend m_NewValues As New dbValues
    ''' <summary>
    ''' Fallback value DrawCheck uses when the entity has no value for a checkbox.
    ''' </summary>
    Friend m_CheckDefault As String = "0"
    ''' <summary>
    ''' SaveValues handlers set this to True to stop OK before anything is saved.
    ''' </summary>
    Friend m_Cancel As Boolean = False

    Friend WithEvents m_PropertyBag As PropertyBag = New PropertyBag

    ''' <summary>
    ''' Raised after loading and before Show, so handlers can fill extra controls from m_Entity.
    ''' </summary>
    Public Event DrawValues()
    ''' <summary>
    ''' Raised first in OK so handlers can copy control values into m_NewValues or veto through
    ''' m_Cancel.
    ''' </summary>
    Public Event SaveValues()

    Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        On Error GoTo PROC_ERR

Dim xResult As New dbResult
Dim xValue As Boolean
Dim xShortName As String = ""
Dim xClassType As String = ""
Dim KeyWord As String = ""
Dim xValues As String

        ' Cleared before raising so a veto from an earlier press does not carry over.
        m_Cancel = False
        RaiseEvent SaveValues()
        If m_Cancel = True Then Exit Sub

        ' Input stays disabled while saving, because Application.DoEvents in the batch loop
        ' processes clicks that could otherwise start a second save.
        Tabs.Enabled = False
        OK_Button.Enabled = False
        Cancel_Button.Enabled = False

        If m_Filter Is Nothing Then
            On Error Resume Next
            ' Late-bound, so a form without txtShortName raises here; Resume Next leaves
            ' xShortName empty and the code falls through to a single create.
            xShortName = CObj(Me).txtShortName.text
            On Error GoTo PROC_ERR

            ' Batch mode is only for DEVICE with a range or list in the short name; anything else
            ' is one plain create.
            If m_Type = "DEVICE" = True And (InStr(xShortName, "-") > 0 Or InStr(xShortName, ",") > 0) Then

                xValues = xShortName
                ' True when no name was typed, which makes each device get a generated name.
                xValue = Len(CObj(Me).txtName.text) = 0
                xClassType = m_NewValues.Value("ClassType")

                ' Example "L10-12,15" gives ranges "L10-12" and "15"; the first creates L10, L11
                ' and L12. KeyWord is not cleared between ranges, so "15" reuses "L" and creates
                ' L15.
                Dim Ranges() As String = xShortName.Split(","c)
                Dim xRange As String
                Dim xValue1, xValue2, ndx As Long


                For Each xRange In Ranges
                    ' The checks run in order, so when a range holds several markers "##" wins
                    ' over "L", and "L" over "A".
                    If InStr(xRange, "A", vbTextCompare) > 0 Then KeyWord = "A"
                    If InStr(xRange, "L", vbTextCompare) > 0 Then KeyWord = "L"
                    If InStr(xRange, "##", vbTextCompare) > 0 Then KeyWord = "##"
                    xRange = Replace(Replace(Replace(xRange, "L", "", , , vbTextCompare), "A", "", , , vbTextCompare), "##", "")
                    ' Appending "-" makes a range without a dash parse as one number: "15" gives
                    ' xValue1 15 and an empty remainder, so Val yields 0 and xValue2 is then set
                    ' to 15.
                    xValue1 = Val(Mid(xRange, 1, InStr(xRange & "-", "-") - 1))
                    xValue2 = Val(Mid(xRange, InStr(xRange & "-", "-") + 1))
                    If xValue2 = 0 Then xValue2 = xValue1
                    If xValue2 < xValue1 Then
                        MsgBox(basUCConfig.QT("The range <1>-<2> is invalid. Please correct and try again.", , xValue1, xValue2), MsgBoxStyle.Exclamation)
                        Tabs.Enabled = True
                        OK_Button.Enabled = True
                        Cancel_Button.Enabled = True
                        Exit Sub
                    ElseIf (xValue2 - xValue1) >= 500 Then
                        MsgBox(basUCConfig.QT("The range <1>-<2> is to large. Please limit the range to a maximum of 500 devices.", , xValue1, xValue2), MsgBoxStyle.Exclamation)
                        Tabs.Enabled = True
                        OK_Button.Enabled = True
                        Cancel_Button.Enabled = True
                        Exit Sub
                    Else
                        For ndx = xValue1 To xValue2
                            If xClassType = "DV" Then
                                ' Val of a missing license value is 0, so the row count always
                                ' reaches it and no DV device is created; Exit For ends only this
                                ' range's loop.
                                If gfrmMain.grdDevice_DV.Rows.Count >= Val(gfrmMain.gLicenses.Value("Licenses\Virtual\Value")) Then
                                    MsgBox(basUCConfig.QT("Number of licenses exceeded:") & " " & Val(gfrmMain.gLicenses.Value("Licenses\Virtual\Value")), vbExclamation, gAppDisplayName)
                                    Exit For
                                End If
                            End If
                            ' Looks up the short name within the same EquipmentId; numbers that
                            ' already exist are skipped silently.
                            xResult = gSession.dbGet("DEVICE", New dbFilter("EquipmentId=" & m_NewValues.Value("EquipmentId").ToString & ",ShortName=" & KeyWord & ndx), New dbFields("Id"))
                            If Len(xResult.FirstEntity.Value("Id")) = 0 Then
                                m_NewValues.Value("ShortName") = KeyWord & ndx
                                If xValue Then
                                    Select Case xClassType
                                        ' Example: ClassType "DT" and number 12 give "Trunk 12";
                                        ' types other than DA and DT get "Ext".
                                        Case Is = "DA" : m_NewValues.Value("Name") = "Agent " & ndx
                                        Case Is = "DT" : m_NewValues.Value("Name") = "Trunk " & ndx
                                        Case Else : m_NewValues.Value("Name") = "Ext " & ndx
                                    End Select
                                End If
                                xResult = gSession.dbCreate(m_Type, m_NewValues)
                                ' Shows the number being created while DoEvents repaints; the
                                ' typed ranges are written back after the loop.
                                CObj(Me).txtshortname.text = KeyWord & ndx
                                Application.DoEvents()
                            End If
                        Next ndx
                    End If
                Next xRange

                'restore previously entered ranges
                CObj(Me).txtshortname.text = xValues
            Else
                xResult = gSession.dbCreate(m_Type, m_NewValues)
            End If
            ' After a create, later OK presses update the new entity. In batch mode xResult comes
            ' from whichever gSession call ran last.
            If xResult.Success Then m_Filter = New dbFilter("Id=" & xResult.Packet.Id)
        Else
            xResult = gSession.dbSet(m_Type, m_Filter, m_NewValues)

        End If
        Tabs.Enabled = True
        OK_Button.Enabled = True
        Cancel_Button.Enabled = True

        ' A call with no sender saves but leaves the form open.
        If sender Is Nothing Then Exit Sub

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  frmEdit.OK_Button_Click")
        Resume Next

    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        On Error GoTo PROC_ERR

        ' Closes without raising SaveValues or writing anything.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  frmEdit.Cancel_Button_Click")
        Resume Next

    End Sub

    Sub ShowAdd(ByVal sType As String, ByVal xValues As dbValues)
        On Error GoTo PROC_ERR

        Me.MinimumSize = Me.Size
        ' Keeps the text before the first "_": "DEVICE_DV" gives "DEVICE". The appended "_" makes
        ' a name without one come back whole.
        m_Type = Mid(sType, 1, InStr(sType & "_", "_") - 1)
        ' m_Entity starts empty in add mode, so grid lookups and DrawCheck find no stored values.
        m_Entity = New dbValues
        ' When xValues is Nothing, the empty m_NewValues from the field initializer is kept.
        If xValues Is Nothing Then Else m_NewValues = xValues

        ' The second tab stays only for USER and TENANT, under a type-specific caption.
        Select Case m_Type
            Case Is = "USER" : Tabs.TabPages.Item(1).Text = basUCConfig.QT("Telephony")
            Case Is = "TENANT" : Tabs.TabPages.Item(1).Text = basUCConfig.QT("Licensing")
            Case Else : Tabs.TabPages.RemoveAt(1)
        End Select

        Me.Text = basUCConfig.QT(Me.Text)

        RaiseEvent DrawValues()
        Me.Show()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        On Error Resume Next
        DealError(Err.Description & "  @  frmEdit.ShowAdd")
        Resume Next

    End Sub

    Sub ShowEdit(ByVal sType As String, ByVal flt As dbFilter)
        On Error GoTo PROC_ERR

        Dim xResult As dbResult
        Dim xType As Type
        Dim xProperty As dbPacket
        Dim xName As String = ""
        Dim xCategory As String = ""
        Dim xDescription As String = ""
        Dim xEntity As Entity

        Me.MinimumSize = Me.Size
        m_Type = Mid(sType, 1, InStr(sType & "_", "_") - 1)
        m_Filter = flt

        Select Case m_Type
            Case Is = "USERPROFILE"
                Tabs.TabPages.RemoveAt(1)
                xResult = gSession.dbGet(m_Type, flt, New dbFields("All,Settings"), Nothing, New dbOptions("MergeValues"))
            Case Is = "DEVICE"
                Tabs.TabPages.RemoveAt(1)
                xResult = gSession.dbGet(m_Type, flt, New dbFields("All,State"), Nothing, New dbOptions("MergeValues"))
                ' The equipment's PbxType and PbxFullType are copied under names starting with "_"
                ' so DrawValues handlers can read them from the device.
                If Len(xResult.FirstEntity.Value("EquipmentId")) > 0 Then
                    xEntity = gSession.dbGetEntity("EQUIPMENT", New dbFilter("Id", xResult.FirstEntity.Value("EquipmentId")))
                    If Not xEntity Is Nothing Then
                        xResult.FirstEntity.Value("_PbxType") = xEntity.Value("PbxType")
                        xResult.FirstEntity.Value("_PbxFullType") = xEntity.Value("PbxFullType")
                    End If
                End If
            Case Is = "USER"
                Tabs.TabPages.Item(1).Text = basUCConfig.QT("Telephony")
                xResult = gSession.dbGet(m_Type, flt, New dbFields("All,CurrentTel,State"), Nothing, New dbOptions("MergeValues"))
            Case Is = "TENANT"
                Tabs.TabPages.Item(1).Text = basUCConfig.QT("Licensing")
                xResult = gSession.dbGet(m_Type, flt, New dbFields("All,State"), Nothing, New dbOptions("MergeValues"))
            Case Else
                Tabs.TabPages.RemoveAt(1)
                xResult = gSession.dbGet(m_Type, flt, New dbFields("All,State"), Nothing, New dbOptions("MergeValues"))
        End Select

        ' A failed load leaves an empty packet, so the loops below and later lookups still have an
        ' object to work on.
        If xResult.Success Then m_Entity = xResult.FirstEntity Else m_Entity = New dbPacket

        For Each xProperty In m_Entity.SubPackets
            xName = xProperty.Name
            ' GetPropertyType rewrites xName into display text through its ByRef parameter, so the
            ' raw sub-packet name is kept in EditorTypeName for the GetValue and SetValue lookups.
            xType = GetPropertyType(xName, m_Type, xCategory, xDescription)
            Dim p As New PropertySpec(xName, xType, xCategory, xDescription)
            p.EditorTypeName = xProperty.Name
            m_PropertyBag.Properties.Add(p)
        Next

        grdProperties.SelectedObject = m_PropertyBag
        Me.Text = basUCConfig.QT("Edit: <1 entry>", , xResult.Rows("Entities").Count)
        ' Remote entities get a marked caption and a disabled form, so they cannot be edited.
        If IsTrue(m_Entity.Value("Remote")) Then
            Me.Text = Me.Text & " " & basUCConfig.QT("(Remote)")
            Me.Enabled = False
        End If
        Dim ctlP, ctl As Control

        ' Only controls placed directly in containers named "Panel..." are bound. The name after
        ' the three-letter prefix, with "_" turned into ".", is the value key: "txtSettings_Email"
        ' reads "Settings.Email".
        For Each ctlP In Me.Controls
            If UCase(Mid(ctlP.Name, 1, 5)) = "PANEL" Then
                For Each ctl In ctlP.Controls
                    If UCase(Mid(ctl.Name, 1, 3)) = "TXT" Then
                        ctl.Text = m_Entity.Value(Replace(Mid(ctl.Name, 4), "_", "."))
                    ElseIf UCase(Mid(ctl.Name, 1, 3)) = "CMB" Then
                        ' Combos whose names end in "Id" hold an id, so SetComboId is used instead
                        ' of setting the text.
                        If UCase(Microsoft.VisualBasic.Right(ctl.Name, 2)) = "ID" Then
                            SetComboId(ctl, m_Entity.Value(Replace(Mid(ctl.Name, 4), "_", ".")))
                        Else
                            ctl.Text = m_Entity.Value(Replace(Mid(ctl.Name, 4), "_", "."))
                        End If
                    ElseIf UCase(Mid(ctl.Name, 1, 3)) = "CHK" Then
                        DrawCheck(ctl)
                    End If
                Next ctl
            End If
        Next ctlP

        RaiseEvent DrawValues()
        ' Starting from an empty m_NewValues means the update on OK carries only later edits. This
        ' compares the full sType, so only exactly "USERPROFILE" keeps what m_NewValues already
        ' holds.
        If sType <> "USERPROFILE" Then m_NewValues = New dbValues

        Me.Show()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        On Error Resume Next
        DealError(Err.Description & "  @  frmEdit.ShowEdit")
        Resume Next

    End Sub
    Friend Sub DrawCheck(ByVal chk As CheckBox)
        On Error GoTo PROC_ERR

        Dim xName As String = Mid(chk.Name, 4)
        Dim CheckValue As String

        ' Keys use the same naming rule as the panel loop; a missing value falls back to
        ' m_CheckDefault.
        CheckValue = m_Entity.Value(Replace(xName, "_", "."), m_CheckDefault)
        ' "*" shows as the third, indeterminate state; any other value gives a plain checked or
        ' unchecked box.
        If CheckValue = "*" Then
            chk.Checked = True
            chk.ThreeState = True
            chk.CheckState = CheckState.Indeterminate
        ElseIf IsTrue(CheckValue) Then
            chk.Checked = True
        Else
            chk.Checked = False
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  frmEdit.DrawCheck")
        Resume Next

    End Sub

    Private Sub m_PropertyBag_GetValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs) Handles m_PropertyBag.GetValue
        On Error GoTo PROC_ERR

        ' Spaces are removed from the stored sub-packet name before the lookup.
        e.Value = m_Entity.Value(Replace(e.Property.EditorTypeName, " ", ""))

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  frmEdit.PropertyBag_GetValue")
        Resume Next

    End Sub

    Private Sub m_PropertyBag_SetValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs) Handles m_PropertyBag.SetValue
        On Error GoTo PROC_ERR

        ' Writing to m_Entity lets the grid read the edit back; writing to m_NewValues queues it
        ' for saving on OK.
        m_Entity.Value(Replace(e.Property.EditorTypeName, " ", ""), True) = e.Value
        m_NewValues.Value(Replace(e.Property.EditorTypeName, " ", ""), True) = e.Value

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  frmEdit.PropertyBag_SetValue")
        Resume Next

    End Sub

    ''' <summary>
    ''' Every property is typed as String. The ByRef arguments return display name, category and
    ''' description; example: "Settings.Email" falls through the Select and gets category
    ''' "Settings".
    ''' </summary>
    Function GetPropertyType(ByRef sName As String, ByVal sEntity As String, ByRef sCategory As String, ByRef sDescription As String)
        On Error GoTo PROC_ERR

        Dim xResult As System.Type = GetType(String)

        sName = Common.Proper(sName)
        sEntity = Common.Proper(sEntity)

        sCategory = "Miscellaneous"
        sDescription = ""

        If InStr(sName, ".") > 0 Then sCategory = Mid(sName, 1, InStr(sName, ".") - 1)

        Select Case UCase(sName)
            Case Is = "CLASSTYPE"
                sName = "Class type"
                ' The leading space sorts these categories ahead of those starting with a letter
                ' in an alphabetical order.
                sCategory = " General"
                sDescription = "The class type of the <1>"
            Case Is = "NAME"
                sCategory = " General"
                sDescription = "The name of the " & sEntity
            Case Is = "SHORTNAME"
                sName = "Short name"
                sCategory = " General"
                sDescription = "A short name that uniquely identifies the <1>"

                'STATE values
            Case Is = "STATE"
                sCategory = " State values"
                sDescription = ""
            Case Is = "CURRENTTEL"
                sName = "Current tel"
                sCategory = " State values"
                sDescription = ""
            Case Is = "USERSTATE"
                sName = "User state"
                sCategory = " State values"
                sDescription = ""
            Case Is = "ABSENCETEXT"
                sName = "Absence text"
                sCategory = " State values"
                sDescription = ""

                'hotdesking
            Case Is = "NOAUTOLOGIN"
                sName = "No auto login"
                sCategory = "Hotdesking"
                sDescription = ""

                'security
            Case Is = "PASSWORD"
                sCategory = "Security"
                sDescription = ""
            Case Is = "POLICYID"
                sName = "Policy id"
                sCategory = "Security"
                sDescription = ""

                'advanced
            Case Is = "DISABLED"
                sCategory = "Advanced"
                sDescription = ""
            Case Is = "DEVICEID"
                sName = "Device Id"
                sCategory = "Advanced"
                sDescription = ""
            Case Is = "ID"
                sCategory = "Advanced"
                sDescription = "A string representing the unique identity of the <1>"

        End Select

        ' "<1>" in a description is passed to basUCConfig.QT as the placeholder for the entity
        ' name argument.
        sName = basUCConfig.QT(sName)
        sCategory = basUCConfig.QT(sCategory)
        sDescription = basUCConfig.QT(sDescription, , basUCConfig.QT(sEntity))

        Return xResult

PROC_EXIT:
        Exit Function

PROC_ERR:
        DealError(Err.Description & "  @  frmEdit.GetPropertyType")
        Resume Next

    End Function

    Private Sub frmEdit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo PROC_ERR

        UCClientUI.UCClientUi.Translate(Me)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  frmEdit.Load")
        Resume Next

    End Sub

    Private Sub Tabs_TabIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tabs.TabIndexChanged

    End Sub
End Class
