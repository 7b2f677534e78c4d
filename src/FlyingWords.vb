' A word-matching game form. Bees carrying words fly up the screen one at a time, then the words
' on the heaps appear and the player clicks the heap whose word matches the bees' shared word.
' Control passes between timers: HeapTimer raises the heaps, BeeTimer flies the bees, a click
' starts FlowerTimer (correct) or AnimalTimer (wrong), and NextRound or NewGameTimer follows. The
' state these handlers share is m_BeeIndex, m_HeapClickIndex, m_ShowHeapText and the three sprite
' collections. Most click and hover input is ignored while any animation timer runs.
Imports System.Math
Imports System.Random
Imports System.Windows.Forms
Public Class FlyingWords
    ''' <summary>
    ''' Stretched over the whole client area by SetupForm.
    ''' </summary>
    Dim m_BgImage As New SpriteClass
    ''' <summary>
    ''' Each button gets two frames: frame 1 is normal and frame 2 is the hover look that MouseMove
    ''' sets.
    ''' </summary>
    Dim m_StopBtn As New SpriteClass
    Dim m_NextBtn As New SpriteClass

    ''' <summary>
    ''' Holds the six loaded bee images. Paint never draws it; each sprite in m_BeeColl shares these
    ''' images through SetExternalImages.
    ''' </summary>
    Dim m_Bee As New SpriteClass
    ''' <summary>
    ''' Holds the 46 heap frames shared by every sprite in m_HeapColl. Frames 1-5 raise the heap,
    ''' 5-22 play the animal, and 23-30, 31-38 and 39-46 are three flower sequences.
    ''' </summary>
    Dim m_Heap As New SpriteClass

    Dim m_WordList As New WordList

    Dim m_BeeColl As New Collection
    Dim m_HeapColl As New Collection
    ''' <summary>
    ''' Rebuilt by NextRound from the heaps still marked m_bActive. A heap leaves it once its word
    ''' has been answered correctly.
    ''' </summary>
    Dim m_ActiveHeapsColl As New Collection

    Dim m_WordIndex As Integer = 1
    ''' <summary>
    ''' 1-based position in m_BeeColl of the bee now flying. SetupBees resets it to 1, and BeeTimer
    ''' advances it once that bee has left the top edge.
    ''' </summary>
    Dim m_BeeIndex As Integer = 1
    ''' <summary>
    ''' Pixels per 20 ms bee tick, recomputed from the width in SetupForm.
    ''' </summary>
    Dim m_BeeSpeed As Single = 8
    ''' <summary>
    ''' The top 30% of the client height, above which no heap is placed.
    ''' </summary>
    Dim m_GrassBorder As Single = 0

    ''' <summary>
    ''' Index into m_HeapColl, not m_ActiveHeapsColl, so the flower and animal timers can find the
    ''' clicked heap again.
    ''' </summary>
    Dim m_HeapClickIndex As Integer = 0
    ''' <summary>
    ''' timeGetTime value in milliseconds until which the launched bee hovers before climbing.
    ''' </summary>
    Dim m_NextFlightTime As Long = 0

    ''' <summary>
    ''' Heap words are drawn only after the last bee has flown off.
    ''' </summary>
    Dim m_ShowHeapText As Boolean = False

    Dim m_Contacts As New Contacts
    Dim m_EndMusic As New MMedia

    Dim m_NumBees As Integer = 4    'Number of bees
    Dim m_NumCorrectBees = 2        'Number of bees with the correct answer
    ''' <summary>
    ''' Only the first m_GameSettingA heaps take part in a game; NewGame hides the rest.
    ''' </summary>
    Dim m_NumHeaps As Integer = 6

#Region " Form "
    Private Sub FlyingWords_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If the word list can't be set up, the form closes without loading any graphics. LoadGfx
        ' must run before SetupForm, because the sizes there depend on the loaded images' original
        ' dimensions.
        If SetupWordList(g_GameId, m_WordList) Then
            LoadGfx()
            SetupForm()
            NewGame()
            g_HelpTxt.ShowHelpText(g_GameId, Me)
        Else
            Me.Close()
        End If
    End Sub

    Private Sub LoadGfx()
        m_BgImage.Load(AppPath() & "\gfx\flyingwords\background.png", Me)

        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me)
        ' Loading a second image into the same sprite adds frame 2, the hover frame.
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next0.png", Me)   'NewGame button
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next1.png", Me)   'NewGame button

        For i As Integer = 1 To 6   'bee1.png - bee6.png
            m_Bee.Load(AppPath() & "\gfx\flyingwords\bee" & i.ToString() & ".png", Me)
        Next
        Dim TempSprite As SpriteClass
        ' Every bee shares m_Bee's images but keeps its own position, frame and text.
        For i As Integer = 1 To m_NumBees
            TempSprite = New SpriteClass()
            TempSprite.SetExternalImages(m_Bee)
            m_BeeColl.Add(TempSprite)
        Next

        Dim k As Integer                    'Loads heaps into gfx manager.
        ' File names are zero-padded to two digits: k = 7 loads heap07.png and k = 12 loads
        ' heap12.png, so frame k matches file k.
        For k = 1 To 46                   '1 - 46
            If (k < 10) Then
                m_Heap.Load(AppPath() & "\gfx\flyingwords" & "\heap0" & k.ToString & ".png", Me)
            Else
                m_Heap.Load(AppPath() & "\gfx\flyingwords" & "\heap" & k.ToString & ".png", Me)
            End If
        Next
        Dim TempHeap As SpriteClass
        For i As Integer = 1 To m_NumHeaps
            TempHeap = New SpriteClass()
            TempHeap.SetExternalImages(m_Heap)
            m_HeapColl.Add(TempHeap)
        Next
    End Sub

    Private Sub FlyingWords_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Timers stop before the sprites are released, so no tick runs against cleaned-up images.
        StopTimers()
        m_BgImage.CleanUp()
        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_Bee.CleanUp()
        m_Heap.CleanUp()

        CleanUpSpriteColl(m_BeeColl)
        CleanUpSpriteColl(m_HeapColl)
        CleanUpSpriteColl(m_ActiveHeapsColl)

        m_Contacts.CleanUp()
        m_EndMusic.CloseMedia()
    End Sub

    Private Sub StopTimers()
        NewGameTimer.Stop()
        BeeTimer.Stop()
        HeapTimer.Stop()
        FlowerTimer.Stop()
        AnimalTimer.Stop()
    End Sub

    Private Sub SetupForm()
        m_BgImage.SetRect(Me.ClientRectangle)

        ' Both buttons are 7% of the client height. The Next button is right-aligned with a 10
        ' pixel margin.
        m_StopBtn.SetHeight(CInt(ClientRectangle.Height * 0.07), True)
        m_StopBtn.SetPos(10, 10)
        m_NextBtn.SetHeight(CInt(ClientRectangle.Height * 0.07), True)
        m_NextBtn.SetPos(CInt(Me.ClientRectangle.Width - m_NextBtn.m_Rect.Width - 10), 10)

        ' Scales a speed of 15 at a width of 1920. At a width of 1280 the speed is 10 pixels per
        ' tick.
        m_BeeSpeed = (15 * ClientRectangle.Width) / 1920.0
        m_GrassBorder = CSng(ClientRectangle.Height * 0.3)
        SetupBees()
        SetupHeaps()
    End Sub
#End Region

#Region " Bees & Heaps "
    Private Sub SetupBees()
        ' Bee size scales with the client height against 1024. At a height of 768, fRatio is 0.75
        ' and fScale is 0.5625.
        Dim fRatio As Single = (ClientRectangle.Height / 1024.0)    'Scalefactor.resoloion 1024*768
        Dim fScale As Single = fRatio * 0.75

        Dim Rnd As New System.Random(Now.Millisecond)
        m_BeeIndex = 1
        ' Bees start at random: x from 10% to 90% of the width, less one bee width, and y within
        ' the top 10%. NextRound calls this every round, so each round starts fresh.
        Dim fLeft As Single = ClientRectangle.Width * 0.1
        Dim fRight As Single = ClientRectangle.Width * 0.9 - m_Bee.m_OrigW * fScale
        Dim fTop As Single = 0.0
        Dim fBottom As Single = ClientRectangle.Height * 0.1
        For Each BeeSprite As SpriteClass In m_BeeColl
            BeeSprite.SetHeight(CInt(m_Bee.m_OrigH * fScale), True)
            BeeSprite.SetPos(Rnd.Next(CInt(fLeft), CInt(fRight)), Rnd.Next(CInt(fTop), CInt(fBottom)))
            ' Random.Next(1, 6) returns 1 to 5, so the starting wing frame is never 6.
            BeeSprite.SetFrame(Rnd.Next(1, 6), True)
            ' m_bActive here means "not yet launched". BeeTimer clears it when it shows the bee.
            BeeSprite.m_bActive = True
            BeeSprite.m_bVisible = False
            BeeSprite.m_bTextVisible = False
            BeeSprite.m_YMov = m_BeeSpeed
            ' The word box sits 125 scaled pixels below the bee's top edge.
            BeeSprite.m_TextRect = New RectangleF(CInt(BeeSprite.m_Rect.X), CInt(BeeSprite.m_Rect.Y + 125 * fScale), CInt(215 * fScale), CInt(75 * fScale))
        Next
    End Sub

    Private Sub SetupHeaps()
        ' Each heap fits a box a third of the width wide and 65% of the area below the grass
        ' border high.
        Dim fWidth As Single = ClientRectangle.Width / 3.0
        Dim fHeight As Single = (ClientRectangle.Height - m_GrassBorder) * 0.65
        Dim CurrX As Single = 0
        Dim CurrY As Single = m_GrassBorder
        Dim Rnd As New System.Random(Now.Millisecond)
        ' Horizontal fractions of the width. The first three heaps form the front row and the last
        ' three a row shifted left. Each x subtracts half the sprite's current width.
        Dim fPosX As New List(Of Single)
        fPosX.Add(0.1)
        fPosX.Add(0.4)
        fPosX.Add(0.7)
        fPosX.Add(0.0)
        fPosX.Add(0.3)
        fPosX.Add(0.6)
        Dim Index As Single = 0
        Dim fRatio As Single
        For Each HeapSprite As SpriteClass In m_HeapColl
            HeapSprite.PlaceInRect(New Rectangle(CInt(fPosX.Item(CInt(Index)) * Me.ClientRectangle.Width - HeapSprite.m_Rect.Width / 2), _
                                                 CInt(CurrY), CInt(fWidth), CInt(fHeight)))
            fRatio = HeapSprite.m_Rect.Height / HeapSprite.m_OrigH
            ' Drops each heap by a random amount up to 5% of its height, so the row looks uneven.
            HeapSprite.m_Rect.Y += Rnd.Next(0, (CInt(HeapSprite.m_Rect.Height * 0.05)))
            HeapSprite.SetFrame(1, True)
            ' The text box offsets are in original-image pixels, scaled by the ratio of fitted
            ' height to original height.
            HeapSprite.m_TextRect = New Rectangle(CInt(HeapSprite.m_Rect.X + 45 * fRatio), CInt(HeapSprite.m_Rect.Y + 360 * fRatio), CInt(215 * fRatio), CInt(80 * fRatio))

            Index += 1
            ' After the third heap, the second row moves down by 35% of a heap height.
            If Index = 3.0 Then
                CurrX = 0.0
                CurrY += HeapSprite.m_Rect.Height * 0.35
            End If
        Next
    End Sub
#End Region

#Region " New Game "
    ''' <summary>
    ''' With m_GameSettingA at 4, heaps 5 and 6 are deactivated and hidden. Every heap is reset to
    ''' frame 1 so HeapTimer can raise them together.
    ''' </summary>
    Private Sub NewGame()
        StopTimers()
        For i As Integer = 1 To m_HeapColl.Count
            Dim HeapSprite As SpriteClass = CType(m_HeapColl(i), SpriteClass)
            HeapSprite.m_bActive = True
            If (i > g_Profile.m_GameSettingA(g_GameId)) Then
                HeapSprite.m_bActive = False
                HeapSprite.m_bVisible = False
            End If
            HeapSprite.SetFrame(1, True)
        Next
        NextRound()
        m_StopBtn.m_bVisible = CBool(g_Profile.m_StopGamesBtn)
        m_NextBtn.m_bVisible = CBool(g_Profile.m_StopGamesBtn)
        HeapTimer.Start()
    End Sub

    ''' <summary>
    ''' Heap word boxes are added as targets with value 1 and the Stop button with value 0. Contacts
    ''' stay inactive until the bees have flown or the animal has finished.
    ''' </summary>
    Private Sub AddContacts()
        m_Contacts.ClearPoints()
        For Each HeapSprite As SpriteClass In m_ActiveHeapsColl
            m_Contacts.AddRect(HeapSprite.m_TextRect, 1)
        Next
        If g_Profile.m_StopGamesBtn <> 0 Then m_Contacts.AddRect(m_StopBtn.m_Rect, 0)
        If g_Profile.m_OneContact <> 0 Then m_Contacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME, False)
        m_Contacts.m_bActive = False
    End Sub

    ''' <summary>
    ''' Returns False when no heap is still active, meaning every heap was answered; FlowerTimer
    ''' treats that as the end of the game. Words are drawn in order: the correct word, one for each
    ''' other bee, and one for each active heap.
    ''' </summary>
    Private Function NextRound() As Boolean
        m_ActiveHeapsColl.Clear()
        For Each HeapSprite As SpriteClass In m_HeapColl
            If HeapSprite.m_bActive Then m_ActiveHeapsColl.Add(HeapSprite)
        Next
        If (m_ActiveHeapsColl.Count = 0) Then Return False
        Dim CorrectBeeWordData As WordDataClass = m_WordList.NextWord()
        For i As Integer = 1 To m_BeeColl.Count
            Dim CurrentBee As SpriteClass = CType(m_BeeColl(i), SpriteClass)
            If (i <= m_NumCorrectBees) Then
                SetBeeData(CorrectBeeWordData, CurrentBee)
            Else
                SetBeeData(m_WordList.NextWord(), CurrentBee)
            End If
        Next
        SetSmallestFont(m_BeeColl)

        For Each HeapSprite As SpriteClass In m_ActiveHeapsColl
            Dim WordData As WordDataClass = m_WordList.NextWord()
            HeapSprite.FitDrawText(WordData.word, Me)
            HeapSprite.m_ID = CStr(0)
        Next
        Dim rnd As New System.Random(DateTime.Now.Millisecond)
        ' The upper bound of Next is exclusive and Collection is 1-based, so idx runs from 1 to
        ' Count.
        Dim idx As Integer = rnd.Next(1, m_ActiveHeapsColl.Count + 1)
        Dim CorrectHeapSprite As SpriteClass = CType(m_ActiveHeapsColl(idx), SpriteClass)
        ' Overwrites that heap's word with the bees' word, and m_ID "1" marks it as the answer.
        CorrectHeapSprite.SetDrawText(CorrectBeeWordData.word, Me)
        CorrectHeapSprite.m_ID = CStr(1)
        CorrectHeapSprite.m_Speech = m_SpeechPath + CorrectBeeWordData.sound
        m_ShowHeapText = False

        SetSmallestFont(m_HeapColl)
        ' Shuffling means the correct bees don't always fly first. SetupBees then resets positions
        ' and m_BeeIndex, and marks every bee active again.
        ShuffleCollection(m_BeeColl)
        SetupBees()
        AddContacts()
        If IsDemoPlayed(g_GameId, 3) Then Me.Close()
        Return True
    End Function

    Private Sub SetBeeData(ByRef aWordData As WordDataClass, ByRef aBeeSprite As SpriteClass)
        aBeeSprite.FitDrawText(aWordData.word, Me)
        aBeeSprite.m_Speech = m_SpeechPath & aWordData.sound
        ' NextRound's later call to SetupBees sets this back to True before any bee flies.
        aBeeSprite.m_bActive = False
    End Sub
#End Region

#Region " Input Events "
    Private Sub FlyingWords_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        ' Page Down (Keys.Next) restarts the game. Space and Enter step through and press contact
        ' targets.
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
            Case Keys.Next
                m_EndMusic.StopMedia()
                NewGame()
            Case Keys.Space
                m_Contacts.NextPoint()
            Case Keys.Enter
                m_Contacts.ClickOnPoint()
        End Select
    End Sub

    Private Sub FlyingWords_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' Checks run in priority order: Stop, then any click while the end music waits, then Next,
        ' then nothing during an animation, then the heap hit test.
        If m_StopBtn.IsUnder(e.X, e.Y) Then
            Me.Close()
        ElseIf NewGameTimer.Enabled Then
            m_EndMusic.StopMedia()
            NewGame()
        ElseIf m_NextBtn.IsUnder(e.X, e.Y) Then
            NewGame()
        ElseIf HeapTimer.Enabled Or BeeTimer.Enabled Or FlowerTimer.Enabled Or AnimalTimer.Enabled Then    'Any game animation then return.
        Else
            For i As Integer = 1 To m_HeapColl.Count
                Dim HeapSprite As SpriteClass = CType(m_HeapColl(i), SpriteClass)
                If HeapSprite.IsTextUnder(e.X, e.Y) Then
                    m_HeapClickIndex = i        'Saves the global Index of clicked Heap.
                    ' An inactive heap was already answered, so clicking it only plays the wrong
                    ' sound.
                    If Not HeapSprite.m_bActive Then
                        PlaySound.PlaySoundAPI("sfx\wrong.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)   'Already correct heapsprite.
                        Exit For
                    ElseIf (HeapSprite.m_ID = 1) And HeapSprite.m_bActive Then
                        If g_Profile.m_WordSound(g_GameId) <> 0 Then PlaySound.PlaySoundAPI("sfx\correct.wav", 0, PlaySound.SND_NODEFAULT)
                        If g_Profile.m_WordSpeech(g_GameId) <> 0 Then HeapSprite.PlaySpeech(True)
                        HeapSprite.m_bActive = False
                        Dim Rnd As New System.Random(DateTime.Now.Millisecond)
                        ' Next(1, 4) returns 1 to 3, choosing one of the three flower sequences at
                        ' frames 23, 31 or 39.
                        Dim RndFrame As Integer = Rnd.Next(1, 4)
                        If RndFrame = 1 Then HeapSprite.SetFrame(23)
                        If RndFrame = 2 Then HeapSprite.SetFrame(31)
                        If RndFrame = 3 Then HeapSprite.SetFrame(39)
                        m_Contacts.m_bActive = False
                        FlowerTimer.Start()
                    Else
                        PlaySound.PlaySoundAPI("sfx\wrong.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
                        ' Frame 5 is the resting heap; AnimalTimer advances from there.
                        HeapSprite.SetFrame(5)          'Start Animal animation.
                        m_Contacts.m_bActive = False
                        AnimalTimer.Start()
                    End If
                    Exit For                    'Has clicked exactly one heap.
                End If
            Next
        End If
    End Sub
#End Region

#Region " Mouse Move "
    Private Sub FlyingWords_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' Resets to normal frames and cursor each move, then sets the hover state for whatever is
        ' under the pointer.
        Me.Cursor = Cursors.Default
        m_StopBtn.SetFrame(1, True)
        m_NextBtn.SetFrame(1, True)

        If m_StopBtn.IsUnder(e.X, e.Y) Then
            m_StopBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If
        If m_NextBtn.IsUnder(e.X, e.Y) Then
            m_NextBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If

        For Each HeapSprite As SpriteClass In m_HeapColl
            If HeapSprite.IsTextUnder(e.X, e.Y) Then
                Me.Cursor = Cursors.Hand
                Exit For
            End If
        Next

        ' During animations this exits before Refresh, so hover changes appear at the next timer
        ' redraw.
        If HeapTimer.Enabled Or BeeTimer.Enabled Or FlowerTimer.Enabled Or AnimalTimer.Enabled Then Exit Sub
        ' The extra cursor sprite is centred on the pointer only while the hand cursor shows.
        If g_Profile.m_ExtraCursor And (Me.Cursor = Cursors.Hand) Then
            g_Cursor.SetPos(CInt(e.X - g_Cursor.m_Rect.Width / 2), CInt(e.Y - g_Cursor.m_Rect.Height / 2))
            g_Cursor.m_bVisible = True
        Else
            g_Cursor.m_bVisible = False
        End If
        Me.Refresh()
    End Sub
#End Region

#Region " Paint Form "
    Private Sub FlyingWords_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Draw order sets overlap: background, bees, heaps over bees, buttons, cursor, then help
        ' text.
        m_BgImage.Draw(e.Graphics)

        For Each BeeSprite As SpriteClass In m_BeeColl
            BeeSprite.Draw(e.Graphics)
            BeeSprite.DrawString(e.Graphics)
        Next
        For Each HeapSprite As SpriteClass In m_HeapColl
            HeapSprite.Draw(e.Graphics)
            If m_ShowHeapText Then HeapSprite.DrawString(e.Graphics)
        Next

        m_StopBtn.Draw(e.Graphics)
        m_NextBtn.Draw(e.Graphics)

        If Me.Cursor = Cursors.Hand Then g_Cursor.Draw(e.Graphics)

        g_HelpTxt.DrawString(e.Graphics)
    End Sub
#End Region

#Region " Timers "
    Private Sub HeapTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HeapTimer.Tick
        ' All heaps share one timer and start from frame 1 together, so the first one to reach
        ' rest frame 5 ends the rise.
        For Each HeapSprite As SpriteClass In m_HeapColl
            HeapSprite.NextFrame(False, True)           'Continue with next image.

            If HeapSprite.GetFrame() = 5 Then           'Start when all Heaps are empty.
                HeapTimer.Stop()
                ' 500 ms pause before the first bee.
                BeeTimer.Interval = 500
                BeeTimer.Start()
            End If
        Next
        Me.Refresh()
    End Sub

    Private Sub BeeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BeeTimer.Tick
        ' Stopping at entry and restarting at the end keeps one tick's work from overlapping the
        ' next.
        BeeTimer.Stop()
        If m_BeeIndex > m_BeeColl.Count Then
            BeeTimer.Stop()
            m_ShowHeapText = True
            ' Contacts are enabled if either contact option is set in the profile.
            m_Contacts.m_bActive = (g_Profile.m_OneContact Or g_Profile.m_TwoContacts)
            Me.Refresh()
            Exit Sub
        End If
        Dim BeeSprite As SpriteClass = CType(m_BeeColl(m_BeeIndex), SpriteClass)
        ' A bee's first tick shows it and plays its word or a buzz. Later ticks keep it hovering
        ' for m_GameSettingC seconds, then lift it m_YMov pixels per tick.
        If BeeSprite.m_bActive Then                                     'Start a new bee.
            BeeSprite.m_bActive = False
            BeeSprite.m_bVisible = True                                 'Turn on the bee.
            BeeSprite.m_bTextVisible = True
            Me.Refresh()
            If (g_Profile.m_GameSettingB(g_GameId) <> 0) Then           'audio A option.
                BeeSprite.PlaySpeech(False)
            Else
                PlaySound.PlaySoundAPI("sfx\bee.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
            End If
            ' With m_GameSettingC at 3, the bee hovers 3000 ms before climbing.
            m_NextFlightTime = timeGetTime() + g_Profile.m_GameSettingC(g_GameId) * 1000            'Timer option.
        Else
            ' This is tested before the move, so the next tick picks the next bee, which is still
            ' active and gets launched.
            If BeeSprite.m_Rect.Bottom < 0 Then m_BeeIndex += 1
            If timeGetTime() > m_NextFlightTime Then                    'Timer option.
                BeeSprite.m_Rect.Y = BeeSprite.m_Rect.Y - BeeSprite.m_YMov
                BeeSprite.m_TextRect.Y = BeeSprite.m_TextRect.Y - BeeSprite.m_YMov
            End If
        End If
        BeeSprite.NextFrame(True, True)
        ' After the first tick, bees move every 20 ms.
        BeeTimer.Interval = 20
        BeeTimer.Start()
    End Sub

    Private Sub FlowerTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlowerTimer.Tick
        FlowerTimer.Stop()
        ' Plays the grow sound on a sequence's first frame and advances one frame per tick until
        ' that sequence's last frame.
        Dim HeapSprite As SpriteClass = CType(m_HeapColl(m_HeapClickIndex), SpriteClass)
        Dim FrameIndex As Integer = HeapSprite.GetFrame()
        If (FrameIndex = 23 Or FrameIndex = 31 Or FrameIndex = 39) Then PlaySound.PlaySoundAPI("sfx\flowergrow.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
        HeapSprite.NextFrame(False, True)               'Continue with next image.
        FrameIndex = HeapSprite.GetFrame()
        If (FrameIndex = 30 Or FrameIndex = 38 Or FrameIndex = 46) Then
            ' If no active heap is left, NewGame waits for the end music's length plus 800 ms.
            ' Otherwise the next round's bees fly; the heaps are already raised.
            If NextRound() = False Then
                NewGameTimer.Interval = CInt(PlayRndEndMusic(m_EndMusic, g_GameId) + 800)
                NewGameTimer.Start()
            Else
                BeeTimer.Interval = 500
                BeeTimer.Start()
            End If
        Else
            FlowerTimer.Start()
        End If
    End Sub

    Private Sub AnimalTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimalTimer.Tick
        AnimalTimer.Stop()
        Dim HeapSprite As SpriteClass = CType(m_HeapColl(m_HeapClickIndex), SpriteClass)
        ' The mole sound plays at frame 12. At frame 23 the heap goes back to rest frame 5 without
        ' showing flower frames.
        If HeapSprite.GetFrame() = 12 Then PlaySound.PlaySoundAPI("sfx\mole.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
        HeapSprite.NextFrame(False, True)               'Continue with next image.
        If HeapSprite.GetFrame() = 23 Then
            HeapSprite.SetFrame(5)
            ' The heap stays active, so the player can try again once contacts return.
            m_Contacts.m_bActive = (g_Profile.m_OneContact Or g_Profile.m_TwoContacts)
        Else
            AnimalTimer.Start()
        End If
    End Sub

    Private Sub NewGameTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
        ' Stopped first so the restart runs only once.
        NewGameTimer.Stop()
        NewGame()
    End Sub
#End Region

End Class
