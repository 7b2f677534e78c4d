''' <summary>
''' Opens game tile 8. The right cow is the one whose m_ID equals m_WordIndex. Idle is true while
''' the flower, bee, cow and new-round timers are all stopped. The test clicks a wrong cow and then
''' the right one, then keeps clicking the cow for each new m_WordIndex until no cow is active. It
''' ends by checking the new-game timer's interval.
''' </summary>
Public Class WordCowsTests

    <Fact>
    Public Sub TheCowWithTheFlowersWordIsHappyAndAWrongCowGoesBack()
        Dim aForm As WordCows = OpenGame(Of WordCows)(8)
        Dim aCows As List(Of SpriteClass) = UI(Function() CType(GetField(aForm, "m_Cows"), Collection).Cast(Of SpriteClass)().ToList())
        Dim aIndex As Integer = UI(Function() CInt(GetField(aForm, "m_WordIndex")))
        Dim aRight As SpriteClass = aCows.First(Function(c) CInt(c.m_ID) = aIndex)
        Dim aWrong As SpriteClass = aCows.First(Function(c) CInt(c.m_ID) <> aIndex)
        Dim Idle As Func(Of Boolean) = Function() UI(Function() {"_FlowerTimer", "_BeeTimer", "_CowTimer", "_NewRoundTimer"}.All(Function(t) Not CType(GetField(aForm, t), Timer).Enabled))

        ' A cow takes a click once the flower has grown.
        Assert.True(WaitFor(Idle, 30), "the flower did not grow")
        Click(aForm, aWrong.m_Rect)
        ' Checked right after the click, with no wait: one of the four timers must already be
        ' running.
        Assert.False(Idle(), "a click on a cow sent no bee")
        Assert.True(WaitFor(Idle, 30), "the wrong cow's turn did not end")
        Assert.True(UI(Function() aWrong.m_bActive AndAlso aWrong.GetFrame() = 1), "a wrong cow did not go back")

        Click(aForm, aRight.m_Rect)
        Assert.True(WaitFor(Function() UI(Function() aRight.GetFrame() >= 9), 30), "the right cow is not happy")
        Assert.False(UI(Function() aRight.m_bActive))

        ' When every cow is happy the round ends: the next waits for the end tune plus 800 ms.
        Do
            Assert.True(WaitFor(Idle, 30), "the cow's turn did not end")
            If Not UI(Function() aCows.Any(Function(c) c.m_bActive)) Then Exit Do
            ' m_WordIndex is read again on each pass, so each click follows the word currently
            ' asked for.
            Click(aForm, UI(Function() aCows.First(Function(c) CInt(c.m_ID) = CInt(GetField(aForm, "m_WordIndex")))).m_Rect)
        Loop
        Dim aNewGame As Timer = CType(GetField(aForm, "_NewGameTimer"), Timer)
        Assert.True(WaitFor(Function() UI(Function() aNewGame.Enabled), 30), "the round did not end")
        ' The 1045 ms placeholder end tune plus 800 ms gives 1845, hence the range 1840 to 1850.
        Assert.InRange(UI(Function() aNewGame.Interval), 1840, 1850)
        CloseGame(aForm)
    End Sub

End Class
