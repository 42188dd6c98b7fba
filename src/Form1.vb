' Runs a coin-operated countdown. A global low-level keyboard hook swallows every key until 5 is
' pressed, and that press starts a one-second timer. Each press of 5 adds ten minutes, up to one
' hour. While time remains, only a fixed set of letter, digit and arrow keys reach other programs.
' Each tick shows the remaining minutes and seconds and beeps on the last even seconds. At zero
' the tick clears the session and reinstalls the hook through Inicializar.
Imports System.Runtime.InteropServices



Public Class Form1
    Const WM_APPCOMMAND As UInteger = &H319
    Const APPCOMMAND_VOLUME_MUTE As UInteger = &H8
    ''' <summary>
    ''' Remaining time in seconds. Each coin adds 600 and each tick subtracts one.
    ''' </summary>
    Private contador As Double = 0
    Private minutos, segundos, hookTeclado As Integer


    <StructLayoutAttribute(LayoutKind.Sequential)>
    Public Structure KBDLLHOOKSTRUCT

        Public vkCode As Integer

        Public scanCode As Integer

        Public flags As Integer

        Public time As Integer

        Public dwExtraInfo As Integer

    End Structure

    Public Delegate Function LowLevelKeyboardProcDelegate(
        nCode As Integer, wParam As Integer, ByRef lParam As KBDLLHOOKSTRUCT) As Integer


    ''' <summary>
    ''' True while a paid session runs, so whitelisted keys pass even when no coin key is pressed.
    ''' </summary>
    Private ficha As Boolean = False
    Private inicioTimer As Boolean = False
    ''' <summary>
    ''' Kept in a field so the delegate given to SetWindowsHookEx stays alive while the native hook
    ''' still calls it.
    ''' </summary>
    Private procTeclado As LowLevelKeyboardProcDelegate = AddressOf LowLevelKeyboardProc

    Private Const WH_KEYBOARD_LL As Integer = 13

    Private Function LowLevelKeyboardProc(ByVal nCode As Integer, ByVal wParam As Integer, ByRef lParam As KBDLLHOOKSTRUCT) As Integer

        ' vkCode 53 is the 5 key, and flags 0 marks a plain key-down, so releasing 5 does not
        ' count as a coin.
        If ficha = True Or (lParam.vkCode = 53 And lParam.flags = 0) Then
            If inicioTimer = False Then
                NativeMethods.SendMessage(Handle, WM_APPCOMMAND, &H200EB0, APPCOMMAND_VOLUME_MUTE * &H10000)
                Timer1.Start()
                inicioTimer = True
                ficha = True
                contador = 0
            End If

            If lParam.vkCode = 53 And lParam.flags = 0 Then
                ' From 3000, a coin reaches exactly 3600. From 3500, the sum exceeds the cap, so
                ' contador is set to 3600 without the insert sound.
                If contador + 600 <= 3600 Then
                    My.Computer.Audio.Play(My.Resources.insert, AudioPlayMode.Background)
                    contador += 600
                Else
                    contador = 3600
                End If
            End If

            ' Only these keys are forwarded. Every other key, the coin key included, returns 1, so
            ' no other program receives it.
            If lParam.vkCode = 49 Or lParam.vkCode = 50 Or lParam.vkCode = 51 Or lParam.vkCode = 52 Or lParam.vkCode = 81 Or lParam.vkCode = 87 Or lParam.vkCode = 69 Or lParam.vkCode = 84 Or lParam.vkCode = 85 Or lParam.vkCode = 73 Or lParam.vkCode = 79 Or lParam.vkCode = 65 Or lParam.vkCode = 83 Or lParam.vkCode = 68 Or lParam.vkCode = 70 Or lParam.vkCode = 71 Or lParam.vkCode = 72 Or lParam.vkCode = 74 Or lParam.vkCode = 75 Or lParam.vkCode = 76 Or lParam.vkCode = 38 Or lParam.vkCode = 37 Or lParam.vkCode = 40 Or lParam.vkCode = 39 Or lParam.vkCode = 80 Then
                Return CType(NativeMethods.CallNextHookEx(IntPtr.Zero, nCode, wParam, lParam), Integer)
            Else
                Return 1
            End If
        Else
            Return 1
        End If

    End Function

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        NativeMethods.UnhookWindowsHookEx(hookTeclado)
    End Sub

    Private Sub Inicializacion(sender As Object, e As EventArgs) Handles MyBase.Load

        Inicializar()

    End Sub

    Private Sub Inicializar()
        ' One tick a second, as contador counts seconds and drops by one on every tick.
        Timer1.Interval = 1000
        ' Thread id 0 makes the hook global, so every keystroke on the desktop passes through
        ' LowLevelKeyboardProc.
        hookTeclado = NativeMethods.SetWindowsHookEx(
        WH_KEYBOARD_LL,
        procTeclado,
        IntPtr.Zero,
        0)
        Label1.Text = "0:0"
        NativeMethods.SendMessage(Handle, WM_APPCOMMAND, &H200EB0, APPCOMMAND_VOLUME_MUTE * &H10000)

    End Sub


    Private Sub Tiempo(sender As Object, e As EventArgs) Handles Timer1.Tick

        minutos = Fix(contador / 60)
        ' For contador 75, 75/60 = 1.25, so minutos is 1 and segundos is 0.25*60 = 15. Any
        ' leftover fraction is rounded away when the result is stored in the Integer.
        segundos = (Math.Round((contador / 60), 2) - minutos) * 60

        ' The label shows the value from before this decrement.
        contador -= 1
        Label1.Text = minutos & ":" & segundos

        If minutos = 0 Then
            If segundos = 10 Then
                My.Computer.Audio.Play(My.Resources.vipp, AudioPlayMode.Background)
            ElseIf segundos = 8 Then
                My.Computer.Audio.Play(My.Resources.vipp, AudioPlayMode.Background)
            ElseIf segundos = 6 Then
                My.Computer.Audio.Play(My.Resources.vipp, AudioPlayMode.Background)
            ElseIf segundos = 4 Then
                My.Computer.Audio.Play(My.Resources.vipp, AudioPlayMode.Background)
            ElseIf segundos = 2 Then
                My.Computer.Audio.Play(My.Resources.vipp, AudioPlayMode.Background)

            ElseIf segundos = 0 Then
                ' The session ends, so only the coin key can start the next one. Inicializar
                ' re-hooks the keyboard and sends the mute command again.
                ficha = False
                inicioTimer = False
                Timer1.Stop()
                NativeMethods.UnhookWindowsHookEx(hookTeclado)
                Inicializar()
            End If

        End If

    End Sub


End Class
