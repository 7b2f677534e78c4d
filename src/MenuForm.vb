''' <summary>
''' Main menu window for a set of twelve-or-so games. On load it reads the data path and last
''' profile, runs the licence checks, loads every sprite and shows a splash screen. When SplashTimer
''' fires, the splash is swapped for a grid of game tiles and side buttons. Mouse clicks, or
''' keyboard stepping through m_Contacts, then open a game as a modal dialog. Paint always draws the
''' splash layer last, so the splash covers the menu until SetupMenu hides it. The profile settings
''' (music, stop button, contact mode) are read again after each modal dialog returns.
''' </summary>
Public Class MenuForm
    Private m_BgImage As New SpriteClass
    Private m_SplashBg As New SpriteClass
    Private m_TitleImage As New SpriteClass
    Private m_StopBtn As New SpriteClass
    Private m_OptionsBtn As New SpriteClass
    Private m_ProfileBtn As New SpriteClass
    Private m_MenuColl As New Collection
    Private m_Contacts As New Contacts
    Private m_Music As New MMedia

    Private Sub MenuForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The data path must be set before LoadLastProfile, because profile files are read from
        ' and written to g_DataPath.
        Call LoadDataPath()

        Me.Text = g_Title

        g_Profile = New Profile
        Call LoadLastProfile()

        ' Three exclusive licence modes are handled here. A time-limited build checks the current
        ' year and month against fixed values. A demo build only sets a banner name. Any other
        ' build needs either a licence.key file that passes CheckLicence or a CD whose label
        ' matches CDLABEL. Each failure shows an error, closes the form and returns before any
        ' graphics are loaded.
        If g_Licence.ISTIMELIMITED Then
            g_Licence.SetName(" Not for sale - time limited")

            Dim lCurTime As Date = Now()
            If lCurTime.Year >= 2011 Then
                If lCurTime.Month >= 8 Then
                    MsgBox(GetLangString(g_ErrorStrings, 4), MsgBoxStyle.Exclamation, g_Title)
                    Me.Close()
                    Exit Sub
                End If
            End If
        ElseIf g_Licence.ISDEMO Then
            g_Licence.SetName(" DEMO - DEMO - DEMO")
        Else
            If g_Licence.ReadFromFile(AppPath() & "\licence.key") = True Then
                If g_Licence.CheckLicence() = False Then
                    MsgBox(GetLangString(g_ErrorStrings, 3), MsgBoxStyle.Exclamation, g_Title)
                    Me.Close()
                    Exit Sub
                End If
            Else
                If g_Licence.CheckCD(g_Licence.CDLABEL) = False Then
                    MsgBox(GetLangString(g_ErrorStrings, 2), MsgBoxStyle.Exclamation, g_Title)
                    Me.Close()
                    Exit Sub
                End If
            End If
        End If

        ' used to check for problems with permissions
        If g_Licence.ISDEMO = False And IO.File.Exists(AppPath() & "\gfx\buttons\profile.png") Then
            MsgBox(GetLangString(g_ErrorStrings, 5), MsgBoxStyle.Exclamation, g_Title)
            Me.Close()
            Exit Sub
        End If

        ' Sprites are loaded only after every check has passed, so a rejected start loads no
        ' graphics.
        Call LoadMenu()

        If g_Profile.m_MenuMusic Then
            Call m_Music.OpenMedia(AppPath() & "\music\splash.mp3")
            Call m_Music.PlayMedia()
        End If

        SetupSplash()
    End Sub

    Private Sub LoadMenu()
        Dim tmpSprite As SpriteClass

        ' Each game tile gets two frames: "a" for normal and "b" for hover. Names are padded to
        ' two digits, so i = 7 loads 07a.png and 07b.png, while i = 11 loads 11a.png and 11b.png.
        For i = 1 To NUM_GAMES
            tmpSprite = New SpriteClass
            If i < 10 Then
                Call tmpSprite.Load(AppPath() & "\gfx\menu\0" & i.ToString & "a.png", Me, 0)
                Call tmpSprite.Load(AppPath() & "\gfx\menu\0" & i.ToString & "b.png", Me, 0)
            Else
                Call tmpSprite.Load(AppPath() & "\gfx\menu\" & i.ToString & "a.png", Me, 0)
                Call tmpSprite.Load(AppPath() & "\gfx\menu\" & i.ToString & "b.png", Me, 0)
            End If

            m_MenuColl.Add(tmpSprite)
        Next

        Call m_BgImage.Load(AppPath() & "\gfx\backgrounds\bg12.png", Me, 0)
        Call m_SplashBg.Load(AppPath() & "\gfx\splash\splash.jpg", Me, 0)
        Call m_TitleImage.Load(AppPath() & "\gfx\splash\" & g_Lang & ".png", Me, 0)

        Call m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me, 0)
        Call m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me, 0)

        Call m_OptionsBtn.Load(AppPath() & "\gfx\buttons\settings0.png", Me, 0)
        Call m_OptionsBtn.Load(AppPath() & "\gfx\buttons\settings1.png", Me, 0)

        Call m_ProfileBtn.Load(AppPath() & "\gfx\buttons\profile0.png", Me, 0)
        Call m_ProfileBtn.Load(AppPath() & "\gfx\buttons\profile1.png", Me, 0)

        Call g_Cursor.Load(AppPath() & "\gfx\buttons\cursor.png", Me, 0)
        ' The cursor sprite is scaled to 6% of the client height, for example 36 px on a 600 px
        ' tall window.
        Call g_Cursor.SetHeight(ClientRectangle.Height * 0.06, True)

    End Sub

    ''' <summary>
    ''' Releases every sprite this form loaded, including the shared g_Cursor and g_HelpTxt, then
    ''' closes any open media.
    ''' </summary>
    Private Sub MenuForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        m_BgImage.CleanUp()
        m_SplashBg.CleanUp()
        m_TitleImage.CleanUp()

        m_StopBtn.CleanUp()
        m_OptionsBtn.CleanUp()
        m_ProfileBtn.CleanUp()

        g_Cursor.CleanUp()

        Call CleanUpSpriteColl(m_MenuColl)

        g_HelpTxt.CleanUp()

        m_Contacts.CleanUp()

        Call m_Music.CloseMedia()
    End Sub

    ''' <summary>
    ''' The splash background fills the window, and the title is 40% of the client height, centred
    ''' horizontally and placed a quarter of the way down. The licence label and the 4000 ms
    ''' interval are applied only when the licence has a name; otherwise the timer keeps its
    ''' designer interval.
    ''' </summary>
    Private Sub SetupSplash()
        m_SplashBg.SetRect(ClientRectangle)

        m_TitleImage.SetHeight(ClientRectangle.Height * 0.4, True)
        m_TitleImage.m_Rect.X = (ClientRectangle.Width / 2) - (m_TitleImage.m_Rect.Width / 2)
        m_TitleImage.m_Rect.Y = ClientRectangle.Height * 0.25

        If g_Licence.GetName().Length > 0 Then
            If g_Licence.ISDEMO Then
                LicenceLabel.Text = g_Licence.GetName()
            Else
                LicenceLabel.Text = "Licenced to" & Environment.NewLine & g_Licence.GetName() & Environment.NewLine & g_Licence.GetExtra()
            End If
            LicenceLabel.Left = (ClientRectangle.Width / 2) - (LicenceLabel.Width / 2)
            LicenceLabel.Top = (ClientRectangle.Height) - LicenceLabel.Height - 15
            LicenceLabel.Visible = True
            SplashTimer.Interval = 4000
        End If

        SplashTimer.Enabled = True
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Lays out the tiles in three rows of four within a 15% border. On a 1000x600 client: StartX =
    ''' 75 + 20 = 95, StartY = 45 - 12 = 33, and each cell is 212.5 x 170. Every tile is fitted into
    ''' one cell. The spare width and height of the first tile become the gaps between tiles, which
    ''' assumes all tiles share one size.
    ''' </summary>
    Private Sub SetupMenu()
        Dim tmpIndex As Integer = 1
        Dim fGapX As Single
        Dim fGapY As Single

        Dim fBorderX As Single = 0.15

        Dim StartX As Integer = (ClientRectangle.Width * fBorderX / 2) + (ClientRectangle.Width * 0.02)
        Dim StartY As Integer = (ClientRectangle.Height * fBorderX / 2) - (ClientRectangle.Height * 0.02)

        Dim RectW As Single = ClientRectangle.Width * (1 - fBorderX) / 4
        Dim RectH As Single = ClientRectangle.Height * (1 - fBorderX) / 3

        Dim tmpRect As New RectangleF(0, 0, RectW, RectH)

        For Each tmpMenuSprite As SpriteClass In m_MenuColl
            tmpMenuSprite.FitToRect(tmpRect)
        Next

        tmpIndex = 1
        fGapX = 0
        fGapY = 0

        ' need to get some frame from the collection - assuming they are all the same
        Dim tmpSprite As SpriteClass = m_MenuColl.Item(1)
        If RectW > tmpSprite.m_Rect.Width Then
            fGapX = RectW - tmpSprite.m_Rect.Width
        End If
        If RectH > tmpSprite.m_Rect.Height Then
            fGapY = RectH - tmpSprite.m_Rect.Height
        End If

        ' position all the sprites on the screen
        For x = 1 To 3
            ' The outer loop walks rows and the inner loop walks columns. Cells past
            ' m_MenuColl.Count are skipped, and the row step uses the height of the last tile
            ' placed.
            For y = 1 To 4
                If tmpIndex <= m_MenuColl.Count Then
                    tmpSprite = m_MenuColl.Item(tmpIndex)
                    Call tmpSprite.SetPos(StartX, StartY)
                    tmpIndex += 1
                    StartX += tmpSprite.m_Rect.Width + fGapX
                End If
            Next
            StartX = (ClientRectangle.Width * fBorderX / 2) + (ClientRectangle.Width * 0.02)
            StartY += tmpSprite.m_Rect.Height + fGapY
        Next

        m_BgImage.SetRect(ClientRectangle)

        ' The side buttons are 7% of the client height each. They are stacked from (10, 10) with a
        ' further 2% of the height between them.
        m_StopBtn.SetHeight(ClientRectangle.Height * 0.07, True)
        m_StopBtn.m_bVisible = g_Profile.m_StopMenuBtn

        m_OptionsBtn.SetHeight(ClientRectangle.Height * 0.07, True)
        m_ProfileBtn.SetHeight(ClientRectangle.Height * 0.07, True)

        m_StopBtn.SetPos(10, 10)
        m_OptionsBtn.SetPos(10, m_StopBtn.m_Rect.Y + m_StopBtn.m_Rect.Height + ClientRectangle.Height * 0.02)
        m_ProfileBtn.SetPos(10, m_OptionsBtn.m_Rect.Y + m_OptionsBtn.m_Rect.Height + ClientRectangle.Height * 0.02)

        ' Hiding the label and the splash layers here is what reveals the menu, since Paint draws
        ' them on top.
        LicenceLabel.Visible = False

        m_SplashBg.m_bVisible = False
        m_TitleImage.m_bVisible = False

        AddContacts()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Rebuilds the contact points from scratch: all game tiles first, then the stop button only
    ''' when the profile shows it. Contacts are active when either one-contact or two-contact mode
    ''' is on.
    ''' </summary>
    Private Sub AddContacts()
        m_Contacts.ClearPoints()

        m_Contacts.AddSpriteRectColl(m_MenuColl, False)

        If g_Profile.m_StopMenuBtn Then
            m_Contacts.AddRect(m_StopBtn.m_Rect, 0)
        End If

        If g_Profile.m_OneContact Then
            ' The delay passed is m_ContactTime multiplied by CONTACT_TIME (250 ms).
            m_Contacts.StartOneContact((g_Profile.m_ContactTime * CONTACT_TIME), False)
        End If

        m_Contacts.m_bActive = (g_Profile.m_OneContact Or g_Profile.m_TwoContacts)

    End Sub

    ''' <summary>
    ''' When no last profile name is stored, default settings are created, saved under g_Title and
    ''' recorded as the last profile. Otherwise the named profile file is loaded.
    ''' </summary>
    Private Sub LoadLastProfile()
        Dim tmpStr As String

        tmpStr = g_Profile.LoadLast()
        If tmpStr = String.Empty Then
            g_Profile.SetDefault(g_Title)

            g_Profile.Save(g_DataPath & g_Title & ".pro")
            g_Profile.SaveLast()
        Else
            g_Profile.Load(g_DataPath & tmpStr & ".pro")
        End If
    End Sub

    Private Sub ShowSettings()
        ' Contacts are switched off while the modal settings dialog is open. Afterwards the stop
        ' button, music and contact mode are read again from the profile it may have changed.
        m_Contacts.m_bActive = False
        SettingsForm.ShowDialog()
        SettingsForm.Dispose()

        m_StopBtn.m_bVisible = g_Profile.m_StopMenuBtn

        If g_Profile.m_MenuMusic = 0 Then
            m_Music.StopMedia()
        End If

        m_Contacts.m_bActive = (g_Profile.m_OneContact Or g_Profile.m_TwoContacts)

        If g_Profile.m_OneContact Then
            m_Contacts.StartOneContact()
        Else
            m_Contacts.StopOneContact()
        End If
    End Sub

    Private Sub MenuForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Keyboard access: Space moves to the next contact point, Enter activates it, F1 opens
        ' settings and Escape closes the menu.
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
            Case Keys.Space
                m_Contacts.NextPoint()
            Case Keys.Enter
                m_Contacts.ClickOnPoint()
            Case Keys.F1
                ShowSettings()
        End Select

    End Sub

    Private Sub MenuForm_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Dim tmpSprite As SpriteClass

        ' Buttons are tested before tiles, and each hit returns at once, so one click triggers at
        ' most one action.
        If m_StopBtn.IsUnder(e.X, e.Y, False) Then
            Me.Close()
            Exit Sub
        End If

        If m_OptionsBtn.IsUnder(e.X, e.Y, False) Then
            ShowSettings()
            Exit Sub
        End If

        If m_ProfileBtn.IsUnder(e.X, e.Y, False) Then
            ProfileForm.ShowDialog()
            Exit Sub
        End If

        For i = 1 To m_MenuColl.Count
            tmpSprite = m_MenuColl.Item(i)

            If tmpSprite.IsUnder(e.X, e.Y, False) Then
                ' If IsDemoPlayed is true for this tile, the click is ignored. Otherwise the game
                ' whose index matches the tile's position in m_MenuColl is opened.
                If IsDemoPlayed(i, 1) Then
                    Exit Sub
                Else
                    PlayRndShowSnd(False)
                    ' Contacts and menu music are stopped before the modal game dialog opens, and
                    ' contacts are restored from the profile after it closes.
                    m_Contacts.m_bActive = False
                    Call m_Music.CloseMedia()
                    g_HelpTxt.Reset()

                    g_GameId = i

                    ' The tile index is stored in g_GameId and chooses the game form. Each form is
                    ' disposed after ShowDialog returns, so the next launch starts from a fresh
                    ' instance.
                    Select Case g_GameId
                        Case 1
                            MissingLetterForm.ShowDialog()
                            MissingLetterForm.Dispose()
                        Case 2
                            WordPuzzle.ShowDialog()
                            WordPuzzle.Dispose()
                        Case 3
                            HiddenLetter.ShowDialog()
                            HiddenLetter.Dispose()
                        Case 4
                            FreeWrite.ShowDialog()
                            FreeWrite.Dispose()
                        Case 5
                            FirstLetter.ShowDialog()
                            FirstLetter.Dispose()
                        Case 6
                            Memory.ShowDialog()
                            Memory.Dispose()
                        Case 7
                            WordClouds.ShowDialog()
                            WordClouds.Dispose()
                        Case 8
                            WordCows.ShowDialog()
                            WordCows.Dispose()
                        Case 9
                            ImageTrain.ShowDialog()
                            ImageTrain.Dispose()
                        Case 10
                            WordFarm.ShowDialog()
                            WordFarm.Dispose()
                        Case 11
                            FlyingWords.ShowDialog()
                            FlyingWords.Dispose()
                        Case 12
                            WordLaundry.ShowDialog()
                            WordLaundry.Dispose()
                    End Select

                    m_Contacts.m_bActive = (g_Profile.m_OneContact Or g_Profile.m_TwoContacts)

                    If g_Profile.m_OneContact Then
                        m_Contacts.StartOneContact()
                    Else
                        m_Contacts.StopOneContact()
                    End If
                End If

                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Every sprite is first reset to frame 1. Then any sprite under the pointer switches to its
    ''' hover frame 2 and the cursor becomes a hand, so leaving a sprite restores its normal look.
    ''' </summary>
    Private Sub MenuForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Me.Cursor = Windows.Forms.Cursors.Default

        For Each tmpSprite As SpriteClass In m_MenuColl
            tmpSprite.SetFrame(1, True)

            If tmpSprite.IsUnder(e.X, e.Y, False) Then
                tmpSprite.SetFrame(2, True)
                Me.Cursor = Windows.Forms.Cursors.Hand
            End If
        Next

        m_StopBtn.SetFrame(1, True)
        m_OptionsBtn.SetFrame(1, True)
        m_ProfileBtn.SetFrame(1, True)

        If m_StopBtn.IsUnder(e.X, e.Y, False) Then
            m_StopBtn.SetFrame(2, True)
            Me.Cursor = Windows.Forms.Cursors.Hand
        End If

        If m_OptionsBtn.IsUnder(e.X, e.Y, False) Then
            m_OptionsBtn.SetFrame(2, True)
            Me.Cursor = Windows.Forms.Cursors.Hand
        End If

        If m_ProfileBtn.IsUnder(e.X, e.Y, False) Then
            m_ProfileBtn.SetFrame(2, True)
            Me.Cursor = Windows.Forms.Cursors.Hand
        End If

    End Sub

    ''' <summary>
    ''' Draw order is background, tiles, buttons, then splash background and title on top.
    ''' </summary>
    Private Sub MenuForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        m_BgImage.Draw(e.Graphics, False)

        For Each tmpSprite As SpriteClass In m_MenuColl
            tmpSprite.Draw(e.Graphics, False)
        Next

        m_StopBtn.Draw(e.Graphics, False)
        m_OptionsBtn.Draw(e.Graphics, False)
        m_ProfileBtn.Draw(e.Graphics, False)

        m_SplashBg.Draw(e.Graphics, False)
        m_TitleImage.Draw(e.Graphics, False)
    End Sub

    ''' <summary>
    ''' The timer is one-shot: it stops itself, swaps the splash music for the menu music if
    ''' enabled, and builds the menu.
    ''' </summary>
    Private Sub SplashTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SplashTimer.Tick
        SplashTimer.Stop()

        m_Music.CloseMedia()
        If g_Profile.m_MenuMusic Then
            Call m_Music.OpenMedia(AppPath() & "\music\menu.mp3")
            Call m_Music.PlayMedia()
        End If

        SetupMenu()
    End Sub

End Class
