' Handles the presence list's toolbar and menu actions, device notifications, and adding, removing
' and clearing grid rows. Telephony actions go to m_DeviceT with m_ActionTel. Peer actions read
' the dbPacket held in Toolbar.Tag, then either raise DoAction with a command string or open a
' mailto or maps URL through the shell. Each grid row keeps its peer object in Row.Tag, which is
' disposed before the row goes, while m_CustomIds is kept in step and saved with SaveCustom.
' Handlers use On Error with Resume Next, so a failure is reported through DealError and execution
' carries on at the next statement.
Imports System.Drawing.Drawing2D
Imports UCClientAx
Imports System.ComponentModel
Imports System.Collections.Generic
Imports UCClient

Partial Public Class PresenceList
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer

    Private Sub tsAction_Click(sender As Object, e As EventArgs) Handles tsSendMsg.Click, tsMakeCall.Click, tsTransfer.Click, mnuMakeCall.Click, mnuTransfer.Click, mnuSendEmail.Click, mnuSendMsg.Click, mnuHistory.Click, mnuShowMap.Click
        ' The action is picked from the sender's Tag, read late-bound and upper-cased, so matching
        ' ignores case and any control with a Tag can share this handler.
        On Error GoTo Err_
        ' This guard applies to every case, so history, message, email and map actions also do
        ' nothing while m_DeviceT is Nothing.
        If m_DeviceT Is Nothing Then Exit Sub
        Select Case UCase(sender.tag)
            Case "MAKECALL"
                m_DeviceT.MakeCall(m_ActionTel, "")
            Case "PICKUP"
                m_DeviceT.Pickup(m_ActionTel)
            Case "DEFLECT"
                m_DeviceT.Deflect("*", m_ActionTel)
            Case "CONSULT"
                m_DeviceT.SetupTransfer("*", m_ActionTel)
            Case "TRANSFER"
                m_DeviceT.TransferBlind("*", m_ActionTel)
            Case "HISTORY"
                Dim Peer As dbPacket = Toolbar.Tag
                If Peer Is Nothing Then Exit Sub
                Dim Id As String = Peer("Id")
                ' The If already proved the prefix exists, so the appended copy only guarantees a
                ' match; for "User:42" InStr gives 1 and Mid from 6 leaves "42".
                If InStr(Id, "User:", CompareMethod.Text) > 0 Then Id = Mid(Id, InStr(Id & "User:", "User:", CompareMethod.Text) + 5)
                If InStr(Id, "Device:", CompareMethod.Text) > 0 Then Id = Mid(Id, InStr(Id & "Device:", "Device:", CompareMethod.Text) + 7)
                ' Only device and user peers get a filter key; any other type returns without
                ' raising DoAction.
                Select Case UCase(Peer.Attribute("Type"))
                    Case "DEVICE", "DEVUC.DEVICE"
                        Peer("Filter\DeviceId") = Id
                    Case "USER", "DEVUC.USER"
                        Peer("Filter\UserId") = Id
                    Case Else
                        Exit Sub
                End Select

                ' The peer packet itself, now carrying the Filter entry, travels with the command.
                RaiseEvent DoAction("OtherHistory(,Name=" & Peer("Name") & ")", Peer)
            Case "SENDMSG"
                Dim Peer As dbPacket = Toolbar.Tag
                If Peer Is Nothing Then Exit Sub
                Dim Dn As String = Peer("Federation\Domain")
                If Len(Dn) > 0 Then
                    Dn = "@" & Dn
                End If
                ' An offline peer with a known CurrentTel is messaged at that number instead of
                ' its ShortName; VB And evaluates both sides.
                If UCase(Peer("UserState")) = "OFFLINE" And Len(Peer("CurrentTel")) > 0 Then
                    RaiseEvent DoAction("Message(,Destination=" & Peer("CurrentTel") & Dn & ")", Peer)
                Else
                    RaiseEvent DoAction("Message(,Destination=" & Peer("ShortName") & Dn & ")", Peer)
                End If
            Case "SENDEMAIL"
                Dim Peer As dbPacket = Toolbar.Tag
                If Peer Is Nothing Then Exit Sub
                Process.Start("mailto:" & Peer("Email"))
            Case "MAP"
                Dim Peer As dbPacket = Toolbar.Tag
                Dim LatLong As String = Peer("Location\LatLong")
                If Len(LatLong) > 0 Then
                    Dim DomAddr As String = "com" ' default
                    ' The maps domain follows the country of this control's own device location,
                    ' not the peer's, and stays "com" when that property is missing.
                    Dim loc As dbPacket = m_Device.GetProperty("Location")
                    If loc IsNot Nothing Then
                        Dim CountryCode As String = LCase(loc("Country\CountryCode", "com"))
                        DomAddr = CountryCode
                        ' "us" maps to "com", listed codes such as "uk" to "co.uk" or "au" to
                        ' "com.au", and any other code such as "de" is used as is.
                        Select Case DomAddr
                            Case "us"
                                DomAddr = "com"
                            Case "bw", "ck", "cr", "id", "il", "in", "jp", "ke", "kr", "ls", "ma", "nz", "th", "ug", "uk", "uz", "ve", "vi", "za", "zm", "zw"
                                DomAddr = "co." & DomAddr
                            Case "af", "ag", "ai", "ar", "au", "bd", "bh", "bn", "bo", "br", "bz", "co", "cu", "do", "ec", "eg", "et", "fj", "gh", "gi", "gt", "gy", "hk", "jm", "ly", "mx", "my", "na", "nf", "ng", "ni", "np", "om", "pa", "pe", "ph", "pk", "pr", "py", "qa", "sa", "sb", "sg", "sv", "tj", "uy", "vc", "vn"
                                DomAddr = "com." & DomAddr
                        End Select
                    End If
                    Dim MapsAddr As String = "http://maps.google." & DomAddr
                    ' The coordinates go into the query unencoded, exactly as stored.
                    MapsAddr = MapsAddr & "?q=" & LatLong
                    System.Diagnostics.Process.Start(MapsAddr)
                End If
        End Select
        Exit Sub
Err_:
        DealError(Err.Description & "  @  PresenceList.tsAction_Click")
        Resume Next
    End Sub

    Private Sub m_Device_DeviceEvent(ByVal Packet As dbPacket) Handles m_Device.DeviceEvent
        On Error GoTo Err_

        Select Case UCase(Packet("Event"))
            Case "READY"
                ' Initialize is posted to the UI thread with BeginInvoke, so it runs later and
                ' this event handler returns at once.
                Me.BeginInvoke(New InitializeDev_Delegate(AddressOf Initialize), New Object() {m_Device, m_View})
            Case "NOTREADY"
        End Select
        Exit Sub
Err_:
        DealError(Err.Description & " @ PresenceList.m_Device_DeviceEvent")
        Resume Next
    End Sub

    Private Sub m_Device_PendingEvent(ByVal Result As dbResult) Handles m_Device.PendingEvent
        On Error GoTo Err_
        ' The event can arrive on another thread, so the handler re-posts itself with the same
        ' result and finishes there.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_PendingEvent(AddressOf m_Device_PendingEvent), New Object() {Result})
            Exit Sub
        End If
        ' Only a result that failed outright and carries error text reaches the overlay panel.
        If Result.Success Or Result.Pending Then Exit Sub
        Dim ErrText As String = Result.ErrorText
        If Len(ErrText) = 0 Then Exit Sub
        pnlTransparent.Init(ErrText)
        Exit Sub
Err_:
        DealError(Err.Description & " @ PresenceList.m_Device_PendingEvent")
        Resume Next
    End Sub

    Private Sub tsAdd_Click(sender As Object, e As EventArgs) Handles tsAdd.Click
        On Error GoTo Err_
        Dim peers As New frmSelectPeers
        Dim Values As New dbValues

        ' A value of 0 turns the limit off.
        Dim MaximumPresence As Integer = GetBrandingInteger("MaximumPresence", 0)

        ' When not first party and a session exists but is disconnected, the Add button is
        ' disabled and nothing opens; with no session at all the dialog still opens.
        If Not m_FirstParty Then
            If gSession IsNot Nothing Then
                If Not gSession.Connected Then
                    tsAdd.Enabled = False
                    Exit Sub
                End If
            End If
        End If

        If m_Device IsNot Nothing Then
            peers.Device = m_Device
        End If

        Dim result As dbResult = peers.AttemptSelect("", Nothing, True)
        Dim NewPeer As dbPacket
        For Each NewPeer In result.Entities
            If MaximumPresence > 0 Then
                ' Rows whose peer has a non-empty Group are not counted, and the count is taken
                ' again before each new peer.
                Dim NonGroupCount As Object = 0
                Dim r As Integer
                For r = 0 To Grid.RowCount - 1
                    If Len(CType(Grid.Rows(r).Tag, dbPacket)("Group", "")) = 0 Then NonGroupCount = NonGroupCount + 1
                Next
                ' The test is strict, so with a limit of 5 adding goes on while 5 such rows exist
                ' and stops once 6 do.
                If NonGroupCount > MaximumPresence Then
                    MsgBox(QT("Maximum number of devices exceeded", False, "", "") & ": " & MaximumPresence, MsgBoxStyle.Information, gAppDisplayName)
                    ' Leaving the loop skips the remaining selections, but peers already added are
                    ' still saved below.
                    Exit For
                End If
            End If

            AddPeer(NewPeer.Id)

        Next
        SaveCustom()
        Exit Sub
Err_:
        DealError(Err.Description & " @ PresenceList.tsAdd_Click")
        Resume Next
    End Sub

    Sub ClearGrid()
        On Error GoTo Err_
        Dim r As Integer
        For r = 0 To Grid.RowCount - 1
            Dim t As IDisposable = Nothing
            ' Row tags are disposed before the rows are cleared, since Rows.Clear drops the only
            ' reference the grid holds.
            t = TryCast(Grid.Rows(r).Tag, IDisposable)
            If t IsNot Nothing Then t.Dispose()
        Next
        Grid.Rows.Clear()
        Exit Sub
Err_:
        DealError(Err.Description & " @ PresenceList.ClearGrid")
        Resume Next
    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            ' A second Dispose call returns early.
            If Me.IsDisposed Then Exit Sub
            If Disposing Then
                ' SaveCustom runs while the rows still exist, before ClearGrid empties them.
                SaveCustom()
                ClearGrid()
            End If
            If Disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Dispose runs even if saving or clearing throws.
            MyBase.Dispose(Disposing)
        End Try
    End Sub

    Public Sub mnuView_Click(sender As Object, e As EventArgs) Handles mnuViewExts.Click, mnuViewUsers.Click, mnuViewCustom.Click, mnuViewCombined.Click
        On Error GoTo Err_
        Dim View As String = "CUSTOM"
        m_Group = UCase(sender.tag & "")
        ' All four items are unchecked and then the sender is checked, so exactly one view stays
        ' checked; the custom item leaves View at "CUSTOM".
        mnuViewCustom.Checked = False
        mnuViewExts.Checked = False
        mnuViewCombined.Checked = False
        mnuViewUsers.Checked = False
        sender.checked = True
        If mnuViewExts.Checked Then
            View = "DEVICE"
        ElseIf mnuViewUsers.Checked Then
            View = "USER"
        ElseIf mnuViewCombined.Checked Then
            View = "COMBINED"
        End If

        ' Filter mode rebuilds with an empty dbFilter, device mode with the current device, and
        ' any other mode hides the view menu instead.
        Select Case m_Mode
            Case "FILTER"
                Initialize(View, New dbFilter)
            Case "DEVICE"
                Initialize(m_Device, View)
            Case Else
                mnuView.Visible = False
        End Select
        SaveCustom()

        ' Layout is redone for the new view.
        PresenceList_Resize(Nothing, Nothing)
        Exit Sub
Err_:
        DealError(Err.Description & " @ PresenceList.mnuView_Click")
        Resume Next
    End Sub

    Private Sub tsRemove_Click(sender As Object, e As EventArgs) Handles tsRemove.Click
        On Error GoTo Err_
        If Grid.SelectedRows.Count = 0 Then Exit Sub

        For Each Row As DataGridViewRow In Grid.SelectedRows
            Dim State As Peer = TryCast(Row.Tag, Peer)
            ' Rows whose tag is not a Peer are left in the grid.
            If State Is Nothing Then Continue For

            ' Handlers are detached before disposal so the discarded peer no longer calls back
            ' into this list.
            RemoveHandler State.Updated, AddressOf Peer_Updated
            RemoveHandler State.Removed, AddressOf Peer_Removed

            If TypeOf Row.Tag Is IDisposable Then
                Row.Tag.dispose()
            End If

            Grid.Rows.Remove(Row)
            ' Ids are stored each followed by a comma; removing "b" from "a,b,c," gives ",a,b,c,",
            ' then ",a,c," and finally "a,c,".
            m_CustomIds = Mid(Replace("," & m_CustomIds, "," & State.Id & ",", ","), 2)
        Next

        If m_NoRescan = False Then
            Rescan()
        End If

        ' An empty grid resets the custom list completely.
        If Grid.Rows.Count = 0 Then m_CustomIds = ""

        SaveCustom()
        Exit Sub
Err_:
        DealError(Err.Description & " @ PresenceList.tsRemove_Click")
        Resume Next
    End Sub

End Class
