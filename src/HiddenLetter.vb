' Runs one round of a hidden-letter word game on a form. A word picture sits in a band at the
' bottom with an empty box for each letter, and candidate letters peek out from behind pictures or
' the tree above. Load fills the word list, loads sprites and lays out the slots. NewGame then
' places the word, shuffles the pictures into slots and calls NextLetter to offer choices for the
' first still-hidden letter. A click marks a choice active and starts ShowLetterTimer, whose tick
' checks it with IsLetterCorrect and asks NextLetter for the next round, until ShowReward's
' animation on RewardTimer hands over to NewGameTimer. Whether a word letter is visible is the
' shared record of whether it has been found.
Partial Public Class HiddenLetter
    Dim m_BgImage As New SpriteClass
    Dim m_StopBtn As New SpriteClass
    Dim m_NextBtn As New SpriteClass
    Dim m_TreeImage As New SpriteClass
    Dim m_WordImage As New SpriteClass
    Dim m_Reward As New SpriteClass
    Dim m_WordList As New WordList
    ''' <summary>
    ''' The choices on screen, rebuilt by NextLetter each round; m_bActive marks the one just
    ''' clicked until ShowLetterTimer judges it.
    ''' </summary>
    Dim m_SelectLetters As New Collection
    ''' <summary>
    ''' Sprites for the current word's letters; a letter with m_bVisible False has not been found
    ''' yet.
    ''' </summary>
    Dim m_WordLetters As New Collection
    Dim m_AllLetters As New Collection
    Dim m_Items As New Collection
    ''' <summary>
    ''' m_ItemPos is reshuffled every game to pair slots with pictures and choices, while
    ''' m_ContactPos holds the same rectangles in a fixed order for contact scanning.
    ''' </summary>
    Dim m_ItemPos As New Collection
    Dim m_ContactPos As New Collection
    ''' <summary>
    ''' Letter boxes, drawn by Paint beneath the word letters so empty boxes still show.
    ''' </summary>
    Dim m_LetterRects As New Collection
    Dim m_Word As New WordDataClass
    Dim m_Contacts As New Contacts
    Dim m_WordPos As Rectangle
    Dim m_TreePos As Rectangle
    Dim m_ShowLetterID As Integer = 0
    ''' <summary>
    ''' How many choices are offered per letter; replaced by the profile setting when the form
    ''' loads.
    ''' </summary>
    Dim m_NumToHide As Integer = 6

    Private Sub HiddenLetter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If no word list can be set up, the form closes before anything is loaded.
        If SetupWordList(g_GameId, m_WordList) = False Then
            Me.Close()
            Exit Sub
        End If

        SetLetterPath(g_Profile.m_UseCaps(g_GameId))
        m_NumToHide = g_Profile.m_GameSettingA(g_GameId)
        ' LoadGfx must come before SetupForm, which sizes from original image heights, and
        ' SetupForm before NewGame, which uses the word band and slots.
        LoadGfx()
        SetupForm()
        NewGame()
        g_HelpTxt.ShowHelpText(g_GameId, Me)
    End Sub

    Private Sub LoadGfx()
        Dim lCnt As Integer
        Dim lItemSprite As SpriteClass

        m_BgImage.Load(AppPath() & "\gfx\hiddenletter\background.png", Me, 0)
        ' Each button gets two images: MouseMove shows frame 1 normally and frame 2 while the
        ' pointer is over it.
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me, 0)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next0.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next1.png", Me, 0)
        m_TreeImage.Load(AppPath() & "\gfx\hiddenletter\tree.png", Me, 0)

        'load all possible letters
        LoadAllLetterImages(Me, m_AllLetters, g_Profile.m_UseCaps(g_GameId), True, True)

        'items
        For lCnt = 1 To 12
            ' Twelve pictures, item01 to item12 with a zero padding numbers below ten; only as
            ' many are shown as there are non-tree slots.
            lItemSprite = New SpriteClass
            If lCnt < 10 Then
                lItemSprite.Load(AppPath() & "\gfx\hiddenletter\item0" & lCnt.ToString & ".png", Me, 0)
            Else
                lItemSprite.Load(AppPath() & "\gfx\hiddenletter\item" & lCnt.ToString & ".png", Me, 0)
            End If
            m_Items.Add(lItemSprite)
        Next

        'reward images
        For lCnt = 1 To 9
            ' Ten reward frames, rabbit01 to rabbit10, which RewardTimer steps through in order.
            m_Reward.Load(AppPath() & "\gfx\hiddenletter\rabbit0" & lCnt.ToString & ".png", Me, 0)
        Next
        m_Reward.Load(AppPath() & "\gfx\hiddenletter\rabbit10.png", Me, 0)
    End Sub

    Private Sub HiddenLetter_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Timers stop first so no tick handler touches sprites after they are cleaned up.
        StopTimers()
        m_BgImage.CleanUp()
        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_TreeImage.CleanUp()
        m_WordImage.CleanUp()
        m_Reward.CleanUp()

        CleanUpSpriteColl(m_SelectLetters)
        CleanUpSpriteColl(m_WordLetters)
        CleanUpSpriteColl(m_AllLetters)
        CleanUpSpriteColl(m_Items)

        m_Contacts.CleanUp()
    End Sub

    Private Sub StopTimers()
        NewGameTimer.Stop()
        ShowLetterTimer.Stop()
        RewardTimer.Stop()
    End Sub

    Private Sub SetupForm()
        Dim lDif As Double

        ' lDif scales images drawn for a 1024-pixel-high client; at 768 pixels it is 0.75, so the
        ' tree shows at three quarters of its original height.
        lDif = Me.ClientRectangle.Height / 1024

        m_BgImage.SetRect(Me.ClientRectangle)
        m_StopBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_StopBtn.SetPos(10, 10)
        m_NextBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_NextBtn.SetPos(Me.ClientRectangle.Width - m_NextBtn.m_Rect.Width - 10, 10)
        m_TreeImage.SetHeight(m_TreeImage.m_OrigH * lDif, True)
        m_TreeImage.SetPos(0, 0)

        ' Must follow the button sizing, since the slots' top edge is taken from the stop button's
        ' bottom.
        SetupDefaultPositions()

        'word pos
        m_WordPos.Width = Me.ClientRectangle.Width
        ' The word band is the bottom 15% of the client, 5 px above its edge;
        ' SetupDefaultPositions uses the same 85% as the slots' lower limit.
        m_WordPos.Height = Me.ClientRectangle.Height * 0.15
        m_WordPos.X = 0
        m_WordPos.Y = Me.ClientRectangle.Height - m_WordPos.Height - 5

        'reward size
        m_Reward.SetHeight(m_WordPos.Height * 1.5, True)
    End Sub

    Private Sub SetupDefaultPositions()
        Dim lTop As Integer
        Dim lColW As Integer
        Dim lRowH As Integer
        Dim lW As Integer
        Dim lH As Integer
        Dim lPos As Rectangle

        m_ItemPos.Clear()
        m_ContactPos.Clear()

        ' Slots fill the space from 10 px below the buttons to 10 px above the word band, in four
        ' columns of two rows. A slot takes 75% of its column, so the gap beside it is a third of
        ' the slot width, room enough for a letter poking out 10% of its width.
        lTop = m_StopBtn.m_Rect.Bottom + 10
        ' Example: a 1024 by 768 client with the stop button's bottom at 64 gives lTop 74, lRowH
        ' (652.8 - 15 - 74) / 2 = 281.9 stored as 282, lH 226, lColW 256 and lW 192.
        lRowH = (Me.ClientRectangle.Height * 0.85 - 5 - 10 - lTop) / 2
        lH = lRowH * 0.8
        lColW = Me.ClientRectangle.Width / 4
        lW = lColW * 0.75

        ' The first column holds only the tree slot, at the left of the tree image (which stands
        ' at the top left). It is the only slot at Y lTop, since Paint tells the tree's letters by
        ' their Y.
        m_TreePos = New Rectangle(m_TreeImage.m_Rect.X + (lColW - lW) / 2, lTop, lW, lH)
        m_ItemPos.Add(m_TreePos)
        m_ContactPos.Add(m_TreePos)

        ' The other columns hold six slots, each set down a little from the top of its cell (odd
        ' columns further), so no Y equals the tree slot's. m_ContactPos keeps them in scan order.
        For lRow As Integer = 0 To 1
            For lCol As Integer = 1 To 3
                ' With those numbers lRowH - lH is 56, so columns 1 and 3 sit 56 px below their
                ' cell top and column 2 sits 28 px below it.
                lPos = New Rectangle(lCol * lColW + (lColW - lW) / 2, lTop + lRow * lRowH + (lRowH - lH) * (1 + lCol Mod 2) / 2, lW, lH)
                m_ItemPos.Add(lPos)
                m_ContactPos.Add(lPos)
            Next
        Next
    End Sub

    Private Sub NewGame()
        Dim lWord As WordDataClass
        Dim lStep As Single
        Dim lLength As Single
        Dim lX As Integer

        ' Stopping the timers keeps a pending tick from the last round from acting on the new
        ' word.
        StopTimers()

        m_Reward.m_bVisible = False

        'get the new word
        lWord = m_WordList.NextWord()

        'load images
        LoadWordAndLetterImage(Me, lWord, m_WordImage, m_WordLetters)
        ' The word picture is fitted into the band, then moved left so it ends where the letter
        ' boxes begin.
        m_WordImage.PlaceInRect(m_WordPos, 0, True)

        'word letters
        m_LetterRects.Clear()

        ' Box width is three quarters of the space beside the picture, split into 12, and the run
        ' of boxes is centred. Example: width 1024 and a picture 200 wide give lStep 51.5; five
        ' letters give lLength 257.5, the boxes start at 383 and the picture at 183.
        lStep = (Me.ClientRectangle.Width - m_WordImage.m_Rect.Width) * 0.75 / 12
        lLength = lStep * m_WordImage.m_Text.Length
        lX = (Me.ClientRectangle.Width / 2) - (lLength / 2)
        m_WordImage.m_Rect.X = lX - m_WordImage.m_Rect.Width

        Dim letter As Object

        For Each letter In m_WordLetters
            Dim r As Rectangle
            Dim y As Integer

            y = CInt(m_WordImage.m_Rect.Y)
            r = New Rectangle(lX, y, CInt(lStep), CInt(m_WordImage.m_Rect.Height))

            letter.PlaceInRect(r)
            ' Every word letter starts hidden; that is what NextLetter and IsLetterCorrect read as
            ' not yet found.
            letter.m_bVisible = False
            lX += lStep
            m_LetterRects.Add(r)
        Next

        SetLetterSpeech(lWord, m_WordLetters, g_Profile.m_SoundSpeech(g_GameId))
        ' Must run before NextLetter, which puts choices into the slots in the order that
        ' SetRndItemPos leaves m_ItemPos in.
        SetRndItemPos()
        NextLetter()

        'stop and next buttons
        m_StopBtn.m_bVisible = g_Profile.m_StopGamesBtn
        m_NextBtn.m_bVisible = g_Profile.m_StopGamesBtn

        Me.Refresh()

        If IsDemoPlayed(g_GameId, 2) Then
            Me.Close()
        End If
    End Sub

    Private Sub AddContacts()
        Dim lPos As Rectangle
        Dim lSprite As SpriteClass

        ' Contact points are rebuilt from nothing each round because the choices change.
        m_Contacts.ClearPoints()
        ' Slots are scanned in the fixed m_ContactPos order rather than the shuffled m_ItemPos, so
        ' Space steps across the screen in the same order every round; the stop button is added
        ' last.
        For Each lPos In m_ContactPos
            For Each lSprite In m_SelectLetters
                If lSprite.IsUnder(lPos, False) Then
                    m_Contacts.AddRect(lSprite.m_Rect, 0)
                End If
            Next
        Next

        If g_Profile.m_StopGamesBtn Then
            m_Contacts.AddRect(m_StopBtn.m_Rect, 0)
        End If

        If g_Profile.m_OneContact Then
            m_Contacts.StartOneContact((g_Profile.m_ContactTime * CONTACT_TIME), False)
        End If

        ' Contacts work only when either contact mode is switched on.
        m_Contacts.m_bActive = CBool(g_Profile.m_OneContact Or g_Profile.m_TwoContacts)
    End Sub

    Private Sub SetRndItemPos()
        Dim nxtPos As Integer
        Dim lItem As SpriteClass

        ShuffleCollection(m_Items)
        ShuffleCollection(m_ItemPos)

        For Each lItem In m_Items
            lItem.m_bVisible = False
            ' Every picture is hidden and moved just past the right edge, so pictures left without
            ' a slot stay off screen.
            lItem.m_Rect.X = Me.ClientRectangle.Width + 1
        Next

        ' Pictures pair with slots by index; with 12 pictures and 7 slots the loop ends at 7. The
        ' tree slot gets no picture because the tree image already covers letters there, so six
        ' pictures show.
        For nxtPos = 1 To m_ItemPos.Count
            If nxtPos > m_Items.Count Then Exit For
            If Not m_ItemPos.Item(nxtPos).Equals(m_TreePos) Then
                m_Items.Item(nxtPos).PlaceInRect(m_ItemPos.Item(nxtPos))
                m_Items.Item(nxtPos).m_bVisible = True
            End If
        Next
    End Sub

    Private Function NextLetter() As Boolean
        Dim lCorrect As SpriteClass
        Dim lSprite As SpriteClass
        Dim lRND As Random
        Dim lTime As DateTime
        Dim lIndex As Integer
        Dim lLetter As SpriteClass
        Dim ilCnt As Integer
        Dim lPos As Rectangle
        Dim selectLetter As SpriteClass

        ShuffleCollection(m_AllLetters)

        'set all letters to invisible
        For Each lSprite In m_AllLetters
            ' The pool is reshuffled and hidden each round; only copies made below are displayed.
            lSprite.m_bVisible = False
            lSprite.m_Rect.X = Me.ClientRectangle.Width + 1
        Next

        lTime = DateTime.Now
        lRND = New Random(lTime.Millisecond)

        lCorrect = Nothing
        ' Next(1, m_NumToHide + 1) gives 1 to m_NumToHide: the place among the choices that gets
        ' the correct letter.
        lIndex = lRND.Next(1, m_NumToHide + 1)

        ' The target is the leftmost word letter still hidden.
        For Each lLetter In m_WordLetters
            If lLetter.m_bVisible = False Then
                lCorrect = lLetter
                Exit For
            End If
        Next

        ' With no hidden letter left, the function returns its default False and leaves the
        ' choices alone; ShowLetterTimer_Tick takes that as the word being complete.
        If lCorrect Is Nothing Then Exit Function
        CleanUpSpriteColl(m_SelectLetters)
        ' Choice ilCnt goes into slot ilCnt of the shuffled m_ItemPos; apart from the correct one,
        ' choices come from the shuffled pool in order.
        For ilCnt = 1 To m_NumToHide
            If ilCnt > m_AllLetters.Count Then Exit For
            If ilCnt = lIndex Then
                selectLetter = lCorrect
            Else
                selectLetter = m_AllLetters.Item(ilCnt)
            End If

            lLetter = New SpriteClass
            lPos = m_ItemPos.Item(ilCnt)
            lLetter.SetExternalImages(selectLetter, True)
            lLetter.m_Speech = selectLetter.m_Speech
            lLetter.m_Text = selectLetter.m_Text
            lLetter.PlaceInRect(lPos, 0, True)
            lLetter.m_bVisible = True
            ' The letter is shifted so 90% of its width lies inside the slot and 10% sticks out
            ' past the right edge. Next(1, 3) gives 1 or 2, so half the time it sticks out past
            ' the left edge instead. Pictures are drawn over letters, so only that strip shows.
            lLetter.m_Rect.X = lPos.Right - (lLetter.m_Rect.Width * 0.9)
            If lRND.Next(1, 3) = 1 Then
                lLetter.m_Rect.X = lPos.X - (lLetter.m_Rect.Width * 0.1)
            End If
            ' Y is set to the slot top exactly, because Paint tells tree-slot letters by Y equal
            ' to m_TreePos.Y.
            lLetter.m_Rect.Y = lPos.Y

            m_SelectLetters.Add(lLetter)
        Next

        ' Both steps need the new choices to exist.
        SetSoundingLetters(m_WordLetters, m_SelectLetters)
        AddContacts()

        Return True
    End Function

    Private Sub SetSoundingLetters(ByRef aWordLetterColl As Collection, _
                                   ByRef aLetterColl As Collection)
        Dim lLetter As SpriteClass
        Dim lSelectLetter As SpriteClass

        If g_Profile.m_SoundSpeech(g_GameId) Then
            For Each lLetter In aLetterColl
                ' When speech is on, each choice first gets the general recording for its letter.
                lLetter.m_Speech = m_LetterSpeechPath & lLetter.m_Text & "1.wav"
            Next
        End If

        ' A choice matching a still-hidden word letter, ignoring case, then takes that letter's
        ' speech, so it sounds as it does in the word; the first match wins.
        For Each lLetter In aLetterColl
            For Each lSelectLetter In aWordLetterColl
                If lSelectLetter.m_bVisible = False Then
                    If UCase(lLetter.m_Text) = UCase(lSelectLetter.m_Text) Then
                        lLetter.m_Speech = lSelectLetter.m_Speech
                        Exit For
                    End If
                End If
            Next
        Next
    End Sub

    Private Function IsLetterCorrect(ByVal aLetter As String) As Boolean
        Dim lSprite As SpriteClass

        ' Any matching hidden letter counts, not only the target: with two hidden As, picking A
        ' uncovers the leftmost one. On False nothing changes.
        For Each lSprite In m_WordLetters
            If lSprite.m_bVisible = False Then
                If UCase(lSprite.m_Text) = UCase(aLetter) Then
                    lSprite.m_bVisible = True
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    Private Sub ShowReward()
        Dim lTimer As DateTime
        Dim lRnd As Random
        Dim lPos As Single

        lTimer = DateTime.Now
        lRnd = New Random(lTimer.Millisecond)

        ' Side margin for the lower placements: 4% of the client width.
        lPos = Me.ClientRectangle.Width * 0.04

        ' Next(1, 5) gives 1 to 4. The upper placements hang a quarter of the rabbit past the side
        ' edge and rotate it; the lower ones keep it upright.
        m_Reward.SetAngle(0, Me)
        Select Case lRnd.Next(1, 5)
            Case 1 'left lower
                m_Reward.SetPos(lPos, Me.ClientRectangle.Height - m_Reward.m_Rect.Height)
            Case 2 'right lower
                m_Reward.SetPos(Me.ClientRectangle.Width - m_Reward.m_Rect.Width - lPos, Me.ClientRectangle.Height - m_Reward.m_Rect.Height)

            Case 3 'left upper
                m_Reward.SetPos(-(m_Reward.m_Rect.Width / 4), Me.ClientRectangle.Height / 4)
                m_Reward.SetAngle(45, Me, 0, 0)
            Case 4 'right upper
                m_Reward.SetPos((Me.ClientRectangle.Width - m_Reward.m_Rect.Width * 3 / 4), Me.ClientRectangle.Height / 4)
                m_Reward.SetAngle(315, Me, 0, 0)
        End Select

        m_Reward.m_bVisible = True
        ' 250 ms per frame; RewardTimer_Tick lengthens the wait on the last frame.
        RewardTimer.Interval = 250
        RewardTimer.Start()
    End Sub


    Private Sub HiddenLetter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select e.KeyCode
            Case Keys.Escape
                Me.Close()
            Case Keys.PageDown
                NewGame()
            Case Keys.Space
                ' Space moves the contact scanner to its next point and Enter acts on that point.
                m_Contacts.NextPoint()
            Case Keys.Enter
                m_Contacts.ClickOnPoint()
        End Select
    End Sub

    Private Sub HiddenLetter_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Dim lSprite As SpriteClass

        ' Order matters: stop always works; while NewGameTimer waits, any click starts the next
        ' word at once; during the reward animation other clicks are ignored.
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

        If RewardTimer.Enabled Then Exit Sub

        ' Replays the word but does not end the handler, so a letter under the same point is still
        ' handled.
        If m_WordImage.IsUnder(e.X, e.Y, False) Then
            m_WordImage.PlaySpeech(False)
        End If

        For Each lSprite In m_WordLetters
            If lSprite.IsUnder(e.X, e.Y, True) Then
                lSprite.PlaySpeech(False)
                Exit Sub
            End If
        Next

        For Each lSprite In m_SelectLetters
            If lSprite.IsUnder(e.X, e.Y, False) Then
                ' The choice is only marked here and judged on ShowLetterTimer's tick, so it is
                ' seen and heard first. Refresh draws it whole, since Paint draws active letters
                ' after the pictures.
                lSprite.m_bActive = True
                Me.Refresh()

                If g_Profile.m_LetterSound(g_GameId) Then
                    PlayLetterSound(g_GameId, False, False)
                End If

                If g_Profile.m_LetterSpeech(g_GameId) Then
                    lSprite.PlaySpeech(False)
                End If

                ShowLetterTimer.Start()
                Exit Sub
            End If
        Next
    End Sub

    Private Sub HiddenLetter_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim lSprite As SpriteClass

        Me.Cursor = Cursors.Default

        ' Both buttons return to frame 1 on every move, then the one under the pointer takes frame
        ' 2.
        m_StopBtn.SetFrame(1, True)
        m_NextBtn.SetFrame(1, True)

        If m_StopBtn.IsUnder(e.X, e.Y, False) Then
            m_StopBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If

        If m_NextBtn.IsUnder(e.X, e.Y, False) Then
            m_NextBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If

        For Each lSprite In m_SelectLetters
            If lSprite.IsUnder(e.X, e.Y, False) Then
                Me.Cursor = Cursors.Hand
                Exit For
            End If
        Next

        For Each lSprite In m_WordLetters
            If lSprite.IsUnder(e.X, e.Y, True) Then
                Me.Cursor = Cursors.Hand
                Exit For
            End If
        Next

        If m_WordImage.IsUnder(e.X, e.Y, False) Then
            Me.Cursor = Cursors.Hand
        End If

        'set new cursor position
        If (g_Profile.m_ExtraCursor And CInt(Me.Cursor.Equals(Cursors.Hand))) Then
            g_Cursor.SetPos(e.X - (g_Cursor.m_Rect.Width / 2), e.Y - (g_Cursor.m_Rect.Height / 2))
            g_Cursor.m_bVisible = True
        Else
            g_Cursor.m_bVisible = False
        End If


        Me.Refresh()
    End Sub

    Private Sub HiddenLetter_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim lSprite As SpriteClass
        Dim lRect As Rectangle

        m_BgImage.Draw(e.Graphics, False)

        ' Tree-slot letters are drawn before the tree so it covers them; the other letters are
        ' drawn before the pictures for the same reason.
        For Each lSprite In m_SelectLetters
            If lSprite.m_Rect.Y = m_TreePos.Y Then
                lSprite.Draw(e.Graphics, False)
            End If
        Next
        m_TreeImage.Draw(e.Graphics, False)
        For Each lSprite In m_SelectLetters
            If lSprite.m_Rect.Y <> m_TreePos.Y Then
                lSprite.Draw(e.Graphics, False)
            End If
        Next

        For Each lSprite In m_Items
            lSprite.Draw(e.Graphics, False)
        Next

        If Me.Cursor.Equals(Cursors.Hand) Then
            g_Cursor.Draw(e.Graphics, False)
        End If

        ' The active choice is drawn again above the pictures so it shows in full.
        For Each lSprite In m_SelectLetters
            If lSprite.m_bActive Then
                lSprite.Draw(e.Graphics, False)
            End If
        Next

        For Each lRect In m_LetterRects
            e.Graphics.FillRectangle(Brushes.Azure, lRect)
            e.Graphics.DrawRectangle(Pens.Black, lRect)
        Next
        m_WordImage.Draw(e.Graphics, True)

        For Each lSprite In m_WordLetters
            lSprite.Draw(e.Graphics, True)
        Next

        m_Reward.Draw(e.Graphics, False)
        m_StopBtn.Draw(e.Graphics, False)
        m_NextBtn.Draw(e.Graphics, False)
        g_HelpTxt.DrawString(e.Graphics)
    End Sub

    Private Sub ShowLetterTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowLetterTimer.Tick
        Dim lSprite As SpriteClass

        ' Stopping at once makes the timer a one-shot delay after each click.
        ShowLetterTimer.Stop()

        For Each lSprite In m_SelectLetters
            If lSprite.m_bActive Then
                If IsLetterCorrect(lSprite.m_Text) Then
                    lSprite.m_bVisible = True
                    Me.Refresh()

                    ' While a hidden letter remains, NextLetter replaces m_SelectLetters with the
                    ' next round. False means the word is complete, and the round ends with speech
                    ' and the reward.
                    If NextLetter() = False Then
                        ' Contacts are switched off so nothing can be picked while the reward
                        ' plays.
                        m_Contacts.m_bActive = False

                        If g_Profile.m_WordSound(g_GameId) Then
                            PlayWordSound(g_GameId)
                        End If

                        If g_Profile.m_WordSpeech(g_GameId) Then
                            m_WordImage.PlaySpeech(True)
                        End If

                        ShowReward()
                        ' Exit For skips the reset below, so the last chosen letter stays active
                        ' and on top during the reward.
                        Exit For
                    Else
                        PlaySound.PlaySoundAPI("sfx\correct.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
                    End If
                Else
                    PlaySound.PlaySoundAPI("sfx\wrong.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
                End If
            End If
            ' Each choice visited is cleared for the next click.
            lSprite.m_bActive = False
        Next

        Me.Refresh()
    End Sub

    Private Sub RewardTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RewardTimer.Tick
        If g_Profile.m_EndMusic(g_GameId) Then
            Dim lTime As DateTime
            Dim lRnd As Random

            lTime = DateTime.Now
            lRnd = New Random(lTime.Millisecond)

            ' At frame 1 of each pass, one of rabbit1 to rabbit4 plays at random.
            If m_Reward.GetFrame = 1 Then
                PlaySound.PlaySoundAPI("sfx\rabbit" & lRnd.Next(1, 5).ToString & ".wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
            End If
        End If

        ' False from NextFrame ends the animation, and NewGameTimer then counts down to the next
        ' word; a click can cut that wait short.
        If m_Reward.NextFrame(True, True) = False Then
            RewardTimer.Stop()
            NewGameTimer.Start()
        End If
        If m_Reward.IsLastFrame Then
            ' The last frame is held for 2 seconds instead of 250 ms.
            RewardTimer.Interval = 2000
        End If
        Me.Refresh()
    End Sub

    Private Sub NewGameTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
        ' Stopped first so it fires only once per reward.
        NewGameTimer.Stop()
        NewGame()
    End Sub

End Class
