''' <summary>
''' A spelling game form in which the player builds letters on a cloud, then confirms with OK. A
''' word from the list earns a picture below the cloud, and any other letters earn a flower along
''' the bottom. Load prepares the word list, key table, graphics and layout, then NewGame. Typed
''' letters go through AddLetter, which lays sprites left to right and animates the OK button while
''' they spell a listed word. OKPress awards the prize and starts LetterTimer, which first swaps in
''' a funny letter and then clears the word. Once all five picture slots are filled, end music plays
''' and NewGameTimer restarts the game, and word editing is ignored while either timer runs.
''' </summary>
Public Class FreeWrite
    Private m_BgImage As New SpriteClass
    Private m_StopBtn As New SpriteClass
    Private m_NextBtn As New SpriteClass
    Private m_Cloud As New SpriteClass
    Private m_OKBtn As New SpriteClass
    Private m_FunnyLetter As New SpriteClass

    Private m_WordList As New WordList

    ''' <summary>
    ''' Letter sprites currently on the cloud, in typing order; as a 1-based Collection, Item(1) is
    ''' the first letter and Item(Count) the last.
    ''' </summary>
    Private m_Letters As New Collection
    ''' <summary>
    ''' Template sprites, one per alphabet letter, matched by m_Text; AddLetter builds each placed
    ''' letter from these.
    ''' </summary>
    Private m_NormalLetters As New Collection
    Private m_FunnyLetters As New Collection
    Private m_Images As New Collection
    Private m_Flowers As New Collection
    ''' <summary>
    ''' Five slot rectangles each; the number of images or flowers already shown, plus one, is the
    ''' index of the next free slot.
    ''' </summary>
    Private m_ImagePosRect As New Collection
    Private m_FlowerPosRect As New Collection
    ''' <summary>
    ''' X is where the next letter goes: it moves right by each added letter's width and back by
    ''' each removed one's.
    ''' </summary>
    Private m_LetterRect As RectangleF
    ''' <summary>
    ''' Left and right limits for letters inside the cloud, computed in SetupForm; a letter whose
    ''' right edge would pass m_EndLeft is refused.
    ''' </summary>
    Private m_StartLeft As Single = 0
    Private m_EndLeft As Single = 0
    Private m_KeyTable As New KeyTable
    Private m_Contacts As New Contacts
    Private m_EndMusic As New MMedia

    Private Sub FreeWrite_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If the word list cannot be set up, the form closes and the rest of Load is skipped.
        If SetupWordList(g_GameId, m_WordList) = False Then
            Me.Close()
            Exit Sub
        End If

        SetLetterPath(g_Profile.m_UseCaps(g_GameId))

        Dim s As String

        For Each s In g_Alfabet
            m_KeyTable.AddKey(s, Me, g_Profile.m_AlfaTableCaps(g_GameId))
        Next s

        m_KeyTable.SetAlfabetBackground(True, Color.White)
        m_KeyTable.SetAlfabetBorder(Color.Black, 1)

        ' LoadGfx must run before SetupForm, which sizes the loaded sprites; NewGame needs
        ' m_StartLeft from SetupForm.
        LoadGfx()
        SetupForm()
        NewGame()
        g_HelpTxt.ShowHelpText(g_GameId, Me)
    End Sub
    Private Sub LoadGfx()
        m_Bgimage.Load(AppPath() & "\gfx\backgrounds\bg02.png", Me, 0)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me, 0)
        ' Each button gets two images; MouseMove switches between frames 1 and 2 for normal and
        ' hover.
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next0.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next1.png", Me, 0)
        m_Cloud.Load(AppPath() & "\gfx\writefree\cloud.png", Me, 0)
        m_OKBtn.Load(AppPath() & "\gfx\writefree\okbtn0.png", Me, 0)
        m_OKBtn.Load(AppPath() & "\gfx\writefree\okbtn1.png", Me, 0)

        LoadAllLetterImages(Me, m_NormalLetters, g_Profile.m_UseCaps(g_GameId), True, False)
        LoadAllLetterImages(Me, m_FunnyLetters, g_Profile.m_UseCaps(g_GameId), False, True)

        Dim tempSprite As SpriteClass
        Dim tempSpriten As SpriteClass
        ' For Polish, a "1" is inserted before the last four characters of each speech file name,
        ' so for example "a.wav" becomes "a1.wav".
        If g_Lang = "polish" Then
            For Each tempSprite In m_NormalLetters
                tempSprite.m_Speech = tempSprite.m_Speech.Insert(tempSprite.m_Speech.Length - 4, "1")
            Next
            For Each tempSpriten In m_FunnyLetters
                tempSpriten.m_Speech = tempSpriten.m_Speech.Insert(tempSpriten.m_Speech.Length - 4, "1")
            Next
        End If
    End Sub
    Private Sub FreeWrite_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Timers stop first so no tick runs against sprites that are being cleaned up.
        StopTimers()
        m_Bgimage.CleanUp()
        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_Cloud.CleanUp()
        m_OKBtn.CleanUp()
        m_FunnyLetter.CleanUp()

        CleanUpSpriteColl(m_Letters)
        CleanUpSpriteColl(m_NormalLetters)
        CleanUpSpriteColl(m_FunnyLetters)
        CleanUpSpriteColl(m_Images)
        CleanUpSpriteColl(m_Flowers)

        m_KeyTable.CleanUp()

        m_Contacts.CleanUp()

        m_EndMusic.CloseMedia()
    End Sub
    Private Sub StopTimers()
        OKBtnTimer.Stop()
        LetterTimer.Stop()
        NewGameTimer.Stop()
    End Sub
    Private Sub SetupForm()
        m_BgImage.SetRect(ClientRectangle)
        ' The cloud takes 60% of the client height, is centred horizontally and starts 10% down.
        m_Cloud.SetHeight(ClientRectangle.Height * 0.6, True)
        m_Cloud.m_Rect.X = ClientRectangle.Width / 2 - m_Cloud.m_Rect.Width / 2
        m_Cloud.m_Rect.Y = ClientRectangle.Height * 0.1

        m_StopBtn.SetHeight(ClientRectangle.Height * 0.07, True)
        m_StopBtn.SetPos(10, 10)
        m_NextBtn.SetHeight(ClientRectangle.Height * 0.07, True)
        m_NextBtn.SetPos(ClientRectangle.Width - m_NextBtn.m_Rect.Width - 10, 10)

        m_OKBtn.SetHeight(ClientRectangle.Height * 0.1, True)
        ' X is two and a half button widths left of the cloud's right edge; Y is the cloud height
        ' minus the button height, measured from the form's top.
        m_OKBtn.SetPos(m_Cloud.m_Rect.Right - m_OKBtn.m_Rect.Width * 2.5, m_Cloud.m_Rect.Height - m_OKBtn.m_Rect.Height)

        CreateImagePositions()
        CreateFlowerPositions()

        m_KeyTable.SetupTable(Me, 5)

        ' The 300 and 50 offsets are in the cloud image's original pixels, scaled by displayed
        ' height over original height; at half size, letters start 150 px right of the cloud's
        ' left edge.
        m_StartLeft = m_Cloud.m_Rect.X + (300 * m_Cloud.m_Rect.Height) / m_Cloud.m_OrigH
        m_EndLeft = m_Cloud.m_Rect.Right - (50 * m_Cloud.m_Rect.Height) / m_Cloud.m_OrigH

        m_LetterRect.Width = ClientRectangle.Width * 0.1
        m_LetterRect.Height = ClientRectangle.Height * 0.14

        m_LetterRect.X = m_StartLeft
        ' The letter box is 10% of client width by 14% of height, centred vertically on the cloud.
        m_LetterRect.Y = m_Cloud.m_Rect.Y + m_Cloud.m_Rect.Height / 2 - m_LetterRect.Height / 2

        Dim tempSprite As SpriteClass
        Dim tempSpriten As SpriteClass

        ' Templates are sized to letter height so the width check in AddLetter uses displayed
        ' widths.
        For Each tempSprite In m_NormalLetters
            tempSprite.SetHeight(m_LetterRect.Height, True)
        Next

        For Each tempSpriten In m_FunnyLetters
            tempSpriten.SetHeight(m_LetterRect.Height, True)
        Next
    End Sub
    Private Sub CreateImagePositions()
        m_ImagePosRect.Clear()
        Dim i As Integer
        Dim imageCount As Integer = 5
        ' Five equal columns span the cloud's width, reaching from its bottom to 85% of the client
        ' height; a 500-wide cloud at x 150 gives slots at 150, 250, 350, 450 and 550, each 100
        ' wide.
        Dim imageW As Single = m_Cloud.m_Rect.Width / imageCount
        Dim imageH As Single = ClientRectangle.Height * 0.85 - m_Cloud.m_Rect.Bottom
        Dim firstX As Single = m_Cloud.m_Rect.X
        Dim firstY As Single = m_Cloud.m_Rect.Bottom
        Dim tempRect As Rectangle
        For i = 0 To imageCount - 1
            tempRect = New Rectangle(firstX + i * imageW, firstY, imageW, imageH)
            m_ImagePosRect.Add(tempRect)
        Next i
    End Sub
    Private Sub CreateFlowerPositions()
        m_FlowerPosRect.Clear()
        Dim i As Integer
        Dim flowerCount As Integer = 5
        ' Five slots across the middle 80% of the width in the bottom 10%; at width 1000, each is
        ' 160 wide, starting at 100, 260, 420 and so on.
        Dim flowerW As Single = ClientRectangle.Width * 0.8 / flowerCount
        Dim flowerH As Single = ClientRectangle.Height * 0.1
        Dim firstX As Single = ClientRectangle.Width * 0.1
        Dim firstY As Single = ClientRectangle.Height - flowerH
        Dim tempRect As Rectangle
        For i = 0 To flowerCount - 1
            tempRect = New Rectangle(firstX + i * flowerW, firstY, flowerW, flowerH)
            m_FlowerPosRect.Add(tempRect)
        Next i
    End Sub
    Private Sub NewGame()
        ' Discards the placed letters, pictures and flowers but keeps the letter templates, then
        ' resets the letter position and rebuilds contact points.
        StopTimers()
        CleanUpSpriteColl(m_Letters)
        CleanUpSpriteColl(m_Images)
        CleanUpSpriteColl(m_Flowers)
        m_FunnyLetter.m_bVisible = False

        m_StopBtn.m_bVisible = g_Profile.m_StopGamesBtn
        m_NextBtn.m_bVisible = g_Profile.m_StopGamesBtn

        m_LetterRect.X = m_StartLeft
        AddContacts()
        Refresh()
    End Sub
    Private Sub AddContacts()
        m_Contacts.ClearPoints()
        ' Contact points are the key table's rectangles, the OK button and, when enabled, the stop
        ' button.
        m_Contacts.AddRectColl(m_KeyTable.GetRectColl)
        m_Contacts.AddRect(m_OKBtn.m_Rect, 0)
        If g_Profile.m_StopGamesBtn Then m_Contacts.AddRect(m_Stopbtn.m_Rect, 0)

        If g_Profile.m_OneContact Then m_Contacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME, False)

        ' Switch scanning is active only in one- or two-contact mode; the key table is also active
        ' when the alphabet table is on.
        m_Contacts.m_bActive = (g_Profile.m_OneContact) Or (g_Profile.m_TwoContacts)
        m_KeyTable.m_bActive = (g_Profile.m_OneContact) Or (g_Profile.m_TwoContacts) Or (g_Profile.m_AlfaTable(g_GameId))
    End Sub
    Private Function IsAWord() As String
        Dim s As String = ""
        Dim mySprite As SpriteClass
        Dim myWord As WordDataClass

        ' Joins the letters' m_Text and compares it case-insensitively with each listed word,
        ' returning the typed string on a match or String.Empty otherwise.
        For Each mySprite In m_Letters
            s = s & mySprite.m_Text
        Next mySprite

        For Each myWord In m_WordList.GetList
            If UCase(myWord.word) = UCase(s) Then
                Return (s)
            End If
        Next myWord

        Return (String.Empty)
    End Function
    Private Function AddLetter(ByVal aLetter As String) As Boolean
        Dim Letter As SpriteClass = GetLetterSprite(aLetter, m_NormalLetters)
        Dim FunnyLetter As SpriteClass = GetLetterSprite(aLetter, m_FunnyLetters)

        ' Returns False, which makes the caller play the wrong sound, when either template is
        ' missing or the letter would not fit; with X 400, width 60 and m_EndLeft 450, 460 > 450
        ' is refused.
        If (Letter Is Nothing) Or (FunnyLetter Is Nothing) Then Return (False)
        If Letter.m_Rect.Width + m_LetterRect.X > m_EndLeft Then Return (False)

        If g_Profile.m_LetterSound(g_GameId) Then PlayLetterSound(g_GameId, False, False)
        If g_Profile.m_LetterSpeech(g_GameId) Then Letter.PlaySpeech(False)

        Dim tempSprite As New SpriteClass
        tempSprite.SetExternalImages(Letter, True)
        tempSprite.SetHeight(m_LetterRect.Height, True)
        tempSprite.m_Text = Letter.m_Text

        tempSprite.m_Rect.X = m_LetterRect.X
        tempSprite.m_Rect.Y = m_LetterRect.Y

        m_Letters.Add(tempSprite)

        ' On the first letter, its funny version is prepared hidden at the same height; if wider,
        ' it is shifted left so the right edges line up: 80 wide over 60 gives X = m_StartLeft -
        ' 20.
        If m_Letters.Count = 1 Then
            m_FunnyLetter.SetExternalImages(FunnyLetter, True)
            m_FunnyLetter.SetHeight(m_LetterRect.Height, True)
            If m_FunnyLetter.m_Rect.Width > tempSprite.m_Rect.Width Then
                m_FunnyLetter.m_Rect.X = m_StartLeft - (m_FunnyLetter.m_Rect.Width - tempSprite.m_Rect.Width)
            Else
                m_FunnyLetter.m_Rect.X = m_StartLeft
            End If
            m_FunnyLetter.m_Rect.Y = m_LetterRect.Y
            m_FunnyLetter.m_bVisible = False
        End If

        m_LetterRect.X = m_LetterRect.X + tempSprite.m_Rect.Width
        ' Rechecked after every added letter so the OK button animates only while the letters
        ' spell a listed word.
        If IsAWord() <> String.Empty Then
            OKBtnTimer.Start()
        Else
            OKBtnTimer.Stop()
        End If

        Return (True)
    End Function
    Private Function GetLetterSprite(ByVal aLetter As String, ByRef aLetterColl As Collection) As SpriteClass
        Dim mySprite As SpriteClass

        ' Returns the first template whose text matches, ignoring case, or Nothing.
        For Each mySprite In aLetterColl
            If UCase(mySprite.m_Text) = UCase(aLetter) Then
                Return (mySprite)
            End If
        Next mySprite

        Return (Nothing)
    End Function
    Private Sub RemoveLastLetter()
        If m_Letters.Count < 1 Then Exit Sub

        ' Count is the last key in the 1-based Collection; X moves back by that letter's width so
        ' the next letter lands in its place.
        Dim lastKey As Integer = m_Letters.Count
        Dim tempSprite As SpriteClass = m_Letters.Item(lastKey)
        m_LetterRect.X = m_LetterRect.X - tempSprite.m_Rect.Width
        tempSprite.CleanUp()
        m_Letters.Remove(lastKey)

        Refresh()
    End Sub
    Private Sub AddImage(ByVal aWord As String)
        ' When all picture slots are filled, nothing is added; a word not found in the list also
        ' adds nothing.
        If m_Images.Count >= m_ImagePosRect.Count Then Exit Sub

        Dim myRect As Rectangle = m_ImagePosRect.Item(m_Images.Count + 1)
        Dim myWordData As WordDataClass
        Dim aSprite As SpriteClass

        For Each myWordData In m_WordList.GetList
            If UCase(myWordData.word) = UCase(aWord) Then
                aSprite = New SpriteClass
                aSprite.Load(m_ImagePath & myWordData.imageStr, Me, 0)
                aSprite.PlaceInRect(myRect, 0, True)
                m_Images.Add(aSprite)
                Refresh()
                If g_Profile.m_WordSound(g_GameId) Then PlayWordSound(g_GameId)
                If g_Profile.m_WordSpeech(g_GameId) Then
                    PlaySoundAPI(m_SpeechPath & myWordData.sound, 0, SND_ASYNC Or SND_NODEFAULT)
                End If
                Exit For
            End If
        Next

    End Sub
    Private Sub AddFlower()
        If m_Flowers.Count >= m_FlowerPosRect.Count Then Exit Sub

        Dim aSprite As SpriteClass
        Dim myRect As Rectangle = m_FlowerPosRect.Item(m_Flowers.Count + 1)
        ' Seeded by the current millisecond; Next(1, 5) gives 1 to 4, so one of flower1 to flower4
        ' is loaded.
        Dim myRnd As New Random(Date.Now.Millisecond)

        aSprite = New SpriteClass
        aSprite.Load(AppPath() & "\gfx\writefree\flower" & myRnd.Next(1, 5) & ".png", Me, 0)
        aSprite.PlaceInRect(myRect, 0, True)
        m_Flowers.Add(aSprite)

        PlaySoundAPI("sfx\correct.wav", 0, SND_ASYNC Or SND_NODEFAULT)
    End Sub
    Private Sub OKPress()
        ' Ignored while letters are being cleared or a new game is pending; with no letters it
        ' only plays the wrong sound.
        If LetterTimer.Enabled = True Or NewGameTimer.Enabled = True Then Exit Sub

        If m_Letters.Count = 0 Then
            PlaySoundAPI("sfx\wrong.wav", 0, SND_ASYNC Or SND_NODEFAULT)
            Exit Sub
        End If

        Dim theWord As String = IsAWord()
        If theWord <> String.Empty Then
            AddImage(theWord)
        Else
            AddFlower()
        End If

        ' OK stops animating, and LetterTimer runs the two-step reveal and clear of the word.
        OKBtnTimer.Stop()
        LetterTimer.Start()
        Refresh()


        If IsDemoPlayed(g_GameId, 3) Then
            Me.Close()
        End If
    End Sub
    Private Sub FreeWrite_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' PageDown stops the end music and restarts; Backspace is refused while a timer runs and
        ' rechecks the word afterwards; Enter clicks the current contact point in contact modes,
        ' otherwise acts as OK.
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
            Case Keys.Next
                m_EndMusic.StopMedia()
                NewGame()
            Case Keys.Back
                If LetterTimer.Enabled Or NewGameTimer.Enabled Then Exit Select
                RemoveLastLetter()
                If IsAWord() <> String.Empty Then
                    OKBtnTimer.Start()
                Else
                    OKBtnTimer.Stop()
                End If
            Case Keys.Space
                m_Contacts.NextPoint()
            Case Keys.Enter
                If g_Profile.m_OneContact Or g_Profile.m_TwoContacts Then
                    m_Contacts.ClickOnPoint()
                Else
                    OKPress()
                End If
        End Select
    End Sub
    Private Sub FreeWrite_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' The character is uppercased and anything that is not a letter is ignored.
        Dim c As Char = UCase(e.KeyChar)
        If Char.IsLetter(c) = False Then Exit Sub
        If c = " " Or c = "" Then Exit Sub
        If LetterTimer.Enabled = True Or NewGameTimer.Enabled Then Exit Sub

        If AddLetter(c) = False Then PlaySoundAPI("sfx\wrong.wav", 0, SND_ASYNC Or SND_NODEFAULT)
        Refresh()
    End Sub
    Private Sub FreeWrite_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Stop is checked first, then any click while a new game is pending restarts at once,
        ' ending the music.
        If m_StopBtn.IsUnder(e.X, e.Y, False) Then
            Me.Close()
            Exit Sub
        End If

        If NewGameTimer.Enabled = True Then
            m_EndMusic.StopMedia()
            NewGame()
            Exit Sub
        End If

        If m_NextBtn.IsUnder(e.X, e.Y, False) Then
            NewGame()
            Exit Sub
        End If

        If m_OKBtn.IsUnder(e.X, e.Y, False) Then
            OKPress()
        End If
        ' Runs even after an OK click, so the key table sees every click that reaches this line.
        m_KeyTable.Click(e.X, e.Y)
    End Sub
    Private Sub FreeWrite_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Both buttons reset to frame 1 before the hovered one is raised to frame 2; the hand
        ' cursor shows over any clickable item.
        Me.Cursor = Cursors.Default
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

        If m_OKBtn.IsUnder(e.X, e.Y, False) Then Me.Cursor = Cursors.Hand

        If m_KeyTable.SetActiveUnder(e.X, e.Y) Then Me.Cursor = Cursors.Hand

        Refresh()
    End Sub

    Private Sub FreeWrite_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Draw order sets layering: background, cloud, letters, funny letter, pictures, flowers,
        ' buttons, key table, with help text on top.
        m_BgImage.Draw(e.Graphics, False)

        m_Cloud.Draw(e.Graphics, False)
        Dim tempSprite As SpriteClass
        Dim tempSpriten As SpriteClass
        Dim tempSpritef As SpriteClass
        For Each tempSprite In m_Letters
            tempSprite.Draw(e.Graphics, False)
        Next
        m_FunnyLetter.Draw(e.Graphics, False)

        For Each tempSpriten In m_Images
            tempSpriten.Draw(e.Graphics, False)
        Next

        For Each tempSpritef In m_Flowers
            tempSpritef.Draw(e.Graphics, False)
        Next

        m_OKBtn.Draw(e.Graphics, False)
        m_StopBtn.Draw(e.Graphics, False)
        m_NextBtn.Draw(e.Graphics, False)

        m_KeyTable.Draw(e.Graphics, False)

        g_HelpTxt.DrawString(e.Graphics)
    End Sub

    Private Sub OKBtnTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKBtnTimer.Tick
        m_OKBtn.NextFrame(True, True)
        Refresh()
    End Sub
    Private Sub LetterTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LetterTimer.Tick
        ' OKPress starts this timer only when at least one letter exists, and letter edits are
        ' blocked while it runs. The first tick hides the first letter and shows its funny
        ' version; the second tick stops the timer and clears the word.
        Dim aSprite As SpriteClass = m_Letters.Item(1)
        If m_FunnyLetter.m_bVisible = False Then
            PlayRndShowSnd(False)
            aSprite.m_bVisible = False
            m_FunnyLetter.m_bVisible = True
            Refresh()
            Exit Sub
        End If

        LetterTimer.Stop()
        CleanUpSpriteColl(m_Letters)
        m_LetterRect.X = m_StartLeft
        m_FunnyLetter.m_bVisible = False

        ' After the fifth picture, the restart delay is the value returned by PlayRndEndMusic plus
        ' 800 ms.
        If m_Images.Count = m_ImagePosRect.Count Then
            NewGameTimer.Interval = PlayRndEndMusic(m_EndMusic, g_GameId) + 800
            NewGameTimer.Start()
        End If

        Refresh()
    End Sub
    Private Sub NewGameTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
        ' Stopped first so the restart happens only once per start.
        NewGameTimer.Stop()
        NewGame()
    End Sub
End Class
