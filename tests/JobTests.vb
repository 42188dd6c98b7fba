' One test a job, through Form1 as My.Application opens it. The keys are virtual-key codes: 53 is
' the coin key 5, 65 A, 80 P, 49 the key 1, 38 the up arrow, 27 Escape, 90 Z (not a game key).
' A key-down answer of 1 is swallowed, 0 passed on, -1 met no hook.
Public Class JobTests

    <Fact>
    Public Sub StartShowsNothingLeftWithTheHookSetAndTheVolumeMuted()
        Using program As New Program()
            Assert.Equal("0:0", program.Label)
            Assert.Equal({1}, program.Press(65))
            Assert.True(program.Muted)
        End Using
    End Sub

    <Fact>
    Public Sub CoinsUnmuteAndBuySixHundredEachUpToThirtySixHundred()
        Using program As New Program()
            program.Press(53)
            Assert.False(program.Muted)
            program.WaitForLabel("9:59")
            Assert.Equal("10:0", program.Labels.First())
            program.Press(53)
            program.WaitForLabel("19:0")
            program.Press(53, 53, 53, 53, 53)
            program.WaitForLabel("60:0")
        End Using
    End Sub

    <Fact>
    Public Sub KeysAreSwallowedBeforeACoinAndOnlyGameKeysPassInASession()
        Using program As New Program()
            ' A collection after Load must leave the hook procedure alive.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Assert.Equal({1, 1, 1}, program.Press(65, 38, 49))
            program.Press(53)
            Assert.Equal({0, 0, 0, 0, 1, 1, 1}, program.Press(65, 80, 38, 49, 27, 53, 90))
        End Using
    End Sub

    <Fact>
    Public Sub CountdownShowsMinutesAndSecondsDroppingOneATick()
        Using program As New Program()
            program.Press(53)
            program.WaitForLabel("9:0")
            Assert.Equal({"10:0", "9:59", "9:58"}, program.Labels.Take(3))
            Assert.Contains("9:5", program.Labels)
        End Using
    End Sub

    <Fact>
    Public Sub WarningBeepsPlayVippFiveTimesBeforeTheEnd()
        Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        Dim start As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppContext.BaseDirectory, "Keyboard.exe") & """") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .WorkingDirectory = folder}
        start.EnvironmentVariables("ALSA_CONFIG_PATH") = IO.Path.Combine(AppContext.BaseDirectory, "asound.conf")
        Using keyboard = Process.Start(start)
            Dim readUntil = Sub(text As String)
                                Dim line As String
                                Do
                                    line = keyboard.StandardOutput.ReadLine()
                                Loop Until line Is Nothing OrElse line = text
                            End Sub
            readUntil("volume muted")
            keyboard.StandardInput.WriteLine(53)
            readUntil("hook removed")
            keyboard.StandardInput.Close()
            keyboard.WaitForExit()
        End Using
        Assert.Equal(16000L + 5 * 2000, New IO.FileInfo(IO.Path.Combine(folder, "sound.raw")).Length)
    End Sub

    <Fact>
    Public Sub SessionEndStopsTheTimerMutesAndSwallowsKeysUntilTheNextCoin()
        Using program As New Program()
            program.Press(53)
            program.WaitForLabel("0:0")
            Dim shown = program.Labels.Count
            Assert.True(program.Muted)
            Assert.Equal({1}, program.Press(65))
            Threading.Thread.Sleep(200)
            Assert.Equal(shown, program.Labels.Count)
            Assert.Equal("0:0", program.Label)
            program.Press(53)
            Assert.False(program.Muted)
            program.WaitForLabel("10:0", shown)
        End Using
    End Sub

    <Fact>
    Public Sub CloseRemovesTheHook()
        Using program As New Program()
        End Using
        Assert.Equal(-1, Program.StandInKeyEvent(65, 0))
    End Sub

End Class
