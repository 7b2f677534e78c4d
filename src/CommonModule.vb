Imports VB = Microsoft.VisualBasic

''' <summary>
''' Shared state and helpers for all games. The word list and sound helpers read g_Profile, so it
''' must be set before they are called.
''' </summary>
Module CommonModule

#Region "DECLARES"
    Public Declare Function timeGetTime Lib "winmm.dll" () As Integer
#End Region 'DECLARES

#Region "CONSTANTS"

    Public Const VERSION = "1.1"
    Public Const NUM_GAMES = 12    'Update this when and if we make more games
    Public Const MAX_WORDLEN = 15  'Maximum numbers of letters in words
    Public Const CONTACT_TIME = 250 'Touch ms if a area is touched

#End Region 'CONSTANTS

#Region "DATA"
    Public g_Profile As Profile 'Presently active profile
    Public g_GlobalFont As String = "Comic Sans MS" 'Font that will be used for all images
    ''' <summary>
    ''' Indexed by game id. The 13 entries cover ids 0 to NUM_GAMES (12).
    ''' </summary>
    Public g_MinNumWords() As Integer = {10, 10, 10, 10, 10, 10, 10, 10, 10, 10, 10, 10, 10} 'Minimum number of words in wordlist before a game can be used
    Public g_GameId As Integer = 1 'shared active game variable
    Public g_ImgW As Integer = 490 'The original image dimensions
    Public g_ImgH As Integer = 580
    Public g_Licence As New Licence
    Public g_Cursor As New SpriteClass
    ''' <summary>
    ''' Bounds 0 to NUM_GAMES, so every game id has a slot. IsDemoPlayed uses it to count demo
    ''' starts per game.
    ''' </summary>
    Public g_DemoPlayed(NUM_GAMES) As Integer
    Public g_HelpTxt As New HelpTextClass
#End Region 'DATA

#Region "COMMON FUNCTIONS"
    'Loads the wordlist fir aGameId
    Public Function SetupWordList(ByVal aGameId As Integer, ByRef aWordList As WordList) As Boolean

        'Return if no sublist could be loaded
        If Not aWordList.LoadWordList(g_Profile.m_WordList(aGameId) & ".dat", False, g_Profile.m_UseCaps(aGameId)) Then
            ' Falls back to the all-words list when the profile's own list fails to load.
            If Not aWordList.LoadWordList(g_SettingsStrings(SettingsStrings.ALLWORDSLIST) & ".dat", False, g_Profile.m_UseCaps(aGameId)) Then
                MsgBox("Internal Error. SetupWordList: No wordlist could be loaded.", MsgBoxStyle.Critical, g_Title)
                Return False
            End If
        End If
        'Return if not enough words in wordlist after startletter filtering (if any chosen)
        If aWordList.FilterStartLetters(g_Profile.m_StartLetter(aGameId), g_Profile.m_EndLetter(aGameId)) < g_MinNumWords(aGameId) Then
            MsgBox("Internal Error. SetupWordList: Not enough words after starting letter filter in wordlist: " & aWordList.m_Name, MsgBoxStyle.Critical, g_Title)
            Return False
        End If
        'Return if not enough words in wordlist after wordlen filtering
        If aWordList.FilterWordLen(g_Profile.m_MaxWordLen(aGameId)) < g_MinNumWords(aGameId) Then
            MsgBox("Internal Error. SetupWordList: Not enough words after word length filter in wordlist: " & aWordList.m_Name, MsgBoxStyle.Critical, g_Title)
            Return False
        End If
        ' Shuffling comes after both filters, so only the words that survive are reordered.
        If g_Profile.m_RandomWords(aGameId) Then
            aWordList.ShuffleList()
        End If
        If g_Licence.ISDEMO And aWordList.GetList.Count > 10 Then
            Return False
        End If
        Return True
    End Function 'SetupLetterWordList

    'Loads the word and lettersimages
    Public Sub LoadWordAndLetterImage(ByRef aForm As Form, ByRef aWordData As WordDataClass, ByRef aSprite As SpriteClass, ByRef aLetterColl As Collection)
        LoadWordImage(aWordData, aForm, aSprite)
        LoadImageLetters(aForm, aWordData, aLetterColl)
    End Sub 'LoadWordAndLetterImage

    Public Sub LoadWordImage(ByRef aWordData As WordDataClass, ByRef aForm As Form, ByRef aSprite As SpriteClass)
        ' The sprite is reused from word to word, so it is cleaned up before the new image is
        ' loaded.
        aSprite.CleanUp()
        aSprite.Load(m_ImagePath & aWordData.imageStr, aForm, 0) 'The word itself
        aSprite.m_Speech = m_SpeechPath & aWordData.sound
        aSprite.m_Text = aWordData.word
    End Sub 'LoadWordImage

    'Loads letter images
    Public Sub LoadImageLetters(ByRef aForm As Form, ByRef aWordData As WordDataClass, ByRef aLetterColl As Collection)
        Dim lMax As Integer
        Dim lCnt As Integer
        Dim letterId As String
        Dim lSprite As SpriteClass

        ' Clearing first keeps the collection at exactly one sprite per character of the new word,
        ' in word order.
        CleanUpSpriteColl(aLetterColl)

        ' An empty word gives lMax = -1, so the loop does not run and the collection stays empty.
        lMax = aWordData.word.Length - 1
        For lCnt = 0 To lMax
            letterId = aWordData.word.Substring(lCnt, 1)
            lSprite = LoadLetterImage(aForm, letterId, True, False) 'Only simple images loaded for word of images
            aLetterColl.Add(lSprite)
        Next
    End Sub 'LoadImageLetters

    'Sets sound for letter images. Sounds sounded letters in words if (isSounding = true), not if (isSounding = false)
    Public Sub SetLetterSpeech(ByRef aWordData As WordDataClass, ByRef aLetterColl As Collection, ByVal isSounding As Boolean)
        Dim lMax As Integer
        Dim lCnt As Integer
        Dim lSprite As SpriteClass

        lMax = aWordData.word.Length - 1
        For lCnt = 0 To lMax
            ' The collection may hold fewer sprites than the word has letters. Stop here instead
            ' of indexing past its end.
            If lCnt >= aLetterColl.Count Then Exit Sub
            ' Collection is 1-based, so letter lCnt (0-based) is item lCnt + 1.
            lSprite = CType(aLetterColl(lCnt + 1), SpriteClass)
            lSprite.m_Speech = m_LetterSpeechPath & aWordData.letterSound(lCnt) & ".wav"
            If Not isSounding Then
                ' When not sounding, a multi-character letter sound is cut to its first character:
                ' "ab" plays "a.wav".
                If aWordData.letterSound(lCnt).Length > 1 Then
                    lSprite.m_Speech = m_LetterSpeechPath & Left(aWordData.letterSound(lCnt), 1) & ".wav" 'To be used if a character shall not be sounded in an image pronounciation
                End If
            End If
        Next
    End Sub 'SetLetterSpeech

    'Loads randomly the next frame 
    Public Sub LoadRndFrame(ByRef aForm As Form, ByRef aFrame As SpriteClass, ByVal aFrameRect As Rectangle)
        Dim lDateTime As DateTime
        Dim lCharacter() As String
        Dim lRand As Random

        lDateTime = DateTime.Now
        lRand = New Random(lDateTime.Millisecond) 'Assign new seed

        lCharacter = {"a", "b", "c", "d"}

        aFrame.CleanUp()
        ' File name is "frame", one of a to d, then a digit 0 to 8, e.g. "frameb3.gif".
        aFrame.Load(AppPath() & "\gfx\frames\frame" & lCharacter(lRand.Next(0, 4)) & lRand.Next(0, 9) & ".gif", aForm, 0)
        aFrame.SetRect(aFrameRect)
        aFrame.SetBorder(Color.Black, 1)
    End Sub  'LoadRndFrame

    'Loads randomly the next background 
    Public Sub LoadRndBackground(ByRef aForm As Form, ByRef aBg As SpriteClass, ByVal aClientRect As Rectangle)
        Dim lRand As New Random(DateTime.Now.Millisecond)
        Dim num As Integer

        ' Next(1, 14) yields 1 to 13.
        num = lRand.Next(1, 14)
        ' Redraws until the number differs from the current background, so the background always
        ' changes.
        While num = aBg.m_ID
            num = lRand.Next(1, 14)
        End While

        aBg.CleanUp()
        ' Stored so the next call can avoid repeating this background.
        aBg.m_ID = num

        ' Numbers below 10 get a leading zero: 7 gives "bg07.png", 12 gives "bg12.png".
        If num < 10 Then
            aBg.Load(AppPath() & "\gfx\backgrounds\bg0" & num.ToString & ".png", aForm, 0)
        Else
            aBg.Load(AppPath() & "\gfx\backgrounds\bg" & num.ToString & ".png", aForm, 0)
        End If
        aBg.SetRect(aClientRect)
    End Sub 'LoadRndBackground


    ''' <summary>
    ''' aSimple loads "&lt;letter&gt;0.png" and aFunny loads "&lt;letter&gt;1.png", in that order if
    ''' both are set. Speech is always "&lt;letter&gt;.wav". All paths come from m_LetterBasePath
    ''' and m_LetterSpeechPath as they stand at the call.
    ''' </summary>
    Public Function LoadLetterImage(ByRef aForm As Form, ByVal aLetter As String, Optional ByVal aSimple As Boolean = True, Optional ByVal aFunny As Boolean = True) As SpriteClass
        Dim simpleStr As String
        Dim funnyStr As String
        Dim soundStr As String
        Dim letterSprite As SpriteClass

        simpleStr = m_LetterBasePath & aLetter & "0.png"
        funnyStr = m_LetterBasePath & aLetter & "1.png"
        soundStr = m_LetterSpeechPath & aLetter & ".wav"
        letterSprite = New SpriteClass
        If aSimple Then
            letterSprite.Load(simpleStr, aForm, 0)
        End If
        If aFunny Then
            letterSprite.Load(funnyStr, aForm, 0)
        End If
        letterSprite.m_Speech = soundStr
        letterSprite.m_Text = aLetter
        Return letterSprite
    End Function

    Public Sub LoadAllLetterImages(ByRef aForm As Form, ByRef aLetterSpriteColl As Collection, ByVal aUseCaps As Boolean, Optional ByVal aSimple As Boolean = True, Optional ByVal aFunny As Boolean = True)
        Dim cnt As Integer
        Dim letterSprite As SpriteClass

        CleanUpSpriteColl(aLetterSpriteColl)

        ' Path is set before loading so every letter comes from the capital or small letter set
        ' chosen by aUseCaps.
        SetLetterPath(aUseCaps)
        ' g_Alfabet is read 1-based.
        For cnt = 1 To g_Alfabet.Count
            letterSprite = LoadLetterImage(aForm, g_Alfabet(cnt), aSimple, aFunny)
            aLetterSpriteColl.Add(letterSprite)
        Next
    End Sub

    Public Sub SetAllLettersBorder(ByRef aLetterSpriteColl As Collection, ByVal aColor As Color, ByVal aSize As Integer)
        Dim letterSprite As SpriteClass

        For Each letterSprite In aLetterSpriteColl
            letterSprite.m_bUseBorder = True
            letterSprite.m_BorderPen.Color = aColor
            letterSprite.m_BorderPen.Width = aSize
        Next
    End Sub

    Public Sub SetAllLettersBackground(ByRef aLetterSpriteColl As Collection, ByVal aUseFlag As Boolean, ByVal aColor As Color)
        Dim letterSprite As SpriteClass

        For Each letterSprite In aLetterSpriteColl
            letterSprite.m_bUseBgColor = aUseFlag
            letterSprite.m_BgBrush.Color = aColor
        Next
    End Sub

    ''' <summary>
    ''' Adds aNumToLoad distinct letters in random order. Returns False when more are asked for than
    ''' the alphabet has, after the ones that fit were added.
    ''' </summary>
    Public Function LoadRndLetters(ByRef aForm As Form, ByRef aLetterSpriteColl As Collection, ByVal aNumToLoad As Integer, ByVal aClearOld As Boolean) As Boolean
        Dim cnt As Integer
        Dim letterSprite As SpriteClass
        Dim letterId As String
        Dim tmpColl As Collection
        tmpColl = New Collection

        ' Works on a copy so the shuffle leaves g_Alfabet's order alone.
        For Each letterId In g_Alfabet
            tmpColl.Add(letterId)
        Next
        ShuffleCollection(tmpColl)
        ' With aClearOld False, the new letters are appended after the existing sprites.
        If aClearOld Then
            CleanUpSpriteColl(aLetterSpriteColl)
        End If
        For cnt = 1 To aNumToLoad
            If cnt > tmpColl.Count Then Return False
            letterSprite = LoadLetterImage(aForm, tmpColl(cnt), True, False)  'Only simple images loaded
            aLetterSpriteColl.Add(letterSprite)
        Next
        Return True
    End Function 'LoadRndLetters

    ''' <summary>
    ''' Fills aRectColl with aNumCols * aNumRows equal cells, row by row. Padding sits around and
    ''' between the cells. Example: width 500, 4 columns, pad 10 gives cells (500 - 5 * 10) / 4 =
    ''' 112.5, stored as 112.
    ''' </summary>
    Public Sub FitRectCollToArea(ByRef aRectColl As Collection, ByVal aRectArea As RectangleF, ByVal aNumCols As Integer, ByVal aNumRows As Integer, ByVal aPadW As Integer, ByVal aPadH As Integer, ByVal aKeepAspect As Boolean, ByVal anOrigW As Integer, ByVal anOrigH As Integer, ByVal aCenter As Boolean)
        Dim tmpRect As RectangleF
        Dim forCnt As Integer
        Dim mainCnt As Integer
        Dim offset As Integer
        Dim rectW As Integer
        Dim rectH As Integer
        Dim x As Integer
        Dim y As Integer
        Dim startX As Integer

        rectW = aRectArea.Width - (aNumCols + 1) * aPadW 'Remove padding
        rectH = aRectArea.Height - (aNumRows + 1) * aPadH

        ' Assigning to Integer rounds the quotient to the nearest whole number.
        rectW = rectW / aNumCols '(Size of each element minus padding)
        rectH = rectH / aNumRows

        ' Shrinks one side so the cell keeps the anOrigW:anOrigH ratio. Example with 490x580 and a
        ' 112x200 cell: 112/490 = 0.229 < 200/580 = 0.345, so height becomes 580 * 112 / 490 =
        ' 132.6, stored as 133.
        If aKeepAspect Then 'Only 1 if - elses are used
            If (rectW / anOrigW) < (rectH / anOrigH) Then 'Height dominates, w will have to be scaled
                rectH = (anOrigH * rectW) / anOrigW
            Else 'Width dominates, h will have to be scaled
                rectW = (anOrigW * rectH) / anOrigH
            End If
        End If

        ' Replaces any earlier layout instead of appending to it.
        aRectColl.Clear()
        x = aRectArea.X + aPadW
        y = aRectArea.Y + aPadH
        startX = x
        ' The offset is half the unused space. With width 500, 4 cells of 100 and pad 10: (500 -
        ' 400 - 50) / 2 = 25 extra on the left.
        If aCenter Then 'Get an offset. Last row will probably have less elements than the other rows and columns + y offset at end of each row
            'Determine offset for x
            startX = x + (aRectArea.Width - (aNumCols * rectW) - (aNumCols + 1) * aPadW) / 2
            x = startX
            'Determine offset for y
            y = y + (aRectArea.Height - (aNumRows * rectH) - (aNumRows + 1) * aPadH) / 2
        End If
        offset = 0
        For mainCnt = 1 To aNumCols * aNumRows
            tmpRect.X = x
            tmpRect.Y = y
            tmpRect.Width = rectW
            tmpRect.Height = rectH
            aRectColl.Add(tmpRect)
            x = x + rectW + aPadW
            offset = offset + 1
            ' After aNumCols cells, return to the row's start x and move down one row plus
            ' padding.
            If offset = aNumCols Then
                offset = 0
                x = startX
                y = y + rectH + aPadH
            End If
        Next
    End Sub 'FitRectCollToArea

    'Plays a random show sound from the sfx\show directory
    Public Sub PlayRndShowSnd(Optional ByVal anSync As Boolean = False)
        Dim num As Integer
        Dim lRand As Random

        lRand = New Random(System.DateTime.Now.Millisecond) 'Assign new seed
        ' Picks one of sfx\show\0.wav to 5.wav.
        num = lRand.Next(0, 6)
        If anSync Then
            PlaySound.PlaySoundAPI("sfx\show\" & num & ".wav", 0, PlaySound.SND_NODEFAULT)
        Else
            PlaySound.PlaySoundAPI("sfx\show\" & num & ".wav", 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT)
        End If
    End Sub 'PlayRndSound

    'Plays letter sound
    Public Sub PlayLetterSound(ByVal aGameId As Integer, Optional ByVal anIsClickSnd As Boolean = False, Optional ByVal anIsSync As Boolean = False)
        If g_Profile.m_LetterSound(aGameId) = 0 Then
            Return 'No sound selected
        End If
        ' The click sound replaces the random show sound rather than preceding it.
        If anIsClickSnd Then 'A simple BTN click sound
            PlaySound.PlaySoundAPI("sfx\click.wav", 0, PlaySound.SND_NODEFAULT)
            Exit Sub
        End If
        PlayRndShowSnd(anIsSync)
    End Sub 'PlayLetterSound

    'Plays word sound
    Public Sub PlayWordSound(ByVal aGameId As Integer)
        If g_Profile.m_WordSound(aGameId) = 0 Then
            Return 'No sound selected
        End If
        ' Word sounds are always played synchronously.
        PlayRndShowSnd(True)
    End Sub 'PlayWordSound


    'Plays a random end music file and returns length in milliseconds
    Public Function PlayRndEndMusic(ByRef aMMedia As MMedia, ByVal aGameId As Integer) As Long
        Dim num As Integer
        Dim i As Integer
        Dim r As Random
        Dim length As Long

        length = 0
        r = New Random(DateTime.Now.Millisecond) 'Assign new seed
        ' Next(1, 16) yields 1 to 15.
        num = r.Next(1, 16) 'We have 15 different tunes

        ' Closed before the profile check, so the previous tune stops even when end music is
        ' turned off.
        aMMedia.CloseMedia() 'Close any previous songs, if any
        If g_Profile.m_EndMusic(aGameId) = 0 Then
            Return 10 'no end music selected  
        End If
        ' Same leading-zero naming as backgrounds: 3 gives "end03.mp3".
        If num < 10 Then
            aMMedia.OpenMedia(AppPath() & "\music\end0" & num.ToString & ".mp3") 'Open the new song
        Else
            aMMedia.OpenMedia(AppPath() & "\music\end" & num.ToString & ".mp3") 'Open the new song
        End If
        ' Length is read after opening and before playing starts.
        length = aMMedia.Length
        aMMedia.PlayMedia()
        Return length
    End Function 'PlayRndSong

    'Returns the applications path
    Public Function AppPath() As String
        AppPath = My.Application.Info.DirectoryPath
    End Function

    'Returns true if the program is already running
    Public Function IsAppRunning() As Boolean
        ' Counts processes with this process's name, so any other process of the same name counts
        ' as well.
        Dim runningProcess As Process = Process.GetCurrentProcess()
        Dim pName As String = runningProcess.ProcessName

        If Process.GetProcessesByName(pName).Length > 1 Then
            IsAppRunning = True
        Else
            IsAppRunning = False
        End If
    End Function

    Public Sub CleanUpSpriteColl(ByRef aSpriteColl As Collection)
        Dim tmpSpriteClass As SpriteClass

        ' Nothing is accepted and ignored. An empty collection is simply cleared.
        If aSpriteColl Is Nothing Then Exit Sub
        For Each tmpSpriteClass In aSpriteColl
            tmpSpriteClass.CleanUp()
            ' This only drops the loop's reference. The Clear below removes the items from the
            ' collection.
            tmpSpriteClass = Nothing
        Next
        aSpriteColl.Clear()
    End Sub 'CleanUpSpriteColl


    'Places all elements in aColl in a random order
    Public Sub ShuffleCollection(ByRef aColl As Collection)
        Dim lRand As Random
        Dim tmpColl As Collection
        Dim randomNum As Integer
        Dim lIndex As Integer

        Randomize()
        tmpColl = New Collection
        lRand = New Random(System.DateTime.Now.Millisecond) 'Assign new seed
        ' Items are drawn at random into tmpColl, then copied back, so the caller's collection
        ' object keeps its identity with a new order. An empty collection is left unchanged.
        While aColl.Count > 0
            ' Upper bound is exclusive, giving 1 to Count, which matches the collection's 1-based
            ' index.
            randomNum = lRand.Next(1, aColl.Count + 1)
            tmpColl.Add(aColl(randomNum))
            aColl.Remove(randomNum)
        End While

        For lIndex = 1 To tmpColl.Count
            aColl.Add(tmpColl(lIndex))
        Next
        tmpColl.Clear()
    End Sub 'ShuffleCollection

    ''' <summary>
    ''' Returns True only when aString contains none of the listed characters. An empty string fails
    ''' unless isEmptyOK is set.
    ''' </summary>
    Public Function CheckCharacterInput(ByRef aString As String, Optional ByRef isEmptyOK As Boolean = False) As Boolean
        Dim forCnt As Integer
        Dim illegals() As String

        CheckCharacterInput = False
        If Not isEmptyOK Then
            If Len(aString) = 0 Then
                Exit Function
            End If
        End If
        ' Chr(34) is the double quote, Chr(96) the backtick, Chr(94) the caret and Chr(44) the
        ' comma.
        illegals = {"!", Chr(34), "@", "#", "£", "¤", "$", "%", "&", "/", "{", "(", "[", ")", "]", "=", "}", "?", "+", "-", "\", "´", Chr(96), Chr(94), "~", "*", "'", "<", ">", "|", ";", Chr(44), ":", ".", "-", "_"}
        For forCnt = 0 To UBound(illegals)
            If InStr(1, aString, illegals(forCnt), CompareMethod.Binary) > 0 Then
                Exit Function
            End If
        Next
        CheckCharacterInput = True
    End Function


    'Sets the font size of the collection to the lowest of the other rectangles font sizes
    Public Sub SetSmallestFont(ByRef aSpriteColl As Collection)
        Dim leastSize As Integer
        Dim tmpFontSize As Integer
        Dim myBox As SpriteClass
        Dim tmpMyBox As SpriteClass

        ' Starting at 120 caps the result. If every sprite reports -1, all are set to 120.
        leastSize = 120

        For Each myBox In aSpriteColl
            tmpFontSize = myBox.GetFontSize
            ' -1 means the sprite has no font size and is left out of the minimum.
            If tmpFontSize <> -1 Then
                If tmpFontSize < leastSize Then
                    leastSize = tmpFontSize
                End If
            End If
        Next
        For Each tmpMyBox In aSpriteColl
            tmpMyBox.SetFontSize(leastSize)
        Next
    End Sub


    'Returns the largest font that fits into the aMaxRect rectangle
    Public Function GetLargestFontForRect(ByVal aFontName As String, ByVal aString As String, ByVal aMaxRect As Rectangle, ByRef aForm As Form) As Font
        Dim tmpStringColl As Collection
        tmpStringColl = New Collection
        tmpStringColl.Add(aString)
        ' Wraps the single string so both overloads share one search.
        GetLargestFontForRect = GetLargestFontForRect(aFontName, tmpStringColl, aMaxRect, aForm)
    End Function 'GetLargestFontForRect

    Public Function GetLargestFontForRect(ByVal aFontName As String, ByRef aStringColl As Collection, ByVal aMaxRect As Rectangle, ByRef aForm As Form) As Font
        Dim startSize As Integer
        Dim strSize As SizeF
        Dim quitMe As Boolean
        Dim measureFont As Font
        Dim sizeW As Single
        Dim sizeH As Single
        Dim myGraphics As Graphics
        Dim result As Font
        Dim tmpStr As String

        ' Tries sizes 120 down to 8 pixels and keeps the first whose widest and tallest string fit
        ' strictly inside aMaxRect. Returns Nothing if even 8 does not fit. The returned font is
        ' left undisposed for the caller.
        startSize = 120
        quitMe = False
        result = Nothing
        myGraphics = aForm.CreateGraphics 'This form
        Do While startSize >= 8 And Not quitMe
            measureFont = New Font(aFontName, startSize, FontStyle.Bold, GraphicsUnit.Pixel)
            sizeW = 0
            sizeH = 0
            For Each tmpStr In aStringColl
                strSize = myGraphics.MeasureString(tmpStr, measureFont)
                If strSize.Width > sizeW Then
                    sizeW = strSize.Width
                End If
                If strSize.Height > sizeH Then
                    sizeH = strSize.Height
                End If
            Next
            If sizeW < aMaxRect.Width And sizeH < aMaxRect.Height Then
                quitMe = True
                result = measureFont
            Else
                ' Rejected sizes are disposed at once. Only the accepted font leaves this
                ' function.
                measureFont.Dispose()
                measureFont = Nothing
            End If
            startSize = startSize - 1
        Loop
        myGraphics.Dispose()
        Return result
    End Function 'GetLargestFontForRect

#End Region 'COMMON FUNCTIONS

    ''' <summary>
    ''' Outside demo mode this returns False and counts nothing. In demo mode it returns True with a
    ''' message once aNumTimes starts are reached. Below that it counts the start and returns False.
    ''' </summary>
    Public Function IsDemoPlayed(ByVal aGameId As Integer, ByVal aNumTimes As Integer) As Boolean
        If Not g_Licence.ISDEMO Then
            Exit Function
        End If
        If g_DemoPlayed(aGameId) >= aNumTimes Then
            MsgBox("DEMO - DEMO - DEMO", MsgBoxStyle.Information, g_Title)
            Return True
        End If
        ' Only allowed starts are counted. Refused ones leave the counter unchanged.
        g_DemoPlayed(aGameId) = g_DemoPlayed(aGameId) + 1
    End Function
End Module
