' Stands in for the Windows shell's taskbar object (coclass TaskbarList), which 019_UCClientUI's
' modTaskbarThumbs creates for its thumbnail buttons. There is no Windows taskbar here: the calls do nothing.
Partial Public Module modTaskbarThumbs
    Friend Class CLSID_TaskbarList
        Implements ITaskbarList3
        Public Sub HrInit() Implements ITaskbarList3.HrInit
        End Sub
        Public Sub AddTab(ByVal hWnd As IntPtr) Implements ITaskbarList3.AddTab
        End Sub
        Public Sub DeleteTab(ByVal hWnd As IntPtr) Implements ITaskbarList3.DeleteTab
        End Sub
        Public Sub ActivateTab(ByVal hWnd As IntPtr) Implements ITaskbarList3.ActivateTab
        End Sub
        Public Sub SetActiveAlt(ByVal hWnd As IntPtr) Implements ITaskbarList3.SetActiveAlt
        End Sub
        Public Sub MarkFullscreenWindow(ByVal hWnd As IntPtr, ByVal fFullscreen As Integer) Implements ITaskbarList3.MarkFullscreenWindow
        End Sub
        Public Sub SetProgressValue(ByVal hWnd As IntPtr, ByVal ullCompleted As UInt64, ByVal ullTotal As UInt64) Implements ITaskbarList3.SetProgressValue
        End Sub
        Public Sub SetProgressState(ByVal hWnd As IntPtr, ByVal tbpFlags As Integer) Implements ITaskbarList3.SetProgressState
        End Sub
        Public Sub RegisterTab(ByVal hWndTab As IntPtr, ByVal hWndMDI As IntPtr) Implements ITaskbarList3.RegisterTab
        End Sub
        Public Sub UnregisterTab(ByVal hWndTab As IntPtr) Implements ITaskbarList3.UnregisterTab
        End Sub
        Public Sub SetTabOrder(ByVal hWndTab As IntPtr, ByVal hWndInsertBefore As IntPtr) Implements ITaskbarList3.SetTabOrder
        End Sub
        Public Sub SetTabActive(ByVal hWndTab As IntPtr, ByVal hWndMDI As IntPtr, ByVal tbatFlags As UInteger) Implements ITaskbarList3.SetTabActive
        End Sub
        ''' <summary>
        ''' No buttons are added. So the window never gets the WM_COMMAND messages with THBN_CLICKED
        ''' that Windows sends when a thumbnail button is clicked.
        ''' </summary>
        Public Sub ThumbBarAddButtons(ByVal hWnd As IntPtr, ByVal cButtons As UInteger, ByVal pButton As THUMBBUTTON()) Implements ITaskbarList3.ThumbBarAddButtons
        End Sub
        Public Sub ThumbBarUpdateButtons(ByVal hWnd As IntPtr, ByVal cButtons As UInteger, ByVal pButton As THUMBBUTTON()) Implements ITaskbarList3.ThumbBarUpdateButtons
        End Sub
        Public Sub ThumbBarSetImageList(ByVal hWnd As IntPtr, ByVal himl As IntPtr) Implements ITaskbarList3.ThumbBarSetImageList
        End Sub
        Public Sub SetOverlayIcon(ByVal hWnd As IntPtr, ByVal hIcon As IntPtr, ByVal pszDescription As String) Implements ITaskbarList3.SetOverlayIcon
        End Sub
        Public Sub SetThumbnailTooltip(ByVal hWnd As IntPtr, ByVal pszTip As String) Implements ITaskbarList3.SetThumbnailTooltip
        End Sub
        Public Sub SetThumbnailClip(ByVal hWnd As IntPtr, ByVal prcClip As IntPtr) Implements ITaskbarList3.SetThumbnailClip
        End Sub
    End Class
End Module
