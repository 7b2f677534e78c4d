''' <summary>
''' A matching game: four letters sit in the corners of a frame cut into four quadrants, and items,
''' either pictures of words or letters in the other case, appear one by one at the centre to be
''' dragged to the quadrant of their first letter. Load fills the word list, LoadGfx loads the
''' sprites, SetupForm lays out quadrants and letter boxes from the client size, and NewGame builds
''' a round from four letters with distinct initials. A click grabs the shown item into m_GrabSprite
''' and a second click on a quadrant drops it; a match opens a flower and restarts ShowTimer for the
''' next item. When no hidden item is left, ShowTimer picks a reward, RewardTimer animates it, and
''' NewGameTimer starts the next round once the end music's interval has passed.
''' </summary>
Public Class FirstLetter
    ''' <summary>
    ''' Re-entry guard for MouseClick; it is set on entry and cleared at the end of the handler or
    ''' by NewGame, which the early returns after starting a round rely on.
    ''' </summary>
    Private m_bInClickEvent As Boolean = False

    Dim m_StopBtn As SpriteClass = New SpriteClass
    Dim m_NextBtn As SpriteClass = New SpriteClass
    Dim m_BgImage As SpriteClass = New SpriteClass
    Dim m_Frame As SpriteClass = New SpriteClass
    Dim m_Center As SpriteClass = New SpriteClass
    Dim m_LetterCenter As SpriteClass = New SpriteClass
    Dim m_SmileReward As SpriteClass = New SpriteClass
    Dim m_RoseReward As SpriteClass = New SpriteClass
    Dim m_HappyReward As SpriteClass = New SpriteClass
    ''' <summary>
    ''' The item picked up by the first click; Nothing means no item is held, and MouseMove drags it
    ''' while it is set.
    ''' </summary>
    Dim m_GrabSprite As SpriteClass = Nothing
    ''' <summary>
    ''' Reward chosen in ShowTimer_Tick and stepped frame by frame in RewardTimer_Tick.
    ''' </summary>
    Dim m_Reward As SpriteClass = Nothing
    Dim m_LinePen As Pen = New Pen(Color.Black, 3.0F)
    Dim m_WordList As WordList = New WordList
    ''' <summary>
    ''' Four quadrant sprites in 1-based Collection order, top left, top right, bottom left, bottom
    ''' right, with IDs "1" to "4".
    ''' </summary>
    Dim m_DropPos As Collection = New Collection
    ''' <summary>
    ''' Corner letter sprites, in the same order as the letter boxes in m_LetterPos.
    ''' </summary>
    Dim m_Letters As Collection = New Collection
    ''' <summary>
    ''' Items to sort; each m_ID is its letter's quadrant number, and the shuffled order is the
    ''' order they are shown in.
    ''' </summary>
    Dim m_Images As Collection = New Collection
    ''' <summary>
    ''' Four flower sprites of three frames each; one step opens per correct drop.
    ''' </summary>
    Dim m_Flowers As Collection = New Collection
    ''' <summary>
    ''' Four letter boxes, indexes 0 to 3, one per quadrant.
    ''' </summary>
    Dim m_LetterPos(3) As Rectangle
    Dim m_FrameRect As Rectangle

    ''' <summary>
    ''' Paint draws the items' captions only when this is True.
    ''' </summary>
    Dim m_ShowText As Boolean = False
    Dim m_Contacts As Contacts = New Contacts
    Dim m_EndMusic As MMedia = New MMedia

    '=================================================================================================
    ' Load form
    '=================================================================================================
    Private Sub FirstLetter_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The form closes before any graphics load if the word list cannot be set up.
        If Not SetupWordList(g_GameId, m_WordList) Then
            Close()
            Return
        End If
        SetLetterPath(g_Profile.m_UseCaps(g_GameId))
        ' SetupForm sizes and places the sprites loaded here, and NewGame reads the quadrants and
        ' letter boxes SetupForm builds, so this order is needed.
        LoadGfx()
        SetupForm()
        NewGame()
        g_HelpTxt.ShowHelpText(g_GameId, Me)
        Refresh()
    End Sub

    '=================================================================================================
    ' Load gfx
    '=================================================================================================
    Private Sub LoadGfx()
        Dim i, t As Integer
        Dim tmp As SpriteClass
        Dim flowers() As String

        m_BgImage.m_ID = 0
        LoadRndBackground(Me, m_BgImage, Me.ClientRectangle)
        ' Each button gets two frames; MouseMove shows frame 1 normally and frame 2 on hover.
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me, 0)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next0.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next1.png", Me, 0)
        m_Center.Load(AppPath() & "\gfx\firstletter\center.png", Me, 0)
        m_LetterCenter.Load(AppPath() & "\gfx\firstletter\center.png", Me, 0)
        ' Each reward gets six frames in order 1 to 6, which RewardTimer steps through.
        For i = 1 To 6
            m_SmileReward.Load(AppPath() & "\gfx\firstletter\smile" & i.ToString() & ".png", Me, 0)
            m_RoseReward.Load(AppPath() & "\gfx\firstletter\rose" & i.ToString() & ".png", Me, 0)
            m_HappyReward.Load(AppPath() & "\gfx\firstletter\happy" & i.ToString() & ".png", Me, 0)
        Next
        ' RewardTimer plays this speech when the reward reaches frame 3.
        m_SmileReward.m_Speech = AppPath() & "\sfx\beesmile.wav"
        m_RoseReward.m_Speech = AppPath() & "\sfx\beerose.wav"
        m_HappyReward.m_Speech = AppPath() & "\sfx\beehappy.wav"

        ' Four flower names; each flower sprite loads frames 0 to 2, its closed state first.
        ReDim flowers(3)
        flowers(0) = "a"
        flowers(1) = "b"
        flowers(2) = "c"
        flowers(3) = "d"
        For i = 0 To UBound(flowers)
            tmp = New SpriteClass
            For t = 0 To 2
                tmp.Load(AppPath() & "\gfx\firstletter\flower" & flowers(i) & t.ToString() & ".png", Me, 0)
            Next
            m_Flowers.Add(tmp)
        Next
    End Sub

    '=================================================================================================
    ' Place buttons, frame, quadrants, letter boxes, centre and rewards
    '=================================================================================================
    Private Sub SetupForm()
        Dim i As Integer
        Dim drop As SpriteClass
        Dim q As Rectangle
        Dim w As Integer
        Dim h As Integer

        ' Both buttons are 7% of the client height, 10 pixels in from the top, Stop at the left
        ' and Next flush right.
        m_StopBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_StopBtn.SetPos(10, 10)
        m_NextBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_NextBtn.SetPos(Me.ClientRectangle.Width - m_NextBtn.m_Rect.Width - 10, 10)

        ' The frame is 70% of each side, centred, so its cross lies on the client centre and the
        ' bottom 15% is left for the flowers.
        m_FrameRect.Width = Me.ClientRectangle.Width * 0.7
        m_FrameRect.Height = Me.ClientRectangle.Height * 0.7
        ' Example: a 1000 x 800 client gives a 700 x 560 frame at (150, 120), whose bottom edge is
        ' at 680.
        m_FrameRect.X = Me.ClientRectangle.Width / 2 - m_FrameRect.Width / 2
        m_FrameRect.Y = Me.ClientRectangle.Height / 2 - m_FrameRect.Height / 2

        ' Quadrants in the order top left, top right, bottom left, bottom right; the ID is the
        ' corner letter's 1-based number.
        w = m_FrameRect.Width / 2
        ' Half the frame; for the example above each quadrant is 350 x 280.
        h = m_FrameRect.Height / 2
        For i = 0 To 3
            ' i Mod 2 picks the column and i \ 2 the row, so i = 3 gives the quadrant at (X + 350,
            ' Y + 280).
            q = New Rectangle(m_FrameRect.X + (i Mod 2) * w, m_FrameRect.Y + (i \ 2) * h, w, h)
            drop = New SpriteClass
            drop.m_Rect = q
            ' MouseClick matches this ID against the held item's m_ID to judge a drop.
            drop.m_ID = (i + 1).ToString()
            drop.m_bVisible = True
            m_DropPos.Add(drop)

            ' The letter box is 22% of the quadrant, 2% in from its outer corner, so it stays out
            ' of the middle half where the items land.
            m_LetterPos(i).Width = w * 0.22
            m_LetterPos(i).Height = h * 0.22
            ' Even i are the left column, so the box hugs the left edge; odd i hug the right edge.
            If i Mod 2 = 0 Then
                m_LetterPos(i).X = q.X + w * 0.02
            Else
                m_LetterPos(i).X = q.Right - w * 0.02 - m_LetterPos(i).Width
            End If
            ' i below 2 is the top row, so the box hugs the top edge; otherwise the bottom edge.
            If i < 2 Then
                m_LetterPos(i).Y = q.Y + h * 0.02
            Else
                m_LetterPos(i).Y = q.Bottom - h * 0.02 - m_LetterPos(i).Height
            End If
        Next
        ' Gives the shared box image its size; Paint draws this one sprite at each of the four
        ' boxes.
        m_LetterCenter.SetRect(m_LetterPos(0))

        ' Items appear at the client centre at most half a quadrant in size.
        m_Center.SetHeight(h / 2, True)
        m_Center.CenterRect(Me.ClientRectangle)

        m_SmileReward.SetHeight(Me.ClientRectangle.Height * 0.5, True)
        m_SmileReward.CenterRect(Me.ClientRectangle)
        m_RoseReward.SetHeight(Me.ClientRectangle.Height * 0.5, True)
        m_RoseReward.CenterRect(Me.ClientRectangle)
        m_HappyReward.SetHeight(Me.ClientRectangle.Height * 0.5, True)
        m_HappyReward.CenterRect(Me.ClientRectangle)

        ' Runs last because the flower strip starts at m_FrameRect.Bottom.
        SetupFlowers()
    End Sub

    '=================================================================================================
    ' Form is disposed, clean up
    '=================================================================================================
    Private Sub FirstLetter_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ' Timers are stopped first so no tick runs against sprites that are being cleaned up.
        StopTimers()

        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_BgImage.CleanUp()
        m_Frame.CleanUp()
        m_Center.CleanUp()
        m_LetterCenter.CleanUp()
        m_SmileReward.CleanUp()
        m_RoseReward.CleanUp()
        m_HappyReward.CleanUp()
        m_LinePen.Dispose()
        CleanUpSpriteColl(m_DropPos)
        CleanUpSpriteColl(m_Letters)
        CleanUpSpriteColl(m_Images)
        CleanUpSpriteColl(m_Flowers)
        m_Contacts.CleanUp()
        m_EndMusic.CloseMedia()
    End Sub

    '=================================================================================================
    ' Stop all game timers
    '=================================================================================================
    Private Sub StopTimers()
        NewGameTimer.Stop()
        ShowTimer.Stop()
        RewardTimer.Stop()
    End Sub

    '=================================================================================================
    ' Calculate random positions for flowers
    '=================================================================================================
    Private Sub SetupFlowers()
        Dim i As Integer
        Dim tmpRect As Rectangle
        Dim Flowers As Collection
        Dim h As Single
        Dim rnd As Random
        Dim w As Single
        Dim t As Integer
        Dim tmpR As Rectangle
        Dim tmp As SpriteClass

        ' Height of the strip below the frame, and a tenth of the client width per slot.
        h = (Me.ClientRectangle.Height - m_FrameRect.Bottom)
        w = (Me.ClientRectangle.Width / 10)
        Flowers = New Collection
        ' Ten slot rectangles along the bottom strip, slot t starting at t * w.
        For t = 1 To 10
            tmpR = New Rectangle(t * w, m_FrameRect.Bottom, w, h)
            Flowers.Add(tmpR)
        Next
        ' Seeded from the current millisecond, so placement changes between calls.
        rnd = New Random(Date.Now.Millisecond)
        For Each tmp In m_Flowers
            ' Frame 1 is the closed flower, so every flower starts closed in its new slot.
            tmp.SetFrame(1, True)
            ' Random.Next excludes its upper bound, so this picks from 1 to Count - 1; removing
            ' the slot afterwards keeps two flowers out of one slot.
            i = rnd.Next(1, Flowers.Count)
            tmpRect = Flowers(i)
            tmp.PlaceInRect(tmpRect, 0, True)
            Flowers.Remove(i)
        Next
    End Sub

    '=================================================================================================
    ' Start a new game
    '=================================================================================================
    Private Sub NewGame()
        Dim letters As Collection

        ' Stops any pending show, reward or new-round tick so it cannot fire into the round being
        ' built.
        StopTimers()
        ' An image may still be held, and a reward on screen, when Page Down or the Next button
        ' starts a round early.
        m_GrabSprite = Nothing
        m_SmileReward.m_bVisible = False
        m_RoseReward.m_bVisible = False
        m_HappyReward.m_bVisible = False
        ' Each round gets a new random frame image in the same rectangle.
        LoadRndFrame(Me, m_Frame, m_FrameRect)
        letters = New Collection
        ' Asks for four letters each with a word of distinct initial; on failure the form shows a
        ' message and closes.
        If Not m_WordList.GetUniqueWordListLetters(4, letters, True) Then
            MsgBox("Not enought words in wordlist starting with unique letter. Aborting.", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, g_Title)
            Close()
            Return
        End If
        ' Letters go to boxes 0 to 3 in the order returned, which fixes each letter's quadrant.
        LoadCornerLetters(letters, g_Profile.m_UseCaps(g_GameId))
        ' The setting picks sorting letters of the other case instead of word pictures.
        If g_Profile.m_GameSettingB(g_GameId) Then
            LoadSortLetters(letters, g_Profile.m_UseCaps(g_GameId))
        Else
            LoadImages(letters)
        End If
        ' Flowers carry over between rounds and are reset, with a new background, only once all
        ' four are fully open.
        If IsAllFlowersOpen() Then
            SetupFlowers()
            LoadRndBackground(Me, m_BgImage, Me.ClientRectangle)
        End If
        AddContacts()
        m_StopBtn.m_bVisible = g_Profile.m_StopGamesBtn
        m_NextBtn.m_bVisible = g_Profile.m_StopGamesBtn
        m_bInClickEvent = False
        ' The first tick shows the first item; later ticks follow correct drops.
        ShowTimer.Start()
        Refresh()
        If IsDemoPlayed(g_GameId, 2) Then
            Close()
        End If
    End Sub

    '=================================================================================================
    ' Setup contacts
    '=================================================================================================
    Private Sub AddContacts()
        ' Resets the points to the centre and, when shown, the Stop button, which also drops the
        ' quadrants added while an item was held.
        m_Contacts.ClearPoints()
        m_Contacts.AddRect(m_Center.m_Rect, 0)
        If g_Profile.m_StopGamesBtn Then
            m_Contacts.AddRect(m_StopBtn.m_Rect, 0)
        End If
        If g_Profile.m_OneContact Then
            m_Contacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME, False)
        End If
        ' Contacts work when either one- or two-contact mode is set in the profile.
        m_Contacts.m_bActive = g_Profile.m_OneContact Or g_Profile.m_TwoContacts
    End Sub

    '=================================================================================================
    ' Load corner letters
    '=================================================================================================
    Private Sub LoadCornerLetters(ByRef aLetterColl As Collection, ByVal aUseCaps As Boolean)
        Dim i As Integer = 0
        Dim letter As String
        Dim sprite As SpriteClass
        Dim r As Rectangle
        Dim t As Single
        Dim b As Single
        Dim h As Single
        Dim scale As Single

        SetLetterPath(aUseCaps)
        CleanUpSpriteColl(m_Letters)
        ' i indexes the letter box, so at most four letters fit; NewGame asks for exactly four.
        For Each letter In aLetterColl
            sprite = New SpriteClass
            r = m_LetterPos(i)
            sprite = LoadLetterImage(Me, letter, True, False)
            sprite.PlaceInRect(r, 0, True)
            ' Ratio of displayed height to the image's original height, used to scale pixel rows.
            scale = sprite.m_Rect.Height / sprite.m_OrigH
            ' t and b are the first and last inked rows scaled to screen, and h is the ink height.
            t = sprite.GetPixelTop * scale
            b = sprite.GetPixelBottom * scale
            h = b - t
            ' Centres the ink, not the image, in the box. Example: box Y 100, height 60, scale
            ' 0.5, ink rows 20 to 100 give t 10, b 50, h 40, so Y = 100 + 30 - 10 - 20 = 100 and
            ' the ink spans 110 to 150, centred on 130.
            sprite.m_Rect.Y = r.Y + r.Height / 2 - t - h / 2
            m_Letters.Add(sprite)
            i += 1
        Next
    End Sub

    '=================================================================================================
    ' Load normal images
    '=================================================================================================
    Private Sub LoadImages(ByRef aLetterColl As Collection)
        Dim sprite, tmp As SpriteClass
        Dim i As Integer
        Dim r As Rectangle
        Dim p As SpriteClass
        Dim list As Collection

        CleanUpSpriteColl(m_Images)
        ' Shuffling first means a different matching word can be picked for a letter each round.
        m_WordList.ShuffleList()
        list = m_WordList.GetList()
        i = 1
        ' i is the letter's quadrant number, 1 to 4, and advances even when no word matches,
        ' keeping letters and quadrants aligned.
        For Each sprite In m_Letters
            For Each wd As WordDataClass In list
                ' Takes the first word in the shuffled list whose first character equals the
                ' letter's text, then leaves the inner loop.
                If wd.word.Substring(0, 1) = sprite.m_Text Then
                    ' Letter speech is set only when the speech setting equals 1.
                    If g_Profile.m_SoundSpeech(g_GameId) = 1 Then
                        sprite.m_Speech = m_LetterSpeechPath & wd.letterSound(0)
                    End If
                    tmp = New SpriteClass
                    p = m_DropPos(i)
                    ' Shrinks the quadrant to its centre half. Example: 350 x 280 becomes 175 x
                    ' 140, offset by 87 and 70.
                    r = Rectangle.Round(p.m_Rect)
                    r.X += r.Width / 4
                    r.Y += r.Height / 4
                    r.Width /= 2
                    r.Height /= 2
                    tmp.Load(m_ImagePath & wd.imageStr, Me, 0)
                    tmp.m_Speech = m_SpeechPath & wd.sound
                    tmp.m_bActive = True
                    tmp.m_bVisible = False
                    tmp.PlaceInRect(r, 0, True)
                    tmp.SetDrawText(wd.word, Me)
                    ' Integer ID matching the quadrant's "1" to "4".
                    tmp.m_ID = i
                    m_Images.Add(tmp)
                    Exit For
                End If
            Next
            i += 1
        Next
        ' Shuffles so the items appear in a random order, not corner order.
        ShuffleCollection(m_Images)
    End Sub

    '=================================================================================================
    ' Load sort letters 
    '=================================================================================================
    Private Sub LoadSortLetters(ByRef aLetterColl As Collection, ByVal aUseCaps As Boolean)
        Dim i As Integer = 1
        Dim letter As String
        Dim sprite As SpriteClass
        Dim r As Rectangle
        Dim p As SpriteClass

        ' Items load in the opposite case to the corner letters, so a capital is matched to its
        ' small letter or the other way round.
        SetLetterPath(Not aUseCaps)
        CleanUpSpriteColl(m_Images)
        For Each letter In aLetterColl
            sprite = New SpriteClass
            p = m_DropPos.Item(i)
            r = Rectangle.Round(p.m_Rect)
            r.X += r.Width / 4
            r.Y += r.Height / 4
            r.Width /= 2
            r.Height /= 2
            sprite = LoadLetterImage(Me, letter, False, True)
            sprite.m_bActive = True
            sprite.m_bVisible = False
            sprite.PlaceInRect(r, 0, True)
            ' i follows the letter order that LoadCornerLetters used, so each item's ID is its own
            ' letter's quadrant.
            sprite.m_ID = i
            m_Images.Add(sprite)
            i += 1
        Next
        ShuffleCollection(m_Images)
    End Sub

    '=================================================================================================
    ' Show next image
    '=================================================================================================
    Private Function NextImage() As Boolean
        Dim sprite As SpriteClass

        ' Shows the first still-hidden item in shuffled order at the client centre; returns False
        ' once every item has been shown.
        For Each sprite In m_Images
            If Not sprite.m_bVisible Then
                sprite.m_Rect.X = (Me.ClientRectangle.Width / 2) - (sprite.m_Rect.Width / 2)
                sprite.m_Rect.Y = (Me.ClientRectangle.Height / 2) - (sprite.m_Rect.Height / 2)
                sprite.FitDrawText(sprite.m_Text, Me)
                sprite.m_bVisible = True
                ' Draws the item before any word sound or speech starts.
                Refresh()
                If g_Profile.m_WordSound(g_GameId) Then
                    PlayWordSound(g_GameId)
                End If
                If g_Profile.m_WordSpeech(g_GameId) Then
                    sprite.PlaySpeech(False)
                End If
                Return True
            End If
        Next
        Return False
    End Function

    '=================================================================================================
    ' Check if all flowers are opened
    '=================================================================================================
    Private Function IsAllFlowersOpen() As Boolean
        Dim sprite As SpriteClass

        ' True once each flower is on its last frame; an empty collection also gives True.
        For Each sprite In m_Flowers
            If Not sprite.IsLastFrame() Then
                Return False
            End If
        Next
        Return True
    End Function

    '=================================================================================================
    ' Escape -> close
    ' Page down -> new game
    ' Space -> next contact point
    ' Enter -> click on contact point
    '=================================================================================================
    Private Sub FirstLetter_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Close()
            ' Keys.Next is Page Down; end music is stopped because a round may start while it is
            ' playing.
            Case Keys.Next
                m_EndMusic.StopMedia()
                NewGame()
            Case Keys.Space
                m_Contacts.NextPoint()
            Case Keys.Enter
                m_Contacts.ClickOnPoint()
        End Select
    End Sub

    '=================================================================================================
    ' Mouse click
    '=================================================================================================
    Private Sub FirstLetter_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Dim sprite, spr As SpriteClass
        Dim s As String

        ' Stop is checked before the re-entry guard, so it closes the form even while a click is
        ' being handled.
        If m_StopBtn.IsUnder(e.X, e.Y, False) Then
            Close()
            Return
        End If

        If m_bInClickEvent Then Return
        m_bInClickEvent = True
        ' While the end music plays before a new round, any click skips straight to that round.
        If NewGameTimer.Enabled Then
            m_EndMusic.StopMedia()
            NewGame()
            Return
        End If
        If m_NextBtn.IsUnder(e.X, e.Y, False) Then
            NewGame()
            Return
        End If

        ' Test letters
        For Each sprite In m_Letters
            If sprite.IsUnder(e.X, e.Y, False) Then
                sprite.PlaySpeech(False)
            End If
        Next
        ' Two-click drag: the first click grabs an item, the next click on a quadrant drops it.
        If m_GrabSprite Is Nothing Then
            For Each sprite In m_Images
                ' Placed items are made inactive, so only the item still to be sorted can be
                ' grabbed.
                If sprite.IsUnder(e.X, e.Y, False) And sprite.m_bActive Then
                    m_GrabSprite = sprite
                    ' While an item is held, the quadrants become contact points as well.
                    m_Contacts.AddSpriteRectColl(m_DropPos, False)
                    Exit For
                End If
            Next
        Else
            ' A click outside every quadrant changes nothing and the item stays held.
            For Each sprite In m_DropPos
                If sprite.IsUnder(e.X, e.Y, False) Then
                    If m_GrabSprite.m_ID = sprite.m_ID And m_GrabSprite.m_bActive Then
                        s = "sfx\correct.wav"
                        PlaySound.PlaySoundAPI(s, 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
                        m_GrabSprite.m_bActive = False
                        ' A correct item snaps to the full quadrant rectangle and loses its
                        ' background and border.
                        m_GrabSprite.PlaceInRect(sprite.m_Rect, 0, False)
                        m_GrabSprite.m_bUseBgColor = False
                        m_GrabSprite.m_bUseBorder = False
                        ' Advances only the first flower whose NextFrame reports a step, so
                        ' flowers open one after another.
                        For Each spr In m_Flowers
                            If spr.NextFrame(False, True) Then
                                Exit For
                            End If
                        Next
                        ' Schedules the next item; a wrong drop does not, so the same item must be
                        ' tried again.
                        ShowTimer.Start()
                    Else
                        ' A wrong drop sends the item back to the client centre.
                        m_GrabSprite.m_Rect.X = (Me.ClientRectangle.Width / 2) - (m_GrabSprite.m_Rect.Width / 2)
                        m_GrabSprite.m_Rect.Y = (Me.ClientRectangle.Height / 2) - (m_GrabSprite.m_Rect.Height / 2)
                        s = "sfx\wrong.wav"
                        PlaySound.PlaySoundAPI(s, 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
                    End If
                    AddContacts()
                    m_GrabSprite = Nothing
                    Refresh()
                    Exit For
                End If
            Next
        End If
        m_bInClickEvent = False
    End Sub

    '=================================================================================================
    ' Mouse move
    '=================================================================================================
    Private Sub FirstLetter_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim sprite As SpriteClass

        ' Cursor and button frames reset on each move and are raised only while something
        ' clickable is under the mouse.
        Cursor = Cursors.Default
        m_StopBtn.SetFrame(1, True)
        m_NextBtn.SetFrame(1, True)
        If m_StopBtn.IsUnder(e.X, e.Y, False) Then
            m_StopBtn.SetFrame(2, True)
            Cursor = Cursors.Hand
        End If
        If m_NextBtn.IsUnder(e.X, e.Y, False) Then
            m_NextBtn.SetFrame(2, True)
            Cursor = Cursors.Hand
        End If

        For Each sprite In m_Letters
            If sprite.IsUnder(e.X, e.Y, False) Then
                Cursor = Cursors.Hand
            End If
        Next

        For Each sprite In m_Images
            If sprite.IsUnder(e.X, e.Y, False) Then
                Cursor = Cursors.Hand
            End If
        Next
        If Not m_GrabSprite Is Nothing Then
            ' The held item follows the mouse, centred on it.
            m_GrabSprite.SetPos(e.X - m_GrabSprite.m_Rect.Width / 2, e.Y - m_GrabSprite.m_Rect.Height / 2)
            m_GrabSprite.Invalidate()
        End If

        ' The extra cursor sprite shows only when the profile asks for it and the pointer is over
        ' something clickable.
        If g_Profile.m_ExtraCursor And (Cursor = Cursors.Hand) Then
            g_Cursor.SetPos(e.X - g_Cursor.m_Rect.Width / 2, e.Y - g_Cursor.m_Rect.Height / 2)
            g_Cursor.m_bVisible = True
        Else
            g_Cursor.m_bVisible = False
        End If
    End Sub

    '=================================================================================================
    ' Paint background and pieces
    '=================================================================================================
    Private Sub FirstLetter_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim l As SpriteClass
        Dim i As SpriteClass
        Dim f As SpriteClass
        Dim r As RectangleF
        Dim midx As Integer
        Dim midy As Integer

        ' Drawn back to front: background, frame, inner board, cross lines, letter boxes, letters,
        ' centre, items, rewards, flowers, buttons, cursor and help text.
        m_BgImage.Draw(e.Graphics, False)
        m_Frame.Draw(e.Graphics, False)

        ' Draw internal frame
        e.Graphics.FillRectangle(Brushes.White, m_Frame.m_Rect.X + 5, m_Frame.m_Rect.Y + 5, _
                                 m_Frame.m_Rect.Width - 10, m_Frame.m_Rect.Height - 10)
        e.Graphics.DrawRectangle(Pens.Black, m_Frame.m_Rect.X + 5, m_Frame.m_Rect.Y + 5, _
                                 m_Frame.m_Rect.Width - 10, m_Frame.m_Rect.Height - 10)

        ' Draw pivot lines
        midx = m_Frame.m_Rect.X + m_Frame.m_Rect.Width / 2
        ' The cross lines meet at the frame's centre, which is the corner shared by the four
        ' quadrants.
        midy = m_Frame.m_Rect.Y + m_Frame.m_Rect.Height / 2
        e.Graphics.DrawLine(m_LinePen, midx, m_Frame.m_Rect.Y + 5, midx, m_Frame.m_Rect.Y + m_Frame.m_Rect.Height - 5)
        e.Graphics.DrawLine(m_LinePen, m_Frame.m_Rect.X + 5, midy, m_Frame.m_Rect.X + m_Frame.m_Rect.Width - 5, midy)

        ' Draw letter centers
        For Each r In m_LetterPos
            m_LetterCenter.DrawAt(e.Graphics, r)
        Next
        For Each l In m_Letters
            l.Draw(e.Graphics, False)
        Next

        ' Draw drop center
        m_Center.Draw(e.Graphics, False)

        ' Draw images
        For Each i In m_Images
            i.Draw(e.Graphics, False)
            ' Captions are drawn only when m_ShowText is True.
            If m_ShowText Then
                i.DrawString(e.Graphics, False)
            End If
        Next

        ' Draw rewards
        m_SmileReward.Draw(e.Graphics, False)
        m_RoseReward.Draw(e.Graphics, False)
        m_HappyReward.Draw(e.Graphics, False)

        For Each f In m_Flowers
            f.Draw(e.Graphics, False)
        Next

        ' Draw buttons, cursors and help text
        m_StopBtn.Draw(e.Graphics, False)
        m_NextBtn.Draw(e.Graphics, False)
        If Cursor = Cursors.Hand Then
            g_Cursor.Draw(e.Graphics, False)
        End If
        g_HelpTxt.DrawString(e.Graphics)
    End Sub

    '=================================================================================================
    ' Show timer
    '=================================================================================================
    Private Sub ShowTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowTimer.Tick
        Dim rnd As Random
        Dim i As Integer

        ' One-shot: the timer is restarted only by NewGame or a correct drop.
        ShowTimer.Stop()
        If Not NextImage() Then
            rnd = New Random(Date.Now.Millisecond)
            ' Next(1, 4) gives 1, 2 or 3, choosing one of the three rewards.
            i = rnd.Next(1, 4)
            If i = 1 Then
                m_Reward = m_SmileReward
            End If
            If i = 2 Then
                m_Reward = m_RoseReward
            End If
            If i = 3 Then
                m_Reward = m_HappyReward
            End If
            m_Reward.m_bVisible = True
            RewardTimer.Start()
        End If
        Refresh()
    End Sub

    '=================================================================================================
    ' Show Reward
    '=================================================================================================
    Private Sub RewardTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RewardTimer.Tick
        RewardTimer.Stop()
        ' When the reward has no further frame it is hidden and the new round waits for the
        ' interval PlayRndEndMusic returns.
        If Not m_Reward.NextFrame(True, True) Then
            m_Reward.m_bVisible = False
            NewGameTimer.Interval = PlayRndEndMusic(m_EndMusic, g_GameId)
            NewGameTimer.Start()
            Return
        End If
        ' Frame 3 holds for one second while the reward's speech plays; other frames step every
        ' 250 ms.
        If m_Reward.GetFrame() = 3 Then
            RewardTimer.Interval = 1000
            m_Reward.PlaySpeech(False)
        Else
            RewardTimer.Interval = 250
        End If
        RewardTimer.Start()
    End Sub

    '=================================================================================================
    ' New game
    '=================================================================================================
    Private Sub NewGameTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
        ' One-shot, so each wait starts exactly one new round.
        NewGameTimer.Stop()
        NewGame()
    End Sub
End Class
