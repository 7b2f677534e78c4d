' Runs a word-matching game: each cow carries a picture for a word, the word is shown as text
' beside a growing flower, and the player clicks the cow whose picture matches. Load sets up the
' word list, graphics and cow layout once. NewGame then deals a word to every cow, and NextWord
' picks a random active cow as the target. A click drives a chain of timers, each stopping itself
' before starting the next: BeeTimer flies the bee, CowTimer animates the cow and judges the
' match, NewRoundTimer picks the next word or ends the game, and NewGameTimer restarts after the
' end music. Clicks on cows are ignored while any of these timers run.
Imports System.Drawing
Public Class WordCows

    Private m_BgImage As New SpriteClass
    Private m_StopBtn As New SpriteClass
    Private m_NextBtn As New SpriteClass
    ''' <summary>
    ''' Frame source shared by every cow sprite through SetExternalImages: frames 1 to 8 are the
    ''' "poorcow" images and frames 9 to 21 the "happycow" images, so CowTimer_Tick tests frame 8
    ''' and jumps to 9.
    ''' </summary>
    Private m_Cow As New SpriteClass
    Private m_Flower As New SpriteClass
    Private m_Bee As New SpriteClass
    Private m_BeeOnCow As New SpriteClass
    Private m_TextSprite As New SpriteClass

    ''' <summary>
    ''' Collections here are 1-based; m_Cows, m_CowPosRect and m_Images share the same index, which
    ''' is also stored as each cow's and picture's m_ID string.
    ''' </summary>
    Private m_WordList As New WordList
    Private m_Images As New Collection
    Private m_Cows As New Collection
    Private m_CowPosRect As New Collection

    Private m_TextRect As Rectangle
    ''' <summary>
    ''' m_ID of the cow whose word is currently displayed; CowTimer_Tick compares the clicked cow's
    ''' m_ID with it.
    ''' </summary>
    Private m_WordIndex As Integer = 1
    ''' <summary>
    ''' Index into m_Cows of the last clicked cow, written by the click handler and read by
    ''' CowTimer_Tick and NewRoundTimer_Tick.
    ''' </summary>
    Private m_ClickIndex As Integer = 1
    ''' <summary>
    ''' Hotspots that the Space and Enter keys step through and activate; they are switched off
    ''' while a click animation runs and restored afterwards.
    ''' </summary>
    Private m_Contacts As New Contacts

    Private m_EndMusic As New MMedia

    ''' <summary>
    ''' Replaced by the profile setting in SetupForm before any cow is laid out.
    ''' </summary>
    Private m_NumCows As Integer = 4

    Private Sub WordCows_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If no word list can be set up for this game the form closes before any graphics are
        ' loaded.
        If SetupWordList(g_GameId, m_WordList) = False Then
            Me.Close()
            Exit Sub
        End If
        SetLetterPath(g_Profile.m_UseCaps(g_GameId))
        LoadGfx()
        SetupForm()
        NewGame()
        g_HelpTxt.ShowHelpText(g_GameId, Me)
    End Sub

    ''' <summary>
    ''' Each Load call appends a frame, so file order fixes frame numbers: buttons get a normal
    ''' frame 1 and a hover frame 2, the flower 19 growth frames, the bee 5 flight frames.
    ''' </summary>
    Private Sub LoadGfx()
        m_BgImage.Load(AppPath() & "\gfx\wordcows\background.png", Me)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next0.png", Me)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next1.png", Me)

        For n As Integer = 0 To 18
            If n < 10 Then
                m_Flower.Load(AppPath() & "\gfx\wordcows\flower0" & n.ToString & ".png", Me)
            Else
                m_Flower.Load(AppPath() & "\gfx\wordcows\flower" & n.ToString & ".png", Me)
            End If
        Next

        For n As Integer = 1 To 8
            m_Cow.Load(AppPath() & "\gfx\wordcows\poorcow" & n.ToString & ".png", Me)
        Next

        For n As Integer = 1 To 13
            If n < 10 Then
                m_Cow.Load(AppPath() & "\gfx\wordcows\happycow0" & n.ToString & ".png", Me)
            Else
                m_Cow.Load(AppPath() & "\gfx\wordcows\happycow" & n.ToString & ".png", Me)
            End If
        Next

        For n As Integer = 1 To 5
            m_Bee.Load(AppPath() & "\gfx\wordcows\bee" & n.ToString & ".png", Me)
        Next

        m_BeeOnCow.Load(AppPath() & "\gfx\wordcows\beeoncow.png", Me)
    End Sub

    ''' <summary>
    ''' Timers are stopped first so that no tick runs against sprites that are being cleaned up.
    ''' </summary>
    Private Sub WordCows_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        StopTimers()
        m_BgImage.CleanUp()
        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_Cow.CleanUp()
        m_Flower.CleanUp()
        m_Bee.CleanUp()
        m_BeeOnCow.CleanUp()
        m_TextSprite.CleanUp()
        CleanUpSpriteColl(m_Images)
        CleanUpSpriteColl(m_Cows)
        m_Contacts.CleanUp()
        m_EndMusic.CloseMedia()
    End Sub

    Private Sub StopTimers()
        NewGameTimer.Stop()
        FlowerTimer.Stop()
        BeeTimer.Stop()
        CowTimer.Stop()
        NewRoundTimer.Stop()
    End Sub

    Private Sub SetupForm()
        Dim n As Integer, m_XPos, m_YPos, m_Width, clickCircles As Single

        ' Layout numbers below are in pixels of a 1024-high background; at a client height of 768
        ' the factor is 0.75, so the text box starts 150 pixels right of the flower.
        Dim ScaleFactor As Single = Me.ClientRectangle.Height / 1024 ' the background height is the base

        m_BgImage.SetRect(Me.ClientRectangle)

        m_StopBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_StopBtn.SetPos(10, 10)

        m_NextBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_NextBtn.SetPos((Me.ClientRectangle.Width - m_NextBtn.m_Rect.Width - 10), 10)

        ' The flower is scaled to the full client height and kept at the left edge; the cows fill
        ' the space to its right.
        m_Flower.SetHeight(Me.ClientRectangle.Height, True)
        m_Flower.m_Rect.X = 0

        m_TextRect.X = m_Flower.m_Rect.X + 200 * ScaleFactor
        m_TextRect.Y = m_Flower.m_Rect.Y + 80 * ScaleFactor
        m_TextRect.Width = 260 * ScaleFactor
        m_TextRect.Height = 80 * ScaleFactor

        m_TextSprite.m_Rect = m_TextRect

        m_NumCows = g_Profile.m_GameSettingA(g_GameId)
        m_XPos = m_Flower.m_Rect.Right
        m_YPos = 0
        ' Cow cell width is the space right of the flower less 10% of the form width; cell height
        ' splits the form height over half the cow count.
        m_Width = (Me.ClientRectangle.Width - m_Flower.m_Rect.Right) - (Me.ClientRectangle.Width * 0.1)
        clickCircles = Me.ClientRectangle.Height / (m_NumCows / 2)

        ' With more than two cows the cells are halved in width, giving two cows per row; with 4
        ' cows each cell is half the free width and half the form height.
        If m_NumCows > 2 Then ' This is a dirty fix because otherwise the cows are too fat
            m_Width = m_Width / 2
        End If

        ' With two cows the height would be the full form, so it is halved and each cow gets its
        ' own row.
        If m_NumCows = 2 Then
            clickCircles = clickCircles / 2
        End If

        For n = 1 To m_NumCows
            Dim m = New RectangleF(m_XPos, m_YPos, m_Width, clickCircles)

            m_CowPosRect.Add(m)
            m_XPos += m_Width

            ' Starts a new row after the second and fourth cell, or after every cell when there
            ' are only two cows.
            If n = 2 Or n = 4 Or m_NumCows = 2 Then
                m_YPos += clickCircles
                m_XPos = m_Flower.m_Rect.Right
            End If

        Next

        CleanUpSpriteColl(m_Cows)

        For n = 1 To m_NumCows
            Dim cowSprite = New SpriteClass
            Dim m = DirectCast(m_CowPosRect(n), RectangleF)

            ' Cows share m_Cow's frames but keep their own position and frame number.
            cowSprite.SetExternalImages(m_Cow)
            cowSprite.PlaceInRect(m)
            cowSprite.SetImageHeight(90)
            m_Cows.Add(cowSprite)
        Next

        ' The bee-on-cow picture is sized once against the first cell; Paint redraws it at each
        ' fed cow's rectangle.
        m_BeeOnCow.PlaceInRect(DirectCast(m_CowPosRect(1), RectangleF))
        m_BeeOnCow.SetImageHeight(90)

        SetupBee()
    End Sub

    Private Sub SetupBee()
        ' Six possible bee positions in 1024-high coordinates; Next(0, 6) returns 0 to 5, so any
        ' of them can be chosen. At height 768 entry 2 becomes (97.5, 412.5).
        Dim X_Pos() As Single = {200, 165, 130, 115, 130, 190} ' the base numbers are from 1024 pixels high
        Dim Y_Pos() As Single = {340, 435, 550, 655, 760, 855}
        Dim rnd As System.Random = New System.Random(DateTime.Now.Millisecond)
        Dim ScaleFactor As Single = Me.ClientRectangle.Height / 1024
        Dim n = rnd.Next(0, 6)

        m_Bee.SetHeight(m_Bee.m_OrigH * ScaleFactor, True)
        m_Bee.SetPos(X_Pos(n) * ScaleFactor, Y_Pos(n) * ScaleFactor)
        m_Bee.SetFrame(1, True)
        m_Bee.m_bVisible = True

    End Sub

    Private Sub NewGame()
        Dim cowSprite As SpriteClass

        StopTimers()
        LoadRndWords()
        m_Flower.SetFrame(1, True)
        ' m_ID on the flower holds the frame number it should grow to for the current word;
        ' FlowerTimer_Tick raises it by 3 each word.
        m_Flower.m_ID = 3

        For n = 1 To m_Cows.Count
            cowSprite = DirectCast(m_Cows(n), SpriteClass)
            cowSprite.SetFrame(1, True)
            cowSprite.m_bActive = True
        Next

        AddContacts()

        m_StopBtn.m_bVisible = g_Profile.m_StopGamesBtn
        m_NextBtn.m_bVisible = g_Profile.m_StopGamesBtn

        NextWord()

        ' Checked after the game is set up, so a finished demo closes the form.
        If IsDemoPlayed(g_GameId, 2) Then
            Me.Close()
        End If


    End Sub

    ''' <summary>
    ''' Gives each cow a new word and builds a picture sprite placed inside that cow's image.
    ''' </summary>
    Private Sub LoadRndWords()
        Dim cowSprite As SpriteClass
        Dim m As Rectangle
        Dim wordData As WordDataClass
        Dim cow2Sprite As SpriteClass

        CleanUpSpriteColl(m_Images)

        For n = 1 To m_Cows.Count
            cowSprite = DirectCast(m_Cows(n), SpriteClass)
            wordData = m_WordList.NextWord()
            ' The picture box is the cow's image area moved to screen position, shifted by 20% of
            ' its size and shrunk to half; a 200 by 150 image at (400, 100) gives a box of 100 by
            ' 75 at (440, 130).
            m = Rectangle.Round(cowSprite.m_ImageRect)
            m.X = cowSprite.m_Rect.X + cowSprite.m_ImgX
            m.Y = cowSprite.m_Rect.Y + cowSprite.m_ImgY
            m.X += 0.2 * m.Width
            m.Y += 0.2 * m.Height
            m.Width = m.Width * 0.5
            m.Height = m.Height * 0.5

            cowSprite.m_ID = n.ToString
            cowSprite.m_Speech = m_SpeechPath & wordData.sound
            cowSprite.m_Text = wordData.word
            cowSprite.m_bActive = True

            cow2Sprite = New SpriteClass

            cow2Sprite.Load(m_ImagePath & wordData.imageStr, Me)
            cow2Sprite.PlaceInRect(m)
            cow2Sprite.m_ID = n.ToString
            m_Images.Add(cow2Sprite)
        Next
    End Sub

    ''' <summary>
    ''' Returns False once every cow has been fed, after advancing the flower one last frame and
    ''' clearing the text; otherwise picks a shuffled active cow as the new target and starts the
    ''' flower growth.
    ''' </summary>
    Private Function NextWord() As Boolean
        Dim cowSprite As SpriteClass
        Dim isActiveColl As Collection = New Collection()

        For Each cow As SpriteClass In m_Cows
            If cow.m_bActive = True Then
                isActiveColl.Add(cow)
            End If
        Next

        If isActiveColl.Count = 0 Then
            m_Flower.NextFrame()
            m_TextSprite.SetDrawText("", Me)
            Me.Refresh()
            Return False
        End If

        ShuffleCollection(isActiveColl)

        cowSprite = DirectCast(isActiveColl(1), SpriteClass)
        m_WordIndex = CInt(cowSprite.m_ID)

        m_TextSprite.m_TextRect = m_TextRect
        m_TextSprite.FitDrawText(cowSprite.m_Text, Me)
        m_TextSprite.m_Speech = cowSprite.m_Speech

        SetupBee()

        ' The first flower step comes after 100 ms; FlowerTimer_Tick then switches to 600 ms
        ' steps.
        FlowerTimer.Interval = 100
        FlowerTimer.Start()
        PlaySoundAPI("sfx\bee.wav")

        Return True
    End Function

    Private Sub AddContacts()

        m_Contacts.ClearPoints()
        ' The cow cells are added before the stop button, so scanning visits the cows first.
        m_Contacts.AddRectColl(m_CowPosRect)

        If g_Profile.m_StopGamesBtn Then
            m_Contacts.AddRect(m_StopBtn.m_Rect)
        End If

        If g_Profile.m_OneContact Then
            m_Contacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME)
        End If

        ' Contacts only respond when the profile enables one or two contacts.
        m_Contacts.m_bActive = (g_Profile.m_OneContact Or g_Profile.m_TwoContacts)
    End Sub

    Private Sub WordCows_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
            ' Keys.Next is the Page Down key; it stops any end music and restarts the game.
            Case Keys.Next
                m_EndMusic.StopMedia()
                NewGame()
            Case Keys.Space
                m_Contacts.NextPoint()
            Case Keys.Enter
                m_Contacts.ClickOnPoint()
        End Select
    End Sub

    Private Sub WordCows_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Dim cowSprite As SpriteClass

        If m_StopBtn.IsUnder(e.X, e.Y) = True Then
            Me.Close()
            Exit Sub
        End If

        ' While the end music runs, any click skips it and starts the next game at once.
        If NewGameTimer.Enabled Then
            m_EndMusic.StopMedia()
            NewGame()
            Exit Sub
        End If

        If m_NextBtn.IsUnder(e.X, e.Y) Then
            NewGame()
            Exit Sub
        End If

        ' Clicks on cows are ignored while the flower grows, the bee flies, the cow animates or a
        ' round or game is being switched.
        If NewGameTimer.Enabled Or NewRoundTimer.Enabled Or FlowerTimer.Enabled Then
            Exit Sub
        End If

        If BeeTimer.Enabled Or CowTimer.Enabled Then
            Exit Sub
        End If

        For n = 1 To m_Cows.Count
            cowSprite = DirectCast(m_Cows(n), SpriteClass)

            If cowSprite.IsUnder(e.X, e.Y) Then
                ' A cow already fed is inactive; clicking it only buzzes.
                If cowSprite.m_bActive = False Then
                    PlaySoundAPI("sfx\bee.wav")
                    Exit Sub
                End If

                ' Contacts are paused during the bee and cow animation and re-enabled by
                ' CowTimer_Tick.
                m_Contacts.m_bActive = False

                m_ClickIndex = n
                BeeTimer.Start()

                Exit Sub
            End If
        Next
    End Sub

    Private Sub WordCows_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim cowSprite As SpriteClass
        Me.Cursor = Cursors.Default

        m_StopBtn.SetFrame(1, True)
        m_NextBtn.SetFrame(1, True)

        If m_StopBtn.IsUnder(e.X, e.Y) = True Then
            m_StopBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If

        If m_NextBtn.IsUnder(e.X, e.Y) Then
            m_NextBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If

        For Each cowSprite In m_Cows
            If cowSprite.IsUnder(e.X, e.Y) Then
                Me.Cursor = Cursors.Hand
            End If
        Next

        ' CInt(True) is -1 in VB, so the And is non-zero only when the extra-cursor setting is on
        ' and the hand cursor is showing; the extra cursor is then centred on the mouse.
        If (g_Profile.m_ExtraCursor And CInt((Me.Cursor = Cursors.Hand))) Then
            g_Cursor.SetPos(e.X - g_Cursor.m_Rect.Width / 2, e.Y - g_Cursor.m_Rect.Height / 2)
            g_Cursor.m_bVisible = True
            g_Cursor.Invalidate()
        Else
            g_Cursor.m_bVisible = False
        End If
    End Sub

    ''' <summary>
    ''' Draw order matters: fed cows get the bee-on-cow overlay above the cow, the word pictures are
    ''' drawn above that, and buttons, extra cursor and help text come last so they stay on top.
    ''' </summary>
    Private Sub WordCows_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint   ' Paint every child sprite

        m_BgImage.Draw(e.Graphics)
        m_Flower.Draw(e.Graphics)

        For Each cowSprite As SpriteClass In m_Cows
            cowSprite.Draw(e.Graphics)
        Next

        For Each cowSprite As SpriteClass In m_Cows
            If cowSprite.m_bActive = False Then
                m_BeeOnCow.DrawAt(e.Graphics, cowSprite.m_Rect)
            End If
        Next

        For Each cowSprite As SpriteClass In m_Images
            cowSprite.Draw(e.Graphics)
        Next

        m_Bee.Draw(e.Graphics)

        ' The word is hidden while the flower is still growing and appears once FlowerTimer stops.
        If FlowerTimer.Enabled = False Then
            m_TextSprite.DrawString(e.Graphics)
        End If

        m_StopBtn.Draw(e.Graphics)
        m_NextBtn.Draw(e.Graphics)

        If Me.Cursor = Cursors.Hand Then
            g_Cursor.Draw(e.Graphics)
        End If

        g_HelpTxt.DrawString(e.Graphics)
    End Sub

    Private Sub FlowerTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlowerTimer.Tick
        FlowerTimer.Stop()
        ' Starting with target 3 at frame 1, ticks move the flower to 2 and 3; the next tick sees
        ' frame 3, sets the target to 6, plays the word and stops without restarting, so the text
        ' shows.
        If m_Flower.GetFrame() < CDbl(m_Flower.m_ID) Then
            m_Flower.NextFrame()
        Else
            m_Flower.m_ID = CDbl(m_Flower.m_ID) + 3
            m_Flower.Invalidate()

            If g_Profile.m_WordSound(g_GameId) Then
                PlayWordSound(g_GameId)
            End If

            If g_Profile.m_WordSpeech(g_GameId) Then
                m_TextSprite.PlaySpeech()
            End If

            Return
        End If

        ' Reached only after an advance; growth stops if the last flower frame is hit.
        If m_Flower.IsLastFrame() Then
            FlowerTimer.Stop()
            Return
        End If

        FlowerTimer.Start()
        FlowerTimer.Interval = 600

    End Sub

    Private Sub BeeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BeeTimer.Tick
        BeeTimer.Stop()

        ' Frame 1 starts a flight, so the bee is shown and buzzes once.
        If m_Bee.GetFrame() = 1 Then
            m_Bee.m_bVisible = True
            PlaySoundAPI("sfx\bee.wav")
        End If

        ' The bee steps one frame per tick; after its last frame it is reset and hidden, and the
        ' cow animation begins.
        If m_Bee.NextFrame() Then
            BeeTimer.Start()
        Else
            m_Bee.SetFrame(1, True)
            m_Bee.m_bVisible = False
            CowTimer.Start()
        End If
    End Sub

    Private Sub CowTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CowTimer.Tick
        Dim cowSprite As SpriteClass
        Dim rnd As System.Random
        Dim wrongWord As Boolean
        Dim n As Integer

        CowTimer.Stop()

        cowSprite = DirectCast(m_Cows(m_ClickIndex), SpriteClass)

        rnd = New System.Random(DateTime.Now.Millisecond)

        wrongWord = False

        cowSprite.NextFrame(True)

        ' Frame 8 is the last unhappy frame, where the match is judged; a correct cow becomes
        ' inactive and jumps to the first happy frame, and rnd.Next(1, 4) picks cow1, cow2 or
        ' cow3.
        If cowSprite.GetFrame() = 8 Then
            If CDbl(cowSprite.m_ID) = (m_WordIndex) Then
                cowSprite.m_bActive = False
                cowSprite.SetFrame(9, True)
                n = rnd.Next(1, 4)
                PlaySoundAPI("sfx\cow" & n.ToString & ".wav")
            Else
                PlaySoundAPI("sfx\cowangry.wav")
                wrongWord = True
            End If
            m_Contacts.m_bActive = (g_Profile.m_OneContact Or g_Profile.m_TwoContacts)
        End If

        ' A wrong match stops at frame 8 and hands over to NewRoundTimer; a correct one keeps
        ' animating until its last happy frame.
        If cowSprite.IsLastFrame() Or wrongWord Then
            NewRoundTimer.Start()
        Else

            CowTimer.Start()
        End If
    End Sub

    Private Sub NewRoundTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewRoundTimer.Tick
        NewRoundTimer.Stop()
        Dim cowsprite As SpriteClass

        cowsprite = DirectCast(m_Cows(m_ClickIndex), SpriteClass)

        ' Only a correctly matched cow reaches its last frame, so this branch moves to the next
        ' word; a wrong cow is reset to frame 1 to be tried again.
        If cowsprite.IsLastFrame() Then

            If Not NextWord() Then
                m_Contacts.m_bActive = False
                ' When no active cow is left, the new game waits for the value returned by
                ' PlayRndEndMusic plus 800 ms.
                NewGameTimer.Interval = PlayRndEndMusic(m_EndMusic, g_GameId) + 800
                NewGameTimer.Start()
            End If
        Else
            cowsprite.SetFrame(1, True)
        End If

        ' The bee is shown again at frame 1, ready for the next click.
        m_Bee.SetFrame(1, True)
        m_Bee.m_bVisible = True

        Me.Refresh()

    End Sub

    Private Sub NewGameTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
        NewGameTimer.Stop()
        NewGame()
    End Sub

End Class
