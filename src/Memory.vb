' Runs a pairs memory game on a form: each game deals shuffled pairs of letter or word cards over
' a grid, under a background animal picture. Load reads the word list and settings, lays out the
' grid once in SetupForm, then NewGame deals the cards. A click turns a card face up and records
' its pair ID. When a second card is turned, HideTimer starts, and its tick removes a matched pair
' and turns the other cards back down. When the last pair is gone, the animal's sound and end
' music play, and NewGameTimer deals a fresh game once the music's interval has passed.
Option Strict Off
Option Explicit On

Public Class Memory

    Private m_BgImage As New SpriteClass
    Private m_StopBtn As New SpriteClass
    Private m_NextBtn As New SpriteClass
    Private m_Frame As New SpriteClass
    Private m_BgAnimal As New SpriteClass
    Private m_WordList As New WordList

    ''' <summary>
    ''' Each pair is stored as two consecutive entries that share the same m_ID, which is the odd
    ''' loop index used when the pair was dealt.
    ''' </summary>
    Private m_Cards As New Collection ' of sprites, the question/image cards
    ''' <summary>
    ''' Filled once by SetupForm and reused by every game; NewGame shuffles a copy of it, and
    ''' AddContacts compares it against card rects to find the grid cells that are still occupied.
    ''' </summary>
    Private m_CardPos As New Collection ' of RectangleF, contains the card pos
    Private m_CapLetters As New Collection ' of sprites
    Private m_NonCapLetters As New Collection ' of sprites

    Private m_CardAreaRect As Rectangle
    Private m_FrameRect As Rectangle

    ''' <summary>
    ''' Number of cards turned face up in the current turn, from 0 to 2; clicks on cards are ignored
    ''' while it is 2 or more.
    ''' </summary>
    Private m_NumVisible As Integer = 0
    ''' <summary>
    ''' ID of the first card turned this turn; 0 means none, which is safe because card IDs start at
    ''' 1.
    ''' </summary>
    Private m_LastId As Integer = 0
    ''' <summary>
    ''' Set when the second card turned has the same ID as the first, so the next HideTimer tick
    ''' removes that pair.
    ''' </summary>
    Private m_RemovePair As Boolean = False

    Private m_Pen As New Pen(Color.Black, 2)

    Private m_Contacts As New Contacts

    Private m_EndMusic As New MMedia

    ''' <summary>
    ''' Default only; Load replaces it with the profile setting before SetupForm uses it to size the
    ''' grid.
    ''' </summary>
    Private m_NumCards As Integer = 8

    Private Sub Memory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' setup wordlist
        If SetupWordList(g_GameId, m_WordList) = False Then
            ' Without a usable word list the form closes, and Exit Sub keeps the rest of the setup
            ' from running.
            Me.Close()
            Exit Sub
        End If

        Language.SetLetterPath(g_Profile.m_UseCaps(g_GameId))

        LoadAllLetterImages(Me, m_CapLetters, True, False, True)
        SetAllLettersBackground(m_CapLetters, True, Color.White)
        SetAllLettersBorder(m_CapLetters, Color.Black, 1)
        LoadAllLetterImages(Me, m_NonCapLetters, False, False, True)
        SetAllLettersBackground(m_NonCapLetters, True, Color.White)
        SetAllLettersBorder(m_NonCapLetters, Color.Black, 1)

        LoadGfx()

        ' load game settings
        m_NumCards = g_Profile.m_GameSettingA(g_GameId)
        ' With Option Strict Off the Double result is converted to milliseconds implicitly; a
        ' setting of 4 gives 4 / 2 * 1000 = 2000 ms.
        HideTimer.Interval = g_Profile.m_GameSettingC(g_GameId) / 2 * 1000

        ' SetupForm must run after m_NumCards is read, because the number of grid columns and rows
        ' comes from it.
        SetupForm()
        NewGame()

        g_HelpTxt.ShowHelpText(g_GameId, Me)

    End Sub

    Private Sub LoadGfx()

        ' load stop/next btn
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me, 0)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next0.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next1.png", Me, 0)

        LoadRndAnimal()

    End Sub

    Private Sub Memory_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        StopTimers()

        m_BgImage.CleanUp()
        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_Frame.CleanUp()
        m_BgAnimal.CleanUp()

        CleanUpSpriteColl(m_Cards)
 
        CleanUpSpriteColl(m_CapLetters)
        CleanUpSpriteColl(m_NonCapLetters)

        m_Pen.Dispose()

        m_Contacts.CleanUp()

        m_EndMusic.CloseMedia()

    End Sub

    Private Sub StopTimers()

        NewGameTimer.Stop()
        HideTimer.Stop()

    End Sub

    Private Sub LoadRndAnimal()
        ' Takes the next word from the same list the word cards draw from, so each call moves the
        ' list forward by one.
        Dim wordInfo As WordDataClass = m_WordList.NextWord

        m_BgAnimal.CleanUp()

        If (g_Licence.ISDEMO) Then
            wordInfo.imageStr = "dog.png"
        End If
        m_BgAnimal.Load(Language.m_ImagePath & wordInfo.imageStr, Me, 0)

        ' load speech for animal
        m_BgAnimal.m_Speech = wordInfo.imageStr.Substring(0, wordInfo.imageStr.Length - 4) & ".wav"
        If (g_Licence.ISDEMO) Then
            m_BgAnimal.m_Speech = "dog.wav"
        End If
        m_BgAnimal.m_Speech = AppPath() & "\sfx\animals\" & m_BgAnimal.m_Speech

        ' The animal is placed over the card area. It is painted before the cards, so it shows
        ' through as pairs are removed. When Load first calls this method, m_CardAreaRect has not
        ' been computed yet; NewGame calls it again after SetupForm.
        m_BgAnimal.m_Rect = m_CardAreaRect

        m_BgAnimal.SetImageHeight(75)

    End Sub

    Private Sub SetupForm()
        Dim cols As Integer = 4

        m_StopBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_StopBtn.SetPos(10, 10)
        m_NextBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_NextBtn.SetPos(Me.ClientRectangle.Width - m_NextBtn.m_Rect.Width - 10, 10)

        ' The frame fills the client below the buttons, with a 5% margin at the sides and bottom.
        m_FrameRect = New Rectangle(Me.ClientRectangle.Width * 0.05, Me.ClientRectangle.Height * 0.1, Me.ClientRectangle.Width * 0.9, Me.ClientRectangle.Height * 0.85)

        ' The card area leaves 6% of the frame on each side for the frame's border art.
        m_CardAreaRect = m_FrameRect
        m_CardAreaRect.Inflate(-m_FrameRect.Width * 0.06, -m_FrameRect.Height * 0.06)

        ' Four columns, five for 20 cards, so 4..20 cards give 4x1, 4x2, 4x3, 4x4 and 5x4 grids.
        ' The cells keep a 4:3 shape and the grid is centred in the card area.
        If (m_NumCards > 16) Then cols = 5
        ' Rows come from integer division, so with the default 8 cards this gives 4 columns and 2
        ' rows, and with 20 cards it gives 5 columns and 4 rows.
        FitRectCollToArea(m_CardPos, m_CardAreaRect, cols, m_NumCards \ cols, 10, 10, True, 4, 3, True)

    End Sub

    Private Sub NewGame()
        Dim i As Integer
        Dim capCard, nonCapCard As SpriteClass
        Dim newPos As RectangleF
        Dim spriteCard, spriteCardText As SpriteClass
        Dim index As Integer
        Dim tempColl As Collection
        Dim rndColl As Collection
        Dim wordInfo As WordDataClass
        Dim cardSprite As SpriteClass
        Dim min As Single = 200
        Dim fontSize As Single

        ' Stopping the timers first keeps a pending hide or restart tick from acting on the cards
        ' that are about to be replaced.
        StopTimers()

        m_RemovePair = False
        m_NumVisible = 0
        m_LastId = 0

        LoadRndBackground(Me, m_BgImage, Me.ClientRectangle)
        LoadRndFrame(Me, m_Frame, m_FrameRect)

        LoadRndAnimal()

        m_Frame.SetBorder(Color.Black, 2)

        ' The shared letter sprites are hidden and moved to the client's bottom-right corner, so
        ' only the card sprites that borrow their images are drawn and hit-tested.
        For i = 1 To m_CapLetters.Count
            capCard = CType(m_CapLetters(i), SpriteClass)
            nonCapCard = CType(m_NonCapLetters(i), SpriteClass)
            capCard.m_bVisible = False
            nonCapCard.m_bVisible = False
            capCard.SetPos(Me.ClientRectangle.Width, Me.ClientRectangle.Height)
            nonCapCard.SetPos(Me.ClientRectangle.Width, Me.ClientRectangle.Height)
        Next

        ' create collection to store the index
        tempColl = New Collection
        ' Shuffled letter indices, read only at the odd loop positions, so each pair gets a
        ' different random letter.
        For i = 1 To m_CapLetters.Count
            tempColl.Add(i)
        Next

        ' shuffle the collection
        ShuffleCollection(tempColl)

        ' create collection to store the cardPos
        rndColl = New Collection
        ' The shuffled copy of the grid cells is dealt out in order: the first card of pair i
        ' takes cell i and its partner takes cell i + 1.
        For Each newPos In m_CardPos
            rndColl.Add(newPos)
        Next

        ' shuffle the collection
        ShuffleCollection(rndColl)

        ' remove cards
        CleanUpSpriteColl(m_Cards)

        ' temp setup
        For i = 1 To m_CardPos.Count Step 2
            spriteCard = New SpriteClass
            spriteCardText = New SpriteClass

            ' select we are going to get
            index = tempColl(i)

            spriteCard.m_ID = i
            spriteCardText.m_ID = i

            ' A non-zero setting deals words, pairing a picture card with a text card that both
            ' speak the word; otherwise it deals letters.
            If (g_Profile.m_GameSettingD(g_GameId) <> 0) Then
                ' use words
                wordInfo = m_WordList.NextWord()
                spriteCard.Load(Language.m_ImagePath & wordInfo.imageStr, Me, 0)
                spriteCard.m_Speech = Language.m_SpeechPath & wordInfo.sound

                ' text card
                spriteCardText.m_Speech = Language.m_SpeechPath & wordInfo.sound
                spriteCardText.m_Text = wordInfo.word
                spriteCardText.m_TextRect = rndColl(i + 1)
                spriteCardText.FitDrawText(spriteCardText.m_Text, Me)
            Else
                ' use letters
                If (g_Profile.m_GameSettingB(g_GameId) = 1) Then
                    ' use both upper and lowercase letters, set image to uppercase and text to non caps

                    ' set image to caps
                    spriteCard.SetExternalImages(CType(m_CapLetters(index), SpriteClass), True)

                    ' set text to non caps
                    spriteCardText.SetExternalImages(CType(m_NonCapLetters(index), SpriteClass), True)

                Else
                    ' use either upper or lowercase
                    If (g_Profile.m_UseCaps(g_GameId) <> 0) Then
                        spriteCard.SetExternalImages(CType(m_CapLetters(index), SpriteClass), True)
                        spriteCardText.SetExternalImages(CType(m_CapLetters(index), SpriteClass), True)

                    Else
                        spriteCard.SetExternalImages(CType(m_NonCapLetters(index), SpriteClass), True)
                        spriteCardText.SetExternalImages(CType(m_NonCapLetters(index), SpriteClass), True)

                    End If
                End If

                ' In every letter mode the spoken sound comes from the capital-letter sprite with
                ' the same index, so both cards of a pair sound the same.
                spriteCard.m_Speech = m_CapLetters(index).m_Speech
                spriteCardText.m_Speech = m_CapLetters(index).m_Speech
            End If

            ' set pos
            spriteCard.SetRect(rndColl(i))
            spriteCardText.SetRect(rndColl(i + 1))

            spriteCard.SetImageHeight(90)
            spriteCardText.SetImageHeight(90)

            ' Only the image card is checked, but when its image is wider than its cell, both
            ' cards of the pair are resized by width so the two stay the same size.
            If (spriteCard.m_ImageRect.Width > spriteCard.m_Rect.Width) Then
                spriteCard.SetImageWidth(90)
                spriteCardText.SetImageWidth(90)
            End If

            ' make sure the cards are invisible
            spriteCard.m_bVisible = False
            spriteCardText.m_bVisible = False
            spriteCard.m_bTextVisible = False
            spriteCardText.m_bTextVisible = False

            spriteCard.SetBackground(Color.FromArgb(&HFFD9ECFF))
            spriteCardText.SetBackground(Color.FromArgb(&HFFD9ECFF))
            spriteCard.SetBorder(Color.Black, 3)
            spriteCardText.SetBorder(Color.Black, 3)
            spriteCard.SetTextBackground(Color.FromArgb(&HFFD9ECFF))
            spriteCardText.SetTextBackground(Color.FromArgb(&HFFD9ECFF))
            spriteCard.SetTextBorder(Color.Black, 3)
            spriteCardText.SetTextBorder(Color.Black, 3)

            m_Cards.Add(spriteCard)
            m_Cards.Add(spriteCardText)
        Next

        ' set same size on all words

        ' get minimum font 
        For Each cardSprite In m_Cards
            fontSize = cardSprite.GetFontSize()
            If (fontSize < min And fontSize > 0) Then
                min = fontSize
            End If
        Next

        For Each cardSprite In m_Cards
            ' set to mininmum font size
            cardSprite.SetFontSize(min)
        Next

        ' Must run after the cards are placed, because a contact is added only for grid cells
        ' whose rect matches a card's rect.
        AddContacts()

        ' stop/next button
        m_StopBtn.m_bVisible = (g_Profile.m_StopGamesBtn <> 0)
        m_NextBtn.m_bVisible = (g_Profile.m_StopGamesBtn <> 0)

        Refresh()

        ' demo
        If (IsDemoPlayed(g_GameId, 2)) Then
            Me.Close()
        End If

    End Sub

    Private Sub RemovePairId(ByVal anId As Integer)
        Dim i As Integer

        ' remove cards with id
        For i = 1 To m_Cards.Count
            ' Collection.Remove shifts the later items down, and the For bound was fixed before
            ' the loop started, so each loop removes one match and exits at once; the second loop
            ' removes the pair's other card.
            If (m_Cards(i).m_ID = anId) Then
                m_Cards(i).CleanUp()
                m_Cards.Remove(i)
                Exit For
            End If
        Next

        For i = 1 To m_Cards.Count
            If (m_Cards(i).m_ID = anId) Then
                m_Cards(i).CleanUp()
                m_Cards.Remove(i)
                Exit For
            End If
        Next

    End Sub

    Private Sub PlayAnimalSounds()

        m_BgAnimal.PlaySpeech(True)

        ' The end music's returned value becomes the restart delay, so the next game is dealt
        ' after it; a click while this timer runs starts the next game early.
        NewGameTimer.Interval = PlayRndEndMusic(m_EndMusic, g_GameId)
        NewGameTimer.Start()

    End Sub

    Private Sub AddContacts()
        Dim cardPos As RectangleF
        Dim sprite As SpriteClass

        m_Contacts.ClearPoints()

        ' add buttons
        For Each cardPos In m_CardPos
            ' Contacts follow the grid order in m_CardPos rather than card order, and cells whose
            ' pair was removed get no contact.
            For Each sprite In m_Cards
                If (cardPos = sprite.m_Rect) Then
                    m_Contacts.AddRect(cardPos, 2)
                End If
            Next
        Next

        If (g_Profile.m_StopGamesBtn <> 0) Then
            m_Contacts.AddRect(m_StopBtn.m_Rect, 0)
        End If

        If (g_Profile.m_OneContact <> 0) Then
            m_Contacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME, False)
        End If

        ' set active
        m_Contacts.m_bActive = (g_Profile.m_OneContact Or g_Profile.m_TwoContacts)

    End Sub

#Region "Navigation"
    Private Sub Memory_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                Me.Close()

            Case System.Windows.Forms.Keys.PageDown
                NewGame()

            ' Space moves to the next contact point and Enter clicks the current one, so the game
            ' can be played without a mouse.
            Case System.Windows.Forms.Keys.Space
                m_Contacts.NextPoint()

            Case System.Windows.Forms.Keys.Enter
                m_Contacts.ClickOnPoint()

        End Select

    End Sub

    Private Sub Memory_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Dim card As SpriteClass

        ' check btn
        If (m_StopBtn.IsUnder(e.X, e.Y, False)) Then
            Me.Close()

            Exit Sub
        End If

        ' While the restart timer is running the round is over, so any click stops the music and
        ' deals a new game at once.
        If (NewGameTimer.Enabled) Then
            m_EndMusic.StopMedia()
            NewGame()

            Exit Sub
        End If

        If (m_NextBtn.IsUnder(e.X, e.Y, False)) Then
            NewGame()

            Exit Sub
        End If

        ' check cards
        If (m_NumVisible >= 2) Then Exit Sub

        For Each card In m_Cards
            ' is it under the mouse
            If (card.IsUnder(e.X, e.Y, True)) Then
                ' is it visible
                If (card.m_bVisible = False) Then
                    ' make card visible
                    card.m_bVisible = True
                    card.m_bTextVisible = True

                    Refresh()

                    ' play sound
                    If (g_Profile.m_LetterSound(g_GameId) <> 0) Then
                        PlayLetterSound(g_GameId, False, False)
                    End If
                    If (g_Profile.m_LetterSpeech(g_GameId) <> 0) Then
                        card.PlaySpeech(False)
                    End If

                    m_NumVisible = m_NumVisible + 1

                    ' set interval to wait before hiding
                    HideTimer.Interval = g_Profile.m_GameSettingC(g_GameId) * 1000

                    ' check pair
                    If (m_LastId = 0) Then
                        ' set last id
                        m_LastId = card.m_ID
                    Else
                        ' id's are the same and we got a pair
                        If (m_LastId = card.m_ID) Then
                            m_RemovePair = True
                        End If
                    End If

                    ' start hidetimer?
                    If (m_NumVisible > 1) Then
                        HideTimer.Start()
                    End If
                End If

                card.Invalidate()

                Exit For
            End If
        Next

    End Sub

    Private Sub Memory_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim card As SpriteClass

        Me.Cursor = Cursors.Default
        ' check btn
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

        For Each card In m_Cards
            If (card.IsUnder(e.X, e.Y, True)) Then
                Me.Cursor = Cursors.Hand

                Exit For
            End If
        Next

        ' draw cursors
        If (g_Profile.m_ExtraCursor And (Me.Cursor = Cursors.Hand)) Then
            ' Centres the extra cursor sprite on the pointer; it is shown only while the hand
            ' cursor is active over a button or card.
            g_Cursor.SetPos(e.X - g_Cursor.m_Rect.Width / 2, e.Y - g_Cursor.m_Rect.Height / 2)
            g_Cursor.m_bVisible = True
            g_Cursor.Invalidate()
        Else
            g_Cursor.m_bVisible = False
        End If

    End Sub

    Private Sub Memory_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim card As SpriteClass

        ' Later draws cover earlier ones: background, frame, animal, card area outline, cards,
        ' buttons, cursor, then help text on top.
        m_BgImage.Draw(e.Graphics, False)
        m_Frame.Draw(e.Graphics, False)
        m_BgAnimal.Draw(e.Graphics, False)

        e.Graphics.DrawRectangle(m_Pen, m_CardAreaRect)

        For Each card In m_Cards
            card.Draw(e.Graphics, True)
            card.DrawString(e.Graphics, True)
        Next

        m_StopBtn.Draw(e.Graphics, False)
        m_NextBtn.Draw(e.Graphics, False)

        ' draw the cursor if used
        If (Me.Cursor = Cursors.Hand) Then
            g_Cursor.Draw(e.Graphics, False)
        End If

        g_HelpTxt.DrawString(e.Graphics)

    End Sub

#End Region

    Private Sub HideTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideTimer.Tick
        Dim card As SpriteClass

        HideTimer.Stop()

        ' A matched pair is removed before the remaining cards are hidden, so the hiding loop
        ' below only touches cards still in play.
        If (m_RemovePair = True) Then
            Me.Cursor = Cursors.Default
            m_RemovePair = False
            RemovePairId(m_LastId)

            ' update contacts
            AddContacts()

            Refresh()

            ' An empty collection means the last pair was just removed, which ends the round with
            ' the animal's sound and the end music.
            If (m_Cards.Count = 0) Then
                PlayAnimalSounds()
            Else
                PlayRndShowSnd(True)
            End If
        End If

        ' make cards invisible again
        For Each card In m_Cards
            card.m_bVisible = False
            card.m_bTextVisible = False
        Next

        ' reset halftimer
        HideTimer.Interval = g_Profile.m_GameSettingC(g_GameId) / 2 * 1000

        m_NumVisible = 0
        m_LastId = 0

        Me.Refresh()

    End Sub

    Private Sub NewGameTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick

        ' Stopping before NewGame keeps the timer from firing again, and NewGame stops both timers
        ' as well.
        NewGameTimer.Stop()
        NewGame()

    End Sub

End Class
