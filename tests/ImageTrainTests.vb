Public Class ImageTrainTests

    <Fact>
    Public Sub TheWordsLettersInOrderSendTheTrainOffAndAWrongLetterIsRefused()
        Dim aForm As ImageTrain = OpenGame(Of ImageTrain)(9)
        Dim aWord As List(Of SpriteClass) = UI(Function() CType(GetField(aForm, "m_Letters"), Collection).Cast(Of SpriteClass)().ToList())
        Dim aTable As List(Of SpriteClass) = UI(Function() CType(GetField(aForm, "m_AllLetters"), Collection).Cast(Of SpriteClass)().ToList())
        Dim aTrain As SpriteClass = CType(GetField(aForm, "m_Train"), SpriteClass)

        Dim aWrong As SpriteClass = aTable.First(Function(s) UCase(s.m_Text) <> UCase(aWord(0).m_Text))
        Click(aForm, aWrong.m_Rect)
        Assert.True(UI(Function() aWrong.m_bVisible AndAlso Not aWord(0).m_bVisible), "a wrong letter was taken")

        For Each aLetter As SpriteClass In aWord
            Click(aForm, UI(Function() aTable.First(Function(s) s.m_bVisible AndAlso UCase(s.m_Text) = UCase(aLetter.m_Text))).m_Rect)
        Next
        Assert.True(UI(Function() aWord.All(Function(s) s.m_bVisible)), "the word is not complete")
        Assert.True(WaitFor(Function() UI(Function() aTrain.m_XMov > 0)), "the train did not leave")
        CloseGame(aForm)
    End Sub

End Class
