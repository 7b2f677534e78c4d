' Settings screen that edits the shared g_Profile. An all-games button and a row of game buttons
' choose which per-game slot (m_SelGame, 0 for all games) the 26 checkbox sprites show and change.
' Load builds the sprites, SetupForm places them relative to the client size, and SetActiveGame
' with UpdateScreenSettings copies profile values into checkbox frames and labels. A click either
' advances a checkbox frame or opens SettingsListForm to pick a value, writes the result back into
' g_Profile and redraws from the profile; with all games selected, each change is copied to every
' game. Paint draws the sprites by hand, and disposing the form saves the profile to a .pro file
' named after it.
Partial Public Class SettingsForm
    ''' <summary>
    ''' Stretched over the whole client area in SetupForm and drawn first, under everything else.
    ''' </summary>
    Private m_BgImage As New SpriteClass
    Private m_StopBtn As New SpriteClass
    Private m_ResetBtn As New SpriteClass
    ''' <summary>
    ''' Frame 1 is normal and frame 2 highlighted; SetActiveGame uses frame 2 to mark the all-games
    ''' selection.
    ''' </summary>
    Private m_AllGamesBtn As New SpriteClass
    ''' <summary>
    ''' Never drawn on its own: checkboxes borrow its frames through SetExternalImages, and their
    ''' frame number then holds an on/off setting.
    ''' </summary>
    Private m_CheckBtn As New SpriteClass
    ''' <summary>
    ''' Shares its frames with checkbox entries that open a list dialog instead of toggling; only
    ''' one image is loaded for it.
    ''' </summary>
    Private m_NextBtn As New SpriteClass
    ''' <summary>
    ''' Text-only sprite that shows the profile name in the middle of the top band.
    ''' </summary>
    Private m_ProfileName As New SpriteClass
    ''' <summary>
    ''' One sprite per game, in game order, so item i is game i and m_SelGame indexes it directly.
    ''' </summary>
    Private m_MenuColl As New Collection
    ''' <summary>
    ''' The position of a box in this collection is its identity: UpdateScreenSettings and the click
    ''' handler both pick the profile field by that index.
    ''' </summary>
    Private m_CheckColl As New Collection
    ''' <summary>
    ''' Copy of g_SettingsStrings with each entry given a leading space; every label on this form is
    ''' read from here.
    ''' </summary>
    Private m_SettingsStrings As New Collection
    ''' <summary>
    ''' Two columns of 13 boxes in SetupForm.
    ''' </summary>
    Private Const NUM_CHECKS = 26
    ''' <summary>
    ''' GAMEA to GAMED are the last four box positions, hidden by default and given a different
    ''' label and meaning by each game in UpdateScreenSettings.
    ''' </summary>
    Private Const GAMEA = 23
    Private Const GAMEB = 24
    Private Const GAMEC = 25
    Private Const GAMED = 26
    ''' <summary>
    ''' 0 selects all games; 1 to the number of game buttons selects one game and indexes the
    ''' per-game arrays of g_Profile.
    ''' </summary>
    Public m_SelGame As Integer = 0

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub SettingsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim aSett As String
        Dim i As Integer
        Dim aSprite As SpriteClass
        Dim aCheck As SpriteClass
        Dim aSpriteB As SpriteClass = Nothing

        For i = 1 To NUM_GAMES
            aSpriteB = New SpriteClass
            ' File names are two digits: i = 7 loads 07a.png then 07b.png, and i = 12 loads
            ' 12a.png then 12b.png.
            If i < 10 Then
                aSpriteB.Load(AppPath() & "\gfx\settings\0" & i.ToString & "a.png", Me, 0)
                aSpriteB.Load(AppPath() & "\gfx\settings\0" & i.ToString & "b.png", Me, 0)
            Else
                aSpriteB.Load(AppPath() & "\gfx\settings\" & i.ToString & "a.png", Me, 0)
                aSpriteB.Load(AppPath() & "\gfx\settings\" & i.ToString & "b.png", Me, 0)
            End If
            m_MenuColl.Add(aSpriteB)
        Next 'i

        m_AllGamesBtn.Load(AppPath() & "\gfx\buttons\all0.png", Me, 0)
        m_AllGamesBtn.Load(AppPath() & "\gfx\buttons\all1.png", Me, 0)
        m_BgImage.Load(AppPath() & "\gfx\backgrounds\bg08.png", Me, 0)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me, 0)
        m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me, 0)
        m_ResetBtn.Load(AppPath() & "\gfx\buttons\reset0.png", Me, 0)
        m_ResetBtn.Load(AppPath() & "\gfx\buttons\reset1.png", Me, 0)
        m_CheckBtn.Load(AppPath() & "\gfx\buttons\checkbox0.png", Me, 0)
        m_CheckBtn.Load(AppPath() & "\gfx\buttons\checkbox1.png", Me, 0)
        m_NextBtn.Load(AppPath() & "\gfx\buttons\next0.png", Me, 0)

        ' Labels are looked up by position in this copy, so checkbox i starts out with settings
        ' string i.
        For Each aSett In g_SettingsStrings
            m_SettingsStrings.Add(" " & aSett)
        Next

        'add all checkboxes
        For i = 1 To NUM_CHECKS
            aCheck = New SpriteClass
            aCheck.SetDrawText(GetLangString(m_SettingsStrings, i), Me)
            aCheck.SetDrawTextAlignment(StringAlignment.Near, StringAlignment.Center)
            aCheck.SetTextBorder(Color.Black, 1)
            aCheck.SetTextBackground(Color.White)
            aCheck.SetBorder(Color.Black, 1)
            aCheck.SetBackground(Color.White)
            ' Boxes 1 to 4 (word list, maximum word length, start letter, end letter) open a list
            ' dialog, so they show the next arrow rather than a checkbox.
            If (i >= 1 And i <= 4) Then
                aCheck.SetExternalImages(m_NextBtn, True)
            Else
                aCheck.SetExternalImages(m_CheckBtn, True)
            End If
            m_CheckColl.Add(aCheck)
        Next 'i

        '-------------
        'set the visible setting buttons for the specific games
        aSprite = m_CheckColl.Item(GAMEA)
        ' GAMEA, box 21 (contact time) and GAMEC also hold numbers picked from a list and get the
        ' arrow; GAMEB and GAMED stay two-state checkboxes.
        aSprite.SetExternalImages(m_NextBtn, True)
        aSprite = m_CheckColl.Item(21)
        aSprite.SetExternalImages(m_NextBtn, True)
        aSprite = m_CheckColl.Item(GAMEC)
        aSprite.SetExternalImages(m_NextBtn, True)

        VersionLabel.Text = GetLangString(m_SettingsStrings, SettingsStrings.VERSION) & " " & VERSION
        ManualLink.Text = GetLangString(m_SettingsStrings, SettingsStrings.MANUAL)
        HintsLabel.Text = GetLangString(m_SettingsStrings, SettingsStrings.HINTS)

        ' SetupForm sizes and places every sprite first; SetActiveGame(0) then fills frames and
        ' labels from the all-games slot and sets the horizontal positions of the bottom links.
        SetupForm()
        SetActiveGame(0)


        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Stop, the profile name and Reset share the top 10%; all games and the 12 game buttons (two
    ''' rows of six) fill 10% to 30%; the checkboxes run in two columns of 13 rows from 32% to 94%,
    ''' each box with its label beside it; the links take the bottom band.
    ''' </summary>
    Private Sub SetupForm()
        Dim i As Integer
        Dim aSprite As SpriteClass
        Dim aCheck As SpriteClass
        Dim aRectColl As New Collection
        Dim aW As Single = Me.ClientRectangle.Width
        Dim aH As Single = Me.ClientRectangle.Height
        ' With 768 px height each row is 0.62 * 768 / 13 = 36 px, the box 32 px tall.
        Dim aRowH As Single = aH * 0.62 / 13
        Dim aColW As Single = aW * 0.47
        Dim aX As Single
        Dim aY As Single

        m_BgImage.SetRect(Me.ClientRectangle)

        m_StopBtn.SetHeight(aH * 0.07, True)
        m_StopBtn.SetPos(10, 10)
        m_ResetBtn.SetHeight(aH * 0.07, True)
        ' The width used for right alignment is known only after SetHeight has scaled the button,
        ' so the height is set first.
        m_ResetBtn.SetPos(aW - m_ResetBtn.m_Rect.Width - 10, 10)

        m_ProfileName.m_TextRect = New RectangleF(aW * 0.2, 10, aW * 0.6, aH * 0.07)
        m_ProfileName.SetDrawText(g_Profile.m_Name, Me)

        m_AllGamesBtn.PlaceInRect(New RectangleF(aW * 0.02, aH * 0.1, aW * 0.16, aH * 0.2), 0, True)

        aSprite = m_MenuColl.Item(1)
        ' The first game sprite's original size is passed as the shape to keep, so all 6 x 2
        ' rectangles share it; sprite i then takes rectangle i, which needs at most twelve game
        ' sprites.
        FitRectCollToArea(aRectColl, New RectangleF(aW * 0.2, aH * 0.1, aW * 0.78, aH * 0.2), 6, 2, 5, 5, True, aSprite.m_OrigW, aSprite.m_OrigH, True)
        For i = 1 To m_MenuColl.Count
            aSprite = m_MenuColl.Item(i)
            aSprite.PlaceInRect(aRectColl(i), 0, True)
        Next 'i

        ' Boxes 1 to 13 go down the left column and 14 to 26 down the right one.
        For i = 1 To m_CheckColl.Count
            aCheck = m_CheckColl.Item(i)
            ' With a 1024 px wide client area, box 14 gives (13 \ 13) = 1, so x = 20.48 + 501.76 =
            ' 522.24, and 13 Mod 13 = 0 puts it on the top row at 0.32 of the height.
            aX = aW * 0.02 + ((i - 1) \ 13) * aW * 0.49
            aY = aH * 0.32 + ((i - 1) Mod 13) * aRowH
            ' The box is 4 px shorter than the row, which leaves the gap between rows. The label
            ' starts 5 px right of the box and ends at 0.47 of the width, short of the next column
            ' at 0.49.
            aCheck.SetHeight(aRowH - 4, True)
            aCheck.SetPos(aX, aY)
            aCheck.m_TextRect = New RectangleF(aX + aCheck.m_Rect.Width + 5, aY, aColW - aCheck.m_Rect.Width - 5, aRowH - 4)
            ' Sets the same text again so it is laid out in the label rectangle just assigned.
            aCheck.SetDrawText(aCheck.m_Text, Me)
        Next 'i

        ' Only the vertical position is set here; UpdateScreenSettings sets each Left after giving
        ' the labels the checkbox font.
        VersionLabel.Top = aH - aH * 0.05
        ManualLink.Top = VersionLabel.Top
        HintsLabel.Top = VersionLabel.Top

    End Sub

    Private Sub SettingsForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        ' In the demo the profile is reset to defaults before it is saved, so changes made here
        ' are not kept in the file.
        If g_Licence.ISDEMO Then g_Profile.SetDefault("")
        ' The file is named after the profile and written to g_DataPath.
        g_Profile.Save(g_DataPath & g_Profile.m_Name & ".pro")

        m_AllGamesBtn.CleanUp()
        m_BgImage.CleanUp()
        m_StopBtn.CleanUp()
        m_ResetBtn.CleanUp()
        m_CheckBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_ProfileName.CleanUp()
        CleanUpSpriteColl(m_MenuColl)
        CleanUpSpriteColl(m_CheckColl)

    End Sub

    Private Sub SetActiveGame(ByVal anIndex As Integer)
        Dim aSprite As SpriteClass
        Dim i As Integer

        ' An index outside 0 to the number of game buttons leaves the selection as it is and skips
        ' the redraw.
        If anIndex < 0 Or anIndex > (m_MenuColl.Count) Then Return
        m_SelGame = anIndex

        m_AllGamesBtn.SetFrame(1, True)
        If m_SelGame = 0 Then m_AllGamesBtn.SetFrame(2, True)

        For i = 1 To m_MenuColl.Count
            aSprite = m_MenuColl.Item(i)
            ' With all games selected, every game button shows its highlighted frame.
            If i = m_SelGame Or m_SelGame = 0 Then
                aSprite.SetFrame(2, True)
            Else
                aSprite.SetFrame(1, True)
            End If
        Next 'i

        UpdateScreenSettings()

    End Sub


    Private Sub UpdateScreenSettings()
        Dim i As Integer
        Dim aSprite As SpriteClass

        For i = 1 To m_CheckColl.Count
            aSprite = m_CheckColl(i)
            ' Every box is made visible first; 23 to 26 are hidden again below, so only the ones
            ' SetCheckBox revisits for the current game end up shown.
            aSprite.m_bVisible = True
            aSprite.m_bTextVisible = True

            ' The frame is the stored value plus one: 0 shows frame 1 and 1 shows frame 2. The
            ' click handler reverses this with GetFrame - 1.
            If i = 16 Then aSprite.SetFrame(g_Profile.m_StopGamesBtn + 1, True)
            If i = 18 Then aSprite.SetFrame(g_Profile.m_StopMenuBtn + 1, True)
            If i = 19 Then aSprite.SetFrame(g_Profile.m_TwoContacts + 1, True)
            If i = 20 Then aSprite.SetFrame(g_Profile.m_OneContact + 1, True)
            ' Number settings are shown by appending the value to the label, not by a frame.
            If i = 21 Then aSprite.SetDrawText(GetLangString(m_SettingsStrings, SettingsStrings.CONTACTTIME) & " " & g_Profile.m_ContactTime, Me)
            If i = 17 Then aSprite.SetFrame(g_Profile.m_AlwaysHelp + 1, True)
            If i = 22 Then aSprite.SetFrame(g_Profile.m_ExtraCursor + 1, True)

            If i = 1 Then aSprite.m_Text = GetLangString(m_SettingsStrings, SettingsStrings.WORDLIST) & " " & g_Profile.m_WordList(m_SelGame)
            If i = 2 Then aSprite.SetDrawText(GetLangString(m_SettingsStrings, SettingsStrings.MAXWORDLEN) & " " & g_Profile.m_MaxWordLen(m_SelGame), Me)
            If i = 3 Then aSprite.SetDrawText(GetLangString(m_SettingsStrings, SettingsStrings.STARTLETTER) & " " & g_Profile.m_StartLetter(m_SelGame), Me)
            If i = 4 Then aSprite.SetDrawText(GetLangString(m_SettingsStrings, SettingsStrings.ENDLETTER) & " " & g_Profile.m_EndLetter(m_SelGame), Me)
            If i = 5 Then aSprite.SetFrame(g_Profile.m_RandomWords(m_SelGame) + 1, True)
            If i = 6 Then aSprite.SetFrame(g_Profile.m_UseCaps(m_SelGame) + 1, True)

            ' Boxes 7 and 16 to 22 read plain profile fields and look the same for every game; the
            ' others index by m_SelGame, so with all games selected they show slot 0.
            If i = 7 Then aSprite.SetFrame(g_Profile.m_MenuMusic + 1, True)
            If i = 8 Then aSprite.SetFrame(g_Profile.m_EndMusic(m_SelGame) + 1, True)

            If i = 9 Then aSprite.SetFrame(g_Profile.m_AlfaTable(m_SelGame) + 1, True)
            If i = 10 Then aSprite.SetFrame(g_Profile.m_AlfaTableCaps(m_SelGame) + 1, True)

            If i = 13 Then aSprite.SetFrame(g_Profile.m_LetterSound(m_SelGame) + 1, True)
            If i = 15 Then aSprite.SetFrame(g_Profile.m_WordSound(m_SelGame) + 1, True)
            If i = 11 Then aSprite.SetFrame(g_Profile.m_LetterSpeech(m_SelGame) + 1, True)
            If i = 14 Then aSprite.SetFrame(g_Profile.m_WordSpeech(m_SelGame) + 1, True)
            If i = 12 Then aSprite.SetFrame(g_Profile.m_SoundSpeech(m_SelGame) + 1, True)

            If i > 22 Then
                aSprite.m_bVisible = False
                aSprite.m_bTextVisible = False
            End If

            If i = 6 Then
                ' In German the use-capitals box is shown only for game 1, so it is also hidden
                ' when all games are selected.
                If g_Lang.ToLower = "german" And Not m_SelGame = 1 Then
                    aSprite.m_bVisible = False
                    aSprite.m_bTextVisible = False
                End If
            End If

        Next 'i

        ' Games 4 and 12, and all games (0), match no case that reveals a box, so boxes 23 to 26
        ' stay hidden for them.
        Select Case m_SelGame
            Case 1 'game 2
                ' Number settings pass -1 so the frame is left alone and the value goes into the
                ' label; on/off settings pass the value as the frame and an empty text.
                SetCheckBox(GAMEA, -1, SettingsStrings.PERCVISIBLE, g_Profile.m_GameSettingA(m_SelGame))
            Case 2 'game 3
                SetCheckBox(GAMEA, -1, SettingsStrings.NUMPIECES, g_Profile.m_GameSettingA(m_SelGame))
                SetCheckBox(GAMEB, g_Profile.m_GameSettingB(m_SelGame), SettingsStrings.LETTERIMAGES, "")
            Case 3 'game 4
                SetCheckBox(GAMEA, -1, SettingsStrings.LETTERSHIDDEN, g_Profile.m_GameSettingA(m_SelGame))
            Case 4 'game 5
            Case 5 'game 6
                SetCheckBox(GAMEB, g_Profile.m_GameSettingB(m_SelGame), SettingsStrings.LETTERIMAGES, "")
            Case 6 ' order a letter
                SetCheckBox(GAMEA, -1, SettingsStrings.NUMPIECES, g_Profile.m_GameSettingA(m_SelGame))
                SetCheckBox(GAMEB, g_Profile.m_GameSettingB(m_SelGame), SettingsStrings.MIXEDCAP, "")
                SetCheckBox(GAMEC, -1, SettingsStrings.SHOWTIME, g_Profile.m_GameSettingC(m_SelGame))
                SetCheckBox(GAMED, g_Profile.m_GameSettingD(m_SelGame), SettingsStrings.ANIMALCARDS, "")
            Case 7
                SetCheckBox(GAMEA, -1, SettingsStrings.NUMCLOUDS, g_Profile.m_GameSettingA(m_SelGame))
            Case 8
                SetCheckBox(GAMEA, -1, SettingsStrings.NUMCOWS, g_Profile.m_GameSettingA(m_SelGame))
            Case 9
                SetCheckBox(GAMEA, -1, SettingsStrings.TRAINSPEED, g_Profile.m_GameSettingA(m_SelGame))
                SetCheckBox(GAMEB, g_Profile.m_GameSettingB(m_SelGame), SettingsStrings.TRAININTROSND, "")
            Case 10 'game
                SetCheckBox(GAMEA, -1, SettingsStrings.PERCVISIBLE, g_Profile.m_GameSettingA(m_SelGame))
                SetCheckBox(GAMEB, g_Profile.m_GameSettingB(m_SelGame), SettingsStrings.OPENHATCH, "")
                SetCheckBox(GAMED, g_Profile.m_GameSettingD(m_SelGame), SettingsStrings.GUESSIMAGE, "")
            Case 11 'game
                SetCheckBox(GAMEA, -1, SettingsStrings.NUMHEAPS, g_Profile.m_GameSettingA(m_SelGame))
                SetCheckBox(GAMEB, g_Profile.m_GameSettingB(m_SelGame), SettingsStrings.SAYBEEWORD, "")
                SetCheckBox(GAMEC, -1, SettingsStrings.SHOWTIME, g_Profile.m_GameSettingC(m_SelGame))
            Case 12 'game

        End Select

        ' The smallest font across all boxes is applied to every box, and box 1's font then goes
        ' to the three bottom labels so they match.
        SetSmallestFont(m_CheckColl)
        If m_CheckColl.Count > 0 Then
            aSprite = m_CheckColl.Item(1)
            VersionLabel.Font = aSprite.GetFont
            VersionLabel.Left = Me.ClientRectangle.Width * 0.01

            ManualLink.Font = aSprite.GetFont
            ManualLink.Left = Me.ClientRectangle.Width / 2 - ManualLink.Width / 2

            HintsLabel.Font = aSprite.GetFont
            ' Right-aligned with a margin of 1% of the width, mirroring VersionLabel on the left.
            HintsLabel.Left = Me.ClientRectangle.Width - HintsLabel.Width - Me.ClientRectangle.Width * 0.01

        End If

    End Sub

    Private Sub SetCheckBox(ByVal aCheckIndex As Integer, ByVal aFrameSetting As Integer, ByVal aTextId As Integer, ByVal aSettingText As String)
        Dim aSprite As SpriteClass

        aSprite = m_CheckColl.Item(aCheckIndex)
        ' Example: SetCheckBox(GAMEB, 1, LETTERIMAGES, "") shows frame 2 and the plain label;
        ' SetCheckBox(GAMEA, -1, NUMPIECES, "4") keeps the frame and shows the label followed by "
        ' 4".
        If Not aFrameSetting = -1 Then aSprite.SetFrame(aFrameSetting + 1, True)
        aSprite.m_Text = GetLangString(m_SettingsStrings, aTextId)
        If aSettingText.Length > 0 Then aSprite.m_Text &= " " & aSettingText
        aSprite.m_bVisible = True
        aSprite.m_bTextVisible = True
    End Sub


    Private Sub SetForAllGames()
        Dim i As Integer
        ' Game 1's use-capitals value is saved before the loop and restored after it, so copying
        ' the all-games slot never changes it.
        Dim aMayUseCaps As Integer = g_Profile.m_UseCaps(1)

        ' Runs only when m_SelGame is 0 (see the click handler), so slot 0 holds the all-games
        ' values and is copied into slots 1 to NUM_GAMES.
        For i = 1 To NUM_GAMES
            ' Only the word, letter, display and sound fields are copied; m_GameSettingA to D and
            ' the global fields such as m_MenuMusic are left as they are.
            g_Profile.m_WordList(i) = g_Profile.m_WordList(m_SelGame)
            g_Profile.m_MaxWordLen(i) = g_Profile.m_MaxWordLen(m_SelGame)
            g_Profile.m_StartLetter(i) = g_Profile.m_StartLetter(m_SelGame)
            g_Profile.m_EndLetter(i) = g_Profile.m_EndLetter(m_SelGame)
            g_Profile.m_RandomWords(i) = g_Profile.m_RandomWords(m_SelGame)
            g_Profile.m_UseCaps(i) = g_Profile.m_UseCaps(m_SelGame)
            g_Profile.m_EndMusic(i) = g_Profile.m_EndMusic(m_SelGame)
            g_Profile.m_AlfaTable(i) = g_Profile.m_AlfaTable(m_SelGame)
            g_Profile.m_AlfaTableCaps(i) = g_Profile.m_AlfaTableCaps(m_SelGame)
            g_Profile.m_LetterSound(i) = g_Profile.m_LetterSound(m_SelGame)
            g_Profile.m_WordSound(i) = g_Profile.m_WordSound(m_SelGame)

            g_Profile.m_LetterSpeech(i) = g_Profile.m_LetterSpeech(m_SelGame)
            g_Profile.m_WordSpeech(i) = g_Profile.m_WordSpeech(m_SelGame)

            g_Profile.m_SoundSpeech(i) = g_Profile.m_SoundSpeech(m_SelGame)

        Next 'i

        g_Profile.m_UseCaps(1) = aMayUseCaps

        PlayRndShowSnd(False)
    End Sub

    Private Sub SettingsForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim i As Integer
        Dim aSprite As SpriteClass
        Dim aCheck As SpriteClass

        ' The cursor goes back to default on every move and turns into a hand only while over
        ' something clickable.
        Me.Cursor = Cursors.Default

        m_StopBtn.SetFrame(1, True)
        If m_StopBtn.IsUnder((e.X), (e.Y), False) Then
            m_StopBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If
        m_ResetBtn.SetFrame(1, True)
        If m_ResetBtn.IsUnder((e.X), (e.Y), False) Then
            m_ResetBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If

        m_AllGamesBtn.SetFrame(1, True)
        If m_AllGamesBtn.IsUnder((e.X), (e.Y), False) Then
            m_AllGamesBtn.SetFrame(2, True)
            Me.Cursor = Cursors.Hand
        End If

        For i = 1 To m_MenuColl.Count
            aSprite = m_MenuColl.Item(i)
            ' Unselected game buttons drop back to frame 1 unless all games are selected, so the
            ' selected game keeps its highlight while hover adds frame 2 to any button.
            If Not i = m_SelGame And Not m_SelGame = 0 Then
                aSprite.SetFrame(1, True)
            End If
            If aSprite.IsUnder((e.X), (e.Y), False) Then
                aSprite.SetFrame(2, True)
                Me.Cursor = Cursors.Hand
            End If
        Next 'i

        ' Checkboxes get no hover frame, because their frame stores the setting value; only the
        ' cursor changes.
        For Each aCheck In m_CheckColl
            If aCheck.IsUnder((e.X), (e.Y), False) Or aCheck.IsTextUnder((e.X), (e.Y), False) Then
                Me.Cursor = Cursors.Hand
            End If
        Next

        Me.Refresh()
    End Sub

    Private Sub SettingsForm_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Dim i As Integer
        Dim aSprite As SpriteClass
        Dim aCheck As SpriteClass
        Dim aProfileName As String

        ' Stop closes the form and ends handling of this click.
        If m_StopBtn.IsUnder((e.X), (e.Y), False) Then
            Me.Close()
            Return
        End If

        If m_ResetBtn.IsUnder((e.X), (e.Y), False) Then
            ' The easy, medium and hard profiles are reloaded from the language's profiles folder.
            ' Any other profile is reset with SetDefault.
            If g_Profile.m_Name = g_ProfileStrings.Item(ProfileStrings.EASY) Or g_Profile.m_Name = g_ProfileStrings.Item(ProfileStrings.MEDIUM) Or g_Profile.m_Name = g_ProfileStrings.Item(ProfileStrings.HARD) Then
                ' The easy, medium and hard profiles are read from a file named after the profile
                ' in the folder for the current language.
                aProfileName = AppPath() & "\profiles\" & g_Lang & "\" & g_Profile.m_Name & ".pro"
                g_Profile.Load((aProfileName))
            Else
                g_Profile.SetDefault("")
            End If
            ' Reset has no Return, so the same click is still tested against the buttons and boxes
            ' below.
            UpdateScreenSettings()
            PlayRndShowSnd(False)
        End If

        If m_AllGamesBtn.IsUnder((e.X), (e.Y), False) Then
            SetActiveGame(0)
            PlayRndShowSnd(False)
        End If

        For i = 1 To m_MenuColl.Count
            aSprite = m_MenuColl.Item(i)
            If aSprite.IsUnder((e.X), (e.Y), False) Then
                ' Returns at once, so a game button click never reaches the checkbox tests.
                SetActiveGame(i)
                PlayRndShowSnd(False)
                Return
            End If
        Next 'i

        For i = 1 To m_CheckColl.Count
            aCheck = m_CheckColl.Item(i)
            If aCheck.IsUnder((e.X), (e.Y), False) Or aCheck.IsTextUnder((e.X), (e.Y), False) Then
                ' The frame is advanced first, and the new frame minus one is what gets stored;
                ' for example, a box now on frame 2 stores 1.
                aCheck.NextFrame(True, True)
                If i = 1 Then SelectWordList()
                ' Number entries ignore the frame and open a list instead; the chosen value is
                ' written straight into the profile field passed ByRef.
                If i = 2 Then SelectNumFromList(1, 12, 1, g_Profile.m_MaxWordLen(m_SelGame), SettingsStrings.MAXWORDLEN)
                If i = 3 Then SelectFirstLetter()
                If i = 4 Then SelectEndLetter()
                If i = 5 Then g_Profile.m_RandomWords(m_SelGame) = aCheck.GetFrame - 1
                If i = 6 Then g_Profile.m_UseCaps(m_SelGame) = aCheck.GetFrame - 1
                If i = 7 Then g_Profile.m_MenuMusic = (aCheck.GetFrame - 1)
                If i = 8 Then g_Profile.m_EndMusic(m_SelGame) = aCheck.GetFrame - 1
                If i = 9 Then g_Profile.m_AlfaTable(m_SelGame) = aCheck.GetFrame - 1
                If i = 10 Then g_Profile.m_AlfaTableCaps(m_SelGame) = aCheck.GetFrame - 1
                If i = 13 Then g_Profile.m_LetterSound(m_SelGame) = aCheck.GetFrame - 1
                If i = 15 Then g_Profile.m_WordSound(m_SelGame) = aCheck.GetFrame - 1

                If i = 11 Then g_Profile.m_LetterSpeech(m_SelGame) = aCheck.GetFrame - 1
                If i = 14 Then g_Profile.m_WordSpeech(m_SelGame) = aCheck.GetFrame - 1

                If i = 12 Then g_Profile.m_SoundSpeech(m_SelGame) = aCheck.GetFrame - 1

                If i = 16 Then g_Profile.m_StopGamesBtn = (aCheck.GetFrame - 1)
                If i = 18 Then g_Profile.m_StopMenuBtn = aCheck.GetFrame - 1
                If i = 19 Then g_Profile.m_TwoContacts = aCheck.GetFrame - 1
                If i = 21 Then SelectNumFromList(1, 10, 1, g_Profile.m_ContactTime, SettingsStrings.CONTACTTIME)
                If i = 17 Then g_Profile.m_AlwaysHelp = aCheck.GetFrame - 1
                If i = 22 Then g_Profile.m_ExtraCursor = aCheck.GetFrame - 1
                If i = 20 Then
                    g_Profile.m_OneContact = aCheck.GetFrame - 1
                    ' The integer is tested as a Boolean, so any nonzero value counts as on: one
                    ' contact turns the extra cursor on and the stop-games button off, and turning
                    ' it off does the reverse.
                    If g_Profile.m_OneContact Then
                        g_Profile.m_ExtraCursor = 1
                        g_Profile.m_StopGamesBtn = 0
                    Else
                        g_Profile.m_ExtraCursor = 0
                        g_Profile.m_StopGamesBtn = 1
                    End If
                End If

                ' With all games selected, a click on any box ends by copying slot 0 into every
                ' game; otherwise this block handles boxes 23 to 26 for the selected game.
                Select Case m_SelGame
                    Case 0 'all games
                        SetForAllGames()
                    Case 1 'game 2
                        ' The list runs from start to end in steps: (10, 100, 10) offers 10, 20,
                        ' up to 100.
                        If i = GAMEA Then SelectNumFromList(10, 100, 10, g_Profile.m_GameSettingA(m_SelGame), SettingsStrings.PERCVISIBLE)
                    Case 2 'game 3
                        If i = GAMEA Then SelectNumFromList(2, 8, 2, g_Profile.m_GameSettingA(m_SelGame), SettingsStrings.NUMPIECES)
                        If i = GAMEB Then g_Profile.m_GameSettingB(m_SelGame) = aCheck.GetFrame - 1
                    Case 3 'game 4
                        If i = GAMEA Then SelectNumFromList(2, 6, 2, g_Profile.m_GameSettingA(m_SelGame), SettingsStrings.LETTERSHIDDEN)
                    Case 4 'game 5
                    Case 5 'game 6
                        If i = GAMEB Then g_Profile.m_GameSettingB(m_SelGame) = aCheck.GetFrame - 1
                    Case 6 'order a letter
                        If i = GAMEA Then SelectNumFromList(4, 20, 4, g_Profile.m_GameSettingA(m_SelGame), SettingsStrings.NUMPIECES)
                        If i = GAMEB Then g_Profile.m_GameSettingB(m_SelGame) = aCheck.GetFrame - 1
                        If i = GAMEC Then SelectNumFromList(1, 6, 1, g_Profile.m_GameSettingC(m_SelGame), SettingsStrings.SHOWTIME)
                        If i = GAMED Then g_Profile.m_GameSettingD(m_SelGame) = aCheck.GetFrame - 1
                    Case 7
                        If i = GAMEA Then SelectNumFromList(2, 6, 2, g_Profile.m_GameSettingA(m_SelGame), SettingsStrings.NUMCLOUDS)
                    Case 8
                        If i = GAMEA Then SelectNumFromList(2, 6, 2, g_Profile.m_GameSettingA(m_SelGame), SettingsStrings.NUMCOWS)
                    Case 9
                        If i = GAMEA Then SelectNumFromList(10, 120, 10, g_Profile.m_GameSettingA(m_SelGame), SettingsStrings.TRAINSPEED)
                        If i = GAMEB Then g_Profile.m_GameSettingB(m_SelGame) = aCheck.GetFrame - 1
                    Case 10 'game in alfa table
                        If i = GAMEA Then SelectNumFromList(10, 100, 10, g_Profile.m_GameSettingA(m_SelGame), SettingsStrings.PERCVISIBLE)
                        If i = GAMEB Then g_Profile.m_GameSettingB(m_SelGame) = (aCheck.GetFrame - 1)
                        If i = GAMED Then g_Profile.m_GameSettingD(m_SelGame) = (aCheck.GetFrame - 1)
                    Case 11 'game in fill gap
                        If i = GAMEA Then SelectNumFromList(3, 6, 1, g_Profile.m_GameSettingA(m_SelGame), SettingsStrings.NUMHEAPS)
                        If i = GAMEB Then g_Profile.m_GameSettingB(m_SelGame) = (aCheck.GetFrame - 1)
                        If i = GAMEC Then SelectNumFromList(1, 5, 1, g_Profile.m_GameSettingC(m_SelGame), SettingsStrings.SHOWTIME)

                End Select

                ' Redraws every box from the profile, so frames and labels show the values just
                ' stored, including fields changed as side effects such as box 20.
                UpdateScreenSettings()
                PlayRndShowSnd(False)
                Return
            End If
        Next 'i

        ' Reached after Reset or all games, or when the click hit nothing that returns.
        Me.Refresh()

    End Sub

    Private Sub SelectWordList()
        Dim x As Long
        Dim aWordList As String
        ' Word lists are the files in the folder for the current language.
        Dim aDirInfo As New System.IO.DirectoryInfo(AppPath() & "\wordlists\" & g_Lang & "\")

        SettingsListForm.Text = GetLangString(m_SettingsStrings, SettingsStrings.WORDLIST)

        SettingsListForm.SettingsListBox.Items.Clear()
        Dim afData() As System.IO.FileInfo = aDirInfo.GetFiles
        For x = 0 To afData.Length - 1
            aWordList = afData(x).Name
            ' Drops the last four characters, so "animals.txt" is listed as "animals".
            aWordList = aWordList.Substring(0, aWordList.Length - 4)
            SettingsListForm.SettingsListBox.Items.Add(aWordList)
        Next


        ' The list box Text is the selected item; Cancel leaves the word list unchanged.
        If SettingsListForm.ShowDialog() = DialogResult.OK Then g_Profile.m_WordList(m_SelGame) = SettingsListForm.SettingsListBox.Text

    End Sub

    Private Sub SelectFirstLetter()
        Dim i As Integer
        ' Only letters before the current end letter are offered, so the start always comes before
        ' the end. An end letter at position 5 offers positions 1 to 4; an end letter not in
        ' g_Alfabet gives index 0 and an empty list.
        Dim aLetter As String = g_Profile.m_EndLetter(m_SelGame)
        Dim aIndex As Integer

        aIndex = GetAlfaIndex(aLetter)

        SettingsListForm.Text = GetLangString(m_SettingsStrings, SettingsStrings.STARTLETTER)
        SettingsListForm.SettingsListBox.Items.Clear()

        For i = 1 To aIndex - 1
            aLetter = g_Alfabet.Item(i)
            SettingsListForm.SettingsListBox.Items.Add(aLetter)
        Next 'i

        If SettingsListForm.ShowDialog() = DialogResult.OK Then g_Profile.m_StartLetter(m_SelGame) = SettingsListForm.SettingsListBox.Text

    End Sub
    Private Sub SelectEndLetter()
        Dim i As Integer
        ' Only letters after the current start letter are offered. A start letter not in g_Alfabet
        ' gives index 0, so the whole alphabet is listed.
        Dim aLetter As String = g_Profile.m_StartLetter(m_SelGame)
        Dim aIndex As Integer

        aIndex = GetAlfaIndex(aLetter)

        SettingsListForm.Text = GetLangString(m_SettingsStrings, SettingsStrings.ENDLETTER)
        SettingsListForm.SettingsListBox.Items.Clear()

        For i = aIndex + 1 To g_Alfabet.Count
            aLetter = g_Alfabet.Item(i)
            SettingsListForm.SettingsListBox.Items.Add(aLetter)
        Next 'i

        If SettingsListForm.ShowDialog() = DialogResult.OK Then g_Profile.m_EndLetter(m_SelGame) = SettingsListForm.SettingsListBox.Text

    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the letter in g_Alfabet; with no match the loop ends and the
    ''' function returns 0, the default for Integer.
    ''' </summary>
    Private Function GetAlfaIndex(ByVal aLetter As String) As Integer
        Dim i As Integer
        Dim aAlfaLetter As String

        For i = 1 To g_Alfabet.Count
            aAlfaLetter = g_Alfabet.Item(i)
            If aLetter = aAlfaLetter Then Return i
        Next
    End Function

    Private Sub SelectWordLen()
        Dim i As Integer

        SettingsListForm.SettingsListBox.Items.Clear()

        ' Offers 1 to 12, the same choices the click handler gets from SelectNumFromList(1, 12, 1,
        ' ...).
        For i = 1 To 12
            SettingsListForm.SettingsListBox.Items.Add(i.ToString)
        Next 'i

        If SettingsListForm.ShowDialog() = DialogResult.OK Then g_Profile.m_MaxWordLen(m_SelGame) = SettingsListForm.SettingsListBox.Text

    End Sub

    Private Sub SelectNumFromList(ByVal aStartNum As Integer, _
                                  ByVal anEndNum As Integer, _
                                  ByVal aStepNum As Integer, _
                                  ByRef aGameSetting As Integer, _
                                  ByVal aTextId As Integer)
        Dim i As Integer

        SettingsListForm.Text = GetLangString(m_SettingsStrings, aTextId)
        SettingsListForm.SettingsListBox.Items.Clear()

        ' Example: (2, 8, 2) lists 2, 4, 6 and 8; choosing 6 writes 6 into the caller's setting.
        For i = aStartNum To anEndNum Step aStepNum
            SettingsListForm.SettingsListBox.Items.Add(i.ToString)
        Next 'i

        ' The chosen text is converted to Integer on assignment; Cancel leaves the setting
        ' unchanged.
        If SettingsListForm.ShowDialog() = DialogResult.OK Then aGameSetting = SettingsListForm.SettingsListBox.Text

    End Sub

    Private Sub SettingsForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode
            ' Escape closes the form just as the Stop button does.
            Case Keys.Escape
                Me.Close()
        End Select

    End Sub

    Private Sub SettingsForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim aSprite As SpriteClass
        Dim aSpriteA As SpriteClass
        Dim aCheck As SpriteClass

        ' The background is drawn first, and images before their text so the labels lie on top;
        ' the profile name is drawn last.
        m_BgImage.Draw(e.Graphics, False)
        m_StopBtn.Draw(e.Graphics, False)
        m_ResetBtn.Draw(e.Graphics, False)
        m_AllGamesBtn.Draw(e.Graphics, False)

        m_StopBtn.DrawString(e.Graphics, False)
        m_ResetBtn.DrawString(e.Graphics, False)
        m_AllGamesBtn.DrawString(e.Graphics, False)

        For Each aSprite In m_MenuColl
            aSprite.Draw(e.Graphics, False)
        Next

        For Each aSpriteA In m_MenuColl
            aSpriteA.DrawString(e.Graphics, False)
        Next

        ' Each box draws its image and then its label.
        For Each aCheck In m_CheckColl
            aCheck.Draw(e.Graphics, False)
            aCheck.DrawString(e.Graphics, False)
        Next

        m_ProfileName.DrawString(e.Graphics, False)


    End Sub

    Private Sub VersionLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles VersionLabel.LinkClicked
        ' Process.Start hands the address to the shell, which opens it with the default handler.
        System.Diagnostics.Process.Start("http://www.publisher.example/")
    End Sub

    Private Sub ManualLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ManualLink.LinkClicked
        ' The manual is a PDF named after the language; the hints handler below opens the same
        ' name followed by "tips".
        System.Diagnostics.Process.Start(AppPath() & "\manual\" & g_Lang & ".pdf")
    End Sub

    Private Sub HintsLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles HintsLabel.LinkClicked
        System.Diagnostics.Process.Start(AppPath() & "\manual\" & g_Lang & "tips.pdf")
    End Sub
End Class
