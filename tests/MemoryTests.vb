Public Class MemoryTests

    <Fact>
    Public Sub TheSetNumberOfCardsIsLaidOutAndAPairFoundIsRemoved()
        Dim aForm As Memory = OpenGame(Of Memory)(6)
        Dim aCards As Collection = CType(GetField(aForm, "m_Cards"), Collection)
        Dim aNum As Integer = UI(Function() g_Profile.m_GameSettingA(6))
        Assert.Equal(aNum, UI(Function() aCards.Count))
        Dim aFirst As SpriteClass = UI(Function() CType(aCards(1), SpriteClass))
        Dim aPair As SpriteClass = UI(Function() aCards.Cast(Of SpriteClass)().Last(Function(c) c.m_ID = aFirst.m_ID))

        Click(aForm, aFirst.m_Rect)
        Click(aForm, aPair.m_Rect)
        Assert.True(UI(Function() aFirst.m_bVisible AndAlso aPair.m_bVisible), "the two cards did not turn")
        Assert.True(WaitFor(Function() UI(Function() aCards.Count = aNum - 2)), "the pair was not removed")
        CloseGame(aForm)
    End Sub

End Class
