Public Class FirstLetterTests

    <Fact>
    Public Sub AnItemDroppedInItsLettersQuadrantStays()
        Dim aForm As FirstLetter = OpenGame(Of FirstLetter)(5)
        Dim aImages As Collection = CType(GetField(aForm, "m_Images"), Collection)
        Dim aDropPos As Collection = CType(GetField(aForm, "m_DropPos"), Collection)
        Assert.True(WaitFor(Function() UI(Function() aImages.Cast(Of SpriteClass)().Any(Function(s) s.m_bVisible))), "no item appeared")
        Dim aItem As SpriteClass = UI(Function() aImages.Cast(Of SpriteClass)().First(Function(s) s.m_bVisible))
        Dim aQuadrant As RectangleF = UI(Function() CType(aDropPos(CInt(aItem.m_ID)), SpriteClass).m_Rect)

        Click(aForm, aItem.m_Rect)
        Click(aForm, aQuadrant)
        Assert.True(UI(Function() Not aItem.m_bActive AndAlso aQuadrant.Contains(aItem.GetMiddleX, aItem.GetMiddleY)), "the item did not stay in its quadrant")

        ' Page Down while the next item is held starts a round that holds nothing (in demo the
        ' game then ends).
        Assert.True(WaitFor(Function() UI(Function() aImages.Cast(Of SpriteClass)().Any(Function(s) s.m_bVisible AndAlso s.m_bActive))), "no next item appeared")
        Click(aForm, UI(Function() aImages.Cast(Of SpriteClass)().First(Function(s) s.m_bVisible AndAlso s.m_bActive)).m_Rect)
        Assert.NotNull(GetField(aForm, "m_GrabSprite"))
        Post(Sub() Key(aForm, Keys.PageDown))
        CloseGame(aForm)
        Assert.Null(GetField(aForm, "m_GrabSprite"))
    End Sub

End Class
