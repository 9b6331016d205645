' Handles the presence view's context-menu actions for the entry the menu was opened on. The
' packet stored in the menu's Tag supplies the number, id, type and contact details. Each menu
' item's Tag selects a branch, which either drives the telephony device, raises DoAction with a
' command string, opens a dialog, sends a device feature command through the session, or starts a
' mailto or map URL. Any runtime error is reported through dealerror rather than escaping the
' handler.
Imports UCClient
Imports UCClient.Framework
Imports UCClientUI.PresenceView

Imports Microsoft.Lync.Model
Imports Microsoft.Lync.Model.Extensibility

Partial Public Class PresenceView2
    Inherits System.Windows.Forms.UserControl

    Private m_Flag As Boolean

    Private Sub tsAction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTransfer.Click, _
                                                                                            mnuDeflect.Click, _
                                                                                            mnuHistory.Click, _
                                                                                            mnuSendMsg.Click, _
                                                                                            mnuSendEmail.Click, _
                                                                                            tsProfile.Click, _
                                                                                            tsDND.Click, _
                                                                                            tsForward.Click, _
                                                                                            tsForwardCancel.Click, _
                                                                                            tsEditDetails.Click, _
                                                                                            mnuShowMap.Click, _
                                                                                            mnuVM.Click, _
                                                                                            mnuMakeCall.Click, _
                                                                                            mnuCalendar.Click

        ' After dealerror reports a failure, the handler is left through PROC_EXIT.
        On Error GoTo PROC_ERR
        Dim cb As dbPacket
        Dim cb1 As New dbPacket
        Dim sTel As String
        Dim s As String
        Dim ex As String

        ' The packet is read from the menu's Tag, so the code that opens the menu must store the
        ' clicked entry there first. With no entry, or with no telephony device, every action is
        ' skipped silently, including those that never use the device.
        cb = mnuContext.Tag
        If cb Is Nothing Then Exit Sub
        If m_DeviceT Is Nothing Then Exit Sub

        ' CurrentTel is read once here and is the target of all the call-control branches.
        sTel = cb.Value("CurrentTel")
        ' Branches are chosen by the clicked item's Tag, upper-cased so the Tag's letter case does
        ' not matter. A Tag matching no branch does nothing.
        Select Case UCase(sender.tag)
            Case "MAKECALL"
                m_DeviceT.MakeCall(sTel, "")

            Case "PICKUP"
                m_DeviceT.Pickup(sTel)

            Case "DEFLECT"
                m_DeviceT.Deflect("*", sTel)

            Case "CONSULT"
                m_DeviceT.SetupTransfer("*", sTel)

            Case "TRANSFER"
                m_DeviceT.TransferBlind("*", sTel)

            Case "VM"
                m_DeviceT.TransferVM("*", sTel)

            Case "HISTORY"
                s = cb.Value("Id")
                ' The entry's Type decides whether history is filtered by device or by user, and
                ' any other type abandons the action. For the prefixed types the id after the
                ' marker is used. For example "x User:42" gives "42". Appending the marker before
                ' InStr makes a missing marker yield an empty filter instead of a wrong position.
                Select Case UCase(cb.Value("Type"))
                    Case "DEVICE"
                        cb.Value("Filter\DeviceId") = s

                    Case "USER"
                        cb.Value("Filter\UserId") = s

                    Case "DEVUC.USER"
                        cb.Value("Filter\UserId") = Mid(s, InStr(s & "User:", "User:", CompareMethod.Text) + 5)

                    Case "DEVUC.DEVICE"
                        cb.Value("Filter\DeviceId") = Mid(s, InStr(s & "Device:", "Device:", CompareMethod.Text) + 7)

                    Case Else
                        Exit Sub
                End Select
                ' The history filter is written into the entry's own packet, which is passed along
                ' with the command.
                RaiseEvent DoAction("OtherHistory(,Name=" & cb.Value("Name") & ")", cb)

            Case "SENDMSG"
                If cb Is Nothing Then Exit Sub
                ' A federation domain is appended as "@domain". An offline user who has a number
                ' is addressed by that number, and anyone else by ShortName. For example, offline
                ' with number 200 and domain d gives "200@d".
                s = cb.Value("Federation\Domain")
                If Len(s) > 0 Then s = "@" & s
                If UCase(cb.Value("UserState")) = "OFFLINE" And Len(cb.Value("CurrentTel")) > 0 Then
                    RaiseEvent DoAction("Message(,Destination=" & cb.Value("CurrentTel") & s & ")", cb)
                Else
                    RaiseEvent DoAction("Message(,Destination=" & cb.Value("ShortName") & s & ")", cb)
                End If

            Case "SENDEMAIL"
                If cb Is Nothing Then Exit Sub
                System.Diagnostics.Process.Start("mailto:" & cb.Value("Email"))

            Case "SENDSMS"
                If cb Is Nothing Then Exit Sub
                ' SMS goes to the Mobile value, and unlike the other message branches no packet is
                ' passed.
                RaiseEvent DoAction("Message(,Destination=" & cb.Value("Mobile") & ")", Nothing)

            Case "PROFILE"
                Dim res1 As dbResult
                Dim cfg As Object

                cfg = Nothing
                res1 = cfg.AttemptConfigure(cb)
                If res1.Success = True Then
                    cb1.Value("Availability") = res1.Value("Availability")
                    cb1.Value("AbsenceText") = res1.Value("AbsenceText")
                    gSession.dbSet("USER", New dbFilter("Id", cb.Value("Id")), cb1)
                End If

            Case "EDIT"
                Dim fo As New frmEdit
                ' Type defaults to "Ext" when missing, so such entries open the extension dialog.
                Select Case UCase(cb.Value("Type", "Ext"))
                    Case "USER"
                        fo.ShowUserDialog(cb)

                    Case Else
                        fo.ShowExtensionDialog(cb)
                End Select
                ' The selected row is redrawn after the dialog returns, so any edits it made
                ' appear in the list.
                If ListView1.SelectedItems.Count > 0 Then
                    RedrawItem(ListView1.SelectedItems(0))
                End If

            Case "CALENDAR"
                Dim fo As New frmCalendar
                fo.Show(cb)

            Case "DND"
                ' Each feature branch builds a fresh packet holding only Id, Feature and State. No
                ' other fields of the entry reach the device command.
                cb1.Value("Id") = cb.Value("Id")
                cb1.Value("Feature") = "DND"
                cb1.Value("State") = "ON"
                gSession.dbCommand("DEVICE", "Feature", cb1)

            Case "FORWARDCANCEL"
                cb1.Value("Id") = cb.Value("Id")
                cb1.Value("Feature") = "FORWARD"
                cb1.Value("State") = "OFF"
                gSession.dbCommand("DEVICE", "Feature", cb1)

            Case "DNDCANCEL"
                cb1.Value("Id") = cb.Value("Id")
                cb1.Value("Feature") = "DND"
                cb1.Value("State") = "OFF"
                gSession.dbCommand("DEVICE", "Feature", cb1)

            Case "MAP"
                s = cb.Value("Location\LatLong")
                ' Without a LatLong value no map is opened.
                If Len(s) > 0 Then
                    ex = "com"
                    Dim xLocation As dbPacket = m_Device.GetProperty("Location")
                    If Not xLocation Is Nothing Then
                        ' The country code becomes the map domain suffix. For example "us" gives
                        ' "com", "jp" gives "co.jp" and "br" gives "com.br". Codes not listed are
                        ' used as they are, and a missing code or missing Location stays "com".
                        ex = LCase(xLocation.Value("Country\CountryCode", "com"))
                        Select Case ex
                            Case "us"
                                ex = "com"
                            Case "bw", "ck", "cr", "id", "il", "in", "jp", "ke", "kr", "ls", "ma", "nz", "th", "ug", "uk", "uz", "ve", "vi", "za", "zm", "zw"
                                ex = "co." & ex
                            Case "af", "ag", "ai", "ar", "au", "bd", "bh", "bn", "bo", "br", "bz", "co", "cu", "do", "ec", "eg", "et", "fj", "gh", "gi", "gt", "gy", "hk", "jm", "ly", "mx", "my", "na", "nf", "ng", "ni", "np", "om", "pa", "pe", "ph", "pk", "pr", "py", "qa", "sa", "sb", "sg", "sv", "tj", "uy", "vc", "vn"
                                ex = "com." & ex
                        End Select
                    End If
                    ex = "http://maps.google." & ex
                    ex = ex & "?q=" & s
                    System.Diagnostics.Process.Start(ex)
                End If

        End Select

PROC_EXIT:
        Exit Sub

PROC_ERR:
        ' The message names the handler so the reported error can be traced to this menu action.
        dealerror(Err.Description & "  @  PresenceView.tsAction_Click")
        Resume PROC_EXIT

    End Sub

End Class
