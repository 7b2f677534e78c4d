' A picture-and-spelling game on a form: each round shows a word's picture with its letters hidden
' behind placeholders, above a 5x2 grid of shuffled letter tiles that holds the word's letters
' plus random fillers. A train drives in from the left toward an obstacle. Each correct tile,
' clicked in spelling order, reveals the next letter and pushes the obstacle further right; a
' wrong tile only plays a sound. If the train reaches the obstacle first it wrecks and a new round
' follows. If the word is completed, DoneTimer runs a staged ending in which leftover tiles ride
' the wagons off screen. All motion is timer-driven, so NewGame calls StopTimers, which also
' resets m_DoneEvent, before it sets up the next round.
Option Explicit On 

Public Class ImageTrain
    Inherits Form
    Private m_BgImage As New SpriteClass
    ''' <summary>
    ''' Two frames are loaded in LoadGfx. MouseMove shows frame 2 while the pointer is over the
    ''' button and frame 1 otherwise.
    ''' </summary>
    Private m_StopBtn As New SpriteClass
    ''' <summary>
    ''' Same two-frame hover scheme as m_StopBtn, kept at the top right corner.
    ''' </summary>
    Private m_NextBtn As New SpriteClass
    Private m_Image As New SpriteClass
    ''' <summary>
    ''' Four frames cycled by TrainFrameTimer. NewGame and the ending stages set m_XMov, and
    ''' TrainMoveTimer calls Update on each tick.
    ''' </summary>
    Private m_Train As New SpriteClass
    ''' <summary>
    ''' Frame 1 is shown at the moment of collision, and WreckTimer switches it to frame 2.
    ''' </summary>
    Private m_TrainWreck As New SpriteClass
    ''' <summary>
    ''' Drawn in place of every word letter not yet revealed.
    ''' </summary>
    Private m_NoneLetter As New SpriteClass
    ''' <summary>
    ''' Starts at ClientWidth / letter count, and each correct letter moves it ClientWidth / (count
    ''' + 1) further right.
    ''' </summary>
    Private m_Obstacle As New SpriteClass
    Private m_WordList As New WordList
    ''' <summary>
    ''' The word's letter sprites in spelling order. They are revealed one at a time, indexed by
    ''' m_LetterIndex.
    ''' </summary>
    Private m_Letters As New Collection
    ''' <summary>
    ''' The shuffled clickable tiles. At the end, up to m_NumWagons of the still visible ones become
    ''' wagon passengers.
    ''' </summary>
    Private m_AllLetters As New Collection
    ''' <summary>
    ''' Ten Rectangles built by SetupForm in row-major order, five per row. LoadLetterTable places
    ''' tile n into rectangle n.
    ''' </summary>
    Private m_AllLettersPos As New Collection
    ''' <summary>
    ''' Tiles currently carried by the train, filled in DoneTimer stage 2 and capped at m_NumWagons.
    ''' </summary>
    Private m_WagonLetters As New Collection
    ''' <summary>
    ''' Only its Y and Height are read: they give the top and height of the picture-and-word row.
    ''' </summary>
    Private m_ImagePosRect As New Rectangle
    ''' <summary>
    ''' The full-width band the train runs in. TrainMoveTimer invalidates just this band when the
    ''' extra cursor is off.
    ''' </summary>
    Private m_TrainRegion As Region
    ''' <summary>
    ''' Re-entrancy guard so a nested paint request during OnPaint returns immediately.
    ''' </summary>
    Private m_IsPainting As Boolean = False
    ''' <summary>
    ''' 1-based position in m_Letters of the letter expected next, matching Collection's 1-based
    ''' Item.
    ''' </summary>
    Private m_LetterIndex As Integer = 1
    ''' <summary>
    ''' Overwritten from the profile in SetupForm. The ending doubles it.
    ''' </summary>
    Private m_TrainSpeed As Integer = 30
    ''' <summary>
    ''' Stage counter for DoneTimer; StopTimers resets it to 1.
    ''' </summary>
    Private m_DoneEvent As Integer = 1
    Private m_NumWagons As Integer = 5
    ''' <summary>
    ''' Horizontal centre of each wagon as a percentage of the train width. With a train 400 px wide
    ''' at X, wagon 1 is centred at X + 7.9 / 100 * 400 = X + 31.6.
    ''' </summary>
    Private m_WagonMX() As Single = New Single() {7.9, 24.7, 39.8, 55.7, 71.3}
    Private m_Contacts As New Contacts
    Private m_IntroMusic As New MMedia

    ''' <summary>
    ''' The order matters. The word list must load or the form closes. The letter path is set before
    ''' any letter images load. SetupForm sizes the sprites and must run before NewGame, which reads
    ''' those sizes.
    ''' </summary>
    Private Sub LetterTrain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not SetupWordList(g_GameId, m_WordList) Then
            Me.Close()
            Exit Sub
        End If
        Language.SetLetterPath(g_Profile.m_UseCaps(g_GameId) <> 0)
        LoadGfx()
        m_IntroMusic.OpenMedia(AppPath() & "\music\introtrain.mp3")
        SetupForm()
        NewGame()
        g_HelpTxt.ShowHelpText(g_GameId, Me)
    End Sub

    ''' <summary>
    ''' The order of Load calls on one sprite fixes its frame numbers, e.g. stop0 is frame 1 and
    ''' stop1 is frame 2.
    ''' </summary>
    Private Sub LoadGfx()
        m_BgImage.Load(AppPath() & "\gfx\imagetrain\background.png", Me, 0)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me, 0)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next0.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next1.png", Me, 0)
        Dim nr As Integer
        For nr = 1 To 4
            m_Train.Load(AppPath() & "\gfx\imagetrain\train" & nr.ToString & ".png", Me, 0)
        Next
        m_TrainWreck.Load(AppPath() & "\gfx\imagetrain\wreck1.png", Me, 0)
        m_TrainWreck.Load(AppPath() & "\gfx\imagetrain\wreck2.png", Me, 0)
        m_NoneLetter.Load(AppPath() & "\gfx\letters\none.png", Me, 0)
        m_Obstacle.Load(AppPath() & "\gfx\imagetrain\obstacle.png", Me, 0)

    End Sub

    ''' <summary>
    ''' Timers are stopped first so no tick runs against sprites being cleaned up. PlaySound with a
    ''' null name stops any sound still playing, including the looping train sound.
    ''' </summary>
    Private Sub LetterTrain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        StopTimers()
        m_BgImage.CleanUp()
        m_Image.CleanUp()
        m_Train.CleanUp()
        m_TrainWreck.CleanUp()
        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_NoneLetter.CleanUp()
        m_Obstacle.CleanUp()
        CleanUpSpriteColl(m_Letters)
        CleanUpSpriteColl(m_AllLetters)
        m_Contacts.CleanUp()
        m_IntroMusic.CloseMedia()
        If Not m_TrainRegion Is Nothing Then
            m_TrainRegion.Dispose()
        End If
        PlaySoundAPI(vbNullString, 0, 0)
    End Sub

    Private Sub StopTimers()
        NewGameTimer.Stop()
        TrainMoveTimer.Stop()
        TrainFrameTimer.Stop()
        WreckTimer.Stop()
        DoneTimer.Stop()
        m_DoneEvent = 1
    End Sub

    ''' <summary>
    ''' Worked example for a 1000x700 client. Buttons are 49 px high. The picture row is 140 high at
    ''' Y 35. The train is 140 high at Y 560. The obstacle is 84 high at Y 610.4. The tile grid
    ''' starts at (100, 245) with cells 160x105, so its two rows fill two thirds of the gap above
    ''' the train.
    ''' </summary>
    Private Sub SetupForm()
        Const BorderSize As Integer = 10
        Dim letterX As Single
        Dim letterX2 As Single
        Dim letterY As Single
        Dim letterW As Single
        Dim letterH As Single
        m_BgImage.SetRect(Me.ClientRectangle)
        m_StopBtn.SetHeight(CInt(Me.ClientRectangle.Height * 0.07), True)
        m_StopBtn.SetPos(BorderSize, BorderSize)
        m_NextBtn.SetHeight(CInt(Me.ClientRectangle.Height * 0.07), True)
        m_NextBtn.SetPos(CInt(Me.ClientRectangle.Width - m_NextBtn.m_Rect.Width - BorderSize), BorderSize)

        'Set image pos rect for letters
        m_ImagePosRect.Width = 10
        m_ImagePosRect.Height = CInt(Me.ClientRectangle.Height * 0.2)
        m_ImagePosRect.Y = CInt(Me.ClientRectangle.Height * 0.05)

        m_Train.SetHeight(CInt(Me.ClientRectangle.Height * 0.2), True)
        m_Train.m_Rect.Y = Me.ClientRectangle.Height - m_Train.m_Rect.Height

        m_TrainWreck.SetHeight(CInt(Me.ClientRectangle.Height * 0.2), True)
        m_TrainWreck.m_Rect.Y = m_Train.m_Rect.Y

        m_Obstacle.SetHeight(CInt(m_Train.m_Rect.Height * 0.6), True)
        m_Obstacle.m_Rect.Y = CSng(m_Train.m_Rect.Y + m_Train.m_Rect.Height * 0.36)

        'Set all letters pos in a table
        letterX = CSng(Me.ClientRectangle.Width * 0.1)
        letterY = CSng(m_ImagePosRect.Bottom + Me.ClientRectangle.Height * 0.1)
        letterW = (Me.ClientRectangle.Width - letterX * 2) / 5
        letterH = (m_Train.m_Rect.Y - letterY) / 3
        m_AllLettersPos.Clear()
        Dim pr As Rectangle
        ' After the fifth cell, X returns to the left margin and Y drops one row, giving two rows
        ' of five.
        For nr As Integer = 1 To 5 * 2
            pr = New Rectangle(CInt(letterX), CInt(letterY), CInt(letterW), CInt(letterH))
            m_AllLettersPos.Add(pr)
            letterX += letterW
            If nr = 5 Then
                letterX = CSng(Me.ClientRectangle.Width * 0.1)
                letterY += letterH
            End If
        Next

        ' Built once here from the train's final height and Y, so later size changes would not
        ' move it.
        m_TrainRegion = New Region(New Rectangle(0, CInt(m_Train.m_Rect.Y), Me.ClientRectangle.Width, CInt(m_Train.m_Rect.Height)))
        m_TrainSpeed = g_Profile.m_GameSettingA(g_GameId)
    End Sub

    Private Sub NewGame()
        Dim word As WordDataClass
        StopTimers()
        DoneTimer.Interval = 1200
        ' Starts the train 95% off the left edge so only its front is visible.
        m_Train.m_Rect.X = CSng(-m_Train.m_Rect.Width * 0.95)
        m_Train.m_XMov = m_TrainSpeed
        m_Train.ResetTimer()
        m_Train.m_bVisible = True
        ' Parks the wreck just past the right edge and hides it until a collision.
        m_TrainWreck.m_Rect.X = CSng(Me.ClientRectangle.Width + 1)
        m_TrainWreck.SetFrame(1, True)
        m_TrainWreck.m_bVisible = False

        word = m_WordList.NextWord()
        LoadWordAndLetterImage(Me, word, m_Image, m_Letters)
        m_Image.SetHeight(m_ImagePosRect.Height, True)
        m_NoneLetter.SetHeight(m_ImagePosRect.Height, True)
        ' SetupWordLetters must run before LoadLetterTable, which uses m_Letters.Count to decide
        ' how many filler tiles to load.
        SetupWordLetters()
        LoadLetterTable()
        SetLetterSpeech(word, m_Letters, g_Profile.m_SoundSpeech(g_GameId) <> 0)
        ' Runs after SetLetterSpeech so tiles can copy the speech just assigned to the word
        ' letters.
        SetSoundingLetters(m_Letters, m_AllLetters)
        m_WagonLetters.Clear()

        m_LetterIndex = 1

        ' Example: a 4-letter word on a 1000 px client puts the obstacle at 250. Correct picks
        ' move it to 450, 650, 850 and 1050.
        m_Obstacle.m_Rect.X = CSng(Me.ClientRectangle.Width / m_Letters.Count)
        AddContacts()

        m_StopBtn.m_bVisible = (g_Profile.m_StopGamesBtn <> 0)
        m_NextBtn.m_bVisible = (g_Profile.m_StopGamesBtn <> 0)

        ' When IsDemoPlayed reports true for this game, the speed is zeroed and the form is
        ' closed.
        If IsDemoPlayed(g_GameId, 2) Then
            m_TrainSpeed = 0
            Me.Close()
        End If

        TrainMoveTimer.Start()
        TrainFrameTimer.Start()
        If g_Profile.m_GameSettingB(9) <> 0 Then m_IntroMusic.PlayMedia()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' First gives every tile a generic letter sound when speech is on. It then overrides each tile
    ''' with the speech of the first word letter that matches case-insensitively, so tiles sound as
    ''' they do in the word.
    ''' </summary>
    Private Sub SetSoundingLetters(ByRef aWordLetterColl As Collection, ByRef aLetterColl As Collection)
        If g_Profile.m_SoundSpeech(g_GameId) Then
            For Each s As SpriteClass In aLetterColl
                s.m_Speech = Language.m_LetterSpeechPath & s.m_Text & "1.wav"
            Next
        End If
        For Each spr As SpriteClass In aLetterColl
            For Each s As SpriteClass In aWordLetterColl
                If UCase(spr.m_Text) = UCase(s.m_Text) Then
                    spr.m_Speech = s.m_Speech
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Discards the previous tiles, loads 10 - word length random letters, and adds a fresh sprite
    ''' for each word letter, duplicates included. It then shuffles and fills the ten grid cells.
    ''' "CAT" gives 7 random tiles plus 3 word tiles.
    ''' </summary>
    Private Sub LoadLetterTable()
        Dim s As SpriteClass
        Dim ls As SpriteClass
        Dim nr As Integer
        Dim rect As Rectangle
        CleanUpSpriteColl(m_AllLetters)
        LoadRndLetters(Me, m_AllLetters, 10 - m_Letters.Count, False)
        For Each ls In m_Letters
            s = LoadLetterImage(Me, ls.m_Text, True, False)
            m_AllLetters.Add(s)
        Next
        ShuffleCollection(m_AllLetters)
        For nr = 1 To m_AllLettersPos.Count
            rect = CType(m_AllLettersPos.Item(nr), Rectangle)
            s = CType(m_AllLetters.Item(nr), SpriteClass)
            s.PlaceInRect(rect, 0, True)
        Next
    End Sub

    ''' <summary>
    ''' The formula centres the letters on the form and puts the picture just to their left. With
    ''' width 1000, picture 140 and letters 300: x = 500 - 140 - 150 = 210, and the letters span 350
    ''' to 650.
    ''' </summary>
    Private Sub SetupWordLetters()
        Dim w As Single
        Dim x As Single
        Dim s As SpriteClass
        w = 0
        For Each s In m_Letters
            s.SetHeight(m_ImagePosRect.Height, True)
            w += s.m_Rect.Width
        Next
        x = CSng(Me.ClientRectangle.Width / 2 - m_Image.m_Rect.Width - w / 2)
        m_Image.SetPos(x, m_ImagePosRect.Y)
        x = x + m_Image.m_Rect.Width
        For Each s In m_Letters
            s.SetPos(x, m_Image.m_Rect.Y)
            ' Hidden until picked; OnPaint draws m_NoneLetter for them instead.
            s.m_bVisible = False
            x += s.m_Rect.Width
        Next
    End Sub

    ''' <summary>
    ''' Rebuilt after every correct pick so the switch-access points match the current tiles, plus
    ''' the stop button when it is shown.
    ''' </summary>
    Private Sub AddContacts()
        m_Contacts.ClearPoints()
        m_Contacts.AddSpriteRectColl(m_AllLetters, False)
        If g_Profile.m_StopGamesBtn <> 0 Then
            m_Contacts.AddRect(m_StopBtn.m_Rect, 0)
        End If

        If g_Profile.m_OneContact <> 0 Then
            m_Contacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME, False)
        End If
        ' Access scanning is active when either one-contact or two-contact mode is set in the
        ' profile.
        m_Contacts.m_bActive = ((g_Profile.m_OneContact Or g_Profile.m_TwoContacts) <> 0)
    End Sub

    Private Sub LetterTrain_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
            Case Keys.PageDown
                NewGame()
            Case Keys.Space
                m_Contacts.NextPoint()
            Case Keys.Enter
                m_Contacts.ClickOnPoint()
        End Select

    End Sub

    ''' <summary>
    ''' The checks run in priority order: stop closes the form, any click while NewGameTimer waits
    ''' skips straight to the next round, then next, then tiles.
    ''' </summary>
    Private Sub LetterTrain_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        If m_StopBtn.IsUnder(e.X, e.Y, False) Then
            Me.Close()
            Exit Sub
        End If
        If NewGameTimer.Enabled Then
            NewGame()
            Exit Sub
        End If
        If m_NextBtn.IsUnder(e.X, e.Y, False) Then
            NewGame()
            Exit Sub
        End If

        For Each s As SpriteClass In m_AllLetters
            If s.IsUnder(e.X, e.Y, False) Then
                ' Once the word is complete, tile clicks are ignored.
                If m_LetterIndex > m_Letters.Count Then Exit Sub
                Dim ls As SpriteClass
                ls = CType(m_Letters.Item(m_LetterIndex), SpriteClass)
                ' Compares case-insensitively against the letter expected at m_LetterIndex.
                If UCase(s.m_Text) = UCase(ls.m_Text) Then
                    If g_Profile.m_LetterSound(g_GameId) <> 0 Then
                        PlaySoundAPI("sfx\correct.wav", 0, SND_NODEFAULT)
                    End If
                    If g_Profile.m_LetterSpeech(g_GameId) <> 0 Then
                        s.PlaySpeech(False)
                    End If
                    s.m_bVisible = False
                    ls.m_bVisible = True
                    m_LetterIndex += 1
                    ' Uses count + 1 as the divisor, so the obstacle moves in smaller steps than
                    ' its start offset of ClientWidth / count.
                    m_Obstacle.m_Rect.X = CSng(m_Obstacle.m_Rect.X + Me.ClientRectangle.Width / (m_Letters.Count + 1))
                    AddContacts()
                    If m_LetterIndex > m_Letters.Count Then
                        'Done
                        m_Train.m_Rect.X = CSng(Me.ClientRectangle.Width / 2 - m_Train.m_Rect.Width / 2)
                        m_Train.m_XMov = 0
                        m_Obstacle.m_Rect.X = CSng(Me.ClientRectangle.Width + m_Train.m_Rect.Width * 2)
                        DoneTimer.Start()
                    End If
                    Me.Refresh()
                Else
                    PlaySoundAPI("sfx\wrong.wav", 0, SND_ASYNC Or SND_NODEFAULT)
                End If

                Exit For
            End If
        Next

        ' These checks still run after a tile click, so a point can hit the tile and the picture
        ' or train at once.
        If m_Image.IsUnder(e.X, e.Y, False) Then
            m_Image.PlaySpeech(False)
        End If
        If m_Train.IsUnder(e.X, e.Y, False) Then
            PlaySoundAPI("sfx\trainwhistle.wav", 0, SND_ASYNC Or SND_NODEFAULT)
        End If

    End Sub

    Private Sub LetterTrain_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Me.Cursor = Cursors.Default
        m_StopBtn.SetFrame(1, True)
        m_NextBtn.SetFrame(1, True)

        If m_StopBtn.IsUnder(e.X, e.Y, False) Then
            m_StopBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
            ' Returning here skips the extra-cursor update below, so g_Cursor keeps its previous
            ' state.
            Exit Sub
        End If
        If m_NextBtn.IsUnder(e.X, e.Y, False) Then
            m_NextBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If
        For Each s As SpriteClass In m_AllLetters
            If s.IsUnder(e.X, e.Y, False) Then
                Me.Cursor = Cursors.Hand
                Exit For
            End If
        Next
        If m_Image.IsUnder(e.X, e.Y, False) Then
            Me.Cursor = Cursors.Hand
        End If
        If m_Train.IsUnder(e.X, e.Y, False) Then
            Me.Cursor = Cursors.Hand
        End If
        ' CInt(True) is -1 (all bits set), so the bitwise And is nonzero exactly when
        ' m_ExtraCursor is nonzero and the cursor is the hand.
        If g_Profile.m_ExtraCursor And CInt(Me.Cursor = Cursors.Hand) Then
            g_Cursor.SetPos(CInt(e.X - g_Cursor.m_Rect.Width / 2), CInt(e.Y - g_Cursor.m_Rect.Height / 2))
            g_Cursor.m_bVisible = True
        Else
            g_Cursor.m_bVisible = False
        End If
    End Sub

    ''' <summary>
    ''' Draws back to front: background, picture, obstacle, tiles, train, wreck, word letters or
    ''' placeholders, buttons, cursor and help text. Later items cover earlier ones.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim Letter As SpriteClass
        Dim lx As Single
        If m_IsPainting Then Exit Sub
        m_IsPainting = True
        m_BgImage.Draw(e.Graphics, False)
        m_Image.Draw(e.Graphics, False)
        m_Obstacle.Draw(e.Graphics, False)
        For Each Letter In m_AllLetters
            Letter.Draw(e.Graphics, False)
        Next
        m_Train.Draw(e.Graphics, False)
        m_TrainWreck.Draw(e.Graphics, False)

        ' Placeholders are laid out by a running x from the picture's right edge with 5 px gaps,
        ' not at the letter's own X. A revealed letter resets the run to its right edge + 5.
        lx = m_Image.m_Rect.Right
        For Each Letter In m_Letters
            If Letter.m_bVisible Then
                Letter.Draw(e.Graphics, False)
                lx = CSng(Letter.m_Rect.Right + 5)
            Else
                m_NoneLetter.m_Rect.X = lx
                m_NoneLetter.m_Rect.Y = Letter.m_Rect.Y
                m_NoneLetter.Draw(e.Graphics, False)
                lx = CSng(lx + m_NoneLetter.m_Rect.Width + 5)
            End If
        Next

        m_StopBtn.Draw(e.Graphics, False)
        m_NextBtn.Draw(e.Graphics, False)

        If Me.Cursor = Cursors.Hand Then g_Cursor.Draw(e.Graphics, False)
        g_HelpTxt.DrawString(e.Graphics)
        m_IsPainting = False
    End Sub

    Private Sub TrainFrameTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrainFrameTimer.Tick
        m_Train.NextFrame(True, True)
    End Sub

    ''' <summary>
    ''' Each tick moves the train and re-centres each carried tile on its wagon using m_WagonMX,
    ''' keeping the tile's own Y.
    ''' </summary>
    Private Sub TrainMoveTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrainMoveTimer.Tick
        m_Train.Update()

        Dim nr As Integer
        For nr = 1 To m_WagonLetters.Count
            Dim s As SpriteClass
            s = CType(m_WagonLetters.Item(nr), SpriteClass)
            s.SetPos(CInt(m_Train.m_Rect.X + m_WagonMX(nr - 1) / 100 * m_Train.m_Rect.Width - s.m_Rect.Width / 2), CInt(s.m_Rect.Y))
        Next
        ' A collision counts once the train's right edge passes one third of the way into the
        ' obstacle.
        If m_Train.m_Rect.Right > m_Obstacle.m_Rect.Left + m_Obstacle.m_Rect.Width / 3 Then
            TrainMoveTimer.Stop()
            PlaySoundAPI("sfx\collision.wav", 0, SND_ASYNC Or SND_NODEFAULT)
            m_TrainWreck.m_Rect.X = m_Train.m_Rect.X
            m_TrainWreck.m_bVisible = True
            m_Train.m_bVisible = False
            ' Zeroing m_XMov also keeps the off-screen check below from starting a second
            ' NewGameTimer.
            m_Train.m_XMov = 0
            WreckTimer.Start()
        End If
        ' Only reached after a completed word, when the moving train has fully left the right
        ' edge. It silences the looping sound and schedules the next round.
        If m_Train.m_Rect.X > Me.ClientRectangle.Width And m_Train.m_XMov > 0 Then
            PlaySoundAPI(vbNullString, 0, 0)
            m_Train.m_XMov = 0
            NewGameTimer.Start()
        End If
        ' With the extra cursor on, the whole form is repainted. Otherwise only the train band is
        ' invalidated and painted immediately.
        If g_Profile.m_ExtraCursor Then
            Me.Refresh()
        Else
            Me.Invalidate(m_TrainRegion)
            Me.Update()
        End If
    End Sub

    ''' <summary>
    ''' Runs one stage per tick and starts at 1200 ms. Stage 1 speaks the word. Stage 2 loads the
    ''' wagons. Stage 3 starts the exit at double speed and drops to 250 ms ticks. Every later tick
    ''' multiplies the speed by 1.2, e.g. 60 then 72, until NewGame stops the timer.
    ''' </summary>
    Private Sub DoneTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DoneTimer.Tick
        If m_DoneEvent = 1 Then
            PlayWordSound(g_GameId)
            m_Image.PlaySpeech(False)
        ElseIf m_DoneEvent = 2 Then
            For Each s As SpriteClass In m_AllLetters
                If s.m_bVisible And m_WagonLetters.Count < m_NumWagons Then
                    Dim y As Single
                    Dim bot As Single
                    y = CSng(m_Train.m_Rect.Y + m_Train.m_Rect.Height * 0.8)
                    ' Bottom padding is (m_OrigH - GetPixelBottom()) scaled to the displayed
                    ' height. With m_OrigH 100, a pixel bottom of 90 and height 50, it gives 5 px,
                    ' so the tile sits 5 px lower on the wagon floor at 80% of train height.
                    bot = (s.m_OrigH - s.GetPixelBottom()) * s.m_Rect.Height / s.m_OrigH
                    y = y - s.m_Rect.Height + bot
                    ' Parked just off the right edge. The next TrainMoveTimer tick moves it onto
                    ' its wagon.
                    s.SetPos(Me.ClientRectangle.Width + 1, CInt(y))
                    m_WagonLetters.Add(s)
                Else
                    s.m_bVisible = False
                End If
            Next
            PlaySoundAPI("sfx\trainwhistle.wav", 0, SND_ASYNC Or SND_NODEFAULT)
            Me.Refresh()
        ElseIf m_DoneEvent = 3 Then
            If g_Profile.m_EndMusic(g_GameId) Then
                PlaySoundAPI("sfx\train.wav", 0, SND_ASYNC Or SND_LOOP Or SND_NODEFAULT)
            End If
            m_Train.m_XMov = m_TrainSpeed * 2
            DoneTimer.Interval = 250
        Else
            m_Train.m_XMov = m_Train.m_XMov * 1.2
        End If
        m_DoneEvent += 1
    End Sub

    ''' <summary>
    ''' One-shot: it shows the second wreck frame, then hands off to NewGameTimer for the pause
    ''' before the next round.
    ''' </summary>
    Private Sub WreckTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WreckTimer.Tick
        WreckTimer.Stop()
        m_TrainWreck.SetFrame(2, True)
        NewGameTimer.Start()
        Me.Refresh()
    End Sub

    Private Sub NewGameTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
        ' Stopped first so it fires only once; NewGame also stops all timers.
        NewGameTimer.Stop()
        NewGame()
    End Sub


End Class
