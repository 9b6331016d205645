Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' The Windows API declarations the client calls as Win32.X: window messages, hotkeys, layered
''' windows (UpdateLayeredWindow with its GDI helpers) and the wave volume.
''' </summary>
Public NotInheritable Class Win32
    ''' <summary>
    ''' AC_SRC_OVER and AC_SRC_ALPHA fill the BlendOp and AlphaFormat bytes of BLENDFUNCTION.
    ''' ULW_ALPHA is the dwFlags value that makes UpdateLayeredWindow blend with that structure
    ''' instead of a colour key.
    ''' </summary>
    Public Const AC_SRC_OVER As Byte = &H0
    Public Const AC_SRC_ALPHA As Byte = &H1
    Public Const ULW_ALPHA As Integer = &H2
    Public Const BCM_SETSHIELD As Integer = &H160C
    ''' <summary>
    ''' These are private, so only GetWindowText below sends these two messages.
    ''' </summary>
    Private Const WM_GETTEXT As Integer = &HD
    Private Const WM_GETTEXTLENGTH As Integer = &HE

    ''' <summary>
    ''' Point and Size are sequential pairs of 32-bit integers, so they match the native POINT and
    ''' SIZE that UpdateLayeredWindow takes by reference.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure Point
        Public x As Integer
        Public y As Integer
        Public Sub New(ByVal iX As Integer, ByVal iY As Integer)
            x = iX : y = iY
        End Sub
    End Structure

    <StructLayout(LayoutKind.Sequential)> Public Structure Size
        Public cx As Integer
        Public cy As Integer
        Public Sub New(ByVal iCx As Integer, ByVal iCy As Integer)
            cx = iCx : cy = iCy
        End Sub
    End Structure

    ''' <summary>
    ''' Pack:=1 keeps the four bytes contiguous, as in the native structure. A SourceConstantAlpha
    ''' of 255 leaves per-pixel alpha unscaled, while lower values fade the whole source.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> Public Structure BLENDFUNCTION
        Public BlendOp As Byte
        Public BlendFlags As Byte
        Public SourceConstantAlpha As Byte
        Public AlphaFormat As Byte
    End Structure

    ''' <summary>
    ''' The IntPtr overload carries numeric arguments. The StringBuilder overload lets WM_GETTEXT
    ''' write into a buffer. Auto picks the Unicode or ANSI entry point for the platform.
    ''' </summary>
    Public Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Public Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As StringBuilder) As IntPtr
    Public Declare Auto Function PostMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    Public Declare Function ReleaseCapture Lib "user32" () As Boolean
    Public Declare Function RegisterHotKey Lib "user32" (ByVal hWnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vk As Integer) As Integer
    Public Declare Function UnregisterHotKey Lib "user32" (ByVal hWnd As IntPtr, ByVal id As Integer) As Integer
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Public Declare Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    Public Declare Auto Function GetWindowLong Lib "user32" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    Public Declare Function GetDC Lib "user32" (ByVal hWnd As IntPtr) As IntPtr
    Public Declare Function ReleaseDC Lib "user32" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    Public Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean
    ''' <summary>
    ''' pptDst is the window's new screen position, psize its size and pprSrc the origin inside
    ''' hdcSrc. crKey is ignored when dwFlags is only ULW_ALPHA.
    ''' </summary>
    Public Declare Function UpdateLayeredWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal hdcDst As IntPtr, ByRef pptDst As Point, ByRef psize As Size, ByVal hdcSrc As IntPtr, ByRef pprSrc As Point, ByVal crKey As Integer, ByRef pblend As BLENDFUNCTION, ByVal dwFlags As Integer) As Boolean
    ''' <summary>
    ''' A bitmap selected into a memory DC must be selected out again before DeleteObject can free
    ''' it. The DC is then released with DeleteDC.
    ''' </summary>
    Public Declare Function CreateCompatibleDC Lib "gdi32" (ByVal hDC As IntPtr) As IntPtr
    Public Declare Function DeleteDC Lib "gdi32" (ByVal hdc As IntPtr) As Boolean
    Public Declare Function SelectObject Lib "gdi32" (ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
    Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Boolean
    ''' <summary>
    ''' The volume packs the left channel in the low word and the right in the high word, each from
    ''' 0 to &amp;HFFFF. Half volume on both channels is &amp;H7FFF7FFF. A return of 0 means
    ''' success.
    ''' </summary>
    Public Declare Function waveOutGetVolume Lib "winmm" (ByVal uDeviceID As IntPtr, ByRef lpdwVolume As UInteger) As Integer
    Public Declare Function waveOutSetVolume Lib "winmm" (ByVal uDeviceID As IntPtr, ByVal dwVolume As UInteger) As Integer
    <DllImport("dwmapi.dll")> Public Shared Function DwmIsCompositionEnabled() As Boolean
    End Function

    ''' <summary>
    ''' The text of a window (for an edit box, its contents), read with WM_GETTEXT.
    ''' bTrim drops the spaces around it.
    ''' </summary>
    Public Shared Function GetWindowText(ByVal hWnd As IntPtr, ByVal bTrim As Boolean) As String
        ' The length excludes the terminating null. For "abc" iLen is 3, and both the buffer and
        ' the capacity passed in wParam are 4, so the text fits with its null.
        Dim iLen As Integer = SendMessage(hWnd, WM_GETTEXTLENGTH, IntPtr.Zero, IntPtr.Zero).ToInt32
        Dim sb As New StringBuilder(iLen + 1)
        SendMessage(hWnd, WM_GETTEXT, New IntPtr(iLen + 1), sb)
        Return IIf(bTrim, Trim(sb.ToString), sb.ToString)
    End Function
End Class

''' <summary>
''' The Windows API names the forms call without qualifying them.
''' </summary>
Public Module Win32Api
    ''' <summary>
    ''' A hit-test code such as HTCAPTION, passed as wParam of WM_NCLBUTTONDOWN, makes Windows
    ''' handle the press as on the title bar (move) or on a corner (resize).
    ''' </summary>
    Public Const WM_KEYDOWN As Integer = &H100
    Public Const WM_KEYUP As Integer = &H101
    Public Const WM_SYSCOMMAND As Integer = &H112
    Public Const WM_NCLBUTTONDOWN As Integer = &HA1
    Public Const SC_MINIMIZE As Integer = &HF020
    Public Const SC_MAXIMIZE As Integer = &HF030
    Public Const SC_RESTORE As Integer = &HF120
    Public Const HTCAPTION As Integer = 2
    Public Const HTBOTTOMLEFT As Integer = 16
    Public Const HTBOTTOMRIGHT As Integer = 17
    ''' <summary>
    ''' -16 is the GetWindowLong index that reads the window style bits.
    ''' </summary>
    Public Const GWL_STYLE As Integer = -16
    ''' <summary>
    ''' These repeat the Win32 class values, so unqualified callers use the same numbers.
    ''' </summary>
    Public Const AC_SRC_OVER As Byte = Win32.AC_SRC_OVER
    Public Const AC_SRC_ALPHA As Byte = Win32.AC_SRC_ALPHA
    Public Const ULW_ALPHA As Integer = Win32.ULW_ALPHA

    ''' <summary>
    ''' This has the field order of RECT. GetWindowRect fills it in screen coordinates, so the width
    ''' is Right minus Left: 100 and 350 give 250.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure Win32Rect
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Public Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    ''' <summary>
    ''' SendMessageW always binds the Unicode entry point, whereas SendMessage lets Auto choose.
    ''' </summary>
    Public Declare Unicode Function SendMessageW Lib "user32" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Public Declare Function ReleaseCapture Lib "user32" () As Boolean
    Public Declare Function ShowWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    Public Declare Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Public Declare Function GetForegroundWindow Lib "user32" () As IntPtr
    Public Declare Function UnregisterHotKey Lib "user32" (ByVal hWnd As IntPtr, ByVal id As Integer) As Integer
    ''' <summary>
    ''' System.Drawing.Point is two Int32 fields, so it passes by value as a native POINT.
    ''' </summary>
    Public Declare Function WindowFromPoint Lib "user32" (ByVal pt As System.Drawing.Point) As IntPtr
    Public Declare Function GetWindowRect Lib "user32" (ByVal hWnd As IntPtr, ByRef lpRect As Win32Rect) As Boolean
    ''' <summary>
    ''' nSize goes in as the buffer capacity in characters. If the buffer is too small, the call
    ''' returns False and nSize holds the size needed.
    ''' </summary>
    Public Declare Auto Function GetUserNameEx Lib "secur32" (ByVal nameFormat As Integer, ByVal lpNameBuffer As StringBuilder, ByRef nSize As Integer) As Boolean
End Module
