''' <summary>
''' Opens game tile 10 and joins the texts of the hidden letters. It checks that each letter sits on
''' its door, then types the hidden letters and expects every letter to show and the first door to
''' reach frame 2.
''' </summary>
Public Class WordFarmTests

    <Fact>
    Public Sub TheHiddenLettersTypedFillTheDoorsAndTheDoorsOpen()
        Dim aForm As WordFarm = OpenGame(Of WordFarm)(10)
        Dim aLetters As List(Of SpriteClass) = UI(Function() CType(GetField(aForm, "m_Letters"), Collection).Cast(Of SpriteClass)().ToList())
        Dim aDoors As Collection = CType(GetField(aForm, "m_Doors"), Collection)
        Dim aHidden As String = UI(Function() String.Concat(aLetters.Where(Function(s) Not s.m_bVisible).Select(Function(s) s.m_Text)))
        Assert.NotEqual("", aHidden)
        ' The list is 0-based and the Collection 1-based, so letter i is compared with door i + 1.
        Assert.True(UI(Function() aLetters.Select(Function(s, i) s.m_TextRect = CType(aDoors(i + 1), SpriteClass).m_Rect).All(Function(b) b)), "the letters are not on their doors")

        Type(aForm, aHidden)
        ' Checked with no wait, so the typed letters must be filled in before Type returns.
        Assert.True(UI(Function() aLetters.All(Function(s) s.m_bVisible)), "the typed letters were not filled in")
        Assert.True(WaitFor(Function() UI(Function() CType(aDoors(1), SpriteClass).GetFrame() = 2)), "the doors did not open")
        CloseGame(aForm)
    End Sub

End Class
