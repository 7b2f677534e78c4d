' Runs a picture puzzle game on a form. A picture is rendered to an off-screen bitmap, cut into an
' even number of pieces in two rows, and the pieces are scattered over a board on the right; the
' picture is either a word's image with its letters above it, or one letter drawn twice. The
' player grabs a piece with a click and it follows the mouse. A second click over its own drop
' area on the left locks it in place, and any other drop sends it back. Load builds graphics and
' layout once, and NewGame rebuilds pieces, positions and contact points for each round. Once
' every piece is placed, ShowTimer, RabbitTimer and NewGameTimer run the finish and then start the
' next round, while Space and Enter drive the Contacts point sets for play without a mouse.
Imports System.Drawing.Drawing2D

Public Class WordPuzzle

#Region "Member vars"
    '**************************************************************************************************
    Private m_StopBtn As New SpriteClass
    ''' <summary>
    ''' Both buttons hold two frames, loaded in LoadGfx: frame 1 is shown normally and frame 2 while
    ''' the mouse is over the button.
    ''' </summary>
    Private m_NextBtn As New SpriteClass
    ''' <summary>
    ''' In image mode this holds the word's picture; in letter mode only its speech is set, so
    ''' ShowTimer_Tick can speak the letter.
    ''' </summary>
    Private m_Image As New SpriteClass
    ''' <summary>
    ''' Frame image picked at random each round and drawn under the white background of the puzzle
    ''' bitmap.
    ''' </summary>
    Private m_Frame As New SpriteClass
    Private m_Tree As New SpriteClass
    Private m_Grass As New SpriteClass
    Private m_Clouds As New SpriteClass
    Private m_RabbitEar As New SpriteClass
    Private m_RabbitClap As New SpriteClass
    Private m_RabbitToe As New SpriteClass
    ''' <summary>
    ''' The rabbit animating after a solved puzzle; Nothing before the first finish and again once
    ''' its animation has run out.
    ''' </summary>
    Private m_ActiveRabbit As SpriteClass = Nothing

    Private m_WordList As New WordList
    ''' <summary>
    ''' Letter sprites of the current word, filled by LoadWordAndLetterImage and used only in image
    ''' mode.
    ''' </summary>
    Private m_Letters As New Collection 'SpriteClass
    ''' <summary>
    ''' The pieces; index i (1-based) is the piece cut from drop area i, and it carries i as its
    ''' m_ID.
    ''' </summary>
    Private m_PuzzleImages As New Collection 'SpriteClass
    ''' <summary>
    ''' Board slots on the right where pieces start, in the same grid order as m_DropPos.
    ''' </summary>
    Private m_PuzzlePos As New Collection 'Rectangle
    ''' <summary>
    ''' Target slots over the puzzle area on the left, row by row from left to right; slot 1 is the
    ''' top-left corner of m_ImagePosRect.
    ''' </summary>
    Private m_DropPos As New Collection 'Rectangle
    ''' <summary>
    ''' Area of the assembled puzzle in form coordinates; the puzzle bitmaps are built at this size.
    ''' </summary>
    Private m_ImagePosRect As Rectangle

    ''' <summary>
    ''' Replaced from the profile at each NewGame; it must be even so the pieces split into two
    ''' equal rows.
    ''' </summary>
    Private m_NumParts As Integer = 4
    Private m_RabbitID As Integer = 1 'dont change any more...
    ''' <summary>
    ''' 1-based index into m_PuzzleImages of the piece being carried, or -1 when none is held.
    ''' </summary>
    Private m_GrabID As Integer = -1

    ''' <summary>
    ''' Points for picking a piece (active pieces plus the stop button); in use while no piece is
    ''' held.
    ''' </summary>
    Private m_SelectContacts As New Contacts
    ''' <summary>
    ''' Points over the drop areas; in use only while a piece is held.
    ''' </summary>
    Private m_PlaceContacts As New Contacts

    Private m_EndMusic As New MMedia


#End Region 'Member vars
#Region "Init"
    '**************************************************************************************************
    Private Sub WordPuzzle_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Without a word list there is nothing to play, so the form closes before any graphics are
        ' loaded.
        If Not SetupWordList(g_GameId, m_WordList) Then
            Me.Close()
            Return
        End If

        ' Order matters: SetupForm reads sprite widths after setting their heights, so images must
        ' be loaded first, and NewGame cuts pieces from m_ImagePosRect, which SetupForm sets.
        LoadGfx()
        SetupForm()
        NewGame()

        g_HelpTxt.ShowHelpText(g_GameId, Me)
    End Sub

    '**************************************************************************************************
    Private Sub LoadGfx()

        'btns
        m_StopBtn.Load(AppPath() + "\gfx\buttons\stop0.png", Me, 0)
        ' Each button gets two frames in load order, normal then hover, matching SetFrame(1) and
        ' SetFrame(2) in MouseMove.
        m_StopBtn.Load(AppPath() + "\gfx\buttons\stop1.png", Me, 0)
        m_NextBtn.Load(AppPath() + "\gfx\buttons\next0.png", Me, 0)
        m_NextBtn.Load(AppPath() + "\gfx\buttons\next1.png", Me, 0)

        'tree, grass and clouds
        m_Tree.Load(AppPath() + "\gfx\wordpuzzle\tree.png", Me, 0)
        m_Grass.Load(AppPath() + "\gfx\wordpuzzle\grass.png", Me, 0)
        m_Clouds.Load(AppPath() + "\gfx\wordpuzzle\clouds.png", Me, 0)

        'rabbit
        For i As Integer = 1 To 18
            ' Frame files are numbered with two digits, so 1 to 9 get a leading zero: frame 7
            ' loads rabbitear07.png, frame 12 rabbitear12.png.
            If i < 10 Then
                m_RabbitEar.Load(AppPath() + "\gfx\wordpuzzle\rabbitear0" + i.ToString + ".png", Me, 0)
            Else
                m_RabbitEar.Load(AppPath() + "\gfx\wordpuzzle\rabbitear" + i.ToString + ".png", Me, 0)
            End If
        Next

        ' The 17 clap frames are named the same way.
        For i As Integer = 1 To 17
            If i < 10 Then
                m_RabbitClap.Load(AppPath() + "\gfx\wordpuzzle\rabbitclap0" + i.ToString + ".png", Me, 0)
            Else
                m_RabbitClap.Load(AppPath() + "\gfx\wordpuzzle\rabbitclap" + i.ToString + ".png", Me, 0)
            End If
        Next

        ' The 21 toe frames are named the same way.
        For i As Integer = 1 To 21
            If i < 10 Then
                m_RabbitToe.Load(AppPath() + "\gfx\wordpuzzle\rabbittoe0" + i.ToString + ".png", Me, 0)
            Else
                m_RabbitToe.Load(AppPath() + "\gfx\wordpuzzle\rabbittoe" + i.ToString + ".png", Me, 0)
            End If
        Next
    End Sub

    '**************************************************************************************************
    Private Sub LoadRndFrame()

        ' Seeded from the current millisecond, so the seed is 0 to 999.
        Dim rndSw As DateTime = DateTime.Now
        Dim rnd As New Random(rndSw.Millisecond)

        Dim parts() As String = {"a", "b", "c", "d"}
        m_Frame.CleanUp()
        ' Picks one of the four letter groups and a digit 0 to 8 (Next excludes its upper bound),
        ' giving for example framec5.gif; CleanUp first drops the previous round's frame.
        m_Frame.Load(AppPath() + "\gfx\frames\frame" + parts(rnd.Next(0, 4)) & rnd.Next(0, 9) & ".gif", Me, 0)


    End Sub

    '**************************************************************************************************
    Private Sub SetupForm()
        ' Buttons are 7% of the client height and their width follows from SetHeight; the next
        ' button's width is read after sizing so it sits 10 pixels from the right edge.
        m_StopBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_StopBtn.SetPos(10, 10)
        m_NextBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
        m_NextBtn.SetPos(Me.ClientRectangle.Width - m_NextBtn.m_Rect.Width - 10, 10)

        ' The puzzle takes 40% of the width from 5% in, so it ends left of the board at 55%, and
        ' the board (1.1 times as wide) ends at 99%. It starts at 15% of the height, below the
        ' buttons, and leaves the lower third for the grass and the rabbit.
        m_ImagePosRect.X = Me.ClientRectangle.Width * 0.05
        m_ImagePosRect.Y = Me.ClientRectangle.Height * 0.15
        m_ImagePosRect.Width = Me.ClientRectangle.Width * 0.4
        m_ImagePosRect.Height = Me.ClientRectangle.Height * 0.5

        'scenery
        m_Grass.SetRect(New Rectangle(0, Me.ClientRectangle.Height * 0.8, Me.ClientRectangle.Width, Me.ClientRectangle.Height * 0.2))
        ' Grass fills the bottom 20% of the form and the clouds the top 15%.
        m_Clouds.SetRect(New Rectangle(0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height * 0.15))
        ' The tree stands on the grass at the right edge.
        m_Tree.SetHeight(Me.ClientRectangle.Height * 0.6, True)
        ' The tree's bottom is at 90% of the height, inside the grass band that starts at 80%.
        m_Tree.SetPos(Me.ClientRectangle.Width - m_Tree.m_Rect.Width, Me.ClientRectangle.Height * 0.9 - m_Tree.m_Rect.Height)

        ' All three rabbits share one spot on the grass below the puzzle; StartRndRabbit shows one.
        For Each r As SpriteClass In New SpriteClass() {m_RabbitEar, m_RabbitClap, m_RabbitToe}
            ' Each rabbit is 25% of the height, centred under the puzzle with its feet at 95% of
            ' the height, and hidden until a finish.
            r.SetHeight(Me.ClientRectangle.Height * 0.25, True)
            r.SetPos(m_ImagePosRect.X + m_ImagePosRect.Width / 2 - r.m_Rect.Width / 2, Me.ClientRectangle.Height * 0.95 - r.m_Rect.Height)
            r.m_bVisible = False
        Next
    End Sub

#End Region '#Init
#Region "CleanUp"
    '**************************************************************************************************
    Private Sub WordPuzzle_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Timers stop first so a tick arriving during disposal does not act on sprites that are
        ' already cleaned up.
        StopTimers()

        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_Image.CleanUp()
        m_Frame.CleanUp()

        m_Tree.CleanUp()
        m_Grass.CleanUp()
        m_Clouds.CleanUp()

        m_RabbitEar.CleanUp()
        m_RabbitClap.CleanUp()
        m_RabbitToe.CleanUp()

        CleanUpSpriteColl(m_Letters)
        CleanUpSpriteColl(m_PuzzleImages)

        m_SelectContacts.CleanUp()
        m_PlaceContacts.CleanUp()

        m_EndMusic.CloseMedia()
    End Sub

    '**************************************************************************************************
    Private Sub StopTimers()
        NewGameTimer.Stop()
        ShowTimer.Stop()
        RabbitTimer.Stop()
    End Sub
#End Region '#CleanUp
#Region "Game"
    '**************************************************************************************************
    Private Sub SetupPuzzlePos()

        'fill in dropareas
        Dim x As Integer = m_ImagePosRect.X
        Dim startX As Integer = x
        Dim y As Integer = m_ImagePosRect.Y
        ' A piece is the area width divided by half the piece count, and half the height: with 4
        ' parts and a 400 by 300 area, w = 400 / 2 = 200 and h = 150, giving two rows of two.
        Dim w As Integer = m_ImagePosRect.Width / (m_NumParts * 0.5)
        Dim h As Integer = m_ImagePosRect.Height / 2

        m_DropPos.Clear()
        For i As Integer = 1 To m_NumParts
            m_DropPos.Add(New Rectangle(x, y, w, h))
            x += w
            ' After the last piece of the first row (i = 2 for 4 parts) the next rectangle starts
            ' back at the left, one row down. This relies on an even count; for an odd one i never
            ' equals the half and no row break happens.
            If i = (m_NumParts / 2) Then
                x = startX
                y += h
            End If
        Next

        'fill in the board region
        x = Me.ClientRectangle.Width * 0.55
        startX = x
        y = m_ImagePosRect.Y

        m_PuzzlePos.Clear()
        For i As Integer = 1 To m_NumParts
            Dim r As New Rectangle(x, y, w, h)

            ' Slots are spaced 1.1 piece widths and heights apart to leave a 10% gap; with w = 200
            ' the second slot starts 220 pixels right of the first. x is Integer, so each step is
            ' rounded.
            x += w * 1.1
            If i = m_NumParts * 0.5 Then
                x = startX
                y += h * 1.1
            End If

            m_PuzzlePos.Add(r)
        Next
    End Sub

    '**************************************************************************************************
    Private Sub NewGame()
        ' Timers stop so a finish still running cannot start another round in the middle of this
        ' one.
        StopTimers()
        ' A piece may still be held when the next button or Page Down starts a new puzzle.
        m_GrabID = -1

        ' The previous round's picture, pieces and letters are freed before new ones are built.
        m_Image.CleanUp()
        CleanUpSpriteColl(m_PuzzleImages)
        CleanUpSpriteColl(m_Letters)

        LoadRndFrame()

        '2,4,6,8: an even number, half of the pieces in each row
        m_NumParts = g_Profile.m_GameSettingA(g_GameId)

        ' Positions must exist before the puzzle is built, since AddPuzzleParts cuts pieces by
        ' m_DropPos and places them on m_PuzzlePos.
        SetupPuzzlePos()
        If g_Profile.m_GameSettingB(g_GameId) = 1 Then
            CreateLetterPuzzle()
        Else
            CreateImagePuzzle()
        End If

        ' Contacts are built from the new pieces, so this call must follow the puzzle creation.
        AddContacts()

        m_StopBtn.m_bVisible = g_Profile.m_StopGamesBtn
        m_NextBtn.m_bVisible = g_Profile.m_StopGamesBtn

        Refresh()

        ' Closes the form when IsDemoPlayed reports true for this game with 2 as its second
        ' argument; the new round is set up first.
        If IsDemoPlayed(g_GameId, 2) Then Me.Close()
    End Sub

    '**************************************************************************************************
    Private Sub CreateLetterPuzzle()
        ' The same random letter is loaded twice, once after SetLetterPath(True) and once after
        ' SetLetterPath(False), and the two copies are drawn into the left and right halves of a
        ' puzzle-sized bitmap.
        Dim aImageRect As New Bitmap(m_ImagePosRect.Width, m_ImagePosRect.Height)
        Dim aGFX As Graphics = Graphics.FromImage(aImageRect)

        Dim rnd As New Random(DateTime.Now.Millisecond)
        ' Next excludes its upper bound, so index runs from 1 to g_Alfabet.Count - 1.
        Dim index As Integer = rnd.Next(1, g_Alfabet.Count)
        Dim lett As String = CStr(g_Alfabet(index))

        'load two kinds of letter images
        Dim ltImage As SpriteClass
        Dim ltRect As New RectangleF(0, 0, aImageRect.Width / 2, aImageRect.Height)
        SetLetterPath(True)
        ltImage = LoadLetterImage(Me, lett, False, True)

        Dim ucImage As SpriteClass
        Dim ucRect As New RectangleF(aImageRect.Width / 2, 0, aImageRect.Width / 2, aImageRect.Height)
        SetLetterPath(False)
        ucImage = LoadLetterImage(Me, lett, False, True)

        ' Only the speech is kept in m_Image, so ShowTimer_Tick can speak the letter after the
        ' puzzle is solved.
        m_Image.m_Speech = ucImage.m_Speech

        ' PlaceInRect fits each letter copy into its half of the bitmap.
        ltImage.PlaceInRect(ltRect, 0, True)
        ucImage.PlaceInRect(ucRect, 0, True)

        'background
        Dim bgPen As New Pen(Color.Black, 2)

        Dim bgRect As New RectangleF(0, 0, m_ImagePosRect.Width, m_ImagePosRect.Height)
        ' The frame fills the whole bitmap; the white area drawn over it leaves a 2% margin of
        ' frame showing on every side.
        m_Frame.m_Rect = bgRect
        m_Frame.Draw(aGFX, False)

        ' With a 400 by 300 area, the white rectangle starts at (8, 6) and is 384 by 288.
        bgRect.X = m_ImagePosRect.Width * 0.02
        bgRect.Y = m_ImagePosRect.Height * 0.02
        bgRect.Width = m_ImagePosRect.Width * 0.96
        bgRect.Height = m_ImagePosRect.Height * 0.96
        aGFX.FillRectangle(Brushes.White, bgRect)
        aGFX.DrawRectangle(bgPen, Rectangle.Round(bgRect))

        'border
        aGFX.DrawRectangle(bgPen, New Rectangle(1, 1, m_ImagePosRect.Width - 2, m_ImagePosRect.Height - 2))
        bgPen.Dispose()

        'done
        ltImage.Draw(aGFX, False)
        ucImage.Draw(aGFX, False)

        ' Pieces are cut into bitmaps of their own, so the letter sprites and this bitmap can be
        ' freed afterwards.
        Me.AddPuzzleParts(aImageRect)

        ltImage.CleanUp()
        ucImage.CleanUp()
        aImageRect.Dispose()
        aGFX.Dispose()

    End Sub

    '**************************************************************************************************
    Private Sub CreateImagePuzzle()

        ' The profile's caps setting picks the letter images before the word is loaded.
        SetLetterPath(g_Profile.m_UseCaps(g_GameId))

        ' Loads the next word's picture into m_Image and one sprite per letter into m_Letters.
        LoadWordAndLetterImage(Me, m_WordList.NextWord(), m_Image, m_Letters)
        m_Image.PlaceInRect(m_ImagePosRect, 0, True)

        'figure out max height of letters that fits inside image

        'make sure all get on the scren
        Dim aImageRect As New Bitmap(m_ImagePosRect.Width, m_ImagePosRect.Height)
        Dim aGFX As Graphics = Graphics.FromImage(aImageRect)

        'background
        Dim bgPen As New Pen(Color.Black, 2)

        Dim bgRect As New RectangleF(0, 0, m_ImagePosRect.Width, m_ImagePosRect.Height)
        m_Frame.SetRect(bgRect)
        m_Frame.Draw(aGFX, False)

        bgRect.X = m_ImagePosRect.Width * 0.02
        bgRect.Y = m_ImagePosRect.Height * 0.02
        bgRect.Width = m_ImagePosRect.Width * 0.96
        bgRect.Height = m_ImagePosRect.Height * 0.96
        aGFX.FillRectangle(Brushes.White, bgRect)
        aGFX.DrawRectangle(bgPen, Rectangle.Round(bgRect))


        'border
        aGFX.DrawRectangle(bgPen, New Rectangle(1, 1, m_ImagePosRect.Width - 2, m_ImagePosRect.Height - 2))
        bgPen.Dispose()

        'scale image and letters to fit inside bg
        Dim wordW As Single = 0
        Dim maxH As Single = 0

        'figure out what maxheight letters continue at to fit in the header
        Do
            ' Letters start at half the area height and shrink by one pixel per pass until their
            ' total width fits within the area width minus 2. For example, height 150 with widths
            ' summing to 420 in a 400-wide area leads to tries at 149, 148 and so on. With no
            ' letters, wordW stays 0 and the loop ends at once.
            wordW = 0
            For Each sp As SpriteClass In m_Letters
                sp.SetHeight(m_ImagePosRect.Height / 2 - maxH, True)
                wordW += sp.m_Rect.Width
            Next
            maxH += 1
        Loop Until wordW <= m_ImagePosRect.Width - 2

        ' The word is centred horizontally: a 360-wide word in a 400-wide area starts at x = 20.
        Dim x As Single = m_ImagePosRect.Width / 2 - wordW / 2
        For i As Integer = 1 To m_Letters.Count
            Dim sp As SpriteClass = m_Letters(i)
            Dim vOfs As Single = 0
            ' Letters shorter than the top half are centred vertically in it; these positions are
            ' bitmap coordinates, not form coordinates.
            If sp.m_Rect.Height < m_ImagePosRect.Height / 2 Then vOfs = (m_ImagePosRect.Height / 2 - sp.m_Rect.Height) / 2

            sp.SetPos(x, vOfs)
            sp.Draw(aGFX, False)
            x += sp.m_Rect.Width
        Next

        ' The picture fills the lower half of the bitmap, under the word.
        m_Image.PlaceInRect(New Rectangle(0, m_ImagePosRect.Height / 2, m_ImagePosRect.Width, m_ImagePosRect.Height / 2), 0, True)
        m_Image.Draw(aGFX, False)

        AddPuzzleParts(aImageRect)

        aImageRect.Dispose()
        aGFX.Dispose()
    End Sub

    '**************************************************************************************************
    Private Sub AddPuzzleParts(ByRef aPuzzleImage As Bitmap)
        ' A shuffled copy of the board slots gives each piece a random starting slot, while
        ' m_PuzzlePos keeps its order.
        Dim aTempPuzzlePos As New Collection
        For Each p As Rectangle In m_PuzzlePos
            aTempPuzzlePos.Add(p)
        Next

        Call ShuffleCollection(aTempPuzzlePos)


        'fill puzzlepos and dropareas with images
        Dim ofsX As Single = m_DropPos(1).x
        Dim ofsY As Single = m_DropPos(1).y

        For i As Integer = 1 To m_DropPos.Count
            Dim aPart As Rectangle = m_DropPos(i)
            Dim TempRect As Rectangle = aTempPuzzlePos(i)

            Dim aDestImageRect As New Bitmap(aPart.Width, aPart.Height)
            Dim DestGFX As Graphics = Graphics.FromImage(aDestImageRect)

            Dim aSrcRect As New Rectangle(0, 0, aDestImageRect.Width, aDestImageRect.Height)
            aPart.X -= ofsX
            aPart.Y -= ofsY
            ' Copies region aPart of the puzzle bitmap onto the whole new piece bitmap; aSrcRect
            ' is passed as the destination rectangle.
            DestGFX.DrawImage(aPuzzleImage, aSrcRect, aPart, GraphicsUnit.Pixel)

            Dim aSprite As New SpriteClass
            ' m_HitX and m_HitY remember the starting slot, which MouseClick uses to send a
            ' wrongly dropped piece back.
            aSprite.m_HitX = TempRect.X
            aSprite.m_HitY = TempRect.Y
            aSprite.m_Rect = TempRect
            aSprite.m_ImageRect = TempRect
            aSprite.SetBorder(Color.Black, -1)
            aSprite.m_BorderPen.Width = 2
            aSprite.SetBackground(Color.White)
            ' The ID is the number of the drop area this piece belongs to; MouseClick compares it
            ' with the drop area clicked.
            aSprite.m_ID = i.ToString
            ' Active means not yet placed; AddContacts, IsGameOver and MouseClick all depend on
            ' this flag.
            aSprite.m_bActive = True

            aSprite.AddBitmap(aDestImageRect, Me)

            m_PuzzleImages.Add(aSprite)

            DestGFX.Dispose()
        Next
    End Sub

    '**************************************************************************************************
    Private Sub AddContacts()
        ' Rebuilt from scratch after every correct drop, so placed pieces drop out of the
        ' selection points.
        m_SelectContacts.ClearPoints()

        For Each s As SpriteClass In m_PuzzleImages
            If s.m_bActive Then m_SelectContacts.AddRect(s.m_Rect, 0)
        Next

        If g_Profile.m_StopGamesBtn Then m_SelectContacts.AddRect(m_StopBtn.m_Rect, 0)

        If g_Profile.m_OneContact Then
            ' In one-contact mode each point set is started with the profile's contact time
            ' multiplied by CONTACT_TIME.
            m_SelectContacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME, False)
        End If

        m_PlaceContacts.ClearPoints()
        m_PlaceContacts.AddRectColl(m_DropPos)
        If g_Profile.m_OneContact Then
            m_PlaceContacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME, False)
        End If

        ' In either contact mode, selection is in use first; placing stays off until a piece is
        ' grabbed.
        m_SelectContacts.m_bActive = g_Profile.m_OneContact Or g_Profile.m_TwoContacts
        m_PlaceContacts.m_bActive = False
    End Sub

    '**************************************************************************************************
    Private Sub IsGameOver()
        ' The puzzle counts as done only when no piece is still active; an empty m_PuzzleImages
        ' also counts as done.
        Dim created As Boolean = True
        For Each sp As SpriteClass In m_PuzzleImages
            If sp.m_bActive Then created = False
        Next

        If created Then
            ' The finish itself runs in ShowTimer_Tick.
            ShowTimer.Start()
        End If
    End Sub

    '**************************************************************************************************
    Private Sub StartRndRabbit()
        Dim rnd As New Random(DateTime.Now.Millisecond)
        Dim startRabbit As Integer

        ' Next(1, 4) gives 1, 2 or 3, one value per rabbit; all three are hidden first so only the
        ' chosen one shows.
        startRabbit = rnd.Next(1, 4)
        m_RabbitClap.m_bVisible = False
        m_RabbitEar.m_bVisible = False
        m_RabbitToe.m_bVisible = False

        If startRabbit = 1 Then m_ActiveRabbit = m_RabbitClap
        If startRabbit = 2 Then m_ActiveRabbit = m_RabbitEar
        If startRabbit = 3 Then m_ActiveRabbit = m_RabbitToe
        ' The animation restarts at frame 1 each time.
        m_ActiveRabbit.SetFrame(1, True)
        m_ActiveRabbit.m_bVisible = True
    End Sub
#End Region '#Game
#Region "Events"
    '**************************************************************************************************
    Private Sub WordPuzzle_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape and Page Down match the stop and next buttons. Space steps through the contact
        ' points and Enter clicks the current one; both keys go to both point sets, whose
        ' m_bActive flags follow the grab state.
        Select Case e.KeyCode
            Case Keys.Escape
                Close()

            Case Keys.PageDown
                ' Page Down also cuts off any end music still playing.
                m_EndMusic.StopMedia()
                NewGame()

            Case Keys.Space
                m_SelectContacts.NextPoint()
                m_PlaceContacts.NextPoint()

            Case Keys.Enter
                m_SelectContacts.ClickOnPoint()
                m_PlaceContacts.ClickOnPoint()
        End Select
    End Sub

    '**************************************************************************************************
    Private Sub WordPuzzle_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' Click priority: the stop button first, then any click during the finish skips to the
        ' next round, then the next button, then the puzzle itself.
        If m_StopBtn.IsUnder(e.X, e.Y, False) Then
            Me.Close()
            Return

        ElseIf NewGameTimer.Enabled Then
            m_EndMusic.StopMedia()
            NewGame()
            Return

        ElseIf m_NextBtn.IsUnder(e.X, e.Y, False) Then
            NewGame()
            Return

        End If

        ' With nothing held, the first active piece under the cursor is grabbed and contact use
        ' switches from pieces to drop areas.
        If m_GrabID < 0 Then 'select part
            For i As Integer = 1 To m_PuzzleImages.Count
                Dim s As SpriteClass = m_PuzzleImages(i)
                If s.IsUnder(e.X, e.Y, False) And s.m_bActive Then
                    m_GrabID = i
                    m_SelectContacts.m_bActive = False
                    m_PlaceContacts.m_bActive = g_Profile.m_OneContact Or g_Profile.m_TwoContacts
                    Return
                End If
            Next

        Else 'drop
            ' target stays 0 when the click is outside every drop area, and 0 never matches an ID,
            ' so the piece goes back.
            Dim target As Integer = 0
            Dim aPart As SpriteClass = m_PuzzleImages(m_GrabID)
            Dim TempRect As Rectangle
            For i As Integer = 1 To m_DropPos.Count
                TempRect = m_DropPos(i)
                ' A held piece is centred on the mouse, so the click point is the piece's centre.
                If TempRect.Contains(e.X, e.Y) Then
                    target = i
                    Exit For
                End If
            Next

            ' m_ID holds the number as a string, and it is compared with the Integer target, so
            ' piece "3" matches drop area 3.
            If target = aPart.m_ID Then
                PlaySound.PlaySoundAPI("sfx\correct.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)

                aPart.m_bActive = False
                ' A placed piece snaps exactly onto its drop area and, no longer active, cannot be
                ' grabbed again.
                aPart.SetPos(TempRect.X, TempRect.Y)

                Call AddContacts()
            Else
                PlaySound.PlaySoundAPI("sfx\wrong.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
                ' A wrong drop returns the piece to the board slot stored when it was cut.
                aPart.SetPos(aPart.m_HitX, aPart.m_HitY)
            End If

            m_GrabID = -1
            m_SelectContacts.m_bActive = g_Profile.m_OneContact Or g_Profile.m_TwoContacts
            m_PlaceContacts.m_bActive = False

            ' Checked after every drop, so the finish starts right after the last correct one.
            IsGameOver()
        End If

        Refresh()

    End Sub

    '**************************************************************************************************
    Private Sub WordPuzzle_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' The cursor is reset to the default on each move and becomes a hand over a button, over
        ' the held piece or over any piece.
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

        ' The held piece follows the mouse, centred under it.
        If m_GrabID > 0 Then
            Dim aPart As SpriteClass = m_PuzzleImages(m_GrabID)

            aPart.SetPos(e.X - aPart.m_Rect.Width / 2, e.Y - aPart.m_Rect.Height / 2)
            aPart.Invalidate()
            Me.Cursor = Cursors.Hand
        End If

        For Each s As SpriteClass In m_PuzzleImages
            If s.IsUnder(e.X, e.Y, False) Then
                Me.Cursor = Cursors.Hand
            End If
        Next

        ' With the extra cursor enabled, a cursor sprite is centred on the pointer wherever the
        ' hand shows.
        If g_Profile.m_ExtraCursor And Me.Cursor = Cursors.Hand Then
            g_Cursor.SetPos(e.X - g_Cursor.m_Rect.Width / 2, e.Y - g_Cursor.m_Rect.Height / 2)
            g_Cursor.m_bVisible = True
            g_Cursor.Invalidate()
        Else
            g_Cursor.m_bVisible = False
        End If

    End Sub

    '**************************************************************************************************
    Private Sub WordPuzzle_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' The sky colour fills the background before the scenery is drawn.
        e.Graphics.Clear(Color.FromArgb(144, 221, 246))

        m_Grass.Draw(e.Graphics, False)
        m_Clouds.Draw(e.Graphics, False)
        m_Tree.Draw(e.Graphics, False)
        m_RabbitEar.Draw(e.Graphics, False)
        m_RabbitClap.Draw(e.Graphics, False)
        m_RabbitToe.Draw(e.Graphics, False)

        For Each s As SpriteClass In m_PuzzleImages
            s.Draw(e.Graphics, False)
        Next

        ' The held piece is drawn a second time so it stays on top of any pieces that come after
        ' it in the collection.
        If m_GrabID > 0 Then
            Call m_PuzzleImages(m_GrabID).Draw(e.Graphics)
        End If

        m_StopBtn.Draw(e.Graphics, False)
        m_NextBtn.Draw(e.Graphics, False)

        If Me.Cursor = Cursors.Hand Then
            g_Cursor.Draw(e.Graphics, False)
        End If

        ' Help text is drawn last, above everything else.
        g_HelpTxt.DrawString(e.Graphics)
    End Sub

    '**************************************************************************************************
    Private Sub NewGameTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
        ' One-shot: the timer stops itself so the next round starts only once.
        NewGameTimer.Stop()
        NewGame()
    End Sub

    '**************************************************************************************************
    Private Sub ShowTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowTimer.Tick
        ' One-shot: the finish runs once per solved puzzle.
        ShowTimer.Stop()

        ' Without borders, the placed pieces show as one whole picture.
        For Each s As SpriteClass In m_PuzzleImages
            s.m_bUseBorder = False
        Next
        Me.Refresh()

        If g_Profile.m_WordSound(g_GameId) Then PlayWordSound(g_GameId)
        If g_Profile.m_WordSpeech(g_GameId) Then m_Image.PlaySpeech(True)

        ' The next round waits for the end music plus 1.5 seconds; PlayRndEndMusic's return value
        ' is used directly in the millisecond interval.
        NewGameTimer.Interval = PlayRndEndMusic(m_EndMusic, g_GameId) + 1500
        NewGameTimer.Start()
        ' While NewGameTimer runs, a mouse click in MouseClick skips straight to the next round.
        StartRndRabbit()
        RabbitTimer.Start()
    End Sub

    '**************************************************************************************************
    Private Sub RabbitTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RabbitTimer.Tick
        ' Makes sure a rabbit exists before its animation is advanced.
        If m_ActiveRabbit Is Nothing Then StartRndRabbit()
        ' When NextFrame returns False the animation is over: the timer stops and m_ActiveRabbit
        ' is cleared for the next finish.
        If m_ActiveRabbit.NextFrame(False, True) = False Then
            RabbitTimer.Stop()
            m_ActiveRabbit = Nothing
        End If
    End Sub

#End Region 'Events

End Class
