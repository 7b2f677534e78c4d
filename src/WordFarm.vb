''' <summary>
''' Runs a spelling game in which a word's picture sits behind a house window and its letters stand
''' on up to eight doors, with some letters hidden for the player to type. Load sets up the word
''' list and on-screen alphabet, loads the sprites, lays them out and calls NewGame. NewGame picks
''' the next word, hides letters and starts the window timer unless a profile setting leaves that to
''' a click. Correct key presses reveal hidden letters in order; when none remain, ShowTimer opens
''' the doors one by one, then the window, and ends with either end music or a skater crossing the
''' screen, after which NewGameTimer starts the next word. Paint draws everything from the shared
''' sprite fields, and the four timers are stopped before each new word and on disposal.
''' </summary>
Public Class WordFarm
    Private m_BgImage As New SpriteClass
    Private m_StopBtn As New SpriteClass
    Private m_NextBtn As New SpriteClass
    Private m_House As New SpriteClass
    Private m_Window As New SpriteClass
    Private m_Image As New SpriteClass

    Private m_TextMarker As New SpriteClass
    Private m_Reward As New SpriteClass

    Private m_WordList As New WordList
    ''' <summary>
    ''' One sprite per letter of the current word, filled by LoadWordAndLetterImage; letter N sits
    ''' in door slot N, so index order is also the order in which letters are asked for and doors
    ''' open.
    ''' </summary>
    Private m_Letters As New Collection
    Private m_Doors As New Collection
    ''' <summary>
    ''' Door rectangles from SetupForm, one per slot, with Y measured from the house top rather than
    ''' the form.
    ''' </summary>
    Private m_DoorsPos As New Collection
    Private m_RewardRegion As Region

    Private m_ImagePosRect As Rectangle
    ''' <summary>
    ''' 1-based index of the next door ShowTimer opens; NewGame resets it to 1.
    ''' </summary>
    Private m_DoorNum As Integer = 1
    Private m_KeyTable As New KeyTable
    Private m_Contacts As New Contacts
    Private m_EndMusic As New MMedia
    Private m_RewardFx As New MMedia

    Private Sub WordFarm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Either failure closes the form before any graphics load; the length of 8 matches the
        ' eight door slots, since SetupNextWord looks up one door rectangle per letter.
        If Not SetupWordList(g_GameId, m_WordList) Then
            Me.Close()
            Exit Sub

        ElseIf m_WordList.FilterWordLen(8) = 0 Then
            Me.Close()
            Exit Sub
        End If

        SetLetterPath(g_Profile.m_UseCaps(g_GameId))
        For Each key As String In g_Alfabet
            m_KeyTable.AddKey(key, Me, (g_Profile.m_AlfaTableCaps(g_GameId)))
        Next
        m_KeyTable.SetAlfabetBackground(True, Color.White)
        m_KeyTable.SetAlfabetBorder(Color.Black, 1)

        m_RewardFx.OpenMedia(AppPath() & "\sfx\skateboard.wav")

        ' LoadGfx must run before SetupForm, which sizes sprites from their loaded images and
        ' reads door sprites 1 to 8 from m_Doors.
        LoadGfx()
        SetupForm()
        NewGame()

        g_HelpTxt.ShowHelpText(g_GameId, Me)
    End Sub

    Private Sub LoadGfx()
        Dim cnt As Integer
        Dim spr As SpriteClass

        m_BgImage.Load(AppPath() & "\gfx\wordfarm\background.png", Me)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me)
        ' Each Load appends a frame in order, so stop1 becomes frame 2, which MouseMove shows on
        ' hover.
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next0.png", Me)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next1.png", Me)

        m_House.Load(AppPath() & "\gfx\wordfarm\house.png", Me)
        m_Window.Load(AppPath() & "\gfx\wordfarm\window0.png", Me)
        m_Window.Load(AppPath() & "\gfx\wordfarm\window1.png", Me)

        For cnt = 1 To 8
            spr = New SpriteClass
            spr.Load(AppPath() & "\gfx\wordfarm\door" & cnt.ToString & "0.png", Me)
            spr.Load(AppPath() & "\gfx\wordfarm\door" & cnt.ToString & "1.png", Me)
            m_Doors.Add(spr)
        Next

        ' Fifteen skater frames; numbers below 10 get a leading zero, so the files run skater01 to
        ' skater09, then skater10 to skater15.
        For cnt = 1 To 15
            If cnt < 10 Then
                m_Reward.Load(AppPath() & "\gfx\wordfarm\skater0" & cnt.ToString & ".png", Me)
            Else
                m_Reward.Load(AppPath() & "\gfx\wordfarm\skater" & cnt.ToString & ".png", Me)
            End If
        Next
        m_Reward.m_bVisible = False
    End Sub

    Private Sub WordFarm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Timers stop first so that no tick touches sprites or media after cleanup; passing
        ' Nothing to PlaySoundAPI ends any sound still playing, such as the looped skateboard
        ' effect.
        StopTimers()
        PlaySound.PlaySoundAPI(Nothing, 0, 0)

        m_BgImage.CleanUp()
        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_House.CleanUp()
        m_Window.CleanUp()
        m_Image.CleanUp()
        m_TextMarker.CleanUp()
        m_Reward.CleanUp()

        CleanUpSpriteColl(m_Letters)
        CleanUpSpriteColl(m_Doors)
        m_KeyTable.CleanUp()
        m_Contacts.CleanUp()
        m_EndMusic.CloseMedia()
        m_RewardFx.CloseMedia()
    End Sub

    Private Sub StopTimers()
        WindowTimer.Stop()
        ShowTimer.Stop()
        NewGameTimer.Stop()
        RewardTimer.Stop()
    End Sub

    Private Sub SetupForm()
        Dim cnt As Integer
        Dim doorW As Single
        Dim rect As Rectangle
        Dim spr As SpriteClass

        m_BgImage.SetRect(ClientRectangle)
        m_StopBtn.SetHeight(ClientRectangle.Height * 0.07, True)
        m_StopBtn.SetPos(10, 10)
        m_NextBtn.SetHeight(ClientRectangle.Height * 0.07, True)
        m_NextBtn.SetPos(ClientRectangle.Width - m_NextBtn.m_Rect.Width - 10, 10)

        ' The house starts below the alphabet row and leaves the right 30% of the width free for
        ' the reward.
        m_House.SetRect(New Rectangle(ClientRectangle.Width * 0.05, ClientRectangle.Height * 0.15, ClientRectangle.Width * 0.65, ClientRectangle.Height * 0.8))

        ' The window sits centred in the upper part of the house, the picture 10% inside it.
        m_Window.SetRect(New Rectangle(m_House.m_Rect.X + m_House.m_Rect.Width * 0.3, m_House.m_Rect.Y + m_House.m_Rect.Height * 0.08, m_House.m_Rect.Width * 0.4, m_House.m_Rect.Height * 0.4))
        m_ImagePosRect = Rectangle.Round(m_Window.m_Rect)
        ' Inflate with negative amounts shrinks every side, so a 200 by 160 window gives a 160 by
        ' 128 picture area with the same centre.
        m_ImagePosRect.Inflate(-m_ImagePosRect.Width * 0.1, -m_ImagePosRect.Height * 0.1)

        ' Eight doors in a row over 90% of the house width, each with 10% of its share as gap.
        ' Y is from the top of the house; SetupNextWord adds the house's Y.
        doorW = m_House.m_Rect.Width * 0.9 / 8
        ' Clearing lets SetupForm run again on every NewGame without piling up duplicate
        ' rectangles.
        m_DoorsPos.Clear()
        For cnt = 1 To 8
            rect = New Rectangle(m_House.m_Rect.X + m_House.m_Rect.Width * 0.05 + (cnt - 1) * doorW + doorW * 0.05, m_House.m_Rect.Height * 0.58, doorW * 0.9, m_House.m_Rect.Height * 0.32)
            m_DoorsPos.Add(rect)

            spr = m_Doors.Item(cnt)
            spr.SetRect(New Rectangle(rect.X, rect.Y + m_House.m_Rect.Y, rect.Width, rect.Height))
        Next

        m_Reward.SetHeight(m_House.m_Rect.Height * 0.25, True)
        ' Because NewGame calls SetupForm, this is what hides a skater still on screen when a new
        ' word starts.
        m_Reward.m_bVisible = False

        ' StartRndReward puts the reward 1.5 heights above the house's bottom; the band is the
        ' full width from 2 heights above the bottom down to it.
        m_RewardRegion = New Region(New Rectangle(0, m_House.m_Rect.Bottom - m_Reward.m_Rect.Height * 2, ClientRectangle.Width, m_Reward.m_Rect.Height * 2))

        m_KeyTable.SetupTable(Me, 5)
    End Sub

    Private Sub NewGame()
        Dim spr As SpriteClass

        ' Stopping all timers first keeps a pending door, window or reward tick from acting on the
        ' next word.
        StopTimers()
        m_Window.SetFrame(1)

        ' setup the timers
        ShowTimer.Interval = 800
        ' ShowTimer goes back to 800 ms because its tick switches to 1000 ms for the window phase.
        WindowTimer.Interval = 1200

        m_DoorNum = 1

        For Each spr In m_Doors
            spr.SetFrame(1)
        Next

        ' Order matters: SetupNextWord makes every letter visible, HideLetters hides some, and
        ' NextLetter puts the marker on the first hidden one; SetupForm afterwards only redoes the
        ' layout and hides the reward.
        SetupNextWord()
        HideLetters()
        NextLetter()
        SetupForm()
        AddContacts()

        m_StopBtn.m_bVisible = g_Profile.m_StopGamesBtn
        m_NextBtn.m_bVisible = g_Profile.m_StopGamesBtn

        ' With setting D on, the window stays closed until clicked, and the 100 ms interval makes
        ' it open shortly after the click.
        If g_Profile.m_GameSettingD(g_GameId) = False Then
            WindowTimer.Start()

        Else
            WindowTimer.Interval = 100
        End If

        Me.Refresh()
        If IsDemoPlayed(g_GameId, 2) Then Me.Close()
    End Sub

    Private Sub AddContacts()
        m_Contacts.ClearPoints()
        m_Contacts.AddRectColl(m_KeyTable.GetRectColl)

        If g_Profile.m_StopGamesBtn Then
            m_Contacts.AddRect(m_StopBtn.m_Rect)
        End If

        If g_Profile.m_OneContact Then
            ' In one-contact mode, scanning starts at once, with a time of m_ContactTime
            ' multiplied by CONTACT_TIME.
            m_Contacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME, False)
        End If

        ' The key table stays clickable under the alphabet table setting even when no contact mode
        ' is on.
        m_Contacts.m_bActive = CBool(g_Profile.m_OneContact Or g_Profile.m_TwoContacts)
        m_KeyTable.m_bActive = CBool(g_Profile.m_OneContact Or g_Profile.m_TwoContacts Or g_Profile.m_AlfaTable(g_GameId))
    End Sub

    Private Sub SetupNextWord()
        Dim aWord As WordDataClass
        Dim m_WordNo As Integer
        Dim spr As SpriteClass
        Dim rect As Rectangle

        aWord = m_WordList.NextWord
        LoadWordAndLetterImage(Me, aWord, m_Image, m_Letters)
        SetLetterSpeech(aWord, m_Letters, g_Profile.m_SoundSpeech(g_GameId))

        m_Image.PlaceInRect(m_ImagePosRect, 0)

        ' Letter N takes door slot N's rectangle, shifted by the house's Y, as both its image area
        ' and its text area, so the word may have no more letters than m_DoorsPos has slots, which
        ' is eight.
        For m_WordNo = 1 To m_Letters.Count
            spr = m_Letters.Item(m_WordNo)
            rect = CType(m_DoorsPos.Item(m_WordNo), Rectangle)

            rect.Y = rect.Y + m_House.m_Rect.Y
            spr.PlaceInRect(rect, 0)
            ' m_TextRect is where Paint draws the letter string or the "_" marker.
            spr.m_TextRect = rect

            spr.SetDrawText(spr.m_Text, Me)
            spr.m_bVisible = True
        Next
    End Sub

    Private Sub HideLetters()
        Dim cnt As Integer
        Dim MaxCnt As Integer
        Dim rnd As Random
        Dim rndNum As Integer
        Dim spr As SpriteClass

        ' Six letters at 50% give 3, while five at 50% give 2.5, which CInt rounds to the even 2.
        ' Since the test is at the loop's end, at least one letter is hidden even when MaxCnt is
        ' 0.
        MaxCnt = CInt(m_Letters.Count * g_Profile.m_GameSettingA(g_GameId) / 100)
        cnt = 0
        rnd = New Random(Date.Now.Millisecond)

        Do
            ' The upper bound is exclusive, so picks run from 1 to Count; drawing an already
            ' hidden letter just draws again, until MaxCnt distinct letters are hidden.
            rndNum = rnd.Next(1, m_Letters.Count + 1)
            spr = m_Letters.Item(rndNum)

            If spr.m_bVisible = True Then
                spr.m_bVisible = False
                cnt = cnt + 1
            End If
        Loop While cnt < MaxCnt
    End Sub

    ''' <summary>
    ''' The expected letter is kept in the marker's m_Sound for KeyPress to compare, and the scan
    ''' runs in index order, so letters are asked for left to right. It returns False once every
    ''' letter is visible, which is KeyPress's cue to start ShowTimer.
    ''' </summary>
    Private Function NextLetter() As Boolean
        Dim cnt As Integer
        Dim spr As SpriteClass

        m_TextMarker.m_bVisible = False
        For cnt = 1 To (m_Letters.Count)
            spr = m_Letters.Item(cnt)

            If spr.m_bVisible = False Then
                m_TextMarker.m_TextRect = spr.m_TextRect
                m_TextMarker.SetDrawText("_", Me)

                m_TextMarker.m_Sound = spr.m_Text
                m_TextMarker.m_bVisible = True
                Return True
            End If
        Next

        Return False
    End Function

    Private Sub ShowCorrect()
        Dim spr As SpriteClass

        ' Reveals the first hidden letter, which is the same one NextLetter marked, because both
        ' scan m_Letters in order.
        For Each spr In m_Letters
            If spr.m_bVisible = False Then
                spr.m_bVisible = True
                spr.Invalidate()

                If g_Profile.m_LetterSound(g_GameId) Then PlayLetterSound(g_GameId)
                If g_Profile.m_LetterSpeech(g_GameId) Then spr.PlaySpeech()
                Exit For
            End If
        Next
    End Sub

    Private Sub StartRndReward()
        Dim rnd As New Random(Date.Now.Millisecond)

        ' setup the animation
        m_Reward.SetFrame(rnd.Next(1, 16))
        ' The start frame is a random one of the 15 skater frames, since Next(1, 16) excludes 16.
        ' The skater starts flush with the house's right edge; with a 600-pixel-high client area
        ' the house bottom is 570 and a 120-pixel skater spans 390 to 510.
        m_Reward.SetPos(m_House.m_Rect.Right - m_Reward.m_Rect.Width, m_House.m_Rect.Bottom - (m_Reward.m_Rect.Height * 1.5))
        m_Reward.m_XMov = 150
        m_Reward.ResetTimer()
        m_Reward.m_bVisible = True

        ' start the reward animation timer and play the fx
        PlaySound.PlaySoundAPI("sfx\skateboard.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_LOOP Or PlaySound.SND_NODEFAULT)
        ' The skateboard loop keeps playing until RewardTimer finds the skater past the right edge
        ' or the form is disposed.
        RewardTimer.Start()
    End Sub

    Private Sub WordFarm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape closes the form; PageDown stops end music and goes straight to a new word; Space
        ' and Enter step through and select contact points.
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()

            Case Keys.PageDown
                m_EndMusic.StopMedia()
                NewGame()

            Case Keys.Space
                m_Contacts.NextPoint()

            Case Keys.Enter
                m_Contacts.ClickOnPoint()
        End Select
    End Sub

    Private Sub WordFarm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim caract As Char
        ' Both sides are upper-cased, so the case of the typed key and of the stored letter does
        ' not matter.
        caract = UCase(e.KeyChar)

        If Char.IsLetter(caract) = False Then Exit Sub
        If (caract = " ") Or (caract = "") Then Exit Sub

        If caract = UCase(m_TextMarker.m_Sound) Then
            ShowCorrect()

            ' if there is no more letters start the timer
            If Not NextLetter() Then
                ' ShowTimer then opens the doors 800 ms apart.
                ShowTimer.Start()
            End If

        Else
            ' wrong letter play sound
            PlaySound.PlaySoundAPI("sfx\wrong.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
        End If
    End Sub

    Private Sub WordFarm_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Dim spr As SpriteClass

        ' The stop button is checked before the NewGameTimer test, so it closes the form even
        ' while end music is waiting; any other click during that wait skips it and starts the
        ' next word at once.
        If m_StopBtn.IsUnder(e.X, e.Y) Then
            ' Stop button
            Me.Close()
            Exit Sub

        ElseIf NewGameTimer.Enabled = True Then
            ' if locked kill the timer
            m_EndMusic.StopMedia()
            NewGame()
            Exit Sub

        ElseIf m_NextBtn.IsUnder(e.X, e.Y) Then
            NewGame()
            Exit Sub

        ElseIf m_Window.IsUnder(e.X, e.Y) Then
            ' The window branch does not exit, so the same click also reaches the letter sprites
            ' and the key table.
            WindowTimer.Start()
        End If

        For Each spr In m_Letters
            If spr.IsUnder(e.X, e.Y, True) Then
                spr.PlaySpeech()
                Exit For
            End If
        Next

        m_KeyTable.Click(e.X, e.Y)
    End Sub

    Private Sub WordFarm_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim spr As SpriteClass

        ' The cursor and button frames are reset on every move, so hover state lasts only while
        ' the pointer stays over something.
        Cursor = Cursors.Default
        m_StopBtn.SetFrame(1)
        m_NextBtn.SetFrame(1)

        If m_StopBtn.IsUnder(e.X, e.Y) Then
            m_StopBtn.SetFrame(2)
            Cursor = Cursors.Hand
        End If

        If m_NextBtn.IsUnder(e.X, e.Y) Then
            m_NextBtn.SetFrame(2)
            Cursor = Cursors.Hand
        End If

        If m_Window.IsUnder(e.X, e.Y) Then
            Cursor = Cursors.Hand
        End If

        If m_KeyTable.SetActiveUnder(e.X, e.Y) Then
            Cursor = Cursors.Hand
        End If

        For Each spr In m_Letters
            If spr.IsUnder(e.X, e.Y, True) Then
                Cursor = Cursors.Hand
                Exit Sub
            End If
        Next
    End Sub

    Private Sub WordFarm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim spr As SpriteClass

        ' Background
        m_BgImage.Draw(e.Graphics, False)
        ' Draw order is the z-order: the reward comes before the house so the house covers it, the
        ' picture before the window, and the letter sprites before the doors while their strings
        ' come after.
        m_Reward.Draw(e.Graphics, False)
        m_House.Draw(e.Graphics, False)
        m_Image.Draw(e.Graphics, False)
        m_Window.Draw(e.Graphics, False)

        For Each spr In m_Letters
            spr.Draw(e.Graphics, False)
        Next

        For Each spr In m_Doors
            spr.Draw(e.Graphics, False)
        Next

        ' Each hidden letter draws the marker string at its own rectangle, so every hidden slot
        ' shows "_", not just the current one.
        For Each spr In m_Letters
            If spr.m_bVisible = True Then
                spr.DrawString(e.Graphics, False)
            Else
                m_TextMarker.m_TextRect = spr.m_TextRect
                m_TextMarker.DrawString(e.Graphics, False)
            End If
        Next

        m_StopBtn.Draw(e.Graphics, False)
        m_NextBtn.Draw(e.Graphics, False)

        m_KeyTable.Draw(e.Graphics, False)
        g_HelpTxt.DrawString(e.Graphics)
    End Sub

    Private Sub ShowTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowTimer.Tick
        Dim door As SpriteClass
        Dim letter As SpriteClass
        Dim rnd As Random

        ' One door opens per tick while m_DoorNum is within both the door count and the letter
        ' count, so a five-letter word opens doors 1 to 5 and leaves 6 to 8 closed. Blanking
        ' m_Text removes the letter string that Paint draws over the doors.
        If m_DoorNum <= m_Doors.Count And m_DoorNum <= m_Letters.Count Then
            door = m_Doors.Item(m_DoorNum)
            letter = m_Letters.Item(m_DoorNum)

            door.NextFrame()
            letter.m_Text = ""
            letter.PlaySpeech()
            m_DoorNum = m_DoorNum + 1

        ElseIf m_Window.IsLastFrame() = True Then
            ShowTimer.Stop()
            rnd = New Random(Date.Now.Millisecond)

            If rnd.Next(1, 5) = 2 Then
                NewGameTimer.Interval = PlayRndEndMusic(m_EndMusic, g_GameId) + 500
                NewGameTimer.Start()

            Else
                StartRndReward()
            End If

        Else
            ' The window opens one frame per second and the word is spoken with each frame. For a
            ' five-letter word and a closed window, ticks 1 to 5 open doors, tick 6 opens the
            ' window and tick 7 ends.
            ShowTimer.Interval = 1000

            m_Window.NextFrame()
            m_Image.PlaySpeech()
        End If

        Me.Refresh()
    End Sub

    Private Sub WindowTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WindowTimer.Tick
        ' The tick 2500 ms after opening lands here: it stops the timer and sets 100 ms so that a
        ' later window click reacts quickly. When m_GameSettingB(10) is zero, the window closes
        ' again and a show sound plays; otherwise it stays open, and ShowTimer then goes straight
        ' past its window phase.
        If m_Window.IsLastFrame Then
            WindowTimer.Stop()
            WindowTimer.Interval = 100

            If g_Profile.m_GameSettingB(10) = 0 Then
                m_Window.SetFrame(1)
                PlayRndShowSnd()
            End If

            Me.Refresh()
            Exit Sub
        End If

        ' The 2500 ms interval is how long the window stays open before the branch above runs.
        WindowTimer.Interval = 2500
        m_Window.NextFrame()

        If g_Profile.m_WordSound(g_GameId) Then PlayWordSound(g_GameId)
        If g_Profile.m_WordSpeech(g_GameId) Then m_Image.PlaySpeech()
    End Sub

    Private Sub RewardTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RewardTimer.Tick
        ' stop the animation timer
        RewardTimer.Stop()
        ' The timer is stopped for each frame and restarted only after Me.Update has repainted the
        ' band, so ticks cannot pile up while drawing.
        m_Reward.Update()

        ' is the skater away ?
        If m_Reward.m_Rect.Left > Me.ClientRectangle.Right Then
            ' skater left screen yes, then stop the fx and progress to next game
            PlaySound.PlaySoundAPI(Nothing, 0, 0)
            m_Reward.m_bVisible = False
            Me.Invalidate(m_RewardRegion)

            ' After the skater leaves, end music always plays, and the next word starts 1000 ms
            ' after the value PlayRndEndMusic returns.
            NewGameTimer.Interval = PlayRndEndMusic(m_EndMusic, g_GameId) + 1000
            NewGameTimer.Start()
        Else
            ' skater still on screen start animation timer
            Me.Invalidate(m_RewardRegion)
            Me.Update()
            RewardTimer.Start()
        End If
    End Sub

    Private Sub NewGameTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
        ' One-shot: the timer is stopped before NewGame, which calls StopTimers again.
        NewGameTimer.Stop()
        NewGame()
    End Sub
End Class
