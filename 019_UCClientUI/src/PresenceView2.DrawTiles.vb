' Owner-draws the tiles of a presence list view, where each item's Tag holds a dbPacket whose
' fields decide the tile's background, font, icons, second-line text, message badge and call
' timer. The fonts and offsets set in the FontChanged handler (m_Font1/1B/1I/2, m_SecondOffset,
' m_NameOffset) are shared state that DrawItem relies on, so a font change must come before the
' first correct paint. ResizeTileWidth sets tile width according to SizeMode, DrawItem can widen
' tiles in FitText mode, and both nudge the control through ForceResize. The context menu's Tag
' carries the selected packet from the selection and mouse handlers to the forward-destination
' box, which sends a FORWARD feature command. Every handler passes errors to DealError and resumes
' at the next statement.
Imports UCClient

Partial Public Class PresenceView2
    Inherits System.Windows.Forms.UserControl

    Private Sub PresenceView_DrawItem(sender As Object, e As DrawListViewItemEventArgs) Handles ListView1.DrawItem
        ' Because errors resume at the next statement, a failing step skips only itself and
        ' drawing goes on with whatever values are already set.
        On Error GoTo PresenceView_DrawItem_Error

        Dim brush As Brush = New System.Drawing.SolidBrush(Me.BackColor)
        Dim textBrush As Brush = New System.Drawing.SolidBrush(Me.ForeColor)
        Dim grayBrush As Brush = Brushes.DarkGray
        Dim font3 As Font
        Dim img As Image
        Dim img2 As Image
        Dim notation As String = ""

        img2 = Nothing
        ' Items without a packet in Tag are left to the list view's default drawing.
        If e.Item Is Nothing Or e.Item.Tag Is Nothing Then
            e.DrawDefault = True
            Exit Sub
        End If

        Dim row As dbPacket = CType(e.Item.Tag, dbPacket)
        ' Selected tiles use the system highlight colours, and the light gray brush keeps
        ' secondary text readable on the highlight.
        If e.Item.Selected Then
            brush.Dispose()
            brush = New System.Drawing.SolidBrush(System.Drawing.SystemColors.Highlight)
            textBrush.Dispose()
            textBrush = New System.Drawing.SolidBrush(System.Drawing.SystemColors.HighlightText)
            grayBrush = Brushes.LightGray
            e.Graphics.FillRectangle(brush, e.Bounds)

        Else
            ' In normal mode an unselected tile gets the PresenceOps image stretched over its
            ' bounds and a light blue border. The brush is swapped to a pale fill, which is used
            ' only later to paint behind the duration text.
            If Not Me.AlternateDraw Then
                brush.Dispose()
                brush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(&HFFEDF2F9))
                e.Graphics.DrawImage(My.Resources.PresenceOps, e.Bounds)
                e.Graphics.DrawRectangle(Pens.LightBlue, e.Bounds)
            End If
        End If

        Dim State As String = CStr(row.Value("State"))
        Dim Duration As Integer
        Dim x As Integer
        Dim y As Integer

        ' A blank State is treated as OFFLINE. This also matters for the duration check below,
        ' where OFFLINE clears the timer.
        If Len(State) = 0 Then State = "OFFLINE"
        ' The font follows UserState: ONLINE is bold, IDLE is italic, and anything else is
        ' regular.
        Select Case UCase(row.Value("UserState", "OFFLINE"))
            Case "ONLINE"
                font3 = m_Font1B

            Case "IDLE"
                font3 = m_Font1I

            Case Else
                font3 = m_Font1
        End Select

        ' In alternate mode the background colour comes from AltState, with State passed as the
        ' second argument. Red means OFFHOOK or RINGING, green means ONHOOK, blue means ONHOOK
        ' with DND or forwarding, yellow means HELD, and light gray covers anything else. No state
        ' icon is drawn in this mode.
        If Me.AlternateDraw Then
            If Not e.Item.Selected Then
                brush.Dispose()
                Select Case row.Value("AltState", State)
                    Case "OFFHOOK"
                        brush = New System.Drawing.SolidBrush(System.Drawing.Color.Red)
                    Case "RINGING"
                        brush = New System.Drawing.SolidBrush(System.Drawing.Color.Red)
                    Case "ONHOOK"
                        If IsTrue(CType(row.Value("DndState"), String)) Or IsTrue(CType(row.Value("ForwardState"), String)) Then
                            brush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(255, 144, 144, 255))
                        Else
                            brush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(255, 144, 255, 144))
                        End If
                    Case "HELD"
                        brush = New System.Drawing.SolidBrush(System.Drawing.Color.Yellow)
                    Case "ALTERNATE"
                        brush = New System.Drawing.SolidBrush(System.Drawing.Color.White)
                    Case Else
                        brush = New System.Drawing.SolidBrush(System.Drawing.Color.LightGray)
                End Select
                e.Graphics.FillRectangle(brush, e.Bounds)
            End If
            img = Nothing
        Else
            img = EntityPicture(CType(row.Value("Type"), String), CType(row.Value("AltState", State), String), 0)
        End If

        Dim displayName As String = CStr(row.Value("CurrentTel"))
        ' y holds the horizontal item coordinate and x the vertical one. Every drawing call below
        ' uses them in that order.
        y = e.Item.Bounds.X
        x = e.Item.Bounds.Y
        ' m_NameOffset only grows, up to the widest CurrentTel text seen plus 5 pixels, so names
        ' line up in one column across tiles. It goes back to 25 on a font change.
        Dim w As Integer = CInt(e.Graphics.MeasureString(displayName, font3, e.Item.Bounds.Width - y - 20).Width + 5)
        If w > m_NameOffset Then
            m_NameOffset = w
        End If
        ' In FitText mode the tiles widen so that name, number column and icon margins fit. For
        ' example, a name 120 pixels wide with m_NameOffset 60 needs 120+60+49=229 pixels. Tiles
        ' are never narrowed here.
        If Me.SizeMode = TileSizeMode.FitText Then
            Dim wid As Integer = CInt(e.Graphics.MeasureString(CStr(row.Value("Name")), font3, 1000).Width + m_NameOffset + 49)
            If wid > Me.ListView1.TileSize.Width Then
                Me.ListView1.TileSize = New Size(wid, Me.ListView1.TileSize.Height)
                Me.ForceResize()
            End If
        End If

        ' The small second-line icon is chosen by priority: call direction first, then forwarding
        ' other than OFF, which also sets the notation, then DND, and finally the Availability
        ' profile.
        If Len(row.Value("DirectionState")) > 0 Then
            img2 = EntityPicture("Direction", CType(row.Value("DirectionState"), String), 0)
        ElseIf Len(row.Value("ForwardState")) > 0 And UCase(row.Value("ForwardState")) <> "OFF" Then
            img2 = EntityPicture("Forward", CType(row.Value("ForwardState"), String), 0)
            notation = QT("Forward", False, "", "") & ": " & QT(CType(row.Value("ForwardState"), String), False, "", "")
        ElseIf IsTrue(CType(row.Value("DndState"), String)) Then
            img2 = EntityPicture("Dnd", CType(row.Value("DndState"), String), 0)
        Else
            img2 = EntityPicture("Profile", CType(row.Value("Availability"), String), 0)
        End If

        ' ContactState text takes precedence over AbsenceText, and either one replaces any
        ' forwarding notation set above.
        If Len(row.Value("ContactState")) > 0 Then
            notation = CType(row.Value("ContactState"), String)
        ElseIf Len(row.Value("AbsenceText")) > 0 Then
            notation = CType(row.Value("AbsenceText"), String)
        End If

        ' The location name is used only when nothing else filled the notation. A missing icon, or
        ' a 1-pixel-wide one, is replaced by the locate icon.
        If Len(notation) = 0 AndAlso Len(row.Value("Location\DisplayName")) > 0 Then
            notation = CType(row.Value("Location\DisplayName"), String)
            If img2 Is Nothing OrElse img2.Width = 1 Then
                img2 = My.Resources.Locate16
            End If
        End If

        ' A packet with SecondLine overrides both the icon and the notation chosen above.
        If row.HasValue("SecondLine") Then
            img2 = Resources.GetPicture(row.Value("SecondPicture"))
            notation = CType(row.Value("SecondLine"), String)
        End If
        ' Centres the 16-pixel icons against the font height. For example, FontHeight 20 gives
        ' (20-16)/2 = 2, while FontHeight 13 gives -1.5, which is clamped to 0.
        Dim SecondPicOffset As Integer = CInt(Math.Max((Me.FontHeight - 16) / 2, 0))

        If Not (img Is Nothing) Then
            e.Graphics.DrawImage(img, y + 1, x + SecondPicOffset + 1, img.Width, img.Height)
        End If

        ' The number starts at m_AddressOffset, which is 5 in alternate mode and 21 otherwise to
        ' leave room for the state icon. The name follows m_NameOffset pixels further right, and
        ' only when tiles are at least 80 pixels wide.
        e.Graphics.DrawString(displayName, font3, textBrush, New Rectangle(y + m_AddressOffset, x + 3, Me.ListView1.TileSize.Width - 23, m_SecondOffset - 3))

        If Me.ListView1.TileSize.Width >= 80 Then
            e.Graphics.DrawString(CStr(row.Value("Name")), font3, textBrush, New Rectangle(y + m_AddressOffset + m_NameOffset, x + 3, Me.ListView1.TileSize.Width - 23 - m_NameOffset, m_SecondOffset - 3))
        End If
        e.Graphics.DrawString(notation, m_Font2, textBrush, New Rectangle(y + 22, x + m_SecondOffset, Me.ListView1.TileSize.Width - 30, Me.ListView1.TileSize.Height - m_SecondOffset - 5))

        If Not (img2 Is Nothing) Then
            e.Graphics.DrawImage(img2, y + 4, x + m_SecondOffset + SecondPicOffset, 16, 16)
        End If

        ' A true MessageState shows a mail icon at the right edge. A numeric value above zero also
        ' draws the count in white on a red ellipse sized to the text.
        If IsTrue(CType(row.Value("MessageState"), String)) Then
            e.Graphics.DrawImage(My.Resources.MailOn, e.Item.Bounds.Right - 18, x + SecondPicOffset + 1, 16, 16)
            If Val(row.Value("MessageState")) > 0 Then
                Dim size As SizeF = e.Graphics.MeasureString(CType(row.Value("MessageState"), String), m_Font2, 1000)
                Dim tmpWid As Integer = CInt(size.Width + 1)

                e.Graphics.FillEllipse(Brushes.Red, New Rectangle(e.Item.Bounds.Right - tmpWid, x + SecondPicOffset, tmpWid, 14))
                e.Graphics.DrawString(CType(row.Value("MessageState"), String), m_Font2, Brushes.White, New Rectangle(e.Item.Bounds.Right - tmpWid, x + SecondPicOffset, tmpWid, 16))
            End If
        End If

        If Len(row.Value("Notes")) > 0 Then
            e.Graphics.DrawImage(My.Resources.Note16, e.Item.Bounds.Right - 17, x + m_SecondOffset + SecondPicOffset, 16, 16)
        End If

        ' The timer shows only when ShowDuration is above zero and a last-change time is stored
        ' under "d" plus the packet Id. Idle states such as ONHOOK or OFFLINE remove that entry,
        ' so the timer stops.
        If ShowDuration > 0 And m_LastChange.HasValue("d" & row.Id) Then
            notation = ""
            Select Case State
                Case "ONHOOK", "ONLINE", "FAILED", "NOMONITOR", "NOCALLS", "OFFLINE", "UNKNOWN", ""
                    m_LastChange.Remove("d" & row.Id)

                Case Else
                    ' Only ShowDuration 2 formats elapsed seconds as minutes:seconds. For example,
                    ' 125 seconds gives Int(125/60) = 2 and Right("005", 2) = "05", so the text is
                    ' "2:05".
                    If ShowDuration = 2 Then
                        Duration = CInt(DateDiff(Microsoft.VisualBasic.DateInterval.Second, CType(m_LastChange.Value("d" & row.Id, Now), DateTime), Now))
                        notation = Int(Duration / 60) & ":" & Strings.Right("00" & Int(Duration Mod 60), 2)

                    End If
            End Select

            If Len(notation) > 0 Then
                Dim tmpWid As Integer = CInt(e.Graphics.MeasureString(notation, m_Font2, 1000).Width + 2)
                ' The time is right-aligned on the second line and painted over a rectangle filled
                ' with the tile's background brush, so it covers any notation beneath it.
                Dim tmpRect As New Rectangle(y + Me.ListView1.TileSize.Width - tmpWid - 6, x + m_SecondOffset, tmpWid, Me.ListView1.TileSize.Height - m_SecondOffset - 5)

                e.Graphics.FillRectangle(brush, tmpRect)
                e.Graphics.DrawString(notation, m_Font2, textBrush, tmpRect)
            End If
        End If

        brush.Dispose()
        textBrush.Dispose()

        If Not img Is Nothing Then
            img.Dispose()
        End If

        If Not img2 Is Nothing Then
            img2.Dispose()
        End If

        Exit Sub

PresenceView_DrawItem_Error:
        DealError(Err.Description & "  @  PresenceView.DrawItem")
        Resume Next

    End Sub

    Private Sub PresenceView_FontChanged(sender As Object, e As EventArgs) Handles Me.FontChanged
        On Error GoTo PresenceView_FontChanged_Error

        ' These fonts and offsets are shared with DrawItem. For example, FontHeight 13 gives a
        ' tile height of (13+2)*2+2 = 32 and a second-line offset of 17.
        m_Font1 = New Font(Me.Font, FontStyle.Regular)
        m_Font1B = New Font(Me.Font, FontStyle.Bold)
        m_Font1I = New Font(Me.Font, FontStyle.Italic)
        m_Font2 = New Font(Me.Font.FontFamily, Me.Font.Size - 1)
        Me.TileHeight = (Me.FontHeight + 2) * 2 + 2
        m_SecondOffset = Me.FontHeight + 4
        m_NameOffset = 25

        ' The tile is reset to InitialWidth before recomputing, so a width grown in FitText mode
        ' does not carry over to the new font.
        Me.ListView1.TileSize = New Drawing.Size(InitialWidth, Me.TileHeight)
        Me.ResizeTileWidth()

        Exit Sub

PresenceView_FontChanged_Error:
        DealError(Err.Description & "  @  PresenceView.MouseUp")
        Resume Next

    End Sub

    Private Sub PresenceView_MouseUp(sender As Object, e As MouseEventArgs) Handles ListView1.MouseUp
        On Error GoTo PresenceView_MouseUp_Error

        If m_Device Is Nothing Then Exit Sub

        ' The actions menu opens on a right click or when Touch is set, and only if actions are
        ' shown, a device is attached and an item is selected. The menu's Tag receives the focused
        ' item's packet before RedrawActions builds the menu.
        If Me.ShowActions And (e.Button = System.Windows.Forms.MouseButtons.Right Or Touch) Then
            If Me.ListView1.SelectedItems.Count = 0 Then Exit Sub

            Me.mnuContext.Tag = Me.ListView1.FocusedItem.Tag
            RedrawActions(m_Device.State, CType(Me.ListView1.FocusedItem.Tag, dbPacket), False)
            Dim Pt As Point = Me.ListView1.SelectedItems(0).Position
            Dim Rect As Rectangle = Me.ListView1.GetItemRect(ListView1.FocusedItem.Index)

            ' The item rectangle is in list view coordinates, while the menu is shown relative to
            ' this control, so the list view's Top is added to place the menu under the item.
            Pt = New Point(Rect.Left, Rect.Bottom)
            Pt.Y += Me.ListView1.Top
            Me.mnuContext.Show(Me, Pt, ToolStripDropDownDirection.BelowRight)
        End If

        Exit Sub

PresenceView_MouseUp_Error:
        DealError(Err.Description & "  @  PresenceView.MouseUp")
        Resume Next

    End Sub

    Private Sub PresenceView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        On Error GoTo PresenceView_SelectedIndexChanged_Error

        ' The menu's Tag tracks the first selected packet and is cleared when nothing is selected.
        ' The forward box reads it later.
        If ListView1.SelectedItems.Count Then
            Me.mnuContext.Tag = Me.ListView1.SelectedItems(0).Tag
        Else
            Me.mnuContext.Tag = Nothing
        End If

        Exit Sub

PresenceView_SelectedIndexChanged_Error:
        DealError(Err.Description & "  @  PresenceView.SelectedIndexChanged")
        Resume Next
    End Sub

    Private Sub m_Device_DeviceEvent(Packet As dbPacket) Handles m_Device.DeviceEvent

        On Error GoTo m_Device_DeviceEvent_Error
        ' READY rebuilds the view. An incoming CONNECTED update searches for the called number,
        ' and any other connection update clears m_LastDdiId. CONNECTIONREMOVE sets m_LastDdiId to
        ' two spaces. NOTREADY does nothing.
        Select Case UCase(Packet.Value("Event"))
            Case "READY"
                Me.Reinitialize()

            Case "NOTREADY"

            Case "CONNECTIONUPDATE"
                If Packet.Value("State") = "CONNECTED" AndAlso Packet.Value("Direction", "I") = "I" Then
                    Me.SearchCalled(Packet.Id, CType(Packet.Value("Call\CalledContact\Tel"), String))
                Else
                    m_LastDdiId = ""
                End If

            Case "CONNECTIONREMOVE"
                m_LastDdiId = "  "
        End Select

        Exit Sub

m_Device_DeviceEvent_Error:
        DealError(Err.Description & " @ PresenceView.m_Device_DeviceEvent")
        Resume Next

    End Sub

    Private Sub tsForwardDest_Enter(sender As Object, e As EventArgs) Handles tsForwardDest.GotFocus, tsForwardDest.Enter
        On Error GoTo tsForwardDest_Enter_Error

        ' Clears the placeholder and restores normal styling so the user can type a destination.
        tsForwardDest.Text = ""
        tsForwardDest.Font = New Font(tsForwardDest.Font, FontStyle.Regular)
        tsForwardDest.ForeColor = Color.Black
        Exit Sub

tsForwardDest_Enter_Error:
        DealError(Err.Description & "  @  PresenceView.tsForwardDest_Enter")
        Resume Next
    End Sub

    Private Sub tsForwardDest_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tsForwardDest.KeyPress
        On Error GoTo tsForwardDest_KeyPress_Error
        ' Both Enter and Escape run the lost-focus routine, so either key submits whatever text
        ' was typed.
        If e.KeyChar = vbCr Or e.KeyChar = ChrW(27) Then
            tsForwardDest_LostFocus(Nothing, Nothing)
        End If
        Exit Sub

tsForwardDest_KeyPress_Error:
        DealError(Err.Description & "  @  PresenceView.tsForwardDest_KeyPress")
        Resume Next
    End Sub

    Private Sub tsForwardDest_LostFocus(sender As Object, e As EventArgs) Handles tsForwardDest.LostFocus
        On Error GoTo tsForward_LostFocus_Error
        Dim cmd As dbPacket

        ' The text is compared with the translated placeholder so the placeholder itself is never
        ' sent as a destination.
        If tsForwardDest.Text = QT("(Enter destination)", False, "", "") Then
            Exit Sub
        End If
        tsForwardDest.Text = Trim(tsForwardDest.Text)
        If Len(tsForwardDest.Text) > 0 Then
            cmd = New dbPacket
            Dim row As dbPacket = CType(Me.mnuContext.Tag, dbPacket)
            If row Is Nothing Then Exit Sub

            ' The FORWARD feature command targets the packet held in the menu's Tag and sends the
            ' trimmed text as State. Nothing is sent when no packet is set.
            cmd.Value("Id") = row.Value("Id")
            cmd.Value("Feature") = "FORWARD"
            cmd.Value("State") = tsForwardDest.Text
            gSession.dbCommand("DEVICE", "Feature", cmd)
        End If

        ' Restores the italic gray placeholder and closes the menu after a command is sent or the
        ' text was blank.
        tsForwardDest.Text = QT("(Enter destination)", False, "", "")
        tsForwardDest.Font = New Font(tsForwardDest.Font, FontStyle.Italic)
        tsForwardDest.ForeColor = Color.Gray
        Me.mnuContext.Hide()
        Exit Sub

tsForward_LostFocus_Error:
        DealError(Err.Description & "  @  PresenceView.tsForward_LostFocus")
        Resume Next
    End Sub

    Public Property TileWidth() As Integer
        Get
            ' The getter returns the list view's actual tile width. That can differ from the
            ' stored m_TileWidth request, which only the fixed-width branch of ResizeTileWidth
            ' reads.
            Return ListView1.TileSize.Width
        End Get
        Set(value As Integer)
            Me.m_TileWidth = value
            If Me.AutoWidth Or Me.SizeMode = TileSizeMode.FitAll Then
                Me.ResizeTileWidth()
            End If
        End Set
    End Property

    Public Sub ResizeTileWidth()
        On Error GoTo ResizeTileWidth_Error
        ' Busy makes a call that arrives while this one is still running return at once. Because
        ' errors resume at the next statement, Busy is still reset afterwards.
        Static Busy As Boolean = False
        If Busy Then Exit Sub
        Busy = True
        Dim wid As Double

        m_AddressOffset = CInt(IIf(AlternateDraw, 5, 21))
        ' FitAll first estimates the number of columns from how many tiles fit vertically, then
        ' shares the width among them. For example, 20 items, a client height of 400 and a tile
        ' height of 40 give 10 rows and Int(2+0.8) = 2 columns. A width of 500 then gives
        ' Int(496/2)-3 = 245. Groups subtract 40 pixels each from the height and scale the count
        ' by 1.4.
        If Me.SizeMode = TileSizeMode.FitAll Then
            If ListView1.Items.Count = 0 Then
                wid = ListView1.TileSize.Width
            Else
                Dim i As Integer
                If Len(m_Group) > 0 Then
                    i = Math.Max(ListView1.ClientSize.Height - ListView1.Groups.Count * 40, TileHeight)
                    wid = Int(ListView1.Items.Count * 1.4 / Int(i / CType(TileHeight, Double)) + 0.8)
                Else
                    wid = Int(ListView1.Items.Count / Int(ListView1.ClientSize.Height / CType(TileHeight, Double)) + 0.8)
                End If

                wid = Int((ListView1.Width - wid - wid) / wid) - wid - 1
                wid = Math.Max(70, wid)
            End If

        ElseIf Me.SizeMode = TileSizeMode.FitText Then
            wid = Me.ListView1.TileSize.Width
            wid = Math.Max(wid, 60)
        Else
            ' The fixed mode rounds to a whole number of columns near m_TileWidth. For example, a
            ' client width of 500 and a request of 150 give 3 columns and Int(500/3)-3 = 163. The
            ' result is at least 60.
            wid = Int(Me.ListView1.ClientSize.Width / Me.m_TileWidth + 0.5)
            wid = Int(Me.ListView1.ClientSize.Width / wid) - wid
            wid = Math.Max(wid, 60)
        End If

        ' The tile size is applied and the control nudged only when width or height actually
        ' changed, which avoids needless relayout.
        If wid <> Me.ListView1.TileSize.Width Or TileHeight <> Me.ListView1.TileSize.Height Then
            Me.ListView1.TileSize = New Size(CInt(wid), Me.TileHeight)
            Me.ForceResize()
        End If

        Busy = False

        Exit Sub

ResizeTileWidth_Error:
        DealError(Err.Description & "  @  PresenceView.ResizeTileWidth")
        Resume Next

    End Sub

    Private Sub ForceResize()
        On Error GoTo ForceResize_Error

        ' Shrinking the control by one pixel and growing it back forces a layout pass so the list
        ' view redraws with the new tile size, while the final width stays the same.
        Me.Width -= 1
        Me.Width += 1

        Exit Sub

ForceResize_Error:
        DealError(Err.Description & "  @  PresenceView.ForceResize")
        Resume Next
    End Sub

End Class
