' A letter-table game in which part of the letter grid is hidden and the player types the missing
' letters in table order. Load reads the letter list, builds a normal and a "funny" sprite for
' each entry, fills the key table, lays out the grid and starts a round. NewGame hides a share of
' the letters and marks the first hidden one active. KeyPress checks typed letters against the
' active one, and SetNextActive reveals it and moves on. When none stay hidden, ShowTimer swaps
' five letters for their funny versions, then NewGameTimer starts the next round once the end
' music has played.
Option Explicit On

Imports System.Media
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Public Class MissingLetterForm

    Dim m_BgImage As New SpriteClass
    Dim m_StopBtn As New SpriteClass
    Dim m_NextBtn As New SpriteClass

    ''' <summary>
    ''' Normal and funny sprites are added in the same loop, so the same index in both collections
    ''' is the same letter.
    ''' </summary>
    Dim m_NormalLetters As New Collection
    Dim m_FunnyLetters As New Collection

    ''' <summary>
    ''' Holds one grid cell per letter, in the same order as m_NormalLetters, so Paint can pair them
    ''' by index.
    ''' </summary>
    Dim m_TableRects As New Collection
    Dim m_DrawPen As New Pen(Color.Black, 2)

    ''' <summary>
    ''' m_NumFunny counts the swaps made in the current show sequence. m_FunnyIndex = 0 means no
    ''' start letter has been chosen yet.
    ''' </summary>
    Dim m_NumFunny As Integer = 0
    Dim m_FunnyIndex As Integer = 0

    Dim m_KeyTable As New KeyTable
    Dim m_Contacts As New Contacts

    Dim m_EndMusic As New MMedia

    ''' <summary>
    ''' Percentage of letters hidden each round; Load replaces it with the profile setting.
    ''' </summary>
    Dim m_NumMissingPerc As Integer = 50

    Private Sub MissingLetterForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Language.SetLetterPath((g_Profile.m_UseCaps(g_GameId) <> 0))
        Dim lTmpColl As New Collection
        LoadLangCollection(lTmpColl, "tableletters.txt")
        For I As Integer = 1 To lTmpColl.Count
            Dim lOldL As SpriteClass
            ' Each entry gives two sprites from the same text, differing only in the two flags;
            ' both are added so the indexes stay paired.
            lOldL = LoadLetterImage(Me, lTmpColl(I), True, False)
            Dim lFunnyL As SpriteClass
            lFunnyL = LoadLetterImage(Me, lTmpColl(I), False, True)
            m_NormalLetters.Add(lOldL)
            m_FunnyLetters.Add(lFunnyL)
        Next

        m_NumMissingPerc = g_Profile.m_GameSettingA(g_GameId)
        For Each Str As String In lTmpColl
            m_KeyTable.AddKey(Str, Me, g_Profile.m_AlfaTableCaps(g_GameId) <> 0)
        Next
        m_KeyTable.SetAlfabetBackground(True, Color.White)
        m_KeyTable.SetAlfabetBorder(Color.Black, 1)
        ' Order matters: SetupForm sizes the buttons from the images LoadGfx loads, and NewGame
        ' registers contact rects that SetupForm positions.
        LoadGfx()
        SetupForm()
        NewGame()
        g_HelpTxt.ShowHelpText(g_GameId, Me)
    End Sub

    Private Sub LoadGfx()

        ' Each button gets two frames. MouseMove shows frame 1 normally and frame 2 while the
        ' pointer is over the button.
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me, 0)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next0.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next1.png", Me, 0)
    End Sub

    Private Sub MissingLetterForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Timers stop first so that no tick runs against sprites that are being cleaned up.
        StopTimers()
        m_BgImage.CleanUp()
        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        CleanUpSpriteColl(m_NormalLetters)
        CleanUpSpriteColl(m_FunnyLetters)
        m_DrawPen.Dispose()
        m_KeyTable.CleanUp()
        m_Contacts.CleanUp()
        m_EndMusic.CloseMedia()
    End Sub

#Region "seting things up"
    Private Sub StopTimers()
        NewGameTimer.Stop()
        ShowTimer.Stop()
    End Sub

    Private Sub SetupForm()
        ' A 10% margin on each side. For an 800x600 client area the table rect is (80, 60, 640,
        ' 480).
        Dim lX As Double = ClientRectangle.Width * 0.1
        Dim lY As Double = ClientRectangle.Height * 0.1

        m_BgImage.SetRect(ClientRectangle)
        m_StopBtn.SetHeight(ClientRectangle.Height * 0.07, True)
        m_StopBtn.SetPos(10, 10)

        m_NextBtn.SetHeight(ClientRectangle.Height * 0.07, True)
        ' Right-aligned 10 px from the edge, computed after SetHeight so that the scaled width is
        ' used.
        m_NextBtn.SetPos(ClientRectangle.Width - m_NextBtn.m_Rect.Width - 10, 10)

        Dim lR As Rectangle = ClientRectangle
        lR.X = lX
        lR.Y = lY
        lR.Width -= 2 * lX
        lR.Height -= 2 * lY

        SetupAlfabetTable(lR)

        m_KeyTable.SetupTable(Me, 5)
    End Sub

    Private Sub SetupAlfabetTable(ByVal aRect As Rectangle)
        Dim lR As Rectangle = aRect
        Dim lCutCnt As Integer = 0
        Dim lCutNum As Integer = 0
        Dim lCutWidth As Integer
        ' Exactly 25 letters give a 5x5 grid, and any other count gives 7 columns by 4 rows.
        ' lCutNum is the column count and lCutWidth is the row count.
        If m_NormalLetters.Count = 25 Then
            lCutWidth = 5
            lCutNum = 5
        Else
            lCutWidth = 4
            lCutNum = 7
        End If
        ' Assigning to Integer rounds, e.g. 640 / 7 = 91.43 gives a cell 91 px wide.
        lR.Width = lR.Width / lCutNum
        lR.Height = lR.Height / lCutWidth

        Dim lOldSC As SpriteClass = Nothing
        Dim lFunnySC As SpriteClass = Nothing
        For I As Integer = 1 To m_NormalLetters.Count
            lOldSC = m_NormalLetters.Item(I)
            lOldSC.PlaceInRect(lR, 0, True)
            lOldSC.SetImageHeight(90)

            lFunnySC = m_FunnyLetters.Item(I)
            lFunnySC.PlaceInRect(lR, 0, True)
            lFunnySC.SetImageHeight(90)

            ' A wider funny sprite is shifted left by half the extra width so both stay centred,
            ' e.g. widths 60 and 40 move it 10 px left.
            If lFunnySC.m_Rect.Width > lOldSC.m_Rect.Width Then
                lFunnySC.m_Rect.X -= (lFunnySC.m_Rect.Width - lOldSC.m_Rect.Width) / 2
            End If

            ' Rectangle is a structure, so the collection keeps this cell's values while lR moves
            ' on.
            m_TableRects.Add(lR)

            lR.X += lR.Width
            lCutCnt += 1

            ' After lCutNum cells the row wraps back to the table's left edge and moves down one
            ' cell height.
            If lCutCnt = lCutNum Then
                lCutCnt = 0
                lR.X = aRect.X
                lR.Y += lR.Height
            End If

        Next
    End Sub

#End Region

#Region "starting the game"
    Private Sub NewGame()
        StopTimers()

        LoadRndBackground(Me, m_BgImage, ClientRectangle)

        Dim lRnd As New Random(Date.Now.Millisecond)

        ' Computed as a Double and rounded on assignment: 26 letters at 50% hide 13, and 25
        ' letters at 50% give 12.5, which rounds to 12.
        Dim lMissingLetter As Integer = m_NormalLetters.Count * m_NumMissingPerc / 100

        ResetTable()

        ' Random picks from 1 to Count. A pick that lands on a letter that is already hidden is
        ' simply retried, so exactly lMissingLetter distinct letters end up hidden.
        While lMissingLetter > 0
            Dim lTmpSc As SpriteClass = m_NormalLetters.Item(lRnd.Next(1, m_NormalLetters.Count + 1))
            If lTmpSc.m_bVisible Then
                lTmpSc.m_bVisible = False
                lMissingLetter -= 1
            End If
        End While
        ' Makes the first hidden letter in table order the one the player must type.
        SetNextActive()
        AddContacts()

        m_StopBtn.m_bVisible = (g_Profile.m_StopGamesBtn <> 0)
        m_NextBtn.m_bVisible = (g_Profile.m_StopGamesBtn <> 0)
        Refresh()

        If IsDemoPlayed(g_GameId, 2) Then
            Close()
        End If
    End Sub

    Private Sub ResetTable()
        For I As Integer = 1 To m_NormalLetters.Count
            Dim lTmpScO As SpriteClass = m_NormalLetters.Item(I)
            Dim lTmpScF As SpriteClass = m_FunnyLetters.Item(I)
            lTmpScO.m_bVisible = True
            lTmpScO.m_bActive = False
            lTmpScF.m_bVisible = False
        Next
        m_NumFunny = 0
        m_FunnyIndex = 0
    End Sub

    Private Sub AddContacts()
        m_Contacts.ClearPoints()
        m_Contacts.AddRectColl(m_KeyTable.GetRectColl)
        If g_Profile.m_StopGamesBtn <> 0 Then
            m_Contacts.AddRect(m_StopBtn.m_Rect, 0)
        End If
        If g_Profile.m_OneContact <> 0 Then
            m_Contacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME, False)
        End If
        ' The profile flags are combined with bitwise Or, and any nonzero result turns the
        ' contacts on.
        m_Contacts.m_bActive = (g_Profile.m_OneContact Or g_Profile.m_TwoContacts)
        m_KeyTable.m_bActive = (g_Profile.m_OneContact Or g_Profile.m_TwoContacts Or g_Profile.m_AlfaTable(g_GameId))
    End Sub

#End Region

#Region "Active Letter"
    ''' <summary>
    ''' The first pass reveals the letter that was active, since it has just been answered, and
    ''' clears every active flag. The second pass activates the first letter still hidden. False
    ''' means no hidden letters remain and the round is done.
    ''' </summary>
    Private Function SetNextActive() As Boolean
        For Each lSC As SpriteClass In m_NormalLetters
            If lSC.m_bActive Then
                lSC.m_bVisible = True
            End If
            lSC.m_bActive = False
        Next

        For Each lSC As SpriteClass In m_NormalLetters
            If lSC.m_bVisible = False Then
                lSC.m_bActive = True
                Return True
            End If
        Next

        Return False
    End Function

    Private Function GetActiveLetter() As Char
        For Each lSC As SpriteClass In m_NormalLetters
            If lSC.m_bActive Then
                Return lSC.m_Text
            End If
        Next
        ' Returned when no letter is active, for example after the last hidden letter is revealed.
        Return Nothing
    End Function
#End Region

#Region "User Action"
    Private Sub MissingLetterForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Close()
            Case Keys.PageDown
                m_EndMusic.StopMedia()
                NewGame()
            Case Keys.Space
                m_Contacts.NextPoint()
            Case Keys.Enter
                m_Contacts.ClickOnPoint()
        End Select
    End Sub

    Private Sub MissingLetterForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Both sides go through UCase, so the typed letter matches regardless of case.
        Dim lChar As Char = UCase(e.KeyChar)
        If Char.IsLetter(lChar) = False Then Return
        If lChar = " " Or lChar = "" Then Return

        ' PlayActiveLetter must run before SetNextActive, because it finds the letter by its
        ' active flag, which SetNextActive clears.
        If lChar = UCase(GetActiveLetter()) Then
            PlayActiveLetter()
            If SetNextActive() = False Then
                ' The round is complete, so the funny-letter show starts instead of waiting for
                ' more input.
                ShowTimer.Start()
            End If
            Refresh()
        Else
            PlaySoundAPI("sfx\wrong.wav", 0, SND_ASYNC Or SND_NODEFAULT)
        End If
    End Sub

    Private Sub PlayActiveLetter()
        For Each lSC As SpriteClass In m_NormalLetters
            If lSC.m_bActive Then
                If g_Profile.m_LetterSound(g_GameId) Then
                    PlayLetterSound(g_GameId, False, False)
                End If
                If g_Profile.m_LetterSpeech(g_GameId) Then
                    lSC.PlaySpeech(False)
                End If
                Return
            End If
        Next
    End Sub

    Private Sub MissingLetterForm_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        If m_StopBtn.IsUnder(e.X, e.Y, False) Then
            Close()
            Exit Sub
        End If
        ' While the end music waits for the next round, any click other than stop ends the music
        ' and starts the new round at once.
        If NewGameTimer.Enabled Then
            m_EndMusic.StopMedia()
            NewGame()
            Exit Sub
        End If
        If m_NextBtn.IsUnder(e.X, e.Y, False) Then
            NewGame()
            Exit Sub
        End If

        'Check letters
        For Each lSc As SpriteClass In m_NormalLetters
            If lSc.IsUnder(e.X, e.Y, True) Then
                lSc.PlaySpeech(False)
                Exit Sub
            End If
        Next
        m_KeyTable.Click(e.X, e.Y)
    End Sub

    Private Sub MissingLetterForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' Cursor and button frames are reset on every move, then set again for whatever is under
        ' the pointer.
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

        For Each lSC As SpriteClass In m_NormalLetters
            If lSC.IsUnder(e.X, e.Y, True) Then
                Me.Cursor = Cursors.Hand
            End If
        Next

        If m_KeyTable.SetActiveUnder(e.X, e.Y) Then
            Me.Cursor = Cursors.Hand
        End If
    End Sub

    Private Sub MissingLetterForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        m_BgImage.Draw(e.Graphics, False)

        For I As Integer = 1 To m_TableRects.Count

            Dim lR As Rectangle = m_TableRects.Item(I)
            Dim lSC As SpriteClass = m_NormalLetters.Item(I)
            ' The active cell is shaded light cyan to show which letter is expected next.
            If lSC.m_bActive Then
                e.Graphics.FillRectangle(Brushes.LightCyan, lR)
            Else
                e.Graphics.FillRectangle(Brushes.White, lR)
            End If

            e.Graphics.DrawRectangle(m_DrawPen, lR)
        Next

        ' Funny sprites are drawn after normal ones so they lie on top. Buttons, key table and
        ' help text are drawn last, above the grid.
        For Each lSC As SpriteClass In m_NormalLetters
            lSC.Draw(e.Graphics, True)
        Next

        For Each lSC As SpriteClass In m_FunnyLetters
            lSC.Draw(e.Graphics, True)
        Next

        m_StopBtn.Draw(e.Graphics, False)
        m_NextBtn.Draw(e.Graphics, False)

        m_KeyTable.Draw(e.Graphics, False)
        g_HelpTxt.DrawString(e.Graphics)
    End Sub
#End Region

#Region "Timer Events"
    Private Sub ShowTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowTimer.Tick
        ' Each tick swaps one letter for its funny version, five in all. The start index comes
        ' from Next(1, Count), i.e. 1 to Count-1, and then advances with wrap-around: with 26
        ' letters and a start of 25 the order is 25, 26, 1, 2, 3.
        If m_NumFunny < 5 Then
            If m_FunnyIndex = 0 Then
                Dim lRnd As New Random(Date.Now.Millisecond)
                m_FunnyIndex = lRnd.Next(1, m_NormalLetters.Count)
            End If
            Dim lNewSC As SpriteClass = m_FunnyLetters.Item(m_FunnyIndex)
            Dim lOldSC As SpriteClass = m_NormalLetters.Item(m_FunnyIndex)
            lOldSC.m_bVisible = False
            lNewSC.m_bVisible = True
            m_NumFunny += 1

            m_FunnyIndex += 1
            If m_FunnyIndex > m_FunnyLetters.Count Then
                m_FunnyIndex = 1
            End If

            Refresh()
            If g_Profile.m_LetterSound(g_GameId) Then
                PlayRndShowSnd(True)
            End If
            If g_Profile.m_LetterSpeech(g_GameId) Then
                lOldSC.PlaySpeech(True)
            End If
        Else
            ShowTimer.Stop()
            m_NumFunny = 0
            m_FunnyIndex = 0
            ' The delay is the value PlayRndEndMusic returns plus 800 ms, after which NewGameTimer
            ' starts the next round.
            NewGameTimer.Interval = PlayRndEndMusic(m_EndMusic, g_GameId) + 800
            NewGameTimer.Start()
        End If
    End Sub

    Private Sub NewGameTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
        ' Stopping first makes each finished show start only one new game.
        NewGameTimer.Stop()
        NewGame()
    End Sub
#End Region
End Class
