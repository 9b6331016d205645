' Shows a contact-like record from a dbPacket as a caption, an icon and a stack of label or link
' rows inside a panel that can be collapsed. Device records are completed first: a thread-pool
' thread fetches the full device, user or company entity through gSession, merges it into the
' packet, and then Initialize runs again on the UI thread to render it. Link clicks in the rows
' are passed up as OpenUrl, and clicking the caption or icon raises DoAction. m_Height holds the
' expanded height so the expand toggle can switch between it and the collapsed height at
' pnlData.Top.
Option Explicit On

Imports UCClient
Public Class ctlDataItem
    Public Event DoAction(ByVal sAction As String)        'Actions
    Public Event OpenUrl(ByVal sWeb As String, ByRef bDone As Boolean)

#Region "Variables"
    ''' <summary>
    ''' Expanded height of the whole control; it is set at the end of Initialize and restored by
    ''' lblExpand_Click.
    ''' </summary>
    Private m_Height As Integer
#End Region

    Public Sub Initialize(ByVal xData As dbPacket)
        ' Any runtime error jumps to L0, is reported through Common.DealError, and execution
        ' resumes after the failing statement; normal flow skips L0 through GoTo L1.
        On Error GoTo L0
        GoTo L1
L0:
        Common.DealError(Err.Description & "  @  Contact.Initialize")
        Resume Next
L1:

        Dim ctlInput As ctlInput = Nothing

        ' Resolve logical entity
        Select Case UCase(xData.Value("DeviceType", Nothing))
            ' Only "DEVUC.DEVICE" packets take the async path, and the match ignores case because
            ' of UCase; every other type renders at once.
            Case "DEVUC.DEVICE"

                ' Device
                Select Case xData.Value("ClassType", Nothing)
                    ' The caption depends on ClassType: CI or CA gives Extension, CU gives User,
                    ' and anything else gives Shared address book; Initialize_Async uses the same
                    ' mapping to pick the table it queries.
                    Case "CI", "CA"
                        xData.Value("Actions\ShowAction\Text", Nothing) = QT("Extension", False, "", "")
                    Case "CU"
                        xData.Value("Actions\ShowAction\Text", Nothing) = QT("User", False, "", "")
                    Case Else
                        xData.Value("Actions\ShowAction\Text", Nothing) = QT("Shared address book", False, "", "")
                End Select

                ' Retrieve the full entity data
                System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Me.Initialize_Async, xData)
                ' Nothing is rendered yet. Initialize_Async clears DeviceType before calling back,
                ' so the second pass falls through to the rendering code.
                Exit Sub

        End Select

        ' Setup controls : Caption label
        lName.Text = xData.Value("Actions\ShowAction\Text", Nothing) & " "
        ' The Tag keeps the action string that lName_Click raises.
        lName.Tag = xData.Value("Actions\ShowAction\Action", Nothing)

        ' Setup controls : Icon
        lPic.Image = GetPicture(CStr(xData.Value("Icon", Nothing)))

        ' The height starts with a base of 10, and each row's height is added to it.
        m_Height = 10
        Me.SuspendLayout()

        ' Clearing the panel means that calling Initialize again replaces the rows instead of
        ' adding more.
        pnlData.Controls.Clear()

        Dim s As String

        ' Setup controls : Data controls
        For Each s In "Name,Display name;Contact;ContactName,Contact;Company;CompanyName,Company;Department;Position;AssistantName,Assistant;ContactType,Type;Telephone;Address;Country;Latitude,Location;Email;Web;Website,Web;AbsenceText,Absence text;Notes".Split(CChar(";"))

            Dim sFld As String
            Dim sKey As String
            Dim sPar As String

            ' Each entry is either "Field" or "Field,Label". For "ContactName,Contact", s becomes
            ' "ContactName" and sKey becomes "Contact". For "Email", sKey is empty and falls back
            ' to s. Adding a trailing comma makes sure InStr finds one even when the entry has
            ' none.
            sKey = Mid(s, InStr(s & ",", ",") + 1)
            s = Strings.Left(s, InStr(s & ",", ",") - 1)

            ' Fields missing from the packet produce no row.
            If Not xData.HasSubPacket(s) Then Continue For
            If Len(sKey) = 0 Then sKey = s

            Select Case UCase(s)
                Case "TELEPHONE"
                    Dim xPacket As dbPacket
                    ' Each non-blank phone sub-packet gets its own row, labelled with its Label
                    ' attribute or with "Phone" when that is empty.
                    For Each xPacket In xData.SubPacket("Telephone", False).SubPackets
                        If Len(Trim(xPacket.ToString)) Then
                            sFld = xPacket.Name
                            sPar = xPacket.Attribute("Label", Nothing)
                            If Len(sPar) = 0 Then sPar = "Phone"
                            ctlInput = New ctlInput()
                            ctlInput.Height = 16
                            ctlInput.Initialize(QT(sPar, False, "", ""), "LABEL", Trim(xPacket.ToString))
                            ctlInput.Dock = DockStyle.Top
                            ctlInput.Visible = True
                            pnlData.Controls.Add(ctlInput)
                            ' With Dock Top, bringing each new row to the front makes it dock
                            ' below the rows already added, so rows stack top-down in list order.
                            ctlInput.BringToFront()
                            m_Height += ctlInput.Height
                        End If
                    Next
                Case "ADDRESS"
                    ' Only the first address sub-packet (#1) is read. "Street2, " gives the label
                    ' " ", which has length 1 and is therefore kept, so the second street line
                    ' shows a blank label.
                    For Each sFld In "Street;Street2, ;Town;State;PostalCode,Postal code;Country".Split(CChar(";"))
                        sPar = Mid(sFld, InStr(sFld & ",", ",") + 1)
                        sFld = Strings.Left(sFld, InStr(sFld & ",", ",") - 1)
                        If Not xData.HasSubPacket(s & "\#1\" & sFld) Then Continue For
                        If Len(sPar) = 0 Then sPar = sFld
                        ctlInput = New ctlInput()
                        ctlInput.Height = 16
                        ctlInput.Initialize(QT(sPar, False, "", ""), "LABEL", Trim(CStr(xData.Value(s & "\#1\" & sFld, Nothing))))
                        ctlInput.Dock = DockStyle.Top
                        ctlInput.Visible = True
                        pnlData.Controls.Add(ctlInput)
                        ctlInput.BringToFront()
                        m_Height += ctlInput.Height
                    Next
                Case "LATITUDE"
                    ctlInput = New ctlInput()
                    ctlInput.Height = 20
                    ctlInput.Initialize(QT(sKey, False, "", ""), "LINKLABEL", QT("Show on map", False, "", ""))
                    ' The map link joins Latitude and Longitude; for example, 48.1 and 11.5 give
                    ' q=48.1,11.5.
                    ctlInput.Tag = "http://maps.google.com?q=" & xData.Value("Latitude", Nothing) & "," & xData.Value("Longitude", Nothing)
                    ctlInput.Dock = DockStyle.Top
                    ctlInput.Visible = True
                    pnlData.Controls.Add(ctlInput)
                    ctlInput.BringToFront()
                    m_Height += ctlInput.Height
                Case "EMAIL", "EMAIL2", "EMAIL3"
                    ctlInput = New ctlInput()
                    ctlInput.Height = 20
                    ctlInput.Initialize(QT(sKey, False, "", ""), "LINKLABEL", Trim(CStr(xData.Value(s, Nothing))))
                    ' The Tag holds the mailto: URL, while the row shows only the plain address.
                    ctlInput.Tag = "mailto:" & xData.Value(s, Nothing)
                    ctlInput.Dock = DockStyle.Top
                    ctlInput.Visible = True
                    pnlData.Controls.Add(ctlInput)
                    ctlInput.BringToFront()
                    m_Height += ctlInput.Height
                Case "WEB", "WEBSITE"
                    ctlInput = New ctlInput()
                    ctlInput.Height = 20
                    s = CStr(xData.Value(s, Nothing))
                    If InStr(s, ":") = 0 And Len(s) > 0 Then s = "http://" & s
                    ctlInput.Initialize(QT(sKey, False, "", ""), "LINKLABEL", Trim(s))
                    ctlInput.Tag = s
                    ctlInput.Dock = DockStyle.Top
                    ctlInput.Visible = True
                    pnlData.Controls.Add(ctlInput)
                    ctlInput.BringToFront()
                    m_Height += ctlInput.Height
                Case Else
                    ctlInput = New ctlInput()
                    ctlInput.Height = 20
                    ctlInput.Initialize(QT(sKey, False, "", ""), "LABEL", Trim(CStr(xData.Value(s, Nothing))))
                    ctlInput.Dock = DockStyle.Top
                    ctlInput.Visible = True
                    pnlData.Controls.Add(ctlInput)
                    ctlInput.BringToFront()
                    m_Height += ctlInput.Height
            End Select

            ' Every row's OpenUrl, plain labels included, is routed to OnOpenUrl.
            AddHandler ctlInput.OpenUrl, AddressOf OnOpenUrl

        Next

        Me.ResumeLayout()
        Me.Visible = True

        ' The panel is sized to fit its rows, and the control is sized to the panel's top plus
        ' that height, which is the expanded state.
        pnlData.Height = m_Height
        m_Height += pnlData.Top
        Me.Height = m_Height


    End Sub

    Public Delegate Sub Delegate_Initialize(ByVal xData As dbPacket)
    ''' <summary>
    ''' Runs on a thread-pool thread with the packet passed as state.
    ''' </summary>
    Public Sub Initialize_Async(ByVal state As Object)
        On Error GoTo L0
        GoTo L1
L0:
        Common.DealError(Err.Description & "  @  Contact.Initialize_Async")
        Resume Next
L1:

        Dim xData As dbPacket = CType(state, dbPacket)
        Dim xRes As dbResult

        Select Case xData.Value("ClassType", Nothing)
            ' The table is chosen by ClassType, and the record is filtered by the packet's Id.
            Case "CI", "CA" : xRes = gSession.dbGet("DEVICE", New UCClient.dbFilter("Id", xData.Value("Id", Nothing)))
            Case "CU" : xRes = gSession.dbGet("USER", New UCClient.dbFilter("Id", xData.Value("Id", Nothing)))
            Case Else : xRes = gSession.dbGet("COMPANY", New UCClient.dbFilter("Id", xData.Value("Id", Nothing)))
        End Select

        xData.Merge(xRes.FirstEntity, False)

        ' Dont repeat on initialize
        xData.Value("DeviceType", Nothing) = ""

        ' BeginInvoke returns to the UI thread, because controls must not be touched from the pool
        ' thread.
        BeginInvoke(New Delegate_Initialize(AddressOf Initialize), xData)

    End Sub

    Private Sub lblExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lExpand.Click
        On Error GoTo L0
        GoTo L1
L0:
        Common.DealError(Err.Description & "  @  Contact.lblExpand_Click")
        Resume Next
L1:

        ' If the control is not collapsed, it shrinks to pnlData.Top and hides the rows; otherwise
        ' the stored expanded height is restored.
        If Me.Height <> pnlData.Top Then
            Me.Height = pnlData.Top
            lExpand.Image = My.Resources.plus
        Else
            Me.Height = m_Height
            lExpand.Image = My.Resources.minus
        End If
    End Sub

    Private Sub lName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lName.Click, lPic.Click
        ' Exec caller code
        On Error GoTo L0
        GoTo L1
L0:
        Common.DealError(Err.Description & "  @  Contact.lName_Click")
        Resume Next
L1:

        ' Caption and icon clicks both raise the action that was stored in lName.Tag.
        RaiseEvent DoAction(CStr(lName.Tag))
    End Sub

    Public Sub OnOpenUrl(ByVal sWeb As String, ByRef bDone As Boolean)
        ' Exec caller code
        On Error GoTo L0
        GoTo L1
L0:
        Common.DealError(Err.Description & "  @  Contact.OnOpenUrl")
        Resume Next
L1:

        ' Because bDone is ByRef, handlers of this event can report back to the raising row that
        ' the URL was handled.
        RaiseEvent OpenUrl(sWeb, bDone)
    End Sub

End Class
