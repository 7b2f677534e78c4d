''' <summary>
''' Opens game tile 7 and waits for the large letter. From the visible clouds it takes one whose
''' word starts with m_CorrectLetter and one whose word does not. WordIsDrawn paints the form twice
''' into bitmaps, once with the cloud's text shown and once hidden, and compares the pixels under
''' that text. After closing, a second tile click must only raise one more DEMO message box.
''' DemoCount counts these in Messages, and g_GameId must stay 0.
''' </summary>
Public Class WordCloudsTests

    <Fact>
    Public Sub TheTileOpensTheGameOnceAndOnlyTheRightCloudClears()
        ' 7 is the index of the tile in the menu's m_MenuColl.
        Dim aForm As WordClouds = OpenGame(Of WordClouds)(7)
        Assert.Equal(7, UI(Function() g_GameId))
        Assert.True(WaitFor(Function() UI(Function() CType(GetField(aForm, "m_LargeLetter"), SpriteClass).m_bVisible)), "no letter was shown")
        Dim aLetter As String = UI(Function() CStr(GetField(aForm, "m_CorrectLetter")))
        Dim aAll As List(Of SpriteClass) = UI(Function() CType(GetField(aForm, "m_Clouds"), Collection).Cast(Of SpriteClass)().ToList())
        ' Visibility is read on the UI thread; aAll keeps the whole collection for the
        ' hidden-cloud check below.
        Dim aClouds As List(Of SpriteClass) = UI(Function() aAll.Where(Function(c) c.m_bVisible).ToList())
        Dim aRight As SpriteClass = aClouds.First(Function(c) c.m_Text.StartsWith(aLetter))
        Dim aWrong As SpriteClass = aClouds.First(Function(c) Not c.m_Text.StartsWith(aLetter))
        ' The clouds past the set number are not in play and show no word.
        For Each aCloud As SpriteClass In aAll.Except(aClouds)
            Assert.False(WordIsDrawn(aForm, aCloud), "a cloud not in play shows its word")
        Next

        Click(aForm, aWrong.m_Rect)
        ' The animation timer must stop before the state is read, so that the wrong cloud's
        ' animation has fully played.
        Assert.True(WaitFor(Function() UI(Function() Not CType(GetField(aForm, "_AnimTimer"), Timer).Enabled)), "the animation did not end")
        Assert.True(UI(Function() aWrong.m_bVisible), "a wrong cloud was cleared")
        Assert.True(WordIsDrawn(aForm, aWrong), "a wrong cloud lost its word")
        ' A click on another cloud while the right one's animation plays leaves it to be cleared.
        Click(aForm, aRight.m_Rect)
        ' This click comes while the right cloud's animation is still running.
        Click(aForm, aWrong.m_Rect)
        Assert.True(WaitFor(Function() UI(Function() Not aRight.m_bVisible)), "the right cloud was not cleared")
        Assert.False(WordIsDrawn(aForm, aRight), "a cleared cloud's word stays on the screen")
        CloseGame(aForm)

        ' Demo: a second click on the tile in the same run shows the DEMO box and opens nothing, so
        ' g_GameId, cleared here, is not set again.
        Dim aDemos As Integer = DemoCount()
        UI(Sub() g_GameId = 0)
        Dim aTile As SpriteClass = CType(GetField(Menu(), "m_MenuColl"), Collection)(7)
        ' Posted because the DEMO message box is modal. TestSupport's watcher closes it and
        ' records its text.
        Post(Sub() Click(Menu(), aTile.GetMiddleX, aTile.GetMiddleY))
        Assert.True(WaitFor(Function() DemoCount() > aDemos), "no DEMO message")
        ' A one-second wait that must fail: g_GameId has to stay 0 for the whole second.
        Assert.False(WaitFor(Function() UI(Function() g_GameId) <> 0, 1), "the game opened again")
    End Sub

    ''' <summary>Whether aCloud's word changes the painted form: painted with and without its text.</summary>
    Private Function WordIsDrawn(ByVal aForm As WordClouds, ByVal aCloud As SpriteClass) As Boolean
        Return UI(Function()
                      ' The text flag is saved here and restored after both shots, so the check
                      ' leaves the cloud as it was found.
                      Dim aWasVisible As Boolean = aCloud.m_bTextVisible
                      Dim aShots As New List(Of Bitmap)
                      For Each aTextVisible As Boolean In {True, False}
                          aCloud.m_bTextVisible = aTextVisible
                          aShots.Add(New Bitmap(aForm.ClientSize.Width, aForm.ClientSize.Height))
                          Using g As Graphics = Graphics.FromImage(aShots.Last)
                              ' The form's paint handler is called directly by name, drawing into
                              ' the bitmap instead of the screen.
                              CallMethod(aForm, "WordClouds_Paint", aForm, New PaintEventArgs(g, aForm.ClientRectangle))
                          End Using
                      Next
                      aCloud.m_bTextVisible = aWasVisible
                      ' Clipped to the client area so GetPixel stays inside the bitmaps. An empty
                      ' intersection checks no pixels and gives False.
                      Dim r As Rectangle = Rectangle.Intersect(Rectangle.Round(aCloud.m_TextRect), aForm.ClientRectangle)
                      For x As Integer = r.Left To r.Right - 1
                          For y As Integer = r.Top To r.Bottom - 1
                              ' One differing pixel is enough to show that the text is drawn.
                              If aShots(0).GetPixel(x, y) <> aShots(1).GetPixel(x, y) Then Return True
                          Next
                      Next
                      Return False
                  End Function)
    End Function

    Private Function DemoCount() As Integer
        SyncLock Messages
            ' Only messages whose text is exactly this string are counted.
            Return Messages.Where(Function(m) m = "DEMO - DEMO - DEMO").Count()
        End SyncLock
    End Function

End Class
