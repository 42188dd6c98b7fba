' One test for each thing Form1 does, through Form1 as My.Application opens it. The keys are
' virtual-key codes: 53 is the coin key 5, 65 A, 80 P, 49 the key 1, 38 the up arrow, 27 Escape,
' 90 Z (not a game key). A key-down answer of 1 is swallowed, 0 passed on, -1 met no hook.
Public Class Form1Tests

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
            ' Each label is minutes and seconds without zero padding, so 600 seconds of credit
            ' shows as 10:0.
            Assert.Equal("10:0", program.Labels.First())
            program.Press(53)
            ' The second coin lands after one tick, so 599 + 600 = 1199 seconds, and the next tick
            ' shows 19:58.
            program.WaitForLabel("19:58")
            program.Press(53, 53, 53, 53, 53)
            ' Seven coins would give 4200 seconds, but the credit stops at 3600, which shows as
            ' 60:0.
            program.WaitForLabel("60:0")
        End Using
    End Sub

    <Fact>
    Public Sub KeysAreSwallowedBeforeACoinAndOnlyGameKeysPassInASession()
        Using program As New Program()
            ' A collection after Load must leave the hook procedure alive.
            GC.Collect()
            ' The hook delegate must still be referenced after a forced collection, or these key
            ' events would fail.
            GC.WaitForPendingFinalizers()
            Assert.Equal({1, 1, 1}, program.Press(65, 38, 49))
            program.Press(53)
            ' In a session A, P, up and 1 pass; Escape, another coin and Z are still swallowed.
            Assert.Equal({0, 0, 0, 0, 1, 1, 1}, program.Press(65, 80, 38, 49, 27, 53, 90))
        End Using
    End Sub

    <Fact>
    Public Sub CountdownShowsMinutesAndSecondsDroppingOneASecond()
        Using program As New Program()
            program.Press(53)
            Dim waited = Stopwatch.StartNew()
            program.WaitForLabel("9:58")
            Assert.True(waited.Elapsed.TotalSeconds > 2.5)
            Assert.Equal({"10:0", "9:59", "9:58"}, program.Labels.Take(3))
            ' 546 seconds is 9 × 60 + 6, so the countdown shows 9:6.
            program.LeaveCredit(546)
            program.WaitForLabel("9:6")
        End Using
    End Sub

    <Fact>
    Public Sub WarningBeepsPlayVippFiveTimesBeforeTheEnd()
        Dim before = Program.Played()
        Using program As New Program()
            program.Press(53)
            program.LeaveCredit(11)
            program.WaitForLabel("0:0")
        End Using
        ' Played is read before and after the Using block, so the difference holds only this
        ' session's sounds, including the last one, which is written at close.
        Assert.Equal(16000L + 5 * 2000, Program.Played() - before)
    End Sub

    <Fact>
    Public Sub SessionEndStopsTheTimerMutesAndSwallowsKeysUntilTheNextCoin()
        Using program As New Program()
            program.Press(53)
            program.LeaveCredit(2)
            program.WaitForLabel("0:0")
            ' The count lets the later wait skip the labels shown before the session ended.
            Dim shown = program.Labels.Count
            Assert.True(program.Muted)
            Assert.Equal({1}, program.Press(65))
            ' A wait of 1.5 seconds covers at least one tick, so no new label means the timer has
            ' stopped.
            Threading.Thread.Sleep(1500)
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
