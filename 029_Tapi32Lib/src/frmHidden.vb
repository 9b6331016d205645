' Handles WM_COPYDATA messages on a native window. A message tagged 909 has six integers read from
' its payload, logged and passed to InvokeEventProc, while messages other than WM_COPYDATA go to
' default processing.
Imports System.Runtime.InteropServices
Friend Class frmHidden
    Inherits NativeWindow

    Protected Overrides Sub WndProc(ByRef m As Message)
        On Error GoTo ErrHandler
        GoTo Start
ErrHandler:
        HandleError("frmHidden.WndProc", Err)
        Resume Next
Start:
        'copydata
        If m.Msg = WM_COPYDATA Then
            Dim int(5) As Integer
            Dim cds As CopyData = CType(m.GetLParam(GetType(CopyData)), CopyData)
            ' Copy-data messages with any other tag are dropped by the Exit Sub below without
            ' reaching the base handler.
            If (cds.dwData = 909) Then
                ' Reads six 32-bit integers (24 bytes), so the sender's buffer must hold at least
                ' that many.
                Marshal.Copy(cds.lpData, int, 0, 6)
                DebugOutput(2, "WndEvent: " & int(0) & ", Msg: " & int(1) & ", Inst: " & int(2) & ", P1: " & int(3) & ", P2: " & int(4) & ", P3: " & int(5) & ", ThreadId: " & System.Threading.Thread.CurrentThread.ManagedThreadId)
                InvokeEventProc(int(0), int(1), int(2), int(3), int(4), int(5))
            End If
            Exit Sub
        End If
        MyBase.WndProc(m)
    End Sub
End Class
