' Runs TemporizadorB in the test's process as the keyboard stand-in does: the program's own entry
' point on a UI thread of its own, and keys handed to the hook in the user32 stand-in on that
' thread. Every label that Form1 shows from then on is kept in Labels.
Friend NotInheritable Class Program
    Implements IDisposable

    <Runtime.InteropServices.DllImport("user32.dll")>
    Friend Shared Function StandInKeyEvent(vkCode As Integer, flags As Integer) As Integer
    End Function

    <Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function StandInVolumeMuted() As Integer
    End Function

    <Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function SendMessage(hWnd As IntPtr, Msg As UInteger, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function

    Friend ReadOnly Labels As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly ui As Threading.Thread
    Private ReadOnly form As Form

    Friend Sub New()
        ' The mute key, so that each program starts with the volume on.
        If Muted Then SendMessage(IntPtr.Zero, &H319, IntPtr.Zero, New IntPtr(&H80000))
        ui = New Threading.Thread(Sub() GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}}))
        ui.SetApartmentState(Threading.ApartmentState.STA)
        ui.Start()
        ' Until the form's handle is made, which is while Load runs, Mono runs an Invoke on the
        ' calling thread and not on the UI thread.
        Do Until Application.OpenForms.Count > 0 AndAlso Application.OpenForms(0).InvokeRequired
            Threading.Thread.Sleep(10)
        Loop
        form = Application.OpenForms(0)
        form.Invoke(New MethodInvoker(Sub() AddHandler form.Controls(0).TextChanged, Sub() Labels.Enqueue(form.Controls(0).Text)))
    End Sub

    ' Leaves the session this much credit, as if it had counted down to it.
    Friend Sub LeaveCredit(seconds As Double)
        form.Invoke(New MethodInvoker(Sub() GetType(Form1).GetField("contador", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, seconds)))
    End Sub

    ' What the sound-card stand-in has written to sound.raw in the working folder. A sound is
    ' written once its player is collected; the last one plays on until its program closes.
    Friend Shared Function Played() As Long
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Threading.Thread.Sleep(500)
        Dim sound As New IO.FileInfo("sound.raw")
        Return If(sound.Exists, sound.Length, 0L)
    End Function

    Friend ReadOnly Property Muted As Boolean
        Get
            Return StandInVolumeMuted() <> 0
        End Get
    End Property

    Friend ReadOnly Property Label As String
        Get
            Return CStr(form.Invoke(New Func(Of String)(Function() form.Controls(0).Text)))
        End Get
    End Property

    ' Each key is a key-down then a key-up, all in one turn of the UI thread; the hook's answers to
    ' the key-downs come back.
    Friend Function Press(ParamArray vkCodes As Integer()) As Integer()
        Return CType(form.Invoke(New Func(Of Integer())(Function() vkCodes.Select(Function(vkCode) Hand(vkCode)).ToArray())), Integer())
    End Function

    Private Shared Function Hand(vkCode As Integer) As Integer
        Hand = StandInKeyEvent(vkCode, 0)
        StandInKeyEvent(vkCode, &H80) ' LLKHF_UP
    End Function

    ' Looks on the UI thread, so that the tick which showed the text has ended.
    Friend Sub WaitForLabel(text As String, Optional shownBefore As Integer = 0)
        Dim waited = Stopwatch.StartNew()
        Do Until CBool(form.Invoke(New Func(Of Boolean)(Function() Labels.Skip(shownBefore).Contains(text))))
            Assert.True(waited.Elapsed.TotalSeconds < 40, "the label never read " & text)
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If ui.IsAlive Then form.Invoke(New MethodInvoker(AddressOf form.Close))
        ui.Join()
    End Sub

End Class
