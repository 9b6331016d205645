' A toolbar user control that shows a set of buttons chosen by entity type and passes clicks and
' search input to its host through two events. Setting EntityType first resets every item's
' visibility and then adjusts it for that type. Add, Edit, Remove, Duplicate and Print report a
' key taken from their control name. Task and custom items report their Tag. The search box shows
' an italic gray placeholder while empty, and both SearchText and SearchChanged report that state
' as an empty string.
Imports System.ComponentModel
Public Class ctlToolbar
    ''' <summary>
    ''' The button string is always upper case: either the control name without its first two
    ''' characters, or an item's Tag.
    ''' </summary>
    Public Event ButtonClick(ByVal sender As Object, ByVal sButton As String)
    Public Event SearchChanged(ByVal sender As Object, ByVal sText As String)


    ''' <summary>
    ''' Stores the entity type upper-cased, exactly as the Select Case labels are written.
    ''' </summary>
    Private m_EntityType As String
    <Browsable(True)>
    Public Property EntityType() As String
        Get
            Return m_EntityType
        End Get
        Set(value As String)
            ' Upper-casing lets callers pass any casing, so "user" still matches the "USER" case.
            m_EntityType = UCase(value)
            ' These defaults are applied before the Select on every assignment, so switching from
            ' one type to another leaves no buttons visible from the earlier type.
            tsAdd.Visible = True
            tsDuplicate.Visible = False
            tsEdit.Visible = True
            tsRemove.Visible = True
            tsShowDisabled.Visible = False
            tsPrint.Visible = False
            tsTasks.Visible = True
            tsTask1.Visible = True
            tsTask2.Visible = False
            tsTask3.Visible = False
            tsTask4.Visible = False
            tsCustom1.Visible = False
            tsCustom2.Visible = False
            tsSearch.Visible = True
            tsLabel.Visible = True

            Select Case m_EntityType
                Case "USER"
                    tsTask1.Text = "Apply user settings"
                    tsTask1.Tag = "SendSettings"
                    tsShowDisabled.Visible = True
                    ' Calling the click handler with Nothing flips the show-disabled state and
                    ' raises SearchChanged at once, so the host gets an initial filter when the
                    ' type is set.
                    tsShowDisabled_Click(Nothing, Nothing)

                Case "TENANT"
                    tsTasks.Visible = False
                    tsShowDisabled.Visible = True
                    tsShowDisabled_Click(Nothing, Nothing)

                Case "COMPUTER_PC"
                    ' The branding setting "ShowPackages", which defaults to "1", decides whether
                    ' the package task is offered or the task menu is hidden.
                    If IsTrue(libBranding.GetBrandingText("ShowPackages", "1")) = True Then
                        tsTask1.Text = "Send software package"
                        tsTask1.Tag = "SendPackage"
                    Else
                        tsTasks.Visible = False
                    End If

                Case "PACKAGE_PC"
                    tsTask1.Text = "Import package"
                    tsTask1.Tag = "ImportPackage"

                Case "USERPROFILE"
                    tsTask1.Text = "Create new settings from user"
                    tsTask1.Tag = "CreateProfile"

                Case "DEVICE_DE", "DEVICE_DT", "DEVICE_DS"
                    tsTask1.Text = "Reset"
                    tsTask1.Tag = "Reset"

                Case "CALL"
                    tsAdd.Visible = False
                    tsEdit.Visible = False
                    tsRemove.Visible = False
                    tsTasks.Visible = False

                Case "AVAILABILITY"
                    tsAdd.Visible = False
                    tsEdit.Visible = False
                    tsRemove.Visible = False
                    tsTasks.Visible = False
                    tsCustom1.Visible = False

                Case "CALLHISTORY"
                    tsAdd.Visible = False
                    tsEdit.Visible = False
                    tsRemove.Visible = False
                    tsTasks.Visible = False
                    tsCustom1.Visible = True
                    tsCustom1.Tag = "FILTER"
                    tsCustom1.Text = basUCConfig.QT("&Filter", True, "", "")
                    tsCustom1.Image = My.Resources.Filter

                Case "SESSION"
                    tsAdd.Visible = False
                    tsEdit.Visible = False
                    tsRemove.Visible = False
                    tsTask1.Text = "Reset"
                    tsTask1.Tag = "Reset"

                Case "ADRECOMMENDATION"
                    tsAdd.Visible = False
                    tsEdit.Visible = False
                    tsRemove.Visible = True
                    tsTasks.Visible = False
                    tsCustom1.Visible = True
                    tsCustom2.Visible = True
                    tsCustom1.Text = "Do recommendation"
                    tsCustom1.Tag = "DoSelected"
                    tsCustom1.Image = My.Resources.ActionSel16

                Case "MATCHING"
                    tsSearch.Visible = False
                    tsLabel.Visible = False
                    tsTasks.Visible = False

                ' For unlisted types the task menu is hidden, since tsTask1 has no text or tag set
                ' for them.
                Case Else
                    tsTasks.Visible = False
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Mid(name, 3) drops the two-character prefix, so tsEdit raises "EDIT" and tsAdd raises "ADD".
    ''' A renamed control changes the key the host receives.
    ''' </summary>
    Private Sub tsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsEdit.Click, tsRemove.Click, tsDuplicate.Click, tsPrint.Click, tsAdd.Click
        On Error GoTo Err_

        ' The jump skips the error block at the start. A runtime error in the Exit_ section goes
        ' to Err_, is reported, and Resume Next continues with the following statement.
        GoTo Exit_

Err_:
        DealError(Err.Description & "  @  ctlToolbar.GetPropertyType")
        Resume Next

Exit_:
        RaiseEvent ButtonClick(Me, UCase(Mid(sender.name, 3)))
    End Sub

    Private Sub tsTask_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsTask1.Click, tsTask2.Click, tsTask3.Click, tsTask4.Click, tsCustom1.Click, tsCustom2.Click
        On Error GoTo Err_

        GoTo Exit_

Err_:
        DealError(Err.Description & "  @  ctlToolbar.GetPropertyType")
        Resume Next

Exit_:
        ' The raised key is the item's Tag, not its text, so translating the caption does not
        ' change it. For example, tsTask1 on a USER toolbar raises "SENDSETTINGS".
        RaiseEvent ButtonClick(Me, UCase(sender.tag))
    End Sub

    Private Sub tsSearch_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsSearch.Enter
        On Error GoTo Err_

        GoTo Exit_

Err_:
        DealError(Err.Description & "  @  ctlToolbar.tsSearch_Enter")
        Resume Next

Exit_:
        ' An italic font marks the placeholder, so entering the box clears it only when the
        ' placeholder is showing and keeps any text the user typed.
        If tsSearch.Font.Italic = True Then
            tsSearch.Font = New Font(tsSearch.Font, FontStyle.Regular)
            tsSearch.ForeColor = Color.Black
            tsSearch.Text = ""
        End If
    End Sub

    Private Sub tsSearch_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsSearch.Leave
        On Error GoTo Err_

        GoTo Exit_

Err_:
        DealError(Err.Description & "  @  ctlToolbar.tsSearch_Leave")
        Resume Next

Exit_:
        ' The placeholder is restored only when the box is left empty.
        If Len(tsSearch.Text) = 0 Then
            tsSearch.Font = New Font(tsSearch.Font, FontStyle.Italic)
            tsSearch.ForeColor = Color.LightGray
            tsSearch.Text = QT("(Enter search text)", False, "", "")
        End If
    End Sub

    Private Sub tsSearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsSearch.TextChanged
        On Error GoTo Err_

        GoTo Exit_

Err_:
        DealError(Err.Description & "  @  ctlToolbar.tsSearch_TextChanged")
        Resume Next

Exit_:
        ' The LightGray colour marks placeholder text, so when the placeholder is set this raises
        ' an empty search instead of the placeholder wording.
        If tsSearch.ForeColor = Color.LightGray Then
            RaiseEvent SearchChanged(Me, "")
        Else
            RaiseEvent SearchChanged(Me, UCase(sender.text))
        End If
    End Sub

    Public Sub Translate()
        On Error GoTo Err_

        GoTo Exit_

Err_:
        DealError(Err.Description & "  @  ctlToolbar.Translate")
        Resume Next

Exit_:
        ' The search box text goes through the translator separately, so a placeholder that is
        ' already showing appears in the current language.
        UCClientUI.UCClientUi.Translate(Me.tsTools)
        tsSearch.Text = UCClientUI.UCClientUi.Translate(tsSearch.Text, False, "", "")
    End Sub

    Public ReadOnly Property SearchText() As String
        Get
            ' This checks italics while TextChanged checks colour; Enter and Leave always set both
            ' together, so the two checks agree.
            If tsSearch.Font.Italic = True Then
                Return ""
            Else
                Return tsSearch.Text
            End If
        End Get
    End Property

    Private Sub tsShowDisabled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsShowDisabled.Click
        On Error GoTo Err_

        GoTo Exit_

Err_:
        DealError(Err.Description & "  @  ctlToolbar.tsShowDisabled_Click")
        Resume Next

Exit_:
        ' A Tag of "1" counts as showing disabled entries. A click switches to "0", shows the
        ' unchecked image and raises "ENABLED". Otherwise it sets "1", shows the checked image and
        ' raises an empty string.
        If IsTrue(tsShowDisabled.Tag) = True Then
            tsShowDisabled.Tag = "0"
            tsShowDisabled.Image = My.Resources.CheckOff
            RaiseEvent SearchChanged(Me, "ENABLED")
        Else
            tsShowDisabled.Tag = "1"
            tsShowDisabled.Image = My.Resources.CheckOn
            RaiseEvent SearchChanged(Me, "")
        End If
    End Sub

    Private Sub ctlToolbar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo Err_
        Exit Sub

Err_:
        DealError(Err.Description & "  @  ctlToolbar.ctlToolbar_Resize")
        Resume Next

    End Sub
End Class
