Public Class MissingLetterTests

    <Fact>
    Public Sub AKeyOfTheOnScreenAlphabetFillsTheActiveLetter()
        Dim aForm As MissingLetterForm = OpenGame(Of MissingLetterForm)(1)
        Try
            Dim aActive As SpriteClass = UI(Function() CType(GetField(aForm, "m_NormalLetters"), Collection).Cast(Of SpriteClass)().First(Function(s) s.m_bActive))
            Dim aKeys As Collection = CType(GetField(GetField(aForm, "m_KeyTable"), "m_KeySprites"), Collection)
            Dim aKey As SpriteClass = aKeys.Cast(Of SpriteClass)().First(Function(k) UCase(k.m_Text) = UCase(aActive.m_Text))

            ' The key is typed with SendKeys, which reaches the focused window (the window manager's
            ' doing under Xvfb, see README).
            Click(aForm, aKey.m_Rect)
            Assert.True(WaitFor(Function() UI(Function() aActive.m_bVisible)), "the key did not fill the active letter")
        Finally
            CloseGame(aForm)
        End Try
    End Sub

End Class
