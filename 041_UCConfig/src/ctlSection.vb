''' <summary>
''' A collapsible section made of a header (Panel with Label and Pic) above ItemPanel, which holds
''' ctlItem rows and nested ctlSection children. Add builds rows, and RedrawSize recomputes the
''' height from the children, showing "Devices" rows only when their class code is in Classes.
''' Clicking the header animates the height between the collapsed height Panel.Height + 2 and the
''' full content height, and the current height alone tells which way to go. Subsections also pass
''' clicks to gfrmMain.ItemClick and ask gfrmMain.gEquipPanel to redraw after resizing, so size
''' changes reach the enclosing panel.
''' </summary>
Public Class ctlSection
    Public StartExpanded As Boolean = False
    ''' <summary>
    ''' Two-letter codes matched against characters 8–9 of a "Devices" tag, e.g. "DevicesDT" gives
    ''' "DT"; when empty it becomes "DE,DT,DG,DA" at the next redraw or click.
    ''' </summary>
    Public Classes As String = ""

    Private m_Picture As String
    Private m_SubSection As Boolean = False

    Public Overrides Property Text() As String
        Get
            Return Label.Text
        End Get
        Set(ByVal vNewValue As String)
            Label.Text = vNewValue
        End Set
    End Property

    Public Property PictureName() As String
        Get
            Return m_Picture
        End Get
        Set(ByVal vNewValue As String)
            m_Picture = vNewValue
            Pic.Image = GetPicture(vNewValue)
        End Set
    End Property

    Public Property SubSection() As Boolean
        Get
            Return m_SubSection
        End Get
        Set(ByVal vNewValue As Boolean)
            ' Only the True case restyles the header; setting False leaves the subsection look in
            ' place.
            m_SubSection = vNewValue
            If (m_SubSection) Then
                picL.Image = libBranding.GetBrandingImage("SubSectionL")
                picR.Image = libBranding.GetBrandingImage("SubSectionR")
                Panel.BackgroundImage = libBranding.GetBrandingImage("SubSection")
                Label.Top = 6
                Panel.Height = 26
                Pic.Left = 10
                Label.Font = New Drawing.Font(Label.Font.Name, 9, FontStyle.Regular)
            End If
        End Set
    End Property

    Public Sub Clear()
        ' GapPanel is held so it can be re-added after the clear; ctlItem rows are disposed
        ' walking backwards because disposing removes each one from the collection.
        Dim oGapPanel As Control = GapPanel
        For i As Integer = ItemPanel.Controls.Count - 1 To 0 Step -1
            If TypeOf ItemPanel.Controls(i) Is ctlItem Then ItemPanel.Controls(i).Dispose()
        Next
        ItemPanel.Controls.Clear()
        ItemPanel.Controls.Add(oGapPanel)
        RedrawSize()
    End Sub

    Public Sub Add(ByVal sId As String, ByVal sText As String)
        Dim oItem As New ctlItem
        ' With a tenant set, only ids whose part before the first colon is listed are added,
        ' case-insensitively; e.g. "Calls:5" passes as "Calls", other prefixes return without
        ' adding.
        If Len(gTenantId) > 1 Then
            Dim xId As String = Strings.Left(sId, InStr(sId & ":", ":") - 1)
            If InStr(",Calls,CallHistory,Availability,Sessions,User,Policy,DevicesDE,DevicesDA,DevicesDT,DevicesDG,DevicesDS,DevicesDV,Computers,Mobiles,", "," & xId & ",", CompareMethod.Text) = 0 Then Return
        End If

        oItem.Dock = DockStyle.Top
        oItem.Text = QT(sText, False, "", "")
        oItem.Tag = sId
        oItem.ForeColor = System.Drawing.Color.Black
        ' Uses the section's own picture if set, otherwise the id prefix, e.g. "Sessions:2" gives
        ' "Sessions".
        oItem.PictureName = IIf(Len(m_Picture) > 0, m_Picture, Mid(sId, 1, InStr(sId & ":", ":") - 1))

        ItemPanel.Controls.Add(oItem)
        ' Docked controls nearer the front dock last, so bringing each new row to the front places
        ' it below the earlier rows.
        oItem.BringToFront()

        If StartExpanded Then
            ' Counts every ItemPanel control, gap panel included, plus the header at 23 each; e.g.
            ' gap panel and 3 rows give 5 × 23 = 115.
            Me.Height = (ItemPanel.Controls.Count + 1) * 23
        Else
            ' This exact height is what Panel_Click treats as collapsed.
            Me.Height = Panel.Height + 2
        End If
    End Sub
    Public Sub Add(ByVal s As ctlSection)
        s.Dock = DockStyle.Top
        ItemPanel.Controls.Add(s)
        s.BringToFront()
        RedrawSize()
    End Sub

    Public Sub RedrawSize()
        Dim iY As Integer
        ' Any error is reported, then Resume Next continues with the statement after the failing
        ' one.
        On Error GoTo L0
        GoTo L1
L0:
        Call DealError(Err.Description & "  @  ctlSection.RedrawSize")
        Resume Next
L1:
        If Len(Classes) = 0 Then Classes = "DE,DT,DG,DA"
        For Each oC As Control In ItemPanel.Controls
            If Strings.Left(CStr(oC.Tag), 7) = "Devices" Then
                If InStr(Classes, Mid(CStr(oC.Tag), 8, 2)) > 0 Then
                    iY = iY + oC.Height
                    oC.Visible = True
                Else
                    oC.Visible = False
                End If
            Else
                ' Non-device children add height only while visible, so hidden nested content is
                ' not counted.
                If oC.Visible Then iY = iY + oC.Height
            End If
        Next

        Me.Height = Panel.Height + iY

        If m_SubSection Then gfrmMain.gEquipPanel.RedrawSize()
    End Sub

    Public Sub Panel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label.Click, Pic.Click, Panel.Click
        Dim iH As Integer
        On Error GoTo L0
        GoTo L1
L0:
        Call DealError(Err.Description & "  @  ctlSection.Panel_Click")
        Resume Next
L1:
        Dim iFrom, iTo, iC As Integer
        Dim tStart As DateTime = DateTime.Now
        Dim fSpeed As Single
        Dim fDelta As TimeSpan

        ' With this branding value, headers never expand or collapse.
        If UCase(GetBrandingText("CONFIGSECTIONS", "*")) = "TAPI" Then Return


        If m_SubSection Then
            gfrmMain.ItemClick(CStr(Me.Tag))
            ' A subsection with a disabled Pic only selects and does not expand.
            If Not Pic.Enabled Then Return
        End If


        If Len(Classes) = 0 Then Classes = "DE,DT,DG,DA"
        iTo = Me.Height


        If Me.Height = Panel.Height + 2 Then
            For Each oC As Control In ItemPanel.Controls
                If Strings.Left(CStr(oC.Tag), 7) = "Devices" Then
                    If InStr(Classes, Mid(CStr(oC.Tag), 8, 2)) > 0 Then
                        iH = iH + oC.Height
                        oC.Visible = True
                    Else
                        oC.Visible = False
                    End If
                Else
                    iH = iH + oC.Height
                End If
            Next
            iH = iH + Panel.Height
            If m_SubSection Then Pic.Image = My.Resources.minus
            ' Each pass adds the milliseconds since the previous pass on top of the For step of 1,
            ' so slow frames take bigger steps; e.g. a 20 ms frame grows the height by 21.
            For iC = iTo To iH
                fDelta = DateTime.Now.Subtract(tStart)
                fSpeed = fDelta.Milliseconds
                tStart = DateTime.Now

                iC = iC + fSpeed 'make a ratio so completion time is ~same
                Me.Height = Math.Min(iC, iH)

            Next
        Else
            ' An expanded subsection collapses only through its plus/minus picture; clicks on the
            ' label just select it.
            If m_SubSection And UCase(sender.name) <> "PIC" Then Exit Sub

            If m_SubSection Then Pic.Image = My.Resources.plus
            iH = Panel.Height + 2
            For iC = iTo To iH Step -1
                fDelta = DateTime.Now.Subtract(tStart)
                fSpeed = fDelta.Milliseconds
                tStart = DateTime.Now

                iC = iC - fSpeed 'make a ratio so completion time is ~same
                Me.Height = Math.Max(iC, iH)
            Next
        End If

        If m_SubSection Then gfrmMain.gEquipPanel.RedrawSize()
    End Sub

    ''' <summary>
    ''' Header images come from branding here; SubSection later swaps them for the subsection set.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        picL.Image = GetBrandingImage("SectionL")
        picR.Image = GetBrandingImage("SectionR")
        panel.BackgroundImage = GetBrandingImage("Section")

    End Sub

End Class
