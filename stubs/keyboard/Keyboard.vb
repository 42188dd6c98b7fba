' The keyboard stand-in, not a part of TemporizadorB: Windows' keyboard and its low-level hooks are
' not on these machines. It runs TemporizadorB's own entry point in this process and reads one
' virtual-key code a line from standard input (53 is the coin key 5, 38 the up arrow, 27 Escape).
' It hands each key to the hook that the program set in the user32 stand-in, as a key-down and
' then a key-up, on the form's UI thread, where Windows calls the hook, and prints whether the
' hook passed the key on or swallowed it. When its input ends it closes the form, as Windows does
' at log-off.
Module Keyboard

    Private Const LLKHF_UP As Integer = &H80

    <Runtime.InteropServices.DllImport("user32.dll")>
    Private Function StandInKeyEvent(vkCode As Integer, flags As Integer) As Integer
    End Function

    <STAThread>
    Sub Main(args As String())
        Dim reader As New Threading.Thread(AddressOf ReadKeys) With {.IsBackground = True}
        reader.Start()
        GetType(TemporizadorB.Form1).Assembly.EntryPoint.Invoke(Nothing, New Object() {args})
    End Sub

    Private Sub ReadKeys()
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Dim vkCode As Integer
            If Integer.TryParse(line, vkCode) Then Console.WriteLine("key " & vkCode & ": " & Press(vkCode))
            line = Console.ReadLine()
        Loop
        If Application.OpenForms.Count > 0 Then Application.OpenForms(0).Invoke(New MethodInvoker(AddressOf Application.OpenForms(0).Close))
    End Sub

    Private Function Press(vkCode As Integer) As String
        If Application.OpenForms.Count = 0 Then Return "no hook set, dropped"
        Dim form As Form = Application.OpenForms(0)
        Dim down = CInt(form.Invoke(New Func(Of Integer)(Function() StandInKeyEvent(vkCode, 0))))
        form.Invoke(New Func(Of Integer)(Function() StandInKeyEvent(vkCode, LLKHF_UP)))
        Return If(down = -1, "no hook set, dropped", If(down = 0, "passed on", "swallowed"))
    End Function

End Module
