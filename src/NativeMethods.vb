' The user32 calls that Form1 makes. On Windows these are the system's own; here the stand-in in
' stubs/user32 answers them.
Friend Class NativeMethods

    <Runtime.InteropServices.DllImport("user32.dll")>
    Friend Shared Function SetWindowsHookEx(idHook As Integer, lpfn As Form1.LowLevelKeyboardProcDelegate, hMod As IntPtr, dwThreadId As Integer) As Integer
    End Function

    <Runtime.InteropServices.DllImport("user32.dll")>
    Friend Shared Function UnhookWindowsHookEx(hhk As Integer) As Boolean
    End Function

    <Runtime.InteropServices.DllImport("user32.dll")>
    Friend Shared Function CallNextHookEx(hhk As IntPtr, nCode As Integer, wParam As Integer, ByRef lParam As Form1.KBDLLHOOKSTRUCT) As IntPtr
    End Function

    <Runtime.InteropServices.DllImport("user32.dll")>
    Friend Shared Function SendMessage(hWnd As IntPtr, Msg As UInteger, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function

End Class
