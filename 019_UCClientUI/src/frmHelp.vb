' Implements a small layered help button window that sits on another form's caption area and opens
' a help URL when clicked. Initialize stores the parent form and hooks its close, move, resize and
' visibility events. It then paints the resting image and resolves the URL, either from an
' explicit id or from the parent's form name through GetHelpId and SetHelpId. The first parent
' event shows this window owned by the parent, and later ones recompute its position from the
' owner's edges, its caption buttons and the WindowsVer value picked in the constructor. Images
' are drawn with per-pixel alpha through SetBitmap and swapped on hover, and every handler reports
' runtime errors to DealError and resumes at the next statement.
Imports System.Runtime.InteropServices

Public Class frmHelp

    ''' <summary>
    ''' Picks both the image resource suffix and the caption offsets, and is set once in New.
    ''' </summary>
    Private WindowsVer As Integer '0 in XP, 1 in Win7, 2 in Win7+Aero, 3 in Win 8, 4 in Win 10, 9 for custom 16:9 help

    Private m_aero As Boolean = False
    ''' <summary>
    ''' Stays False until the first parent event has shown this window; that first event does no
    ''' positioning.
    ''' </summary>
    Private m_Shown As Boolean = False
    Private m_parentform As Form = Nothing
    ''' <summary>
    ''' Set by SetHelpId and opened on click.
    ''' </summary>
    Private m_HelpUrl As String = ""

    ''' <summary>
    ''' Help page ids. Several names share a value, and GetHelpId uses the same numbers as literals.
    ''' </summary>
    Public Enum HelpPage

        'CRM
        PcAddressBook = 1009
        PcCallHistory = 1011
        PcChat = 1001
        PcMessageHistory = 1004
        PcPhone = 1006
        PcPhoneTransfer = 1012
        PcPresence = 1002

        'Server
        Agent = 11
        DialRec = 17
        GroupEntry = 20
        PcCall = 1065
        PcCallFilter = 1011
        PcConfiguration = 1013
        PcContact = 1010
        PcDialDetect = 1022
        PcPlayer = 1140
        PcPreview = 1007
        PcRecordDetect = 1079
        SelectEntity = 23
        SelectGroup = 24
        PcSelectPeers = 1005
        PcTrayMenu = 1008

        'Config
        PcSettingsTelephony = 1013
        PcSettingsAudio = 1123
        PcSettingsMobility = 1110
        PcSettingsInterface = 1014
        PcSettingsDialing = 1015
        PcSettingsEvents = 1016
        PcSettingsEvent = 1016
        PcSettingsActivities = 1111
        PcSettingsAvailability = 1112
        PcSettingsRecording = 1017
        PcSettingsSocial = 1018
        PcSettingsCRM = 1019
        PcSettingsVersions = 1020
        PcSettingsLog = 1021

        PCSettingsDialingHelpers = 1119

        'NEW BROWSER SERVER!
        ServerLicensing = 1023
        ServerSecurity = 1024
        ServerUsers = 1025
        ServerPolicies = 1026
        ServerSite = 1027

        ServerTelephony = 1028
        ServerExtensions = 1029
        ServerAgents = 1030
        ServerTrunks = 1031
        ServerGroups = 1032
        ServerAD = 1033
        ServerFederation = 1034
        ServerArchiving = 1035
        ServerMatching = 1036
        ServerRCC = 1037
        ServerComputers = 1038

        ServerPackages = 1039
        ServerUserSettings = 1040
        ServerRules = 1041
        ServerRecording = 1042
        ServerCalendar = 1043
        ServerMobile = 1044

        ServerCalls = 1095
        ServerSession = 1096

        ServerHome = 1128
        ServerTapiOptions = 1129
        ServerTenants = 1130
        ServerAdvanced = 1131
        ServerSpeedDials = 1132
        ServerParks = 1133
        ServerVirtuals = 1134
        ServerFeatures = 1135
        ServerAddressBooks = 1136
        ServerGeoLocation = 1137
        ServerOnline = 1138
        ServerCallHistory = 1139

        ServerAvailability = 1114

        ServerPartner = -1

        'OPERATOR

        OperatorCalls = 1045
        OperatorAuto = 1046
        OperatorPresence = 1047
        OperatorPresenceEdit = 1047
        OperatorContacts = 1048
        OperatorContact = 1049
        OperatorHistory = 1050
        OperatorMessages = 1051
        OperatorChat = 1052
        OperatorTray = 1053

    End Enum

    ''' <summary>
    ''' Shared and read in New, so it must be set before a help window is constructed for the
    ''' branded 16:9 images to be chosen; it also gates the branded offsets used in positioning.
    ''' </summary>
    Public Shared BrandedHelp As Boolean = False

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' The layered extended style is required for UpdateLayeredWindow in SetBitmap to draw
            ' the per-pixel-alpha image.
            cp.ExStyle = cp.ExStyle Or &H80000 'WS_EX_LAYERED
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' Call once after construction; the handlers it adds to the parent drive the showing, moving
    ''' and closing of this window.
    ''' </summary>
    Public Sub Initialize(ByVal _ParentForm As Form, ByVal iHelpId As Integer)

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & " @ frmHelp.Initialize")

        Resume Next
EndSub:

        m_parentform = _ParentForm

        'Hook neccessary events
        AddHandler _ParentForm.FormClosed, AddressOf ParentForm_FormClosed
        AddHandler _ParentForm.LocationChanged, AddressOf ParentForm_LocationOrSizeChanged
        AddHandler _ParentForm.SizeChanged, AddressOf ParentForm_LocationOrSizeChanged
        AddHandler _ParentForm.VisibleChanged, AddressOf ParentForm_LocationOrSizeChanged

        ' Set the correct image
        btnHelp_MouseLeave(Me, Nothing)

        ' An id of 0 means the page is derived from the parent's Name, and GetHelpId returns 0 for
        ' names it does not list.
        If iHelpId = 0 Then
            SetHelpId(GetHelpId(_ParentForm))
        Else
            SetHelpId(iHelpId)
        End If

    End Sub

    Private Sub ParentForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & " @ frmHelp.ParentForm_FormClosed")

        Resume Next
EndSub:
        ' A Static local keeps its value between calls, so only the first FormClosed notification
        ' closes this window.
        Static bClosing As Boolean = False

        If bClosing Then Exit Sub
        bClosing = True

        Me.Close()

    End Sub

    Private Sub frmHelp_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & " @ frmHelp.frmHelp_FormClosing")

        Resume Next
EndSub:

        ' Close attempts by the user are cancelled so the button stays while its parent is open;
        ' closes for other reasons go through.
        If e.CloseReason = Windows.Forms.CloseReason.UserClosing Then

            'Set the state into cancel
            e.Cancel = True

        End If

    End Sub

    ''' <summary>
    ''' Also handles this form's own Shown event, so the window gets positioned once it is on
    ''' screen.
    ''' </summary>
    Public Sub ParentForm_LocationOrSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & " @ frmHelp.ParentForm_LocationOrSizeChanged")

        Resume Next
EndSub:

        ' The first call only shows the window, owned by the parent.
        If m_Shown = False Then

            Me.Show(m_parentform)
            m_Shown = True

            Exit Sub

        End If

        ' Without an owner there is nothing to align with.
        If Me.Owner Is Nothing Then Exit Sub

        ' YRelative is the distance in from the owner's right edge (its left edge when
        ' right-to-left), and XRelative is the distance down from its top. Example: WindowsVer 4
        ' with both caption boxes on a normal sizable window gives YRelative = 66+33+33+60 = 192
        ' and XRelative = 1, so the button sits at Owner.Right-192, Owner.Top+1.
        Dim YRelative As Integer = 66

        ' WindowsVer 1 starts 4 pixels down, the others 1. For example, WindowsVer 1 with only a
        ' minimize box gives YRelative 66+33+6 = 105.
        Dim XRelative As Integer = IIf(WindowsVer = 1, 4, 1)

        If Owner.MinimizeBox Then YRelative += 33
        If Owner.MaximizeBox Then YRelative += 33

        'Win 10
        If WindowsVer = 4 Then YRelative += IIf(Owner.MinimizeBox, 60, 60)

        If WindowsVer = 2 Then YRelative += IIf(Owner.MinimizeBox, 6, 16)

        'Win 7 No Aero
        If WindowsVer = 1 Then YRelative += IIf(Owner.MinimizeBox, 6, 12)

        ' Maximized owners push the button 3 further in and 6 further down; fixed dialogs that are
        ' not maximized move it 5 up.
        If Me.Owner.WindowState = FormWindowState.Maximized Then
            YRelative += 3
            XRelative += 6
        Else
            If Me.Owner.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog Then
                XRelative -= 5
            End If
        End If

        ' Branded 16:9 help takes its offsets from the branding values HelpX and HelpY, passing
        ' the computed offsets along.
        If BrandedHelp And libBranding.GetBrandingImage("Help16_9") IsNot Nothing Then
            YRelative = libBranding.GetBrandingInteger("HelpX", YRelative)
            XRelative = libBranding.GetBrandingInteger("HelpY", XRelative)
        End If

        ' Right-to-left layouts mirror the placement, so the button's right edge sits YRelative in
        ' from the owner's left edge.
        If gTranslate.RightToLeft <> 0 Then

            Me.Location = New Point(Me.Owner.Left + YRelative - Me.Width, Me.Owner.Top + XRelative)

        Else

            Me.Location = New Point(Me.Owner.Right - YRelative, Me.Owner.Top + XRelative)

        End If

        ' Copying the owner's TopMost and Visible keeps the button shown and hidden together with
        ' its parent.
        Me.TopMost = Owner.TopMost
        Me.Visible = Owner.Visible

    End Sub

    ''' <summary>
    ''' Paints the bitmap onto the layered window with per-pixel alpha and resizes the window to the
    ''' bitmap; the Static flag drops reentrant calls.
    ''' </summary>
    Public Sub SetBitmap(ByVal _bitmap As Bitmap)

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & " @ frmHelp.SetBitmap")

        Resume Next
EndSub:

        Static running As Boolean

        If running Then Exit Sub
        running = True

        Dim screenDC As IntPtr = Win32.GetDC(IntPtr.Zero)
        Dim memDc As IntPtr = Win32.CreateCompatibleDC(screenDC)
        Dim hBitmap As IntPtr = IntPtr.Zero
        Dim oldBitmap As IntPtr = IntPtr.Zero

        ' Color.FromArgb(0) is used as the background for transparent pixels, so the alpha channel
        ' carries into the HBITMAP.
        hBitmap = _bitmap.GetHbitmap(Color.FromArgb(0))
        oldBitmap = Win32.SelectObject(memDc, hBitmap)
        Me.Size = _bitmap.Size

        Dim ptDst As New Win32.Size(_bitmap.Width, _bitmap.Height)
        Dim ptSrc As New Win32.Point(0, 0)
        '  Sets the top-left position of the new window
        Dim ptWinPos As New Win32.Point(Me.Left, Me.Top)
        Dim pBlend As New Win32.BLENDFUNCTION()

        pBlend.BlendOp = Win32.AC_SRC_OVER
        pBlend.BlendFlags = 0
        ' Whole-window opacity scales the pixel alpha: Opacity 1.0 gives 255, and 0.5 gives
        ' CByte(127.5) = 128.
        pBlend.SourceConstantAlpha = CByte(Me.Opacity * 255)
        pBlend.AlphaFormat = Win32.AC_SRC_ALPHA

        Win32.UpdateLayeredWindow(Me.Handle, screenDC, ptWinPos, ptDst, memDc, ptSrc, 0, pBlend, Win32.ULW_ALPHA)
        Win32.ReleaseDC(IntPtr.Zero, screenDC)

        ' The old bitmap is selected back in before the HBITMAP is deleted, because a bitmap still
        ' selected into a DC should not be deleted; the memory DC is freed after that.
        If hBitmap <> IntPtr.Zero Then
            Win32.SelectObject(memDc, oldBitmap)
            Win32.DeleteObject(hBitmap)
        End If

        Win32.DeleteDC(memDc)

        running = False

    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & " @ frmHelp.New")

        Resume Next
EndSub:

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Select Case Val(Environment.OSVersion.Version.ToString & "")

            ' The version string is parsed with Val, which stops at the second dot: "6.1.7601.0"
            ' gives 6.1 and "10.0.19041.0" gives 10.
            Case 10

                WindowsVer = 4 'Win 10

            Case 6.3
                'W8.1

                WindowsVer = 3 'Win 8.1

            Case 6.2
                'W8

                WindowsVer = 3 'Win 8.1

            Case 6.1

                WindowsVer = 2 'Win 7

                ' On 6.1, the DWM composition state separates value 1 from value 2, and the two
                ' differ in both offsets and images.
                If DwmIsCompositionEnabled() = False Then WindowsVer = 1 'Win 7 no aero

            Case Else

                WindowsVer = 0 'XP

        End Select
        ' Branded 16:9 images override the version, so the resource suffix becomes _9.
        If frmHelp.BrandedHelp And libBranding.GetBrandingImage("Help16_9") IsNot Nothing Then
            WindowsVer = 9
        End If

    End Sub

    ''' <summary>
    ''' With PreserveSig False, a failing HRESULT is raised as an exception, which the caller's
    ''' error handler reports before resuming.
    ''' </summary>
    <DllImport("dwmapi.dll", PreserveSig:=False)> _
    Public Shared Function DwmIsCompositionEnabled() As Boolean
    End Function

    Private Sub frmHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & " @ frmHelp.Click")

        Resume Next
EndSub:
        ' Process.Start hands the URL to the shell's default handler.
        System.Diagnostics.Process.Start(m_HelpUrl)
    End Sub

    ''' <summary>
    ''' Matches the upper-cased form Name, so casing does not matter, and unlisted names fall
    ''' through and return 0. FRMEDIT forms supply their own HelpId.
    ''' </summary>
    Public Function GetHelpId(ByVal frm As System.Windows.Forms.Form) As Integer

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & "  @  frmHelp.GetHelpId")

        Resume Next
EndSub:

        Select Case UCase(frm.Name)

            Case "FRMAB"
                GetHelpId = 1009 'HelpPage.PcAddressBook

                Exit Function

            Case "FRMACD"
                GetHelpId = 9999

                Exit Function

            Case "FRMCALLHISTORY"
                GetHelpId = 1011 'HelpPage.PcCallHistory

                Exit Function

            Case "FRMCHAT"
                GetHelpId = 1001 'HelpPage.PcChat

                Exit Function

            Case "FRMMSGHISTORY"
                GetHelpId = 1004 'HelpPage.PcMessageHistory

                Exit Function

            Case "FRMPHONE"
                GetHelpId = 1006 'HelpPage.PcPhone

                Exit Function

            Case "FRMPRESENCE"
                GetHelpId = 1002 'HelpPage.PcPresence

                Exit Function

            Case "FRMAGENT"
                GetHelpId = 11 'HelpPage.Agent

                Exit Function

            Case "FRMCALL"
                GetHelpId = 1065 'HelpPage.PcCall

                Exit Function

            Case "FRMCALLFILTER"
                GetHelpId = 1011 'HelpPage.PcCallFilter

                Exit Function

            Case "FRMCONFIG"
                GetHelpId = 1013 'HelpPage.PcConfiguration

                Exit Function

            Case "FRMCONTACT"
                GetHelpId = 1010 'HelpPage.PcContact

                Exit Function

            Case "FRMDIALDETECT"
                GetHelpId = 1022 'HelpPage.PcDialDetect

                Exit Function

            Case "FRMDIALREC"
                GetHelpId = 17 'HelpPage.DialRec

                Exit Function

            Case "FRMRECDETECT"
                GetHelpId = 1079 'HelpPage.PcRecordDetect

                Exit Function

            Case "FRMEDIT"
                GetHelpId = DirectCast(frm, frmEdit).HelpId

                Exit Function

            Case "FRMEVENT"
                GetHelpId = 1016

                Exit Function

            Case "FRMGROUPENTRY"
                GetHelpId = 20 'HelpPage.GroupEntry

                Exit Function

            Case "FRMPLAYER"
                GetHelpId = 1140 'HelpPage.PcPlayer

                Exit Function

            Case "FRMRECORDDETECT"
                GetHelpId = 1079 'HelpPage.PcRecordDetect

                Exit Function

            Case "FRMSELECTENTITY"
                GetHelpId = 23 'HelpPage.SelectEntity

                Exit Function

            Case "FRMSELECTGROUP"
                GetHelpId = 24 'HelpPage.SelectGroup

                Exit Function

            Case "FRMSELECTPEERS"
                GetHelpId = 1005 'Helppage.PCSelectPeers

                Exit Function

        End Select

    End Function

    ''' <summary>
    ''' Stores the URL from GetHelpUrl for the click handler; nothing is assigned as the function's
    ''' result.
    ''' </summary>
    Public Function SetHelpId(ByVal iHelpId As Integer)

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & "  @  HelpButton.SetHelpId")

        Resume Next
EndSub:

        Dim strLang As String = ""

        If Not (gTranslate Is Nothing) Then strLang = "&lang=" & gTranslate.LanguageCode

        m_HelpUrl = GetHelpUrl(iHelpId)

    End Function

    Private Sub btnHelp_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & "  @  HelpButton.btnHelp_MouseEnter")

        Resume Next
EndSub:

        ' Image names combine the mouse state with WindowsVer; for example, WindowsVer 4 gives
        ' HelpHover16_4 on hover and Help16_4 at rest.
        Me.SetBitmap(Resources.GetPicture("HelpHover16_" & WindowsVer))

    End Sub

    Private Sub btnHelp_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave

        On Error GoTo ErrorHandler

        GoTo EndSub

ErrorHandler:
        Call DealError(Err.Description & "  @  HelpButton.btnHelp_MouseLeave")

        Resume Next
EndSub:

        ' Also called from Initialize, to paint the resting image before any mouse event.
        Me.SetBitmap(Resources.GetPicture("Help16_" & WindowsVer))

    End Sub

    Private Sub FocusTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

End Class
