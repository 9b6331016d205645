' Adds Windows taskbar thumbnail-toolbar buttons to a form, one for each enabled entry of the tray
' menu's availability submenu, using each entry's image and text as the button's picture and
' tooltip. The first ShowThumbs call only stores the form in the WithEvents field frmMaster. When
' that form raises Shown, frm_Shown calls ShowThumbs again, which now gets past the frmMaster
' check and builds the buttons. The ITaskbarList3 declaration, the THUMBBUTTON layout and the
' ButtonMask flags carry the data to the native taskbar object held in m_taskbar.
Imports System.Runtime.InteropServices
Partial Public Module modTaskbarThumbs
    Dim m_taskbar As ITaskbarList3 = New CLSID_TaskbarList()

    Dim WithEvents frmMaster As System.Windows.Forms.Form = Nothing

    ''' <summary>
    ''' Keeps the image list given to the taskbar alive, so its native handle stays valid.
    ''' </summary>
    Dim m_imLst As ImageList = Nothing

    Public Sub ShowThumbs(frm As System.Windows.Forms.Form)
        ' Turns on the error handler and then jumps over its body. Any later error is logged
        ' through DealError, and Resume Next continues with the statement after the one that
        ' failed.
        On Error GoTo ErrorHand1 : GoTo ErrorHand2
ErrorHand1:
        DealError(Err.Description & "  @  modTaskbarThumbs.ShowThumbs") : Resume Next
ErrorHand2:
        ' Val reads the leading number of the version string, so "6.1.7601.0" gives 6.1 and
        ' proceeds, while "6.0.6002.0" gives 6.0 and exits.
        If Val(System.Environment.OSVersion.Version.ToString + "") < 6.1 Then
            Exit Sub
        End If
        If Win32.DwmIsCompositionEnabled() = False Then
            Exit Sub
        End If
        ' Assigning the WithEvents field is what attaches frm_Shown, so the first call must happen
        ' before the form is shown.
        If frmMaster Is Nothing Then
            frmMaster = frm
            Exit Sub
        End If
        If UCClientUi.gTrayMenu Is Nothing Then
            Exit Sub
        End If
        If UCClientUi.gTrayMenu.AvailabilityMenu Is Nothing Then
            Exit Sub
        End If
        Dim idx As Integer
        Dim imLst As New ImageList
        imLst.ImageSize = New Size(16, 16)
        Dim thbButtons(0) As THUMBBUTTON
        idx = 0
        For Each Itm As ToolStripMenuItem In UCClientUi.gTrayMenu.AvailabilityMenu.DropDownItems
            If Itm.Enabled = False Then Continue For
            ' Grows the array to idx + 1 elements. At idx 0 it keeps the single starting element,
            ' so the array length always equals the number of buttons made.
            ReDim Preserve thbButtons(idx)
            thbButtons(idx).dwMask = ButtonMask.THB_BITMAP Or ButtonMask.THB_TOOLTIP Or ButtonMask.THB_FLAGS
            ' The id and bitmap index are both idx, and each kept item adds exactly one image, so
            ' button n shows image n. With items enabled, disabled, enabled, the two buttons use
            ' images 0 and 1.
            thbButtons(idx).iId = CUInt(idx)
            thbButtons(idx).iBitmap = CUInt(idx)
            ' Removes mnemonic ampersands, so "&Away" becomes the tooltip "Away".
            thbButtons(idx).szTip = Replace(Itm.Text, "&", "")
            thbButtons(idx).dwFlags = 0
            imLst.Images.Add(Itm.Image)

            idx += 1
            ' Caps the toolbar at six buttons.
            If idx >= 6 Then Exit For
        Next
        ' If no item is enabled, there is no image list and no call to the taskbar.
        If idx = 0 Then Exit Sub
        m_imLst = imLst
        m_taskbar.ThumbBarSetImageList(frm.Handle, imLst.Handle)
        m_taskbar.ThumbBarAddButtons(frm.Handle, CUInt(thbButtons.Length), thbButtons)
    End Sub

    Private Sub frm_Shown(sender As Object, e As System.EventArgs) Handles frmMaster.Shown
        On Error GoTo ErrorHand1 : GoTo ErrorHand2
ErrorHand1:
        DealError(Err.Description & "  @  modTaskbarThumbs.frm_Shown") : Resume Next
ErrorHand2:
        ShowThumbs(sender)
    End Sub

#Region "Some components using COM interop. Not our fault."
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Public Structure THUMBBUTTON
        <MarshalAs(UnmanagedType.U4)> Public dwMask As Integer
        Public iId As UInteger
        Public iBitmap As UInteger
        Public hIcon As System.IntPtr
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szTip As String
        <MarshalAs(UnmanagedType.U4)> Public dwFlags As Integer
    End Structure

    ''' <summary>
    ''' Member order must follow the native interface's vtable order, because an InterfaceIsIUnknown
    ''' interface calls members by slot; moving or removing one shifts every later call.
    ''' </summary>
    <ComImportAttribute(), _
    GuidAttribute("ea1afb91-9e28-4b86-90e9-9e9f8a5eefaf"), _
    InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)> _
    Friend Interface ITaskbarList3
        ' ITaskbarList inherited members 
        Sub HrInit()
        Sub AddTab(ByVal hWnd As IntPtr)
        Sub DeleteTab(ByVal hWnd As IntPtr)
        Sub ActivateTab(ByVal hWnd As IntPtr)
        Sub SetActiveAlt(ByVal hWnd As IntPtr)

        ' ITaskbarList2 inherited members 
        Sub MarkFullscreenWindow(ByVal hWnd As IntPtr, _
        ByVal fFullscreen As Integer)

        ' ITaskbarList3 methods 
        Sub SetProgressValue(ByVal hWnd As IntPtr, _
        ByVal ullCompleted As UInt64, _
        ByVal ullTotal As UInt64)
        Sub SetProgressState(ByVal hWnd As IntPtr, _
        ByVal tbpFlags As Integer)
        Sub RegisterTab(ByVal hWndTab As IntPtr, _
        ByVal hWndMDI As IntPtr)
        Sub UnregisterTab(ByVal hWndTab As IntPtr)
        Sub SetTabOrder(ByVal hWndTab As IntPtr, _
        ByVal hWndInsertBefore As IntPtr)
        Sub SetTabActive(ByVal hWndTab As IntPtr, _
        ByVal hWndMDI As IntPtr, _
        ByVal tbatFlags As UInteger)
        Sub ThumbBarAddButtons(ByVal hWnd As IntPtr, _
        ByVal cButtons As UInteger, _
        <MarshalAs( _
        UnmanagedType.LPArray, _
        SizeConst:=0)> _
        ByVal pButton As THUMBBUTTON())
        Sub ThumbBarUpdateButtons(ByVal hWnd As IntPtr, _
        ByVal cButtons As UInteger, _
        <MarshalAs( _
        UnmanagedType.LPArray, _
        SizeConst:=0)> _
        ByVal pButton As THUMBBUTTON())
        Sub ThumbBarSetImageList(ByVal hWnd As IntPtr, _
        ByVal himl As IntPtr)
        Sub SetOverlayIcon(ByVal hWnd As IntPtr, _
        ByVal hIcon As IntPtr, _
        ByVal pszDescription As String)
        Sub SetThumbnailTooltip(ByVal hWnd As IntPtr, _
        ByVal pszTip As String)
        Sub SetThumbnailClip(ByVal hWnd As IntPtr, _
        ByVal prcClip As IntPtr)
    End Interface

    <FlagsAttribute()> _
    Enum ButtonMask
        None = 0
        THB_BITMAP = &H1
        THB_ICON = &H2
        THB_TOOLTIP = &H4
        THB_FLAGS = &H8
    End Enum
#End Region
End Module
