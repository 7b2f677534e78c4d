''' <summary>
''' Opens game tile 12 and waits for the letter timer to stop, since typing only counts after the
''' flash. It then types the shown word and checks three things: every letter's text shows, the
''' letters stand left to right, and the word sprite's text appears.
''' </summary>
Public Class WordLaundryTests

    <Fact>
    Public Sub TypingTheWordCompletesIt()
        Dim aForm As WordLaundry = OpenGame(Of WordLaundry)(12)
        Dim aWord As SpriteClass = UI(Function() CType(GetField(aForm, "m_WordSprite"), SpriteClass))
        Dim aLetters As Collection = CType(GetField(aForm, "m_LetterColl"), Collection)

        ' Typing counts once the letters have flashed on the sheet.
        Assert.True(WaitFor(Function() UI(Function() Not CType(GetField(aForm, "_LetterTimer"), Timer).Enabled), 30), "the letters did not flash")
        TestSupport.Type(aForm, aWord.m_Text)
        Assert.True(UI(Function() aLetters.Cast(Of SpriteClass)().All(Function(s) s.m_bTextVisible)), "the typed letters do not show")
        ' Range(1, Count - 1) yields 1 to Count - 1, so each 1-based letter is compared with the
        ' next. With 4 letters, the pairs are 1-2, 2-3 and 3-4.
        Assert.True(UI(Function() Enumerable.Range(1, aLetters.Count - 1).All(Function(i) CType(aLetters(i), SpriteClass).m_TextRect.Right <= CType(aLetters(i + 1), SpriteClass).m_TextRect.X)), "the typed letters do not stand left to right")
        Assert.True(WaitFor(Function() UI(Function() aWord.m_bTextVisible)), "the word did not show")
        CloseGame(aForm)
    End Sub

End Class
