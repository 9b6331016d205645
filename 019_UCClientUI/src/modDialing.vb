Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports UCClient

''' <summary>
''' The dialing helpers: clipboard and hotkey dialing, the number in the focused text box, the
''' numbers found in a text, and the TAPI and browser settings that LoadDialing applies. The
''' options are the User\Dialing settings (ClipboardOn, FocusOn, TapiOn, InternetOn, ValidMin,
''' ValidMax, ValidStart).
''' </summary>
Public Module modDialing
    Public gHotClip As Date = Nothing
    Public gLastClipNumber As Integer = -1
    Public gDalmetroDial As Boolean = False
    Public gLastDialWindow As IntPtr = IntPtr.Zero
    Public gLastFocusWindow As IntPtr = IntPtr.Zero
    Public ClipDialing As Boolean = False
    Public HotKeyDialing As Boolean = False
    Public m_DialOptions As New dbPacket
    Public m_RecOptions As New dbPacket

    Public Delegate Sub Delegate_DialFromArray(ByVal x As Integer, ByVal y As Integer, ByVal sItems() As String)

    Private Declare Function GetClipboardSequenceNumberApi Lib "user32" Alias "GetClipboardSequenceNumber" () As Integer

    Public Sub SetDialOptions(ByVal xConfig As dbPacket)
        If xConfig Is Nothing Then xConfig = New dbPacket
        m_DialOptions = xConfig
        ClipDialing = IsTrue(xConfig.Value("ClipboardOn"))
    End Sub

    Public Sub SetRecOptions(ByVal xConfig As dbPacket)
        If xConfig Is Nothing Then xConfig = New dbPacket
        m_RecOptions = xConfig
    End Sub

    ''' <summary>
    ''' Starts watching the clipboard from now on: what it holds already is not offered.
    ''' </summary>
    Public Sub StartDialing()
        gLastClipNumber = -1
        gHotClip = Nothing
    End Sub

    Public Function GetClipboardSequenceNumber() As Integer
        Return GetClipboardSequenceNumberApi()
    End Function

    ''' <summary>
    ''' The text as a number to dial: spaces, brackets, dots and dashes dropped, a leading "+"
    ''' kept. Empty when other characters remain, or when the number breaks the ValidMin,
    ''' ValidMax or ValidStart (comma list of prefixes) options.
    ''' </summary>
    Public Function DialValidTel(ByVal sText As String) As String
        Dim s As String = Regex.Replace(Trim(sText & ""), "[\s\(\)\.\-/]", "")
        If Not Regex.IsMatch(s, "^\+?[0-9]+$") Then Return ""

        Dim iDigits As Integer = Len(Replace(s, "+", ""))
        Dim iMin As Integer = Val(m_DialOptions.Value("ValidMin", "3"))
        Dim iMax As Integer = Val(m_DialOptions.Value("ValidMax", "20"))
        If iMin > 0 And iDigits < iMin Then Return ""
        If iMax > 0 And iDigits > iMax Then Return ""

        Dim sStarts As String = m_DialOptions.Value("ValidStart", "")
        If Len(sStarts) = 0 Then Return s
        For Each sStart As String In sStarts.Split(","c)
            If Len(Trim(sStart)) > 0 AndAlso s.StartsWith(Trim(sStart)) Then Return s
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The numbers found in a text (runs of digits with the usual separators), each as
    ''' DialValidTel gives it; Nothing when there is none. bAll returns every number, else the
    ''' first only.
    ''' </summary>
    Public Function GetTelephoneNumbers(ByVal sText As String, ByVal bAll As Boolean) As String()
        Dim lst As New List(Of String)
        For Each m As Match In Regex.Matches(sText & "", "\+?[0-9][0-9\s\(\)\.\-/]{1,30}[0-9]")
            Dim s As String = DialValidTel(m.Value)
            If Len(s) > 0 AndAlso Not lst.Contains(s) Then lst.Add(s)
            If lst.Count > 0 And Not bAll Then Exit For
        Next
        If lst.Count = 0 Then Return Nothing
        Return lst.ToArray
    End Function

    Public Function TestTelephoneNumbers(ByVal sText As String) As String()
        Return GetTelephoneNumbers(sText, True)
    End Function

    Public Function GetClipboardNumber(ByVal bAll As Boolean) As String()
        If Not Clipboard.ContainsText Then Return Nothing
        Return GetTelephoneNumbers(Clipboard.GetText, bAll)
    End Function

    ''' <summary>
    ''' With FocusOn, the numbers in the text box that last had the focus.
    ''' </summary>
    Public Function GetFocusNumber() As String()
        If Not IsTrue(m_DialOptions.Value("FocusOn")) Then Return Nothing
        If gLastFocusWindow = IntPtr.Zero Then Return Nothing
        Return GetTelephoneNumbers(Win32.GetWindowText(gLastFocusWindow, True), True)
    End Function

    ''' <summary>
    ''' Sends a key (with the modifiers asked for) to the window, as a user typing there.
    ''' </summary>
    Public Sub SendDosKeys(ByVal hWnd As IntPtr, ByVal sKey As String, ByVal bCtrl As Boolean, ByVal bAlt As Boolean, ByVal bShift As Boolean, ByVal bWait As Boolean)
        SetForegroundWindow(hWnd)
        Dim sKeys As String = IIf(bCtrl, "^", "") & IIf(bAlt, "%", "") & IIf(bShift, "+", "") & sKey
        If bWait Then SendKeys.SendWait(sKeys) Else SendKeys.Send(sKeys)
    End Sub

    ''' <summary>
    ''' Shows the numbers as a menu at x, y; picking one dials it. x = -1 closes the menu.
    ''' </summary>
    Public Sub DialFromArray(ByVal x As Integer, ByVal y As Integer, ByVal sItems() As String)
        gfrmDial.mnuDial.Items.Clear()
        If x = -1 Or sItems Is Nothing Then
            gfrmDial.mnuDial.Hide()
            Exit Sub
        End If
        For Each sItem As String In sItems
            If Len(sItem) = 0 Then Continue For
            AddHandler gfrmDial.mnuDial.Items.Add(sItem).Click, AddressOf gfrmDial.mnuDial_Click
        Next
        gfrmDial.mnuDial.Show(x, y)
    End Sub

    ''' <summary>
    ''' Whether the TAPI driver that PhoneHelper installs ("InstallTAPI") is listed among the
    ''' telephony providers.
    ''' </summary>
    Public Function GetTapi() As Boolean
        Dim reg As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Telephony\Providers")
        If reg Is Nothing Then Return False
        For Each sName As String In reg.GetValueNames
            If sName.StartsWith("ProviderFileName", StringComparison.OrdinalIgnoreCase) AndAlso InStr(reg.GetValue(sName, "") & "", "PhoneHelper", CompareMethod.Text) > 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Installs or removes the TAPI driver through PhoneHelper (which asks for elevation).
    ''' False when it could not be changed.
    ''' </summary>
    Public Function SetTapi(ByVal bOn As Boolean) As Boolean
        On Error GoTo Failed
        If GetTapi() = bOn Then Return True
        Dim psi As New ProcessStartInfo(My.Application.Info.DirectoryPath & "\PhoneHelper.exe", IIf(bOn, "InstallTAPI", "UninstallTAPI"))
        psi.UseShellExecute = True
        psi.Verb = "runas"
        Process.Start(psi)
        Return True
Failed:
        DealError(Err.Description & "  @  modDialing.SetTapi")
        Return False
    End Function

    ''' <summary>
    ''' The browsers dial web links through their telephone number extension (installed by the
    ''' user from frmEdit), which hands tel: links to the handler InitRegistry registers: there
    ''' is nothing to change in the browser itself.
    ''' </summary>
    Public Function SetChrome(ByVal bOn As Boolean) As Boolean
        Return True
    End Function

    Public Function SetFirefox(ByVal bOn As Boolean) As Boolean
        Return True
    End Function
End Module
