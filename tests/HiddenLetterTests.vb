Public Class HiddenLetterTests

    <Fact>
    Public Sub ChoosingTheRightLetterFillsABlank()
        Dim aForm As HiddenLetter = OpenGame(Of HiddenLetter)(3)
        Dim aBlank As SpriteClass = UI(Function() CType(GetField(aForm, "m_WordLetters"), Collection).Cast(Of SpriteClass)().First(Function(s) Not s.m_bVisible))
        Dim aChoice As SpriteClass = UI(Function() CType(GetField(aForm, "m_SelectLetters"), Collection).Cast(Of SpriteClass)().First(Function(s) UCase(s.m_Text) = UCase(aBlank.m_Text)))

        Click(aForm, aChoice.m_Rect)
        Assert.True(WaitFor(Function() UI(Function() aBlank.m_bVisible)), "the right letter did not fill the blank")

        ' A reward at a lower corner stands upright, also after one tilted at an upper side.
        Dim aReward As SpriteClass = CType(GetField(aForm, "m_Reward"), SpriteClass)
        UI(Sub() aReward.SetAngle(45, aForm))
        Assert.True(WaitFor(Function() UI(Function()
                                              CallMethod(aForm, "ShowReward")
                                              Return Math.Abs(aReward.m_Rect.Bottom - aForm.ClientRectangle.Height) < 1
                                          End Function)), "no reward at a lower corner")
        Assert.Equal(0.0F, UI(Function() aReward.m_Angle))
        CloseGame(aForm)
    End Sub

End Class
