Public Class FlyingWordsTests

    <Fact>
    Public Sub AfterTheBeesTheHeapWithTheWordGrowsAFlowerAndAWrongHeapTheMole()
        Dim aForm As FlyingWords = OpenGame(Of FlyingWords)(11)
        Assert.True(WaitFor(Function() UI(Function() CBool(GetField(aForm, "m_ShowHeapText"))), 30), "the bees did not fly")
        Dim aHeaps As List(Of SpriteClass) = UI(Function() CType(GetField(aForm, "m_ActiveHeapsColl"), Collection).Cast(Of SpriteClass)().ToList())
        Dim aRight As SpriteClass = aHeaps.First(Function(h) h.m_ID = "1")
        Dim aWrong As SpriteClass = aHeaps.First(Function(h) h.m_ID = "0")
        ' The heap words stand on the screen, where a child can click them.
        Assert.True(UI(Function() aHeaps.All(Function(h) aForm.ClientRectangle.Contains(Rectangle.Round(h.m_TextRect)))), "a heap word is off the screen")

        Click(aForm, aWrong.m_TextRect)
        Assert.InRange(UI(Function() aWrong.GetFrame()), 5, 22)
        Assert.True(WaitFor(Function() UI(Function() Not CType(GetField(aForm, "_AnimalTimer"), Timer).Enabled), 30), "the mole did not go")
        Assert.True(UI(Function() aWrong.m_bActive))

        Click(aForm, aRight.m_TextRect)
        Assert.False(UI(Function() aRight.m_bActive))
        Assert.InRange(UI(Function() aRight.GetFrame()), 23, 46)
        CloseGame(aForm)
    End Sub

End Class
