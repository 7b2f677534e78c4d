''' <summary>
''' A word-spelling game form that flashes each letter of an eight-letter word on the sheet in turn
''' and then has the player type the letters back in order. LetterTimer drives the flashing,
''' KeyPress checks the typed letters, and the bird timers play the question, wrong and correct
''' animations. After the word is done, either the reward or the end music plays, and then
''' NewGameTimer starts the next word. The timers run one after another, and IsTimersOn blocks
''' typing while most of them run. m_LetterIndex is shared: it is first the flash cursor and then
''' the typing cursor.
''' </summary>
Public Class WordLaundry

	Dim m_BgImage As New SpriteClass()

	Dim m_StopBtn As New SpriteClass()
	Dim m_NextBtn As New SpriteClass()
	Dim m_Window As New SpriteClass()
	Dim m_BirdCorrect As New SpriteClass()
	Dim m_BirdWrong As New SpriteClass()
	Dim m_BirdQuestion As New SpriteClass()

	Dim m_WordSprite As New SpriteClass()
	Dim m_Reward As New SpriteClass()

	''' <summary>
	''' Set by NewGame from m_WordList.NextWord; LoadLetters and SetLetterSpeech read the round's
	''' letters from it.
	''' </summary>
	Dim m_WordData As WordDataClass
	Dim m_WordList As New WordList()

	''' <summary>
	''' Letter sprites in word order, one-based; item i is drawn in slot item i of m_LetterPosRect
	''' once the letters move off the sheet.
	''' </summary>
	Dim m_LetterColl As New Microsoft.VisualBasic.Collection()
	Dim m_LetterPosRect As New Microsoft.VisualBasic.Collection()
	Dim m_SheetTextRect As Rectangle

	Dim m_ListIndex As Integer = 1
	''' <summary>
	''' One-based cursor into m_LetterColl: during the flash it is the next letter to show, and
	''' afterwards the next letter to type. Count + 1 means the pass is finished.
	''' </summary>
	Dim m_LetterIndex As Integer = 1

	Dim m_KeyTable As New KeyTable()
	Dim m_Contacts As New Contacts()

	Dim m_EndMusic As New MMedia


	''' <summary>
	''' Closes the form at once if the word list can't be set up or has no eight-letter words. Keys
	''' are added before SetupForm so that SetupTable can lay them out, and SetupForm sizes the
	''' sprites LoadGfx loads.
	''' </summary>
	Private Sub WordLaundry_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

		If Not SetupWordList(g_GameId, m_WordList) Then
			Me.Close()
			Exit Sub
		End If

		If m_WordList.FilterWordLen(8) = 0 Then		' only get 8 letters words
			Me.Close()
			Exit Sub
		End If

		SetLetterPath(g_Profile.m_UseCaps(g_GameId))

		For Each s As String In g_Alfabet
			m_KeyTable.AddKey(s, Me, (g_Profile.m_AlfaTableCaps(g_GameId)))
		Next s

		m_KeyTable.SetAlfabetBackground(True, Color.White)
		m_KeyTable.SetAlfabetBorder(Color.Black, 1)

		LoadGfx()
		SetupForm()

		NewGame()

		g_HelpTxt.ShowHelpText(g_GameId, Me)
	End Sub

	''' <summary>
	''' Each Load on a sprite adds a frame, so the numbered files become animation frames in order.
	''' Numbers below 10 are zero-padded: b = 3 gives "birdw03.png" and b = 11 gives "birdw11.png".
	''' The buttons get two frames, which MouseMove uses as normal (1) and hover (2).
	''' </summary>
	Private Sub LoadGfx()

		m_BgImage.Load(AppPath() & "\gfx\wordlaundry\background.png", Me, 0)

		m_StopBtn.Load(AppPath() & "\gfx\buttons\stop0.png", Me, 0)
		m_StopBtn.Load(AppPath() & "\gfx\buttons\stop1.png", Me, 0)
		m_NextBtn.Load(AppPath() & "\gfx\buttons\next0.png", Me, 0)
		m_NextBtn.Load(AppPath() & "\gfx\buttons\next1.png", Me, 0)
		m_Window.Load(AppPath() & "\gfx\wordlaundry\window.png", Me, 0)

		For a As Integer = 1 To 9
			m_BirdCorrect.Load(AppPath() & "\gfx\wordlaundry\birdc0" & a.ToString & ".png", Me, 0)
		Next a

		For b As Integer = 1 To 11
			If b < 10 Then
				m_BirdWrong.Load(AppPath() & "\gfx\wordlaundry\birdw0" & b.ToString & ".png", Me, 0)
			Else
				m_BirdWrong.Load(AppPath() & "\gfx\wordlaundry\birdw" & b.ToString & ".png", Me, 0)
			End If
		Next b

		For c As Integer = 1 To 10
			If c < 10 Then
				m_BirdQuestion.Load(AppPath() & "\gfx\wordlaundry\birdq0" & c.ToString & ".png", Me, 0)
			Else
				m_BirdQuestion.Load(AppPath() & "\gfx\wordlaundry\birdq" & c.ToString & ".png", Me, 0)
			End If
		Next c

	End Sub

	Private Sub SetupForm()
		Dim r As Rectangle
		Dim lW As Single
		Dim i As Integer

		m_BgImage.SetRect(Me.ClientRectangle)

		m_StopBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
		m_StopBtn.SetPos(10, 10)
		m_NextBtn.SetHeight(Me.ClientRectangle.Height * 0.07, True)
		' Right-aligned with a 10 px margin: a client width of 800 and a button width of 60 give x
		' = 730.
		m_NextBtn.SetPos(Me.ClientRectangle.Width - m_NextBtn.m_Rect.Width - 10, 10)

		' Below the key row: the window on the left (5% to 40% of the width) and the sheet on the
		' right (50% to 90%), both from 15% to 60% of the height.
		r = New Rectangle(Me.ClientRectangle.Width * 0.05, Me.ClientRectangle.Height * 0.15, Me.ClientRectangle.Width * 0.35, Me.ClientRectangle.Height * 0.45)
		m_Window.PlaceInRect(r, 0, True)

		' Only one bird shows at a time, so all three sit at one place: the lower half of the
		' window.
		r = New Rectangle(m_Window.m_Rect.X, m_Window.m_Rect.Y + m_Window.m_Rect.Height / 2, m_Window.m_Rect.Width, m_Window.m_Rect.Height / 2)
		m_BirdCorrect.PlaceInRect(r, 0, True)
		m_BirdWrong.PlaceInRect(r, 0, True)
		m_BirdQuestion.PlaceInRect(r, 0, True)

		m_SheetTextRect = New Rectangle(Me.ClientRectangle.Width * 0.5, Me.ClientRectangle.Height * 0.15, Me.ClientRectangle.Width * 0.4, Me.ClientRectangle.Height * 0.45)

		' Eight letter slots in a row, left to right, from 10% to 90% of the width and 65% to 80%
		' of the height, 5 px apart.
		m_LetterPosRect.Clear()
		' With a client width of 1000, lW = 100, so slot i starts at x = 100 + i * 100 and is 95
		' wide.
		lW = Me.ClientRectangle.Width * 0.8 / 8
		For i = 0 To 7
			m_LetterPosRect.Add(New RectangleF(Me.ClientRectangle.Width * 0.1 + i * lW, Me.ClientRectangle.Height * 0.65, lW - 5, Me.ClientRectangle.Height * 0.15))
		Next i

		m_KeyTable.SetupTable(Me, 5)
	End Sub

	''' <summary>
	''' Picks one of six letters for the file names; Next(0, UBound + 1) is Next(0, 6), which
	''' returns 0 to 5. It then loads 15 frames named "skate" plus the letter plus a two-digit
	''' number. CleanUp first drops the previous reward's frames so they don't pile up. The sprite
	''' spans the background's width and sits on the bottom edge.
	''' </summary>
	Private Sub LoadRndReward()

		m_Reward.CleanUp()

		Dim rndNumGen As New Random(timeGetTime())

		Dim strFile(5) As String

		strFile(0) = "m"
		strFile(1) = "e"
		strFile(2) = "o"
		strFile(3) = "r"
		strFile(4) = "s"
		strFile(5) = "u"

		Dim rndFile As String = strFile(rndNumGen.Next(0, UBound(strFile) + 1))

		For i As Integer = 1 To 15
			If i < 10 Then
				m_Reward.Load(AppPath() & "\gfx\wordlaundry\rewards\skate" & rndFile & "0" & i.ToString & ".png", Me, 0)
			Else
				m_Reward.Load(AppPath() & "\gfx\wordlaundry\rewards\skate" & rndFile & i.ToString & ".png", Me, 0)
			End If
		Next i

		m_Reward.SetWidth(CInt(m_BgImage.m_Rect.Width), True)
		m_Reward.SetPos(CInt(m_BgImage.m_Rect.X), CInt(Me.ClientRectangle.Height - m_Reward.m_Rect.Height))
		m_Reward.m_bVisible = True
		' Reset on each load because RewardTimer_Tick shortens the interval by 10 ms every tick.
		RewardTimer.Interval = 220
	End Sub

	Private Sub WordLaundry_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		' Timers stop first so that no tick runs against sprites that are about to be cleaned up.
		StopTimers()

		m_BgImage.CleanUp()

		m_StopBtn.CleanUp()
		m_NextBtn.CleanUp()
		m_Window.CleanUp()
		m_BirdCorrect.CleanUp()
		m_BirdWrong.CleanUp()
		m_BirdQuestion.CleanUp()

		m_WordSprite.CleanUp()
		m_Reward.CleanUp()
		CleanUpSpriteColl(m_LetterColl)

		m_KeyTable.CleanUp()
		m_Contacts.CleanUp()
		m_EndMusic.CloseMedia()

	End Sub

	Private Sub StopTimers()
		NewGameTimer.Stop()
		BirdQuestionTimer.Stop()
		BirdCorrectTimer.Stop()
		BirdWrongTimer.Stop()
		RewardTimer.Stop()

		LetterTimer.Stop()
	End Sub
	Private Sub NewGame()
		StopTimers()
		' BirdCorrectTimer_Tick changes this interval on its first frame, so it is restored here;
		' the word then shows 2000 ms after the last letter is typed.
		BirdCorrectTimer.Interval = 2000
		SetBirdVisible(True, False, False)
		m_Reward.m_bVisible = False

		' Each round gets a fresh word sprite; the old one is cleaned up before it is replaced.
		m_WordSprite.CleanUp()
		m_WordSprite = New SpriteClass

		m_WordSprite.m_TextRect = m_SheetTextRect

		m_WordData = m_WordList.NextWord()

		LoadWord(m_WordData, m_WordSprite)
		LoadLetters(m_WordData)

		SetLetterSpeech(m_WordData, m_LetterColl, g_Profile.m_SoundSpeech(g_GameId))

		SetLettersOnSheet()
		' LetterTimer reads m_LetterIndex from 1 to flash the letters in order.
		m_LetterIndex = 1
		AddContacts()

		m_StopBtn.m_bVisible = (CBool(g_Profile.m_StopGamesBtn))
		m_NextBtn.m_bVisible = (CBool(g_Profile.m_StopGamesBtn))

		LetterTimer.Start()

		Me.Refresh()

		'-----------------------------
		'	check if the user have played all the words
		'-----------------------------
		If IsDemoPlayed(g_GameId, 2) Then
			Me.Close()
		End If

	End Sub

	''' <summary>
	''' Rebuilds the scan points every round: all key rectangles, plus the stop button when it is
	''' shown. The key table also stays active when the alphabet table is on without any contact
	''' mode.
	''' </summary>
	Private Sub AddContacts()
		m_Contacts.ClearPoints()
		m_Contacts.AddRectColl(m_KeyTable.GetRectColl())

		If CBool(g_Profile.m_StopGamesBtn) Then
			m_Contacts.AddRect(m_StopBtn.m_Rect, 0)
		End If

		If CBool(g_Profile.m_OneContact) Then
			m_Contacts.StartOneContact(g_Profile.m_ContactTime * CONTACT_TIME, False)
		End If

		m_Contacts.m_bActive = CBool(g_Profile.m_OneContact Or g_Profile.m_TwoContacts)
		m_KeyTable.m_bActive = CBool(g_Profile.m_OneContact Or g_Profile.m_TwoContacts Or g_Profile.m_AlfaTable(g_GameId))

	End Sub

	''' <summary>
	''' Puts the picture in the top half of the sheet and the word text in the bottom half; a sheet
	''' 300 high gives a 150-high picture and text starting 150 lower. Both stay hidden until
	''' ShowWord.
	''' </summary>
	Private Sub LoadWord(ByRef aWordData As WordDataClass, ByRef aSprite As SpriteClass)

		Dim r As Rectangle = New Rectangle(m_SheetTextRect.X, m_SheetTextRect.Y, m_SheetTextRect.Width, CInt(m_SheetTextRect.Height / 2))

		aSprite.Load(m_ImagePath & aWordData.imageStr, Me, 0)
		aSprite.m_Speech = m_SpeechPath & aWordData.sound
		aSprite.PlaceInRect(r, 0, True)

		aSprite.m_TextRect = New Rectangle(m_SheetTextRect.X, CInt(m_SheetTextRect.Y + (m_SheetTextRect.Height / 2)), m_SheetTextRect.Width, CInt(m_SheetTextRect.Height / 2))
		aSprite.SetDrawText(aWordData.word, Me)

		aSprite.m_bVisible = False
		aSprite.m_bTextVisible = False

	End Sub

	''' <summary>
	''' Scans slots 0 to 8 of m_WordData and skips Nothing or empty letters, so the collection holds
	''' only the filled letters, still in order.
	''' </summary>
	Private Sub LoadLetters(ByRef aWordData As WordDataClass)

		CleanUpSpriteColl(m_LetterColl)

		For a As Integer = 0 To 8
			If Not m_WordData.m_Letter(a) Is Nothing AndAlso m_WordData.m_Letter(a) <> "" Then
				Dim Sprite As New SpriteClass()

				Sprite.SetDrawText(m_WordData.m_Letter(a), Me)
				Sprite.m_Speech = m_LetterSpeechPath & m_WordData.letterSound(a)

				Sprite.m_bTextVisible = False
				m_LetterColl.Add(Sprite)
			End If
		Next a

	End Sub

	''' <summary>
	''' Sprite i goes to slot i, hidden until typed; m_LetterPosRect has eight slots, so this needs
	''' at most eight letters, which FilterWordLen(8) in Load provides.
	''' </summary>
	Private Sub SetLettersInSlots()
		Dim Sprite As SpriteClass
		Dim i As Integer

		For i = 1 To m_LetterColl.Count

			Sprite = m_LetterColl.Item(i)
			Sprite.m_TextRect = m_LetterPosRect.Item(i)
			Sprite.SetDrawText(Sprite.m_Text, Me)
			Sprite.m_bTextVisible = False

		Next i

	End Sub

	Private Sub SetLettersOnSheet()
		Dim Sprite As SpriteClass

		' Every letter fills the whole sheet; LetterTimer shows them one at a time.
		For Each Sprite In m_LetterColl
			Sprite.m_TextRect = m_SheetTextRect
			Sprite.SetDrawText(Sprite.m_Text, Me)
			Sprite.m_bTextVisible = False
		Next Sprite

	End Sub

	''' <summary>
	''' Refreshes before any sound so the picture and word are already on screen while it plays.
	''' </summary>
	Private Sub ShowWord()
		m_WordSprite.m_bVisible = True
		m_WordSprite.m_bTextVisible = True
		Me.Refresh()
		If g_Profile.m_WordSound(g_GameId) Then
			PlayWordSound(g_GameId)
		End If

		If g_Profile.m_WordSpeech(g_GameId) Then
			m_WordSprite.PlaySpeech(True)
		End If
	End Sub

	''' <summary>
	''' KeyPress passes False so the player can type while the question bird is still animating.
	''' MouseMove uses the default so it doesn't repaint while any animation timer, which repaints
	''' on its own ticks, runs.
	''' </summary>
	Private Function IsTimersOn(Optional ByVal aCheckQuestion As Boolean = True) As Boolean
		If LetterTimer.Enabled Or NewGameTimer.Enabled Then
			Return True
		End If

		If BirdCorrectTimer.Enabled Or BirdWrongTimer.Enabled Then
			Return True
		End If

		If aCheckQuestion And BirdQuestionTimer.Enabled Then
			Return True
		End If
		Return False
	End Function

	''' <summary>
	''' Rewinds all three birds to frame 1, so the next animation starts from its beginning;
	''' BirdCorrectTimer_Tick relies on frame 1 to detect its first tick.
	''' </summary>
	Private Sub SetBirdVisible(ByVal aQuestionBird As Boolean, ByVal aCorrectBird As Boolean, ByVal aWrongBird As Boolean)
		m_BirdQuestion.m_bVisible = aQuestionBird
		m_BirdCorrect.m_bVisible = aCorrectBird
		m_BirdWrong.m_bVisible = aWrongBird

		m_BirdWrong.SetFrame(1, True)
		m_BirdCorrect.SetFrame(1, True)
		m_BirdQuestion.SetFrame(1, True)
	End Sub

	Private Sub WordLaundry_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Select Case e.KeyCode
			Case Keys.Escape
				Me.Close()
			' Keys.Next is Page Down; it skips straight to a new word and stops any end music.
			Case Keys.Next
				m_EndMusic.StopMedia()
				NewGame()
			Case Keys.Enter, Keys.Return
				m_Contacts.ClickOnPoint()
			Case Keys.Space
				m_Contacts.NextPoint()
		End Select
	End Sub

	''' <summary>
	''' Typed letters are compared in upper case against the letter at m_LetterIndex. A match
	''' reveals that letter in its slot and advances the cursor. A miss leaves the cursor in place,
	''' so the same letter must be tried again. For example, typing E then L for "ELEPHANT" leaves
	''' the index at 3, and the eighth correct letter starts the correct bird.
	''' </summary>
	Private Sub WordLaundry_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim aChar As Char

		If IsTimersOn(False) Then Exit Sub

		aChar = UCase(e.KeyChar)

		If Not Char.IsLetter(aChar) Then
			Exit Sub
		End If

		If CStr(aChar) = " " Or CStr(aChar) = "" Then Exit Sub

		' Ignores input once every letter has been typed.
		If m_LetterIndex > m_LetterColl.Count Then Exit Sub

		Dim Sprite As SpriteClass = m_LetterColl.Item(m_LetterIndex)

		If CStr(aChar) = UCase(Sprite.m_Text) Then
			Sprite.m_bTextVisible = True
			Me.Refresh()

			If g_Profile.m_LetterSound(g_GameId) Then
				PlayLetterSound(g_GameId, False, True)
			End If

			If (g_Profile.m_LetterSpeech(g_GameId)) Then
				Sprite.PlaySpeech(False)
			End If

			m_LetterIndex += 1

			If m_LetterIndex > m_LetterColl.Count Then
				SetBirdVisible(False, True, False)
				BirdCorrectTimer.Start()
			End If
		Else
			PlaySound.PlaySoundAPI("sfx\wrong.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
			SetBirdVisible(False, False, True)

			BirdWrongTimer.Start()
		End If
		Me.Refresh()
	End Sub

	''' <summary>
	''' Checked in this order: the stop button, then any click while waiting for the next word
	''' (which skips the wait), then the next button. Slots are only clickable when a letter fills
	''' them (i &lt;= Count). A click on a slot speaks that letter and ends there; otherwise a click
	''' on the sheet speaks the word, and the key table gets the click too.
	''' </summary>
	Private Sub WordLaundry_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

		If m_StopBtn.IsUnder(e.X, e.Y, False) Then
			Me.Close()
		ElseIf NewGameTimer.Enabled Then
			m_EndMusic.StopMedia()
			NewGame()
		ElseIf m_NextBtn.IsUnder(e.X, e.Y, False) Then
			NewGame()
		Else

			Dim i As Integer
			Dim r As RectangleF

			For i = 1 To m_LetterPosRect.Count
				r = m_LetterPosRect.Item(i)
				If i <= m_LetterColl.Count Then
					If r.Contains(e.X, e.Y) Then
						Dim Sprite As SpriteClass = m_LetterColl.Item(i)
						Sprite.PlaySpeech(False)
						Exit Sub
					End If
				End If
			Next i

			If m_SheetTextRect.Contains(e.X, e.Y) Then
				m_WordSprite.PlaySpeech(False)
			End If
			m_KeyTable.Click(e.X, e.Y)

		End If
	End Sub

	''' <summary>
	''' Resets the hover frames and the cursor first; each hotspot under the pointer then sets the
	''' hand cursor and frame 2 again.
	''' </summary>
	Private Sub WordLaundry_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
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

		Dim r As RectangleF
		For Each r In m_LetterPosRect
			If r.Contains(e.X, e.Y) Then
				Me.Cursor = Cursors.Hand
			End If
		Next r

		If m_SheetTextRect.Contains(e.X, e.Y) Then
			Me.Cursor = Cursors.Hand
		End If

		If m_KeyTable.SetActiveUnder(e.X, e.Y) Then
			Me.Cursor = Cursors.Hand
		End If

		If Not IsTimersOn() Then
			Me.Refresh()
		End If
	End Sub

	''' <summary>
	''' Draw order sets the layering: background, window and birds first, then the word and the
	''' reward over them, then the letters, buttons, keys, and the help text on top.
	''' </summary>
	Private Sub WordLaundry_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
		Dim Sprite As SpriteClass
		e.Graphics.Clear(Color.FromArgb(246, 247, 170))

		m_BgImage.Draw(e.Graphics, False)
		m_Window.Draw(e.Graphics, False)
		m_BirdCorrect.Draw(e.Graphics, False)
		m_BirdWrong.Draw(e.Graphics, False)
		m_BirdQuestion.Draw(e.Graphics, False)
		m_WordSprite.Draw(e.Graphics, False)
		m_WordSprite.DrawString(e.Graphics, False)
		m_Reward.Draw(e.Graphics, False)

		For Each Sprite In m_LetterColl
			Sprite.DrawString(e.Graphics, False)
		Next Sprite

		m_StopBtn.Draw(e.Graphics, False)
		m_NextBtn.Draw(e.Graphics, False)
		m_KeyTable.Draw(e.Graphics, False)
		g_HelpTxt.DrawString(e.Graphics)
	End Sub

	Private Sub LetterTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LetterTimer.Tick
		Dim Sprite As SpriteClass

		' Hiding every letter first leaves at most one on the sheet at a time.
		For Each Sprite In m_LetterColl
			Sprite.m_bTextVisible = False
		Next Sprite

		' For eight letters, ticks 1 to 8 each show one letter, and tick 9 ends the flash.
		If m_LetterIndex <= m_LetterColl.Count Then

			Sprite = m_LetterColl.Item(m_LetterIndex)

			Sprite.m_bTextVisible = True
			Me.Refresh()

			If g_Profile.m_LetterSound(g_GameId) Then
				PlayLetterSound(g_GameId, False, True)
			End If

			If (g_Profile.m_LetterSpeech(g_GameId)) Then
				Sprite.PlaySpeech(False)
			End If

			m_LetterIndex += 1
		Else
			LetterTimer.Stop()
			' The index restarts at 1 so KeyPress checks typing from the first letter.
			m_LetterIndex = 1
			SetLettersInSlots()
			Me.BirdQuestionTimer.Start()
		End If

		Me.Refresh()
	End Sub

	Private Sub BirdQuestionTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BirdQuestionTimer.Tick
		' The question bird plays once and stops when NextFrame reports no further frame.
		If Not m_BirdQuestion.NextFrame(True, True) Then
			BirdQuestionTimer.Stop()
		End If
		Me.Refresh()
	End Sub

	Private Sub BirdWrongTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BirdWrongTimer.Tick
		If Not m_BirdWrong.NextFrame(True, True) Then
			BirdWrongTimer.Stop()
			' After the wrong animation, the question bird returns and waits for the next try.
			SetBirdVisible(True, False, False)
		End If
		Me.Refresh()
	End Sub

	Private Sub BirdCorrectTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BirdCorrectTimer.Tick
		Dim rndNumGen As Random

		' Frame 1 means this is the first tick after the 2000 ms delay set in NewGame: the word is
		' shown and the rest of the animation runs at the question bird's speed.
		If m_BirdCorrect.GetFrame() = 1 Then
			ShowWord()
			PlaySound.PlaySoundAPI("sfx\bird.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
			BirdCorrectTimer.Interval = BirdQuestionTimer.Interval
		End If

		If Not m_BirdCorrect.NextFrame(True, True) Then
			BirdCorrectTimer.Stop()
			SetBirdVisible(True, False, False)
			rndNumGen = New Random(timeGetTime())
			' Next(1, 3) returns 1 or 2, so the reward plays on about half of the finished words;
			' otherwise the next word starts 800 ms past the value PlayRndEndMusic returns.
			If rndNumGen.Next(1, 3) = 2 Then
				LoadRndReward()
				RewardTimer.Start()
			Else
				NewGameTimer.Interval = CInt(PlayRndEndMusic(m_EndMusic, g_GameId) + 800)
				NewGameTimer.Start()
			End If
		End If
		Me.Refresh()
	End Sub

	Private Sub RewardTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RewardTimer.Tick
		Dim t As Integer

		t = m_Reward.GetFrame()
		' The move sound plays on frames 1, 8, 10 and 14.
		If t = 1 Or t = 8 Or t = 10 Or t = 14 Then
			PlaySound.PlaySoundAPI("sfx\move.wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
		End If

		If Not m_Reward.NextFrame(False, True) Then
			RewardTimer.Stop()
			m_Reward.m_bVisible = False
			NewGameTimer.Interval = CInt(PlayRndEndMusic(m_EndMusic, g_GameId) + 800)
			NewGameTimer.Start()
		End If

		' Each tick is 10 ms shorter, so the reward speeds up: from 220 ms, the interval is 80 ms
		' after 14 ticks.
		RewardTimer.Interval -= 10

		Me.Refresh()

	End Sub

	Private Sub NewGameTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
		' Stopped first so it fires only once per wait; NewGame then stops all the other timers
		' too.
		NewGameTimer.Stop()
		NewGame()
	End Sub

End Class
