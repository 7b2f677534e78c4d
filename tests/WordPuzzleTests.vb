''' <summary>
''' Opens game tile 2 and checks that the piece count equals game setting A. Piece "2" is clicked
''' onto drop place 1 and must go back to its hit position, while piece "1" must stay there and
''' become inactive. A piece is then held, Page Down is posted and the game closed, and the
''' held-piece id must end at -1.
''' </summary>
Public Class WordPuzzleTests

    <Fact>
    Public Sub APieceOnItsPlaceStaysAndOnAnotherGoesBack()
        Dim aForm As WordPuzzle = OpenGame(Of WordPuzzle)(2)
        Dim aPieces As List(Of SpriteClass) = UI(Function() CType(GetField(aForm, "m_PuzzleImages"), Collection).Cast(Of SpriteClass)().ToList())
        Dim aDropPos As Collection = CType(GetField(aForm, "m_DropPos"), Collection)
        Assert.Equal(UI(Function() g_Profile.m_GameSettingA(2)), aPieces.Count)
        Dim aFirst As SpriteClass = aPieces.First(Function(s) s.m_ID = "1")
        Dim aSecond As SpriteClass = aPieces.First(Function(s) s.m_ID = "2")
        ' Drop place 1 is where piece "1" belongs, so piece "2" is wrong there.
        Dim aPlace As Rectangle = UI(Function() CType(aDropPos(1), Rectangle))

        Click(aForm, aSecond.m_Rect)
        ' The first click picks the piece up and the second drops it at the centre of the place.
        Click(aForm, aPlace)
        Assert.True(UI(Function() aSecond.m_bActive AndAlso aSecond.m_Rect.X = aSecond.m_HitX AndAlso aSecond.m_Rect.Y = aSecond.m_HitY), "a piece on another place did not go back")

        Click(aForm, aFirst.m_Rect)
        Click(aForm, aPlace)
        Assert.True(UI(Function() Not aFirst.m_bActive AndAlso aFirst.m_Rect.Location = aPlace.Location), "a piece on its place did not stay")

        ' Page Down while a piece is held starts a puzzle that holds none (in demo the game then
        ' ends).
        Click(aForm, aSecond.m_Rect)
        Assert.True(CInt(GetField(aForm, "m_GrabID")) > 0, "the piece was not taken")
        ' Posted, so the key runs on the UI thread after this call returns, while the game may be
        ' closing.
        Post(Sub() Key(aForm, Keys.PageDown))
        CloseGame(aForm)
        ' -1 means that no piece is held after the game has closed.
        Assert.Equal(-1, CInt(GetField(aForm, "m_GrabID")))
    End Sub

End Class
