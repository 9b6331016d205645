Imports UCClient
Imports System.IO
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports UCClient.Interfaces
Public Class ctlRss
    Public Event OpenUrl(ByVal sWeb As String, ByRef bDone As Boolean)

    Private WithEvents m_Device As IDevice
    Private m_Config As dbPacket

    Private m_host As String = ""
    Private m_Url As String = ""
    Private m_Filename As String = ""
    Private m_Page As Integer = 0
    Private m_Generation As Integer = 0

    Public Delegate Sub InitializeDev_Delegate(ByVal _Device As IDevice, ByVal xConfig As dbPacket)
    Public Sub Initialize(ByVal _Device As IDevice, ByVal xConfig As dbPacket)
        ' Errors in this and the other handlers are passed to DealError and execution resumes at
        ' the next statement, so a failing step does not stop the rest of the method.
        On Error GoTo Err_Handler

        m_Device = _Device
        m_Config = xConfig

        ' Page buttons are rebuilt from the stored per-user RSSPAGES record only when a user is
        ' signed in; otherwise only the ForceURL check below applies.
        If gSession.User Is Nothing = False Then
            ' The For bound is evaluated once, so removing items shrinks the list under it; the
            ' guard below ends the loop early, and stepping X back re-checks the item that slid
            ' into the removed slot.
            For X = 0 To Toolbar.Items.Count - 1
                If X > Toolbar.Items.Count - 1 Then
                    Exit For
                End If
                Dim oItem As ToolStripItem = Toolbar.Items(X)
                ' Only page buttons carry a Tag (set in AddPage), so this removes previously added
                ' pages and keeps the fixed toolbar items.
                If oItem.Tag Is Nothing = False Then
                    Toolbar.Items.RemoveAt(X)
                    X = X - 1
                End If
            Next

            Dim xResult As dbResult = gSession.dbGet("EXTRADATA", New dbFilter("EntityId=" & gSession.User.Id & ",EntityType=US,Type=RSSPAGES"))
            m_Config = xResult.FirstEntity.Clone("Configuration")
            For Each xPage As dbPacket In m_Config.SubPacket("Pages", False).SubPackets("Page")
                AddPage(xPage)
            Next
            ' More than three items means at least one page button exists; the first one, at index
            ' 1, is selected and loaded.
            If Toolbar.Items.Count > 3 Then
                tsPage_Click(Toolbar.Items(1), Nothing)
            End If
        End If

        ' ForceURL is read from the xConfig argument, not from m_Config, which may have been
        ' replaced by the stored user record above.
        m_Url = xConfig.Value("ForceURL", "")
        If Len(m_Url) > 0 Then
            Toolbar.Visible = False
            WebBrowser1.Dock = DockStyle.Fill
            Redraw()
        End If

        Exit Sub
Err_Handler:
        Call DealError(Err.Description & "  @  ctlRss.Initialize")
        Resume Next
    End Sub


    Private Sub ctlRss_Navigating(ByVal sender As Object, ByVal e As WebBrowserNavigatingEventArgs) Handles WebBrowser1.Navigating
        On Error GoTo Err_Handler

        ' The rendered local .htm file has an empty host, so loading it is not reported; only
        ' links to real hosts go to OpenUrl.
        If Len(e.Url.Host) = 0 Then Exit Sub

        Dim bHandled As Boolean = False
        RaiseEvent OpenUrl(e.Url.ToString, bHandled)
        ' A subscriber that sets bDone to True cancels the in-control navigation, so it can open
        ' the link itself.
        e.Cancel = bHandled
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & "  @  ctlRss.ctlRss_Navigating")
        Resume Next
    End Sub

    Public Sub AddPage(ByVal xPage As dbPacket)
        On Error GoTo Err_Handler

        Dim tsButton As New ToolStripButton
        ' The button shows the page Label, and a clone of the whole page packet goes in Tag;
        ' SaveConfig later persists these Tags and tsPage_Click reads URL from them.
        tsButton.Text = xPage.Value("Label", Nothing)
        tsButton.ToolTipText = tsButton.Text
        tsButton.BackColor = Toolbar.BackColor
        tsButton.ImageAlign = ContentAlignment.MiddleLeft
        tsButton.Tag = xPage.Clone("Page")
        tsButton.DoubleClickEnabled = True

        ' Inserting at Count - 2 keeps the last two toolbar items at the end, after every page
        ' button.
        Toolbar.Items.Insert(Toolbar.Items.Count - 2, tsButton)
        Toolbar_Resize(Nothing, Nothing)

        AddHandler tsButton.Click, AddressOf tsPage_Click
        AddHandler tsButton.DoubleClick, AddressOf tsPage_DoubleClick
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & "  @  ctlRss.AddPage")
        Resume Next
    End Sub

    Private Sub m_Device_DeviceEvent(ByVal Packet As dbPacket) Handles m_Device.DeviceEvent
        On Error GoTo Err_Handler

        Select Case UCase(Packet.Value("Event"))
            Case "READY"
                ' Device events may arrive off the UI thread, so Initialize is posted to the
                ' control's thread with the current device and config.
                Me.BeginInvoke(New InitializeDev_Delegate(AddressOf Initialize), m_Device, m_Config)
        End Select
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & " @  ctlRss..m_Device_DeviceEvent")
        Resume Next
    End Sub

    Public Sub Translate()
        On Error GoTo Err_Handler

        Toolbar.RightToLeft = gTranslate.RightToLeft
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & "  @  ctlRss.Translate")
        Resume Next
    End Sub

    Private Sub Toolbar_ItemChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemEventArgs) Handles Toolbar.ItemRemoved, Toolbar.ItemAdded
        On Error GoTo Err_Handler

        Toolbar_Resize(Nothing, Nothing)
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & " @ ctlRss.Toolbar_ItemChanged")
        Resume Next
    End Sub

    Private Sub Toolbar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Toolbar.Paint
        On Error GoTo Err_Handler

        ' Draws a light blue line two pixels above the bottom edge, spanning the toolbar's full
        ' width.
        e.Graphics.DrawLine(Pens.LightBlue, 0, Toolbar.Height - 2, Toolbar.Width + 1, Toolbar.Height - 2)
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & " @ ctlRss.Toolbar_Paint")
        Resume Next
    End Sub

    Private Sub Toolbar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Toolbar.Resize
        On Error GoTo Err_Handler

        ' tsBlank takes whatever width the other items leave, minus one pixel, so it fills the
        ' gap; for example, a 500-pixel toolbar whose other items total 300 gives tsBlank 199.
        Dim intW As Integer = Toolbar.Width - 1
        For Each oItem As ToolStripItem In Toolbar.Items
            If oItem Is tsBlank Then Continue For
            intW = intW - oItem.Width
        Next
        tsBlank.Width = intW
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & " @ ctlRss.Toolbar_Resize")
        Resume Next
    End Sub

    Public Sub Redraw()
        On Error GoTo Err_Handler

        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Redraw_Async)
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & " @  ctlRss..Redraw")
        Resume Next
    End Sub

    Public Delegate Sub Delegate_RenderHTM(ByVal xValues As dbPacket)
    ''' <summary>
    ''' Runs on a thread-pool thread: it fetches every feed in m_Url, merges their items, builds a
    ''' display packet and hands it to RenderHTM, which marshals to the UI thread.
    ''' </summary>
    Public Sub Redraw_Async(ByVal state As Object)
        Dim sError As String = ""
        On Error GoTo Err_Handler
        Dim xFeed As Xml.XmlDocument = Nothing
        Dim xData As New dbPacket
        Dim xItems As dbPacket = xData.SubPacket("Items", True)

        ' Static local: holds the merged XML from the last render so an identical refresh does not
        ' rewrite and reload the page.
        Static sLastXml As String = ""

        Dim bFirst As Boolean = True
        Dim intI As Integer = 1
        Dim bAdd As Boolean = True

        ' Each call takes a new generation number; if a later call starts before this one
        ' finishes, the check after fetching drops this result.
        Dim intGen As Integer = System.Threading.Interlocked.Increment(m_Generation)
        Dim sUrls As String = m_Url
        Dim xAll As New dbPacket
        Do Until Len(sUrls) = 0
            ' m_Url is a ";~;"-separated list; "a;~;b;~;" yields "a", then "b", and the trailing
            ' separator leaves an empty remainder that ends the loop.
            Dim sUrl As String = Strings.Left(sUrls, InStr(sUrls & ";~;", ";~;") - 1)
            sUrls = Mid(sUrls, InStr(sUrls & ";~;", ";~;") + 3)

            If InStr(sUrl, ":") = 0 Then sUrl = "http://" & sUrl

            ' Load failures jump to Err_Load, which records the message in sError and resumes, so
            ' one bad feed does not abort the others.
            On Error GoTo Err_Load
            xFeed = New Xml.XmlDocument
            Dim xSettings As New Xml.XmlReaderSettings
            ' DTDs in a feed are parsed, but with no resolver set, external entities they
            ' reference are not fetched.
            xSettings.DtdProcessing = Xml.DtdProcessing.Parse
            xSettings.XmlResolver = Nothing
            Dim xReader As Xml.XmlReader = Xml.XmlReader.Create(sUrl, xSettings)
            xFeed.Load(xReader)
            xReader.Close()
            Dim xRss As dbPacket = New dbPacket(xFeed.LastChild)
            On Error GoTo Err_Handler

            ' When a feed could not be read, the error text becomes an item's label and
            ' description, so the failure is shown in the page.
            If xRss.Valid() = False And Len(sError) > 0 Then
                xRss.Value("Channel\Item\Label") = sError
                xRss.Value("Channel\Item\Description") = sError
            End If

            ' ItemNo restarts at 1 for each feed, so sorting the merged channel by ItemNo orders
            ' items by their position within their own feed rather than by SortDate.
            intI = 1
            For Each xItem As dbPacket In xRss.SubPacket("Channel", False).SubPackets
                If Not UCase(xItem.Name) = "ITEM" Then Continue For

                If xItem.HasValue("pubDate") = True Then
                    xItem.Value("SortDate") = CDate(xItem.Value("pubDate"))
                Else
                    xItem.Value("SortDate") = Now()

                End If

                xItem.Value("ItemNo") = intI
                ' Items from the second and later feeds are appended into the merged channel; the
                ' first feed's items come in through the clone below.
                If Not bAdd Then
                    xAll.SubPacket("Channel", True).Append(xItem)
                End If
                intI = intI + 1
            Next
            ' The first feed is cloned whole, so its channel description and image supply the
            ' header.
            If bAdd Then
                xAll = xRss.Clone("")
            End If

            bAdd = False
        Loop


        If xAll.Valid() = False Then
            Exit Sub
        End If

        xAll.SubPacket("Channel", False).Sort("ItemNo", True)


        ' A newer Redraw_Async has started since this one began, so its result wins.
        If intGen <> System.Threading.Thread.VolatileRead(m_Generation) Then Exit Sub
        If sLastXml = xAll.OuterXml Then Exit Sub
        sLastXml = xAll.OuterXml

        If bFirst Then
            xData.Value("Message\Label") = xAll.Value("Channel\Description")
            xData.Value("Message\Picture") = xAll.Value("Channel\Image\Url")
        End If


        intI = 1
        For Each xItem As dbPacket In xAll.SubPacket("Channel", False).SubPackets
            If UCase(xItem.Name) = "ITEM" Then
                Dim xRss As New dbPacket("Item")
                ' When title and description are identical, the label is cut to 15 characters plus
                ' "..." for longer titles; a 20-character title shows its first 15 characters and
                ' "...".
                If xItem.Value("Title") = xItem.Value("Description") Then
                    xRss.Value("Label") = Strings.Left(xItem.Value("Title"), 15) & IIf(Len(xItem.Value("Title")) > 15, "...", "")
                    xRss.Value("Description") = xItem.Value("Description")
                Else
                    xRss.Value("Label") = xItem.Value("Title")
                    ' A description starting with "<" is treated as markup and passed as HTML
                    ' instead of plain text.
                    If Strings.Left(xItem.Value("Description"), 1) = "<" Then
                        xRss.Value("HTML") = xItem.Value("Description")
                    Else
                        xRss.Value("Description") = xItem.Value("Description")

                    End If
                End If

                xRss.Value("Url") = xItem.Value("Link")
                xRss.Value("Date") = xItem.Value("pubdate")
                ' The thumbnail comes from the Url attribute of the item's Media:Thumbnail
                ' element.
                xRss.Value("Picture") = xItem.SubPacket("Media:Thumbnail", False).Attribute("Url")

                xItems.Append(xRss)
                intI = intI + 1
            End If
            ' intI reaches 25 after the 24th item is added, so at most 24 items are shown.
            If intI >= 25 Then Exit For
        Next


        xData.Value("Filename") = "RSS"
        RenderHTM(xData)

        Exit Sub
Err_Handler:
        Call DealError(Err.Description & " @  ctlRss..Redraw_Async")
        Resume Next
Err_Load:
        sError = Err.Description
        Resume Next
    End Sub

    Public Sub RenderHTM(ByVal xValues As dbPacket)
        On Error GoTo Err_Handler
        ' Calls from worker threads are re-posted to the UI thread before touching WebBrowser1.
        If Me.InvokeRequired = True Then
            Me.BeginInvoke(New Delegate_RenderHTM(AddressOf RenderHTM), xValues)
            Exit Sub
        End If

        ' Scrollbars stay on unless the values set Scroll to a false value; the default is "1".
        WebBrowser1.ScrollBarsEnabled = IsTrue(xValues.Value("Scroll", "1"))

        Dim xHTM As New HtmlFile("RSS", "", xValues)
        xHTM.Read()

        xHTM.Process(Nothing, True)

        ' Deleting the previous temporary page is best-effort; a failure is ignored so a new page
        ' is still written.
        On Error Resume Next
        If Len(m_Filename) > 0 Then
            Kill(m_Filename)
        End If

        On Error GoTo Err_Handler
        ' Each render writes to a new GUID-named .htm file under the application data folder, and
        ' the browser then loads that file.
        m_Filename = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & GetGuid(False) & ".htm"
        My.Computer.FileSystem.WriteAllText(m_Filename, xHTM.GetText, False)
        WebBrowser1.Navigate(m_Filename)
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & " @  ctlRss..RenderHTM")
        Resume Next
    End Sub

    Private Sub tsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsAdd.Click, tsRemove.Click, tsEdit.Click
        On Error GoTo Err_Handler

        ' The shared handler dispatches on the sender's control name, so the toolbar buttons must
        ' keep the names tsAdd, tsEdit and tsRemove.
        Select Case UCase(sender.name)
            Case "TSADD"
                Dim xDlg As New frmEdit
                Dim xPage As dbPacket = xDlg.ShowRssPageDialog(Nothing)
                If xPage Is Nothing Then
                    Exit Sub
                End If

                AddPage(xPage)

            Case "TSEDIT"
                Dim xDlg As New frmEdit
                ' m_Page is the selected page's toolbar index minus one, so m_Page + 1 finds its
                ' button.
                Dim ctl As ToolStripButton = Toolbar.Items(m_Page + 1)
                Dim xPage As dbPacket = ctl.Tag
                If xPage Is Nothing Then xPage = New dbPacket
                xPage = xDlg.ShowRssPageDialog(xPage)
                If xPage Is Nothing Then
                    Exit Sub
                End If

                ctl.Tag = xPage.Clone("Page")
                ctl.Text = xPage.Value("Label")
                ctl.ToolTipText = ctl.Text

                Call tsPage_Click(Toolbar.Items(m_Page + 1), Nothing)
                Toolbar_ItemChanged(Nothing, Nothing)

            Case "TSREMOVE"
                ' Removal is skipped when m_Page is negative.
                If m_Page >= 0 Then
                    Toolbar.Items.RemoveAt(m_Page + 1)
                End If

                If Toolbar.Items.Count > 3 Then
                    Call tsPage_Click(Toolbar.Items(1), Nothing)
                Else
                    WebBrowser1.Navigate("about:blank")
                    tsRemove.Enabled = False
                End If
        End Select

        Toolbar.Refresh()
        ' Every action that gets past its early exits ends by writing the toolbar's current pages
        ' back to the store.
        Call SaveConfig()
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & " @ ctlRss.tsButton_Click")
        Resume Next

    End Sub

    Public Sub SaveConfig()
        On Error GoTo Err_Handler

        Dim xRss As New dbPacket
        Dim xPages As dbPacket = xRss.SubPacket("Pages", True)
        ' Items without a Tag are fixed controls, so only page packets are saved.
        For Each oItem As ToolStripItem In Toolbar.Items
            If oItem.Tag Is Nothing Then Continue For
            xPages.Append(oItem.Tag)
        Next

        m_Config = xRss.Clone("")

        ' CanCreate lets the write create the user's RSSPAGES record the first time pages are
        ' saved.
        Dim xResult As dbResult = gSession.dbSet("EXTRADATA", New dbFilter("EntityId=" & gSession.User.Id & ",EntityType=US,Type=RSSPAGES"), m_Config.XmlElement, New dbOptions("CanCreate"))

        Exit Sub
Err_Handler:
        Call DealError(Err.Description & "  @  ctlRss.SaveConfig")
        Resume Next
    End Sub


    Private Sub tsPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsAll.Click
        ' intI starts at 0 and counts toolbar items other than tsBlank, so an item at index 1 sets
        ' m_Page to 0.
        Dim intI As Integer
        On Error GoTo Err_Handler

        Dim xPage As dbPacket = Nothing
        Toolbar.Items(m_Page + 1).BackColor = Toolbar.BackColor
        m_Page = 0
        m_Url = ""
        tsRemove.Enabled = True
        tsEdit.Enabled = True
        For Each oItem As ToolStripItem In Toolbar.Items
            If oItem Is tsBlank Then
                'skip
            ElseIf oItem Is sender Then
                oItem.BackColor = Color.FromArgb(&HFFC2E0FF)
                oItem.Select()
                m_Page = intI - 1

                xPage = oItem.Tag

                If sender Is tsAll Then
                    tsEdit.Enabled = False
                    tsRemove.Enabled = False
                Else
                    ' A single page contributes only its own URL, in the ";~;" form that
                    ' Redraw_Async splits.
                    m_Url = m_Url & (xPage.Value("URL") & ";~;")
                End If

            ElseIf sender Is tsAll Then
                If oItem.Tag Is Nothing = False Then
                    xPage = oItem.Tag
                    m_Url = m_Url & (xPage.Value("URL") & ";~;")
                End If

            Else
                oItem.BackColor = Toolbar.BackColor

            End If
            intI = intI + 1
        Next
        ' With no URLs collected, no fetch is queued and the current page stays.
        If Len(m_Url) = 0 Then Exit Sub


        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Redraw_Async)
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & " @ ctlRss.tsPage_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Double-clicking a page button opens the edit dialog for the selected page, which the first
    ''' click of the double-click has already set.
    ''' </summary>
    Private Sub tsPage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error GoTo Err_Handler
        tsButton_Click(tsEdit, Nothing)
        Exit Sub
Err_Handler:
        Call DealError(Err.Description & " @ ctlRss.tsPage_DoubleClick")
        Resume Next
    End Sub

End Class
