' Runs the make-call part of the call page: a dial pad, feature code entry, a directory search,
' recent calls, a favourites list, and clickable location and web labels. A typed number is put in
' place of "$Tel$" in the template held in pnlMakeCall.Tag, then either sent through
' ConnectionCommand or raised as DoAction, while the table controls pass their own actions on
' through DoAction. Search takes three steps: the click handler queues work on the thread pool,
' the worker calls gDevice.Search, and BeginInvoke brings the results back to fill the grid.
' Favourites are stored in settings under User\Favorites\FavoriteN, and RenderMakeCallFavorites
' and FavoriteSlotForRow must skip slots by the same rule so that a grid row maps back to the
' right slot. Each Sub passes errors to DealError and then resumes at the statement after the one
' that failed.
Imports UCClient
Imports System.Threading


Partial Public Class CallPage2
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub DoActionEventHandler(ByVal sAction As String, ByVal xValues As UCClient.dbPacket)

    Public Delegate Sub Delegate_ShowConn(ByVal xConn As UCClient.dbPacket)
    Public Delegate Sub Delegate_ShowNone()
    Private Delegate Sub Delegate_PendingEvent(ByVal Result As UCClient.dbResult)
    Public Delegate Sub conSearch_Results_Delegate(ByVal xRows As UCClient.dbPacketList)



    ''' <summary>
    ''' The sender is chosen by its control name, so renaming the call button would send it down the
    ''' generic path. Every other button's Tag is passed to ConnectionCommand as the command text.
    ''' </summary>
    Private Sub conAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error GoTo PROC_ERR

        If UCase(sender.name) = "CONACTIONCALL" Then
            '** Special Case:  Add in current connection and redraw

            If m_CurrConn Is Nothing Then
                ShowNone()
            Else
                ShowConn(m_CurrConn)
            End If

            Exit Sub
        End If


        ConnectionCommand(sender.tag)

' Resume Next in PROC_ERR continues after the failing statement rather than leaving the Sub, so
' later lines still run after an error is reported.
PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ CallPage2.conAction_Click")
        Resume Next
    End Sub

    Public Sub Translate()
        On Error GoTo PROC_ERR

        UCClientUi.Translate(Me)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage2.Translate")
        Resume Next
    End Sub

    ''' <summary>
    ''' The Tag holds "latitude,longitude" only when setCallLocation was given a non-zero position.
    ''' An empty tag fails the length test, so the label then does nothing.
    ''' </summary>
    Private Sub calLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calLocation.Click
        On Error GoTo PROC_ERR
        Dim ss As String
        If Len(calLocation.Tag) > 3 Then
            ss = "http://maps.google.com?q=" & calLocation.Tag
            Process.Start(ss)
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage2.calLocation_Click")
        Resume Next
    End Sub
    Private calLocationFont As Font
    Private calWebFont As Font

    ''' <summary>
    ''' Both coordinates must be exactly 0 to count as "no location"; a point with only one zero
    ''' coordinate is still treated as a link. For example, 51.5 and -0.12 give the tag
    ''' "51.5,-0.12". InvariantCulture keeps the decimal point as "." so it can't clash with the
    ''' comma that separates the two values.
    ''' </summary>
    Private Sub setCallLocation(ByVal sText As String, ByVal nLatitude As Double, ByVal nLongitude As Double)
        On Error GoTo PROC_ERR

        calLocation.Text = sText
        If nLongitude = 0 And nLatitude = 0 Then
            calLocation.ForeColor = Color.Black
            setLabelFont(calLocation, FontStyle.Regular, calLocationFont)
            calLocation.Tag = ""
        Else
            calLocation.ForeColor = Color.FromArgb(0, 0, 50)
            calLocation.Tag = nLatitude.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & nLongitude.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage2.calLocation_TextChanged")
        Resume Next
    End Sub
    ''' <summary>
    ''' The label is underlined only when it carries a usable location tag, so a plain address never
    ''' looks clickable.
    ''' </summary>
    Private Sub calLocation_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calLocation.MouseEnter
        On Error GoTo PROC_ERR

        If Len(calLocation.Tag) > 3 Then
            setLabelFont(calLocation, FontStyle.Underline, calLocationFont)
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage2.calLocation_MouseEnter")
        Resume Next
    End Sub
    Private Sub calWeb_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calWeb.MouseEnter
        On Error GoTo PROC_ERR

        setLabelFont(calWeb, FontStyle.Underline, calWebFont)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage2.calWeb_MouseEnter")
        Resume Next
    End Sub
    Private Sub calLocation_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calLocation.MouseLeave
        On Error GoTo PROC_ERR

        setLabelFont(calLocation, FontStyle.Regular, calLocationFont)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage2.calLocation_MouseLeave")
        Resume Next
    End Sub
    Private Sub calWeb_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calWeb.MouseLeave
        On Error GoTo PROC_ERR

        setLabelFont(calWeb, FontStyle.Regular, calWebFont)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage2.calWeb_MouseLeave")
        Resume Next
    End Sub
    Private Sub calWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calWeb.Click
        On Error GoTo PROC_ERR
        Dim ss As String

        If Len(calWeb.Text) > 0 Then
            ss = "http://" & calWeb.Text
            Process.Start(ss)
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage2.calWeb_Click")
        Resume Next
    End Sub


    ''' <summary>
    ''' Tabs 0 to 2 only move focus to their input box. Tabs 3 and 4 rebuild their tables each time
    ''' they are selected, so recent calls and saved favourites are current whenever they are
    ''' viewed.
    ''' </summary>
    Public Sub makTabs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles makTabs.SelectedIndexChanged

        On Error GoTo PROC_ERR

        Select Case makTabs.SelectedIndex
            Case 0
                makTel.Focus()
            Case 1
                makFeatTel.Focus()
            Case 2
                makText.Focus()
            Case 3
                makRecent.Render(gTrayMenu.GetRecent)
            Case 4
                RenderMakeCallFavorites()
        End Select


PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  frmPhone.makTabs_SelectedIndexChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' Commas are stripped from the typed number before it goes into the template. For example,
    ''' with a tag of "Dial($Tel$)" and the text "555,1234", the command is "Dial(5551234)".
    ''' </summary>
    Private Sub makDial_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles makDial.Click 'Dial From inline Phone
        On Error GoTo PROC_ERR

        ConnectionCommand(Replace(pnlMakeCall.Tag, "$Tel$", Replace(makTel.Text, ",", "")))

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  frmPhone.makDial_Click")
        Resume Next
    End Sub
    ''' <summary>
    ''' The typed feature code is added after the "Feature(" prefix and passed on unchanged.
    ''' </summary>
    Private Sub makFeat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles makFeature.Click
        On Error GoTo PROC_ERR

        ConnectionCommand("Feature(" & makFeatTel.Text)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  frmPhone.makFeat_Click")
        Resume Next
    End Sub
    ''' <summary>
    ''' The incoming command is ignored. The action is rebuilt from the panel template and the row's
    ''' "Tel" value, so recent calls dial the same way as the dial pad.
    ''' </summary>
    Private Sub makRecent_DoAction(ByVal sCommand As String, ByVal pPacket As UCClient.dbPacket) Handles makRecent.DoAction
        On Error GoTo PROC_ERR

        RaiseEvent DoAction(Replace(pnlMakeCall.Tag, "$Tel$", pPacket.Value("Tel")), pPacket)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmPhone.makRecent_DoAction")
        Resume Next
    End Sub
    ''' <summary>
    ''' Favourites and search results already carry full commands, such as the "Dial(...)" cell
    ''' tags, so they are forwarded as they are.
    ''' </summary>
    Private Sub Tables_DoAction(ByVal sCommand As String, ByVal pPacket As UCClient.dbPacket) Handles makFavorite.DoAction, makSearchResults.DoAction
        On Error GoTo PROC_ERR

        RaiseEvent DoAction(sCommand, pPacket)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmPhone.Tables_DoAction")
        Resume Next
    End Sub

    ''' <summary>
    ''' The grid is cleared and the "Searching..." label is shown before the work is queued, because
    ''' the results arrive later on the UI thread. The filter packet carries the typed text as
    ''' "Who".
    ''' </summary>
    Private Sub makSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles makSearch.Click
        On Error GoTo PROC_ERR

        Dim pPacket As New dbPacket("Filter")

        pPacket.Value("Who") = makText.Text
        makSearchResults.Rows.Clear()
        makSearchLabel.Text = "Searching..."
        makSearchResults.Visible = False
        makSearchLabel.Visible = True

        ThreadPool.QueueUserWorkItem(AddressOf makSearch_Search, pPacket)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmPhone.makSearch_Click")
        Resume Next
    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread so the search doesn't block the UI. Results must go back
    ''' through BeginInvoke, because the grid can only be changed on the thread that owns the
    ''' control.
    ''' </summary>
    Public Sub makSearch_Search(ByVal state As Object)
        On Error GoTo PROC_ERR

        Dim pResult As UCClient.dbResult
        Dim pPacket As UCClient.dbPacket

        pPacket = state
        pResult = gDevice.Search("COMPANY", pPacket)
        BeginInvoke(New makSearch_Results_Delegate(AddressOf makSearch_Results), pResult.Entities)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmPhone.makSearch_Search")
        Resume Next
    End Sub
    Public Delegate Sub makSearch_Results_Delegate(ByVal xRows As UCClient.dbPacketList)
    ''' <summary>
    ''' Each result entity's "Telephone" subpackets are turned into grid rows of number and display
    ''' name, with a tag "Dial(number)" that Tables_DoAction forwards when clicked.
    ''' </summary>
    Public Sub makSearch_Results(ByVal xRows As dbPacketList)
        On Error GoTo PROC_ERR

        Dim i As Integer
        Dim row As DataGridViewRow
        Dim pPhone As dbPacket
        Dim pTel As dbPacket
        Dim pRow As dbPacket


        For Each pRow In xRows
            pPhone = pRow.SubPacket("Telephone", False)
            For Each pTel In pPhone.SubPackets
                If Len(pTel.InnerText) > 0 Then
                    row = New DataGridViewRow
                    row.Height = makSearchResults.RowTemplate.Height()
                    row.CreateCells(makSearchResults)
                    row.Cells(0).Value = pTel.InnerText
                    row.Cells(0).Tag = "Dial(" & pTel.InnerText & ")"
                    row.Cells(1).Value = pRow.Value("DisplayName")
                    makSearchResults.Rows.Add(row)
                End If
                ' The counter counts every telephone subpacket, including empty ones, so the cap
                ' of 25 limits entries scanned rather than rows shown. For example, an entity with
                ' three numbers, one of them blank, adds two rows but raises the count by 3.
                i += 1
                If i >= 25 Then Exit For

            Next pTel
            ' Stops the outer loop too once the inner loop hit the cap.
            If i >= 25 Then Exit For

        Next pRow

        ' An empty grid switches back to the label and shows the "no results" text in place of
        ' "Searching...".
        If makSearchResults.RowCount > 0 Then
            makSearchResults.Visible = True
            makSearchLabel.Visible = False
        Else
            makSearchResults.Visible = False
            makSearchLabel.Visible = True
            makSearchLabel.Text = vbCrLf & "No results found. Enter new text to search again."
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmPhone.makSearch_Results")
        Resume Next
    End Sub

    Private Sub makFavDial_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles makFavDial.Click 'Dial From inline Phone
        On Error GoTo PROC_ERR

        ' The typed number replaces "$Tel$" in the panel tag.
        RaiseEvent DoAction(Replace(pnlMakeCall.Tag, "$Tel$", makFavTel.Text), Nothing)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmPhone.makFavDial_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Shared by Save, Delete and Cancel. The slot number is read from makFavSave.Tag, which
    ''' makFavorite_CellContentClick sets; Val turns a missing or non-numeric tag into 0. Cancel
    ''' writes nothing and only closes the panel and redraws.
    ''' </summary>
    Private Sub makFavSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles makFavSave.Click, makFavDelete.Click, makFavCancel.Click
        On Error GoTo PROC_ERR
        Dim nFav As Integer
        Dim pPacket As New dbPacket

        nFav = Val(makFavSave.Tag)
        Select Case UCase(sender.name)
            Case "MAKFAVSAVE"
                SaveSetting("User\Favorites\Favorite" & nFav & "\Number", makFavTel.Text)
                SaveSetting("User\Favorites\Favorite" & nFav & "\Name", makFavName.Text)
                SaveSetting("User\Favorites\Favorite" & nFav & "\Notes", makFavNotes.Text)
            ' Delete blanks the three values rather than removing the keys. An empty number and
            ' name are exactly what RenderMakeCallFavorites treats as an unused slot.
            Case "MAKFAVDELETE"
                SaveSetting("User\Favorites\Favorite" & nFav & "\Number", "")
                SaveSetting("User\Favorites\Favorite" & nFav & "\Name", "")
                SaveSetting("User\Favorites\Favorite" & nFav & "\Notes", "")

        End Select
        makPnlFavorite.Visible = False
        RenderMakeCallFavorites()
        SaveSetting("User", Nothing)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmPhone.makFavDial_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Scans slots 1 to MaxFavorites. A slot with a number or a name gets a full row; only the
    ''' first empty slot gets a "New" row, and later empty slots are left out. For example, with 5
    ''' slots where only 1 and 3 are filled, the rows are slot 1, New (slot 2), then slot 3.
    ''' </summary>
    Public Sub RenderMakeCallFavorites()
        On Error GoTo PROC_ERR


        Dim bAllowAdd As Boolean = False
        Dim i As Integer = 1
        Dim sNumber As String
        Dim pFav As dbPacket
        Dim pSpeed As dbPacket
        Dim pRows As New dbPacket("Rows")

        For i = 1 To MaxFavorites
            pFav = GetSettingPacket("User\Favorites\Favorite" & i, False)
            pSpeed = New dbPacket("Row")
            sNumber = pFav.Value("Number")
            If Len(sNumber & pFav.Value("Name")) <> 0 Then
                pSpeed.Value("Picture") = "Favorite16"
                pSpeed.Value("Number") = sNumber
                pSpeed.Value("NumberAction") = "Dial(" & sNumber & ")"
                pSpeed.Value("Name") = pFav.Value("Name")
                pSpeed.Value("Edit") = "Edit"
                pRows.Append(pSpeed)
            ElseIf Not bAllowAdd Then
                pSpeed.Value("Edit") = "New"
                bAllowAdd = True
                pRows.Append(pSpeed)
            End If
        Next i

        makFavorite.Render(pRows)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  basInterface.RenderMakeCallFavorites")
        Resume Next
    End Sub
    ''' <summary>
    ''' Only clicks in column index 3 open the editor. The slot lookup runs before the guards; for a
    ''' header click (RowIndex -1) no count matches, the fallback gives 0, and the guard then exits.
    ''' </summary>
    Private Sub makFavorite_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles makFavorite.CellContentClick

        On Error GoTo PROC_ERR
        Dim nRow As Integer

        ' The row index is mapped to the favourite slot shown on that row, skipping unused
        ' slots the same way RenderMakeCallFavorites does.
        nRow = FavoriteSlotForRow(e.RowIndex)

        If e.ColumnIndex <> 3 Then Exit Sub
        If e.RowIndex < 0 Then Exit Sub

        makFavLabel.Text = "Favorite " & nRow
        makFavTel.Text = GetSetting("User\Favorites\Favorite" & nRow & "\Number", "")
        makFavName.Text = GetSetting("User\Favorites\Favorite" & nRow & "\Name", "")
        makFavNotes.Text = GetSetting("User\Favorites\Favorite" & nRow & "\Notes", "")
        ' Stores the slot on the Save button so the shared save handler knows which settings keys
        ' to write.
        makFavSave.Tag = nRow

        makPnlFavorite.Visible = True
        makPnlFavorite.BringToFront()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ frmPhone.makFavorite_CellContentClick")
        Resume Next
    End Sub

    ''' <summary>
    ''' Must apply the same filled and first-empty rules as RenderMakeCallFavorites, or clicks would
    ''' edit the wrong slot. In the example there, row 1 maps to slot 2 and row 2 to slot 3. If the
    ''' index is past every rendered row, it falls back to nIndex + 1.
    ''' </summary>
    Private Function FavoriteSlotForRow(ByVal nIndex As Integer) As Integer
        Dim bAllowAdd As Boolean = False
        Dim i As Integer
        Dim nCount As Integer = 0
        Dim pFav As dbPacket

        For i = 1 To MaxFavorites
            pFav = GetSettingPacket("User\Favorites\Favorite" & i, False)
            If Len(pFav.Value("Number") & pFav.Value("Name")) <> 0 Then
                If nCount = nIndex Then Return i
                nCount += 1
            ElseIf Not bAllowAdd Then
                bAllowAdd = True
                If nCount = nIndex Then Return i
                nCount += 1
            End If
        Next i

        Return nIndex + 1
    End Function

    ''' <summary>
    ''' Picks the enabled search image name whenever the search box holds any text.
    ''' </summary>
    Private Sub mak_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles makText.TextChanged
        On Error GoTo PROC_ERR

        makSearch.Image = GetBrandingImage("SearchText" & IIf(Len(sender.text) > 0, "Enabled", ""))

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  frmPhone.mak_TextChanged")
        Resume Next
    End Sub
    ''' <summary>
    ''' The key pressed is the last character of the button name, with H meaning "#" and S meaning
    ''' "*". The caret is then moved to the end so typing continues after the added character.
    ''' </summary>
    Private Sub makDigits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles makDigit1.Click, makDigit2.Click, makDigit3.Click, makDigit4.Click, makDigit5.Click, makDigit6.Click, makDigit7.Click, makDigit8.Click, makDigit9.Click, makDigit0.Click, makDigitH.Click, makDigitS.Click
        On Error GoTo PROC_ERR
        Dim sChar As String

        sChar = Microsoft.VisualBasic.Right(sender.name, 1)
        If sChar = "H" Then sChar = "#"
        If sChar = "S" Then sChar = "*"
        makTel.Text = makTel.Text & sChar
        makTel.SelectionStart = Len(makTel.Text)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  makDigits_Click")
        Resume Next
    End Sub
    ''' <summary>
    ''' Same mapping as the dial pad, but the characters are added to the feature code box.
    ''' </summary>
    Private Sub makFeats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles makFeat1.Click, makFeat2.Click, makFeat3.Click, makFeat4.Click, makFeat5.Click, makFeat6.Click, makFeat7.Click, makFeat8.Click, makFeat9.Click, makFeat0.Click, makFeatH.Click, makFeatS.Click
        On Error GoTo PROC_ERR
        Dim sChar As String

        sChar = Microsoft.VisualBasic.Right(sender.name, 1)
        If sChar = "H" Then sChar = "#"
        If sChar = "S" Then sChar = "*"
        makFeatTel.Text = makFeatTel.Text & sChar
        makFeatTel.SelectionStart = Len(makFeatTel.Text)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  makFeats_Click")
        Resume Next
    End Sub


End Class
