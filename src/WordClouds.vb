' A word-matching game on a form: clouds show words, a letter is shown at the top in large and
' small form, and the player clicks every cloud whose word begins with that letter. Load prepares
' the word list and sprites, then NewGame lays out the clouds, gives each a word and starts
' NextLetterTimer, whose tick picks the letter from a visible cloud. A click on a cloud plays an
' animation driven by AnimTimer, and only when it ends is a correct cloud hidden and the letter or
' round checked for completion. NextLetterTimer or NewGameTimer then continues the cycle, with
' m_CorrectLetter, m_HideId and the visibility of the clouds as the shared state.
Partial Public Class WordClouds

#Region "Member Variables"

    Private m_BgImage As New SpriteClass
    Private m_StopBtn As New SpriteClass
    Private m_NextBtn As New SpriteClass
    ''' <summary>
    ''' Both letter sprites are reloaded for each new letter in NextLetter with two frames, and
    ''' AnimTimer advances them to the second frame once no visible cloud still matches.
    ''' </summary>
    Private m_LargeLetter As New SpriteClass
    Private m_SmallLetter As New SpriteClass
    ''' <summary>
    ''' Emptied and refilled with a new frame sequence on every cloud click, so it holds only the
    ''' animation of the last click.
    ''' </summary>
    Private m_CloudAnim As New SpriteClass
    Private m_Sun As New SpriteClass


    Private m_WordList As New WordList
    ''' <summary>
    ''' Six cloud sprites loaded once in LoadGfx and reused every round; 1-based positions in this
    ''' collection are what m_HideId refers to.
    ''' </summary>
    Private m_Clouds As New Collection
    Private m_AlfabetList As New Collection

    ''' <summary>
    ''' First character of a visible cloud's word, compared with StartsWith against every cloud's
    ''' text.
    ''' </summary>
    Private m_CorrectLetter As String = ""
    ''' <summary>
    ''' 1-based index of the cloud to hide when the running animation ends, or -1 after a wrong
    ''' click so nothing is hidden.
    ''' </summary>
    Private m_HideId As Integer = -1
    Private m_Contacts As New Contacts
    Private m_EndMusic As New MMedia
    ''' <summary>
    ''' Overwritten from the profile in SetupForm at the start of each round.
    ''' </summary>
    Private m_NumClouds As Integer = 2
    '--------------------------------------------------------------------------------------------------------------------

#End Region

#Region "Initialize and cleanup"

    Private Sub WordClouds_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' If no word list can be set up the form closes before any graphics load.
        If (SetupWordList(g_GameId, m_WordList) = False) Then
            Me.Close()
            Exit Sub
        End If

        ' NextLetter later sets the letter path itself for each sprite, ending with False.
        SetLetterPath(g_Profile.m_UseCaps(g_GameId))

        LoadLangCollection(m_AlfabetList, "letters.txt")
        LoadGfx()
        NewGame()

        g_HelpTxt.ShowHelpText(g_GameId, Me)
    End Sub

    '--------------------------------------------------------------------------------------------------------------------
    Private Sub LoadGfx()
        ' Each button gets two frames; MouseMove shows frame 1 normally and frame 2 while the
        ' pointer is over it.
        m_StopBtn.Load(AppPath() + "\gfx\buttons\stop0.png", Me, 0)
        m_StopBtn.Load(AppPath() + "\gfx\buttons\stop1.png", Me, 0)

        m_NextBtn.Load(AppPath() + "\gfx\buttons\next0.png", Me, 0)
        m_NextBtn.Load(AppPath() + "\gfx\buttons\next1.png", Me, 0)

        m_Sun.Load(AppPath() + "\gfx\wordclouds\sun.png", Me, 0)

        ' Six clouds are always created, so no more than six words can be shown in a round
        ' whatever m_NumClouds asks for.
        For i As Integer = 1 To 6
            Dim ActCloud As New SpriteClass
            ActCloud.Load(AppPath() + "\gfx\wordclouds\cloud" + i.ToString() + ".png", Me, 0)
            m_Clouds.Add(ActCloud)
        Next
    End Sub
    '--------------------------------------------------------------------------------------------------------------------
    Private Sub LoadRndBackground()

        ' Seeded from the current millisecond, so two Random objects made within the same
        ' millisecond give the same numbers.
        Dim rnd As New Random(DateTime.Now.Millisecond)
        m_BgImage.CleanUp()
        ' Next(1, 7) excludes 7, so one of bg01 to bg06 is chosen.
        m_BgImage.Load(AppPath() + "\gfx\backgrounds\bg0" + CStr(rnd.Next(1, 7)) + ".png", Me, 0)
        m_BgImage.SetRect(Me.ClientRectangle)
    End Sub

    '--------------------------------------------------------------------------------------------------------------------
    Private Sub LoadAnimation(ByVal aCorrectAnim As Boolean)
        ' Old frames are dropped first because Load appends frames to the sprite.
        m_CloudAnim.CleanUp()
        m_CloudAnim.m_bVisible = False

        Dim rnd As New Random(DateTime.Now.Millisecond)
        ' animType is 0 or 1; a correct click plays 18 sun or 16 rainbow frames, a wrong one 9
        ' flash or 12 rain frames.
        Dim animType As Integer = rnd.Next(0, 2)
        If (aCorrectAnim = True) Then
            If (animType <> 0) Then
                For i As Integer = 1 To 18
                    ' Frame numbers are padded to two digits, e.g. i = 9 gives sun09.png and i =
                    ' 10 gives sun10.png.
                    If (i < 10) Then
                        m_CloudAnim.Load(AppPath() + "\gfx\wordclouds\sun0" + i.ToString() + ".png", Me, 100)
                    Else
                        m_CloudAnim.Load(AppPath() + "\gfx\wordclouds\sun" + i.ToString() + ".png", Me, 100)
                    End If
                Next
            Else
                For i As Integer = 1 To 16
                    If (i < 10) Then
                        m_CloudAnim.Load(AppPath() + "\gfx\wordclouds\rainbow0" + i.ToString() + ".png", Me, 100)
                    Else
                        m_CloudAnim.Load(AppPath() + "\gfx\wordclouds\rainbow" + i.ToString() + ".png", Me, 100)
                    End If
                Next
            End If
        Else
            If (animType <> 0) Then
                For i As Integer = 1 To 9
                    m_CloudAnim.Load(AppPath() + "\gfx\wordclouds\flash0" + i.ToString() + ".png", Me, 100)
                Next
            Else
                For i As Integer = 1 To 12
                    If (i < 10) Then
                        m_CloudAnim.Load(AppPath() + "\gfx\wordclouds\rain0" + i.ToString() + ".png", Me, 100)
                    Else
                        m_CloudAnim.Load(AppPath() + "\gfx\wordclouds\rain" + i.ToString() + ".png", Me, 100)
                    End If
                Next
            End If
        End If
    End Sub

    '--------------------------------------------------------------------------------------------------------------------
    Private Sub WordClouds_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Timers stop first so no tick runs against sprites being cleaned up.
        StopTimers()
        m_BgImage.CleanUp()
        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_LargeLetter.CleanUp()
        m_SmallLetter.CleanUp()
        m_CloudAnim.CleanUp()
        m_Sun.CleanUp()

        CleanUpSpriteColl(m_Clouds)
        m_Contacts.CleanUp()
        m_EndMusic.CloseMedia()
    End Sub

#End Region

#Region "playing the game"

    '--------------------------------------------------------------------------------------------------------------------
    Private Sub StopTimers()
        NewGameTimer.Stop()
        AnimTimer.Stop()
        NextLetterTimer.Stop()
    End Sub

    '--------------------------------------------------------------------------------------------------------------------
    Private Sub NewGame()
        ' Stopping all timers keeps a pending tick from the previous round from acting on the new
        ' layout.
        StopTimers()

        LoadRndBackground()
        SetupForm()

        ' One word is drawn for every cloud, hidden ones included, and the order is shuffled
        ' before being handed out.
        Dim WordClouds As New Collection

        For Each obj As SpriteClass In m_Clouds
            WordClouds.Add(m_WordList.NextWord)
        Next

        ShuffleCollection(WordClouds)

        For i As Integer = 1 To m_Clouds.Count
            Dim ActCloud As SpriteClass = m_Clouds(i)
            Dim wordData As WordDataClass = WordClouds(i)
            ActCloud.m_Speech = Language.m_SpeechPath + wordData.sound
            ActCloud.FitDrawText(wordData.word, Me)

            ' Clouds hidden by correct clicks last round are shown again here, up to m_NumClouds.
            If (i <= m_NumClouds) Then
                ActCloud.m_bVisible = True
            End If
        Next

        SetSmallestFont(m_Clouds)

        ' The letter stays hidden until NextLetterTimer ticks, which also makes MouseClick ignore
        ' clouds until then.
        m_SmallLetter.m_bVisible = False
        m_LargeLetter.m_bVisible = False

        ' Contacts are rebuilt only after visibility is settled, since only visible clouds get a
        ' contact area.
        AddContacts()

        m_StopBtn.m_bVisible = (g_Profile.m_StopGamesBtn <> 0)
        m_NextBtn.m_bVisible = (g_Profile.m_StopGamesBtn <> 0)

        m_CloudAnim.m_bVisible = False
        NextLetterTimer.Start()
        Refresh()
        If (IsDemoPlayed(g_GameId, 2)) Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the key-driven contact areas from the visible clouds plus the stop button; the next
    ''' button gets none.
    ''' </summary>
    Private Sub AddContacts()
        m_Contacts.ClearPoints()

        For Each cl As SpriteClass In m_Clouds
            If (cl.m_bVisible = True) Then
                m_Contacts.AddRect(cl.m_Rect, 0)
            End If
        Next

        If (g_Profile.m_StopGamesBtn <> 0) Then
            m_Contacts.AddRect(m_StopBtn.m_Rect, 0)
        End If

        If (g_Profile.m_OneContact <> 0) Then
            m_Contacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME, False)
        End If

        ' Or on the two numeric settings is nonzero when either one is, so contacts are active if
        ' either mode is on.
        m_Contacts.m_bActive = (g_Profile.m_OneContact Or g_Profile.m_TwoContacts)
    End Sub
    Private Sub SetupForm()
        ' Read before layout because it fixes the grid size and how many clouds stay visible.
        m_NumClouds = g_Profile.m_GameSettingA(g_GameId)

        m_BgImage.SetRect(Me.ClientRectangle)

        m_StopBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_StopBtn.SetPos(10, 10)

        m_NextBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_NextBtn.SetPos(Me.ClientRectangle.Width - m_NextBtn.m_Rect.Width - 10, 10)

        m_Sun.SetHeight(Me.ClientRectangle.Height * 0.25, True)
        m_Sun.SetPos(Me.ClientRectangle.Width / 2 - m_Sun.m_Rect.Width / 2, Me.ClientRectangle.Height / 2 - m_Sun.m_Rect.Height / 2)
        m_Sun.m_bVisible = False

        ' The clouds are placed in the client area minus a 10% margin on each side.
        Dim offsX As Integer = Me.ClientRectangle.Width * 0.1
        Dim offsY As Integer = Me.ClientRectangle.Height * 0.1
        Dim CurRect As New Rectangle(offsX, offsY, Me.ClientRectangle.Width - 2 * offsX, Me.ClientRectangle.Height - 2 * offsY)

        Dim xPos As Integer = CurRect.X
        Dim yPos As Integer = CurRect.Y
        Dim width As Integer = CurRect.Width / 2
        ' Two columns with m_NumClouds / 2 rows; e.g. a 1000x800 client gives an 800x640 area, and
        ' 4 clouds give 400x320 cells while 6 give 400x213.
        Dim height As Integer = CurRect.Height / (m_NumClouds / 2)
        Dim cols As Integer = 2
        ' Two clouds use one full-width column of half-height cells, so cloud 2 sits below cloud
        ' 1.
        If (m_NumClouds = 2) Then
            width = CurRect.Width
            height = CurRect.Height / 2
            cols = 1
        End If

        Dim rnd As New Random(DateTime.Now.Millisecond)
        ' i counts the cells left in the current row; at zero the position wraps to the start of
        ' the next row.
        Dim i As Integer = cols
        For cloudNum As Integer = 1 To m_Clouds.Count
            Dim ActRect As New Rectangle(xPos, yPos, width, height)
            Dim ActCloud As SpriteClass = m_Clouds(cloudNum)
            ActCloud.PlaceInRect(ActRect, 0, True)

            Dim maxX As Integer = ActCloud.m_Rect.Width
            Dim maxY As Integer = ActCloud.m_Rect.Height

            ' The cloud is shrunk to 75% of its fitted size, and the freed space becomes the range
            ' for a random offset that keeps it inside its cell.
            ActCloud.SetHeight(ActCloud.m_Rect.Height * 0.75, True)

            maxX -= ActCloud.m_Rect.Width
            maxY -= ActCloud.m_Rect.Height
            ActCloud.m_Rect.X += rnd.Next(0, maxX)
            ActCloud.m_Rect.Y += rnd.Next(0, maxY)

            ' The text area is 70% of the cloud, centred horizontally (15% each side) and set 20%
            ' down from the cloud's top.
            ActCloud.m_TextRect.Width = ActCloud.m_Rect.Width * 0.7
            ActCloud.m_TextRect.Height = ActCloud.m_Rect.Height * 0.7

            ActCloud.m_TextRect.X = ActCloud.m_Rect.X + ActCloud.m_Rect.Width * 0.15
            ActCloud.m_TextRect.Y = ActCloud.m_Rect.Y + ActCloud.m_Rect.Height * 0.2


            xPos += width
            i -= 1

            If (i = 0) Then
                xPos = CurRect.X
                yPos += height
                i = cols
            End If

            ' Clouds past m_NumClouds are still placed, past the end of the grid, but hidden.
            If (cloudNum > m_NumClouds) Then
                ActCloud.m_bVisible = False
            End If
        Next
    End Sub

    '--------------------------------------------------------------------------------------------------------------------
    Private Sub NextLetter()
        m_SmallLetter.CleanUp()
        m_LargeLetter.CleanUp()

        ' Only visible clouds can supply the letter, so at least one cloud on screen always
        ' matches it.
        Dim visibleWords As New Collection
        For Each obj As SpriteClass In m_Clouds
            If (obj.m_bVisible = True) Then visibleWords.Add(obj)
        Next

        ShuffleCollection(visibleWords)
        ' With no visible cloud, m_CorrectLetter keeps its previous value.
        If (visibleWords.Count > 0) Then
            Dim actCloud As SpriteClass = visibleWords(1)
            m_CorrectLetter = actCloud.m_Text.Substring(0, 1)
        End If

        ' The same file names are loaded under two letter paths, the large sprite under
        ' SetLetterPath(True) and the small under False.
        SetLetterPath(True)
        m_LargeLetter.Load(Language.m_LetterBasePath + m_CorrectLetter + "0.png", Me, 0)
        m_LargeLetter.Load(Language.m_LetterBasePath + m_CorrectLetter + "1.png", Me, 0)

        SetLetterPath(False)
        m_SmallLetter.Load(Language.m_LetterBasePath + m_CorrectLetter + "0.png", Me, 0)
        m_SmallLetter.Load(Language.m_LetterBasePath + m_CorrectLetter + "1.png", Me, 0)

        m_LargeLetter.SetHeight(Me.ClientRectangle.Height * 0.2, True)
        m_SmallLetter.SetHeight(Me.ClientRectangle.Height * 0.2, True)
        ' The large letter sits just left of the centre line and the small one just right of it,
        ' both at the top.
        m_LargeLetter.SetPos(Me.ClientRectangle.Width / 2 - m_LargeLetter.m_Rect.Width, 0)
        m_SmallLetter.SetPos(Me.ClientRectangle.Width / 2, 0)
        m_SmallLetter.m_Speech = Language.m_LetterSpeechPath + m_CorrectLetter + "1.wav"

        Refresh()
    End Sub
    ''' <summary>
    ''' True once no visible cloud starts with the current letter, which is when NextLetterTimer is
    ''' started again.
    ''' </summary>
    Private Function IsLetterDone() As Boolean
        For Each obj As SpriteClass In m_Clouds
            If (obj.m_bVisible And obj.m_Text.StartsWith(m_CorrectLetter)) Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' True when every cloud has been hidden, which ends the round.
    ''' </summary>
    Private Function IsGameOver() As Boolean
        For Each obj As SpriteClass In m_Clouds
            If (obj.m_bVisible) Then Return False
        Next
        Return True
    End Function
#End Region

#Region "User Input"

    '--------------------------------------------------------------------------------------------------------------------
    Private Sub WordClouds_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape : Me.Close()
            Case Keys.PageDown : m_EndMusic.StopMedia() : NewGame()
            ' Space and Enter step through and press the contact areas built in AddContacts.
            Case Keys.Space : m_Contacts.NextPoint()
            Case Keys.Enter : m_Contacts.ClickOnPoint()
        End Select
    End Sub

    Private Sub WordClouds_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' The checks run in order: stop button, skip of the end-of-round wait, next button, letter
        ' speech, then clouds.
        If (m_StopBtn.IsUnder(e.X, e.Y, False)) Then
            Me.Close()
            Return
        End If

        ' While NewGameTimer waits for the end music, any click stops the music and starts the
        ' next round at once.
        If (NewGameTimer.Enabled) Then
            m_EndMusic.StopMedia()
            NewGame()
            Return
        End If


        If (m_NextBtn.IsUnder(e.X, e.Y, False)) Then
            NewGame()
            Return
        End If

        ' Before the first letter of a round is shown, only the buttons react.
        If (m_LargeLetter.m_bVisible = False) Then
            Return
        End If

        If (m_SmallLetter.IsUnder(e.X, e.Y, False) Or m_LargeLetter.IsUnder(e.X, e.Y, False)) Then
            m_SmallLetter.PlaySpeech(False)
        End If

        ' A cloud takes no click until the animation of the last one has ended and hidden it.
        If (AnimTimer.Enabled) Then Return

        For i As Integer = 1 To m_Clouds.Count
            Dim ActCloud As SpriteClass = m_Clouds(i)
            If (ActCloud.IsUnder(e.X, e.Y, False)) Then
                If (ActCloud.m_Text.StartsWith(m_CorrectLetter)) Then
                    If (g_Profile.m_WordSound(g_GameId)) Then
                        ' The correct sound is played without SND_ASYNC, unlike the wrong sound.
                        PlaySoundAPI("sfx\correct.wav", 0, SND_NODEFAULT)
                    End If

                    If (g_Profile.m_WordSpeech(g_GameId)) Then
                        ActCloud.PlaySpeech(False)
                    End If
                    ActCloud.SetFontColor(Color.Green)

                    LoadAnimation(True)
                    ' The cloud stays visible until AnimTimer finishes the animation, then the
                    ' cloud at this index is hidden.
                    m_HideId = i
                Else
                    PlaySoundAPI("sfx\wrong.wav", 0, SND_ASYNC Or SND_NODEFAULT)
                    ActCloud.SetFontColor(Color.Red)

                    LoadAnimation(False)
                    m_HideId = -1
                End If
                m_CloudAnim.PlaceInRect(ActCloud.m_Rect, 0, True)
                ' The animation is fitted over the cloud and raised by 20% of its own height.
                m_CloudAnim.m_Rect.Y -= m_CloudAnim.m_Rect.Height * 0.2
                m_CloudAnim.m_bVisible = True
                m_CloudAnim.Invalidate()
                AnimTimer.Start()
            End If
        Next
    End Sub
    '--------------------------------------------------------------------------------------------------------------------
    Private Sub WordClouds_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Me.Cursor = Cursors.Default
        ' While an animation runs, hover colours are left alone so the green or red set by the
        ' click stays.
        If (AnimTimer.Enabled) Then Return

        m_StopBtn.SetFrame(1, True)
        m_NextBtn.SetFrame(1, True)

        If (m_StopBtn.IsUnder(e.X, e.Y, False)) Then
            m_StopBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If

        If (m_NextBtn.IsUnder(e.X, e.Y, False)) Then
            m_NextBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If

        If (m_SmallLetter.IsUnder(e.X, e.Y, False) Or m_LargeLetter.IsUnder(e.X, e.Y, False)) Then
            Me.Cursor = Cursors.Hand
        End If

        For Each ActCloud As SpriteClass In m_Clouds
            ' Every cloud is reset to black, which is what clears the green or red after an
            ' animation.
            ActCloud.SetFontColor(Color.Black)
            If (ActCloud.IsUnder(e.X, e.Y, False)) Then
                ActCloud.SetFontColor(Color.DeepSkyBlue)
                Me.Cursor = Cursors.Hand
            End If
            ActCloud.Invalidate()
        Next

        ' The extra cursor sprite is centred on the pointer only while the hand cursor shows.
        If (g_Profile.m_ExtraCursor And Me.Cursor = Cursors.Hand) Then
            g_Cursor.SetPos(e.X - g_Cursor.m_Rect.Width / 2, e.Y - g_Cursor.m_Rect.Height / 2)
            g_Cursor.m_bVisible = True
            g_Cursor.Invalidate()
        Else
            g_Cursor.m_bVisible = False
        End If
    End Sub

#End Region

#Region "Drawing to screen"

    '--------------------------------------------------------------------------------------------------------------------
    Private Sub WordClouds_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Drawing order sets stacking: background, clouds, letters, animation, sun, buttons,
        ' cursor, then help text on top.
        m_BgImage.Draw(e.Graphics, False)

        For Each ActCloud As SpriteClass In m_Clouds
            ActCloud.Draw(e.Graphics, False)
            ' Word text is drawn only for visible clouds.
            If (ActCloud.m_bVisible) Then ActCloud.DrawString(e.Graphics, False)
        Next

        m_SmallLetter.Draw(e.Graphics, False)
        m_LargeLetter.Draw(e.Graphics, False)
        m_CloudAnim.Draw(e.Graphics, False)
        m_Sun.Draw(e.Graphics, False)

        m_StopBtn.Draw(e.Graphics, False)
        m_NextBtn.Draw(e.Graphics, False)

        If Me.Cursor = Cursors.Hand Then
            g_Cursor.Draw(e.Graphics, False)
        End If

        g_HelpTxt.DrawString(e.Graphics)
    End Sub
#End Region

#Region "Timers"

    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        ' The timer is stopped and restarted around each frame, so one frame is shown per tick.
        AnimTimer.Stop()

        If (m_CloudAnim.NextFrame(True, True)) Then
            ' The cloud under the animation is repainted each frame so the area the animation
            ' covers is redrawn.
            If (m_HideId <> -1) Then m_Clouds(m_HideId).Invalidate()
            AnimTimer.Start()
        Else
            m_CloudAnim.m_bVisible = False
            m_CloudAnim.Invalidate()

            ' After a wrong click m_HideId is -1 and a visible cloud still matches the letter, so
            ' play simply continues.
            If (m_HideId <> -1) Then
                m_Clouds(m_HideId).m_bVisible = False
                m_Clouds(m_HideId).Invalidate()
                PlayRndShowSnd(False)
            End If

            If (IsGameOver()) Then
                m_Sun.m_bVisible = True
                m_Sun.Invalidate()
                ' The wait before the next round is the value PlayRndEndMusic returns.
                NewGameTimer.Interval = PlayRndEndMusic(m_EndMusic, g_GameId)
                NewGameTimer.Start()
                Return
            End If
            If (IsLetterDone()) Then
                ' Moving both letter sprites to their second frame marks the letter as finished
                ' before the next one loads.
                m_LargeLetter.NextFrame(True, True)
                m_SmallLetter.NextFrame(True, True)
                NextLetterTimer.Start()
            End If

        End If
    End Sub

    Private Sub NextLetterTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextLetterTimer.Tick
        NextLetterTimer.Stop()
        NextLetter()

        m_SmallLetter.m_bVisible = True
        m_LargeLetter.m_bVisible = True

        ' Contacts are rebuilt because hidden clouds must no longer get a contact area.
        AddContacts()
        Refresh()

        If (g_Profile.m_LetterSound(g_GameId)) Then
            PlayRndShowSnd(True)
        End If


        If (g_Profile.m_LetterSpeech(g_GameId)) Then
            m_SmallLetter.PlaySpeech(False)
        End If
    End Sub

    ''' <summary>
    ''' Starts the next round once the end-of-round wait set in AnimTimer_Tick has passed.
    ''' </summary>
    Private Sub NewGameTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
        NewGameTimer.Stop()
        NewGame()
    End Sub


#End Region

End Class
