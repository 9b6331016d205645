Imports System.Threading
Public Class frmDial

    ''' <summary>
    ''' Delegate types used with BeginInvoke so that HideWindow, MoveWindow, RegisterHotkeys and
    ''' SendMute can be called from any thread and rerun on the form's UI thread.
    ''' </summary>
    Private Delegate Sub Delegate_HideWindow()
    Public Delegate Sub Delegate_MoveWindow(ByVal hWnd As IntPtr, ByVal Rect As Rectangle, ByVal bFocus As Boolean)
    Public Delegate Sub Delegate_RegisterHotkeys(ByVal xConfig As UCClient.dbPacket)
    Public Delegate Sub Delegate_SendMute()

    Private m_Focus As Boolean      '** Keep window visible
    Private m_Hwnd As IntPtr        '** Window handle of dial window
    ''' <summary>
    ''' Screen rectangle of the target window as passed to MoveWindow; Timer500_Tick compares it
    ''' with the live rectangle and hides the form once the target moves or resizes.
    ''' </summary>
    Private m_Top As Integer = 0
    Private m_Left As Integer = 0
    Private m_Height As Integer = 0
    Private m_width As Integer = 0
    ''' <summary>
    ''' Set by MoveWindow and cleared by HideWindow; while True, Timer500_Tick tracks the cursor and
    ''' the target window.
    ''' </summary>
    Private m_Visible As Boolean = False
    ''' <summary>
    ''' Countdown in Timer500 ticks; 0 means no pending auto-hide, and reaching 0 from 1 hides both
    ''' the form and the number menu.
    ''' </summary>
    Private m_HideTimer As Integer = 0

    '** Hotkey calls
    Public Const hkDial As Integer = 121
    ''' <summary>
    ''' Ids passed to RegisterHotKey; WndProc matches them against the WParam of WM_HOTKEY.
    ''' </summary>
    Public Const hkAnswer As Integer = 122
    Public Const hkHangup As Integer = 123
    Public Const hkHold As Integer = 124

    <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="SetClipboardViewer", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Public Shared Function SetClipboardViewer(ByVal HWnd As IntPtr) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="ChangeClipboardChain", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Public Shared Function ChangeClipboardChain(ByVal HWnd As IntPtr, ByVal HWndNext As IntPtr) As Boolean
    End Function

    Declare Auto Function SendMessage Lib "User32" Alias "SendMessage" (ByVal HWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Long

    Private Const WM_SETTINGCHANGE As Integer = &H1A
    Private Const WM_HOTKEY As Integer = &H312    'Hot key message
    Private Const WM_DRAWCLIPBOARD As Integer = &H308
    Private Const WM_CHANGECBCHAIN As Integer = &H30D


    '** Main event watcher for handling hotkeys
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Each method here uses this layout: the handler sits above the body, so a runtime error
        ' jumps to PROC_ERR, is logged with DealError, and Resume Next carries on at the statement
        ' after the one that failed.
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.WndProc")
        Resume Next
PROC_EXIT:
        Select Case m.Msg
            Case WM_SETTINGCHANGE
                ' The work runs on a pool thread because DelaySettingChange sleeps 2 seconds
                ' before reshowing the tray icon, which would otherwise block the message loop.
                ThreadPool.QueueUserWorkItem(AddressOf DelaySettingChange)
            Case WM_HOTKEY
                Select Case m.WParam
                    Case hkDial
                        ' The copy stamp is cleared first so that HotKeyDial starts by looking for
                        ' a number in the focused window or the clipboard, not by comparing
                        ' against an earlier copy.
                        gHotClip = Nothing
                        Me.BeginInvoke(New Delegate_NoArgs(AddressOf HotKeyDial))
                        ' Returns without calling MyBase.WndProc; the other hotkeys fall through
                        ' and still reach the base handler.
                        Exit Sub
                    Case hkAnswer
                        ' The three call-control hotkeys act on the device directly, passing "*"
                        ' rather than a particular connection.
                        CType(gDevice, UCClient.Interfaces.IDeviceTelephony).Answer("*")
                    Case hkHangup
                        CType(gDevice, UCClient.Interfaces.IDeviceTelephony).Hangup("*")
                    Case hkHold
                        CType(gDevice, UCClient.Interfaces.IDeviceTelephony).Hold("*")
                End Select
        End Select


        MyBase.WndProc(m)


    End Sub

    Public Sub DelaySettingChange(ByVal state As Object)
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.DelaySettingChange")
        Resume Next
PROC_EXIT:
        Thread.Sleep(2000)
        If Not gTrayMenu Is Nothing Then
            gTrayMenu.ShowTrayIcon("", "", "", "")
        End If

    End Sub

    Public Sub HotKeyDial()
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.HotKeyDial")
        Resume Next
PROC_EXIT:
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_NoArgs(AddressOf HotKeyDial))
            Exit Sub
        End If

        ' When gDalmetroDial is set, no lookup is tried: the key is sent to the foreground window
        ' at once.
        If Not gDalmetroDial Then GoTo CHECK_CLIP

SEND_COPY:
        ' Stamping gHotClip makes ClipTimer_Tick treat any clipboard change in the next 6 seconds
        ' as hotkey-driven, and dial it without the letter check.
        gHotClip = Now()
        Dim hWnd As Integer = GetForegroundWindow()
        SendDosKeys(hWnd, "c", True, False, False, False)
        Exit Sub

CHECK_CLIP:
        Dim sClip() As String = Nothing
        Dim itm As System.Windows.Forms.ToolStripItem

        '** Try to get last focussed window if none get last active window
        If gHotClip = Nothing Then
            ' The number in the focused window is tried first, then the clipboard; if both are
            ' Nothing, control jumps back to SEND_COPY.
            sClip = GetFocusNumber()
            If sClip Is Nothing Then sClip = GetClipboardNumber(True)
            If sClip Is Nothing Then GoTo SEND_COPY

            GoTo cont
        End If

        '***
        Dim sClipB As String
        sClipB = Clipboard.GetText()

        '** First time call then save it...
        Static s As String = sClipB

        '** If more than 5 seconds assume clipb has been updated... recall it!
        If Len(DigitsOnly(sClipB, False)) > 0 Then
            ' Example: a copy stamped 7 seconds ago dials even if the text is unchanged; a copy
            ' stamped 2 seconds ago dials only if the text differs from the previous call.
            If DateDiff(DateInterval.Second, gHotClip, Now()) > 5 Or s <> sClipB Then
                sClip = {sClipB}
            End If
            ' The stamp is cleared whenever the clipboard holds a digit, whether or not a number
            ' was taken.
            gHotClip = Nothing
        End If
        s = sClipB

cont:
        If sClip Is Nothing Then
            Exit Sub
        End If

        ' Several numbers open a pick menu at the cursor that hides itself after 7 Timer500 ticks;
        ' one number is dialled at once and the clipboard is emptied.
        If sClip.Length > 1 Then
            ' Clearing first stops items and handlers from an earlier menu building up.
            mnuDial.Items.Clear()
            For Each s2 As String In sClip
                itm = mnuDial.Items.Add(s2)
                AddHandler itm.Click, AddressOf mnuDial_Click
            Next
            m_HideTimer = 7
            mnuDial.Show(Cursor.Position)
        Else
            CType(gDevice, UCClient.Interfaces.IDeviceTelephony).MakeCall(sClip(0), "")
            Clipboard.Clear()
        End If
    End Sub


    Protected Sub WndProc_Old(ByRef m As System.Windows.Forms.Message)

        ' Static flag, so the first WM_DRAWCLIPBOARD this procedure receives is ignored and only
        ' later ones run ClipboardCheck when ClipDialing is on.
        Static bDrawClip As Boolean = False

        Select Case m.Msg
            Case WM_DRAWCLIPBOARD
                If bDrawClip Then
                    If ClipDialing Then
                        ClipboardCheck()
                    End If
                Else
                    bDrawClip = True
                End If
            Case &H309      '** WM_PAINTCLIPBOARD

            Case &H30A      '** WM_VSCROLLCLIPBOARD

            Case &H30B      '** WM_SIZECLIPBOARD

            Case &H30C      '** WM_ASKCBFORMATNAME

            Case WM_CHANGECBCHAIN

        End Select

        '** Hand over processing to base class
        MyBase.WndProc(m)
    End Sub
    Public Sub SendMute()
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.SendMute")
        Resume Next
PROC_EXIT:
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_SendMute(AddressOf SendMute))
            Exit Sub
        End If

        ' SendMessage is synchronous, so this returns only after the foreground window has
        ' processed message &H319, which carries this form's handle as wParam.
        SendMessageW(GetForegroundWindow(), &H319, gfrmDial.Handle, &H80000)

    End Sub

    Public Sub RegisterHotkeys(ByVal xConfig As UCClient.dbPacket)
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.RegisterHotkeys")
        Resume Next
PROC_EXIT:
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_RegisterHotkeys(AddressOf RegisterHotkeys), xConfig)
            Exit Sub
        End If

        ' The branding setting falls back to the current gDalmetroDial, so a missing entry leaves
        ' it unchanged.
        gDalmetroDial = IsTrue(GetBrandingText("DeDial", gDalmetroDial))

        RegisterHotkey(hkDial, xConfig.Value("Dial", Nothing))
        RegisterHotkey(hkAnswer, xConfig.Value("Answer", Nothing))
        RegisterHotkey(hkHangup, xConfig.Value("Hangup", Nothing))
        RegisterHotkey(hkHold, xConfig.Value("Hold", Nothing))
        ' HotKeyDialing turns on only when a Dial key is configured; that flag and ClipDialing
        ' make Timer500_Tick poll the clipboard.
        HotKeyDialing = Len(xConfig.Value("Dial", Nothing)) > 0

    End Sub

    Public Sub RegisterHotkey(ByVal iId As Integer, ByVal sKey As String)
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.RegisterHotKey")
        Resume Next
PROC_EXIT:
        Dim lResult As Integer
        Dim iHotkey As Integer
        Dim iMod As Integer
        Dim sLabel As String = ""

        SetHotkey(sKey, iHotkey, iMod, sLabel)

        ' Unregistering first lets a new key for the same id replace the old one; an empty key
        ' leaves iHotkey at 0, so the id stays unregistered.
        lResult = Win32.UnregisterHotKey(gfrmDial.Handle, iId)

        If iHotkey Then
            lResult = Win32.RegisterHotKey(gfrmDial.Handle, iId, iMod, iHotkey)
            ' 1409 is the Win32 error for a hotkey already registered; the hint shows the readable
            ' label built by SetHotkey.
            If lResult = 0 And Err.LastDllError = 1409 Then
                gTrayMenu.ShowHint("HotkeyUsed", QT("This hotkey is already registered by another application", False, "", "") & ": " & sLabel)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The first character picks the RegisterHotKey modifier (space none, A 1 Alt, C 2 Ctrl, S 4
    ''' Shift); any other letter leaves fs and sLabel as they were passed in.
    ''' </summary>
    Public Sub SetHotkey(ByVal sKey As String, ByRef hk As Integer, ByRef fs As Integer, ByRef sLabel As String)
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.SetHotkey")
        Resume Next
PROC_EXIT:
        If Len(sKey) = 0 Then Exit Sub

        Select Case Mid(sKey, 1, 1)
            Case " "
                fs = 0
                sLabel = "F" & Mid(sKey, 2)
            Case "A"
                fs = 1
                sLabel = QT("Alt", False, "", "") & "-F" & Mid(sKey, 2)
            Case "C"
                fs = 2
                sLabel = QT("Ctrl", False, "", "") & "-F" & Mid(sKey, 2)
            Case "S"
                fs = 4
                sLabel = QT("Shift", False, "", "") & "-F" & Mid(sKey, 2)
        End Select

        ' 112 is the virtual-key code of F1, so the digits give the function key: "C5" yields fs
        ' 2, label "Ctrl-F5" and hk 116 (F5).
        hk = CInt(112 + Val(Mid(sKey, 2)) - 1)
    End Sub


    Public Sub MoveWindow(ByVal hWnd As IntPtr, ByVal Rect As Rectangle, ByVal bFocus As Boolean)
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.Show")
        Resume Next
PROC_EXIT:
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_MoveWindow(AddressOf MoveWindow), New Object() {hWnd, Rect, bFocus})
            Exit Sub
        End If

        ' A zero handle or a zero top or left coordinate is treated as no target, and the form is
        ' hidden instead.
        If hWnd = 0 Or Rect.Top = 0 Or Rect.Left = 0 Then
            HideWindow()
            Exit Sub
        End If

        m_Hwnd = hWnd
        m_Focus = bFocus
        m_Visible = True

        ShowInTaskbar = False
        ' The form is shown and raised before it is moved and sized to the target.
        ShowWindow(Me.Handle, 4)
        SetWindowPos(Me.Handle, -1, 0, 0, 0, 0, &H13)

        Me.Location = New Point(Rect.Left - 2, Rect.Top - 2)
        ' Two pixels of margin are added on each side, and the width also covers the button strip
        ' from btnDial.Left to btnDelete.Right.
        Me.Size = New Size(Rect.Width + 4 + (btnDelete.Right - btnDial.Left), Rect.Height + 4)
        ' Keeps the right edge inside the screen's working area: target left 100, width 200 and a
        ' 60 pixel strip give left 98 and right 362; with the working area ending at 300, the
        ' width becomes 202.
        Me.Width = Math.Min(Screen.FromControl(Me).WorkingArea.Left + Screen.FromControl(Me).WorkingArea.Width, Me.Right) - Me.Left

        m_Top = Rect.Top
        m_Left = Rect.Left
        m_Height = Rect.Height
        m_width = Rect.Width

        ' Handle -1 stores the geometry but then hides the form.
        If m_Hwnd = -1 Then
            HideWindow()
            Exit Sub
        End If

        btnDial.Enabled = True
        ' Hang up is only available while the device reports a connection id.
        btnHangup.Enabled = Len(CType(gDevice, UCClient.Interfaces.IDeviceTelephony).GetConnectionId("*")) > 0

    End Sub

    Public Sub HideWindow()
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.HideWindow")
        Resume Next
PROC_EXIT:
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_HideWindow(AddressOf HideWindow))
            Exit Sub
        End If

        ' Resetting these globals lets the next dial-window lookup start from no remembered
        ' window.
        gLastDialWindow = 0
        gLastFocusWindow = 0

        Me.Hide()
        m_Visible = False
        m_Focus = False
    End Sub

    Private Sub frmDial_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim fCancel As Boolean = False

    End Sub

    Private Sub ClipboardCheck()
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.ClipTimer")
        Resume Next
PROC_EXIT:

        Dim s As String
        ' Clipboard reads can fail while another process holds the clipboard, so only this read is
        ' made with errors ignored.
        If Not My.Computer.Clipboard.ContainsText Then Exit Sub

        On Error Resume Next
        s = My.Computer.Clipboard.GetText()

        On Error GoTo PROC_ERR

        ' Any letter, upper or lower case because of CompareMethod.Text, rejects the text, so
        ' "Call 555" is not offered.
        For i As Integer = 1 To Len(s)
            If InStr("abcdefghijklmnopqrstuvwxyz", Mid(s, i, 1), CompareMethod.Text) > 0 Then
                Exit Sub
            End If
        Next


        ' Only the first line is kept.
        If InStr(s, Chr(13)) Then s = Strings.Left(s, InStr(s, Chr(13)) - 1)
        ' A leading bracket group closing within the first five characters becomes an
        ' international prefix: "[44] 123" becomes "+44 123".
        If (Strings.Left(s, 1) = "[") And InStr(s, "]") > 0 And InStr(s, "]") < 6 Then
            s = "+" & Replace(Mid(s, 2), "]", "")
        End If
        s = DialValidTel(s)
        If Len(s) = 0 Then Exit Sub

        ShowTrayTelNo("Clipboard dialing", s)

    End Sub

    Private Sub ClipTimer_Tick()
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.ClipTimer_Tick")
        Resume Next
PROC_EXIT:
        ' True within 6 seconds of the stamp set by HotKeyDial.
        Dim bHotKey As Boolean = DateDiff(DateInterval.Second, gHotClip, Now()) <= 6
        If Not My.Computer.Clipboard.ContainsText Then Exit Sub
        Dim NewClipboardNumber As Integer = GetClipboardSequenceNumber()

        ' The clipboard sequence number changes on every clipboard update, so unchanged content is
        ' skipped; the first reading, with gLastClipNumber at -1, only records a baseline, so text
        ' already on the clipboard is never dialled.
        If gLastClipNumber = NewClipboardNumber Then
            Exit Sub
        Else
            If gLastClipNumber = -1 Then
                gLastClipNumber = NewClipboardNumber
                Exit Sub
            Else
                gLastClipNumber = NewClipboardNumber
            End If
        End If

        On Error Resume Next
        Dim sBefore As String = My.Computer.Clipboard.GetText()
        On Error GoTo PROC_ERR
        If Len(sBefore & "") = 0 Then Exit Sub

        ' Text longer than 50 characters is ignored, whatever its content.
        If Len(sBefore) > 50 Then Exit Sub

        '**
        If Strings.Left(sBefore, 3) = "UC:" And Not gTrayMenu Is Nothing Then
            ' A "UC:" prefix sends the rest of the text to the tray menu as an action, then
            ' processing goes on to the number checks below.
            gTrayMenu.RaiseAction(Mid(sBefore, 4), Nothing)
        End If

        '** Check if valid number...
        If Not bHotKey Then
            For i As Integer = 1 To Len(sBefore)
                If InStr("abcdefghijklmnopqrstuvwxyz", Mid(sBefore, i, 1), CompareMethod.Text) > 0 Then
                    Exit Sub
                End If
            Next
        End If

        If InStr(sBefore, Chr(13)) Then sBefore = Strings.Left(sBefore, InStr(sBefore, Chr(13)) - 1)

        sBefore = DialValidTel(sBefore)
        If Len(sBefore) = 0 Then Exit Sub

        If bHotKey Then
            ' A hotkey copy dials straight away and clears the stamp, so a later change of the
            ' clipboard is not dialled too.
            CType(gDevice, UCClient.Interfaces.IDeviceTelephony).MakeCall(sBefore, "")
            gHotClip = Nothing
        Else
            If ClipDialing Then
                ShowTrayTelNo("Clipboard dialing", sBefore)
            End If
        End If

    End Sub

    Private Sub ShowTrayTelNo(ByVal sCaption As String, ByVal sText As String)
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & "  @  modDialing.ShowTrayTelNo")
        Resume Next
PROC_EXIT:
        gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut, QT(sCaption, False, "", ""), vbNewLine & QT("Click here to dial:", False, "", "") & " " & sText & "       ", ToolTipIcon.None)
        ' The Tag keeps a "Dial(number)" string on the tray icon together with the balloon.
        gTrayMenu.TrayIcon.Tag = "Dial(" & sText & ")"

    End Sub

    Private Sub frmDial_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.Resize")
        Resume Next
PROC_EXIT:
        ' Changing Me.Height below raises Resize again; the static flag makes that nested call
        ' return at once.
        Static bFixing As Boolean
        If bFixing Then Exit Sub

        bFixing = True

        LabelBR.Left = btnDial.Left + 1
        LabelBR.Width = Me.Width - LabelBR.Left

        ' If the form is shorter than the buttons need, it is grown to btnDial.Bottom + 2, LabelB
        ' is placed at the old bottom edge and LabelC is cut to fit above it.
        If Me.Height < btnDial.Bottom + 2 Then
            LabelB.Top = Me.Height
            Me.Height = btnDial.Bottom + 2
            LabelB.Visible = True
            LabelC.Height = LabelB.Top - 4
        Else

            LabelB.Visible = False
            LabelC.Height = Me.Height - 4
        End If

        bFixing = False

    End Sub

    Private Sub btnDial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDial.Click
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.btnDial_Click")
        Resume Next
PROC_EXIT:
        Dim sClip() As String
        ' Numbers are taken from the text of the target window saved by MoveWindow; if none are
        ' found, the button is disabled until the next MoveWindow.
        Dim sClip2 As String = Win32.GetWindowText(m_Hwnd, False)

        sClip = GetTelephoneNumbers(sClip2, True)
        If sClip Is Nothing Then
            btnDial.Enabled = False
            Exit Sub
        End If

        If sClip.Length > 1 Then
            mnuDial.Items.Clear()
            Dim itm As System.Windows.Forms.ToolStripItem
            For Each s As String In sClip
                itm = mnuDial.Items.Add(s)
                AddHandler itm.Click, AddressOf mnuDial_Click
            Next
            ' The menu opens below the button, offset by the button height.
            mnuDial.Show(btnDial, New Point(0, btnDelete.Height))

        Else
            CType(gDevice, UCClient.Interfaces.IDeviceTelephony).MakeCall(sClip(0), "")

        End If

    End Sub

    Public Sub mnuDial_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.btnHangup_Click")
        Resume Next
PROC_EXIT:
        ' sender is bound late; its text is the number the menu item was built from.
        CType(gDevice, UCClient.Interfaces.IDeviceTelephony).MakeCall(sender.text, "")

    End Sub


    Private Sub btnHangup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHangup.Click
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.btnHangup_Click")
        Resume Next
PROC_EXIT:
        CType(gDevice, UCClient.Interfaces.IDeviceTelephony).Hangup("*")

    End Sub

    Private Sub Timer500_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer500.Tick
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & " @ frmDial.Timer500_Tick")
        Resume Next
PROC_EXIT:
        Static iLockView As Integer
        iLockView += 1
        ' Static counter that cycles 0, 1, 2.
        If iLockView >= 3 Then iLockView = 0
        Dim rcCoord As Win32Rect

        If m_HideTimer > 0 Then
            m_HideTimer -= 1
            If m_HideTimer = 0 Then
                Me.Hide()
                mnuDial.Hide()
            End If
        End If

        ' Clipboard polling runs on this timer only when clipboard or hotkey dialing is enabled.
        If ClipDialing Or HotKeyDialing Then ClipTimer_Tick()

        If m_Visible Then                               '** Might be visible
            ' Unless the form was shown with focus, moving the cursor off the target, the form or
            ' its two buttons hides it.
            If Not m_Focus Then
                Dim h As Integer = WindowFromPoint(Cursor.Position)
                If h <> m_Hwnd And h <> Me.Handle And h <> btnDial.Handle And h <> btnHangup.Handle Then
                    HideWindow()
                    Exit Sub
                End If
            End If


            GetWindowRect(m_Hwnd, rcCoord)
            ' Any change in the target's position or size from the values saved by MoveWindow
            ' hides the form.
            If m_Top <> rcCoord.Top Or m_Left <> rcCoord.Left Or m_Height <> rcCoord.Bottom - rcCoord.Top Or m_width <> rcCoord.Right - rcCoord.Left Then
                HideWindow()
                Exit Sub
            End If

            btnHangup.Enabled = Len(CType(gDevice, UCClient.Interfaces.IDeviceTelephony).GetConnectionId("*")) > 0

        End If

    End Sub
    Public Sub New()
        MyBase.New()

        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & "  @  modDialing.New")
        Resume Next
PROC_EXIT:

        InitializeComponent()

        ' Images are set after InitializeComponent, because the buttons exist only once it has
        ' run.
        btnDial.Image = GetPicture("MakeCall16")
        btnHangup.Image = GetPicture("Hangup16")
        btnDelete.Image = GetPicture("Hide16")

    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        On Error GoTo PROC_ERR

        GoTo PROC_EXIT

PROC_ERR:
        DealError(Err.Description & "  @  modDialing.btnDelete_Click")
        Resume Next
PROC_EXIT:
        ' Only the form is hidden here; the fields and globals reset by HideWindow are left as
        ' they were.
        Me.Hide()

    End Sub
End Class
