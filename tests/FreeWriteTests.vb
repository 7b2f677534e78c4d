Public Class FreeWriteTests

    <Fact>
    Public Sub TypedLettersOfAListWordStandOnTheLineAndOKTakesTheWord()
        Dim aForm As FreeWrite = OpenGame(Of FreeWrite)(4)
        Dim aList As WordList = CType(GetField(aForm, "m_WordList"), WordList)
        Dim aWord As String = UI(Function() aList.GetList.Cast(Of WordDataClass)().OrderByDescending(Function(w) w.word.Length).First().word)
        Dim aLetters As Collection = CType(GetField(aForm, "m_Letters"), Collection)
        Dim anImages As Collection = CType(GetField(aForm, "m_Images"), Collection)

        ' A letter that would run past the end of the writing line is refused.
        TestSupport.Type(aForm, aWord)
        Assert.Equal(aWord.Length, UI(Function() aLetters.Count))
        Click(aForm, CType(GetField(aForm, "m_OKBtn"), SpriteClass).m_Rect)
        Assert.Equal(1, UI(Function() anImages.Count))
        CloseGame(aForm)
    End Sub

End Class
