Public Class WordCloudsTests

    <Fact>
    Public Sub TheTileOpensTheGameOnceAndOnlyTheRightCloudClears()
        Dim aForm As WordClouds = OpenGame(Of WordClouds)(7)
        Assert.Equal(7, UI(Function() g_GameId))
        Assert.True(WaitFor(Function() UI(Function() CType(GetField(aForm, "m_LargeLetter"), SpriteClass).m_bVisible)), "no letter was shown")
        Dim aLetter As String = UI(Function() CStr(GetField(aForm, "m_CorrectLetter")))
        Dim aClouds As List(Of SpriteClass) = UI(Function() CType(GetField(aForm, "m_Clouds"), Collection).Cast(Of SpriteClass)().Where(Function(c) c.m_bVisible).ToList())
        Dim aRight As SpriteClass = aClouds.First(Function(c) c.m_Text.StartsWith(aLetter))
        Dim aWrong As SpriteClass = aClouds.First(Function(c) Not c.m_Text.StartsWith(aLetter))

        Click(aForm, aWrong.m_Rect)
        Assert.True(WaitFor(Function() UI(Function() Not CType(GetField(aForm, "_AnimTimer"), Timer).Enabled)), "the animation did not end")
        Assert.True(UI(Function() aWrong.m_bVisible), "a wrong cloud was cleared")
        Click(aForm, aRight.m_Rect)
        Assert.True(WaitFor(Function() UI(Function() Not aRight.m_bVisible)), "the right cloud was not cleared")
        CloseGame(aForm)

        ' Demo: a second click on the tile in the same run shows the DEMO box and opens nothing, so
        ' g_GameId, cleared here, is not set again.
        Dim aDemos As Integer = DemoCount()
        UI(Sub() g_GameId = 0)
        Dim aTile As SpriteClass = CType(GetField(Menu(), "m_MenuColl"), Collection)(7)
        Post(Sub() Click(Menu(), aTile.GetMiddleX, aTile.GetMiddleY))
        Assert.True(WaitFor(Function() DemoCount() > aDemos), "no DEMO message")
        Assert.False(WaitFor(Function() UI(Function() g_GameId) <> 0, 1), "the game opened again")
    End Sub

    Private Function DemoCount() As Integer
        SyncLock Messages
            Return Messages.Where(Function(m) m = "DEMO - DEMO - DEMO").Count()
        End SyncLock
    End Function

End Class
