' Stores spelling words with their image and sound data and manages a list of them kept in text
' files under m_WordListPath. WordList holds the entries in a 1-based VB Collection. LoadWordList
' reads a list file into it, and SaveWordList writes it back in the same record layout. The filter
' methods build a new collection and swap it in through SetCollection, which permanently narrows
' the loaded list. NextWord then walks the collection in a cycle, so a list must be loaded before
' words are drawn.
Imports System.Text
Public Class WordDataClass
	Public wordList As String = ""
	Public word As String = ""
	Public imageStr As String = ""
	Public imagePic As Bitmap = Nothing
	Public sound As String = ""
	''' <summary>
	''' The array has 15 slots, indexes 0 to 14, and LoadWordList fills one slot per character, so a
	''' word may have at most 15 characters.
	''' </summary>
	Public m_Letter(14) As String
	''' <summary>
	''' All 15 letter-sound slots are read and written whatever the word length, so every record in
	''' a list file is exactly 18 lines.
	''' </summary>
	Public letterSound(14) As String
End Class

Public Class WordList
	Public m_Name As String = ""

	Private m_WordListColl As New Collection
	''' <summary>
	''' Holds the 1-based position of the last word NextWord returned, with 0 meaning none yet;
	''' CleanUp and the filters leave it as it is.
	''' </summary>
	Private m_ListIndex As Integer = 0
	Private m_bRandomize As Boolean = True

	'--------------------------------------
	Public Sub AddWord(ByRef aWordData As WordDataClass)
		m_WordListColl.Add(aWordData, Nothing, Nothing, Nothing)
	End Sub
	'--------------------------------------
	Public Function RemoveWord(ByVal aWord As String) As Boolean
		Dim idx As Integer
		Dim wordData As WordDataClass
		For idx = 1 To m_WordListColl.Count
			wordData = CType(m_WordListColl(idx), WordDataClass)
			If (wordData.word = aWord) Then
				' Returning straight after Remove avoids carrying on with indexes that have
				' shifted and a loop bound that is now stale.
				m_WordListColl.Remove(idx)
				Return True
			End If
		Next
		Return False
	End Function
	'--------------------------------------
	Public Function FilterWordLen(ByVal aMaxWordLen As Integer) As Integer
		Dim newColl As New Collection
		Dim wordData As WordDataClass

		' MAX_WORDLEN matches the size of the letter arrays, so it means no limit and the list is
		' left untouched.
		If (aMaxWordLen = MAX_WORDLEN) Then
			Return m_WordListColl.Count
		End If

		For Each wordData In m_WordListColl
			' Keeps words up to the limit; with aMaxWordLen 4, "cat" and "frog" stay and "horse"
			' is dropped.
			If (wordData.word.Length <= aMaxWordLen) Then
				newColl.Add(wordData, Nothing, Nothing, Nothing)
			End If
		Next wordData
		' SetCollection replaces the list and empties newColl, so the removed words are gone until
		' the list is loaded again.
		SetCollection(newColl, True)
		Return m_WordListColl.Count
	End Function
	'--------------------------------------
	Public Function FilterStartLetters(ByVal aStartLetter As String, ByVal anEndLetter As String) As Integer
		Dim newColl As New Collection
		Dim wordData As WordDataClass
		Dim strItem As String
		Dim idx As Integer
		Dim start As Integer
		Dim stop_ As Integer

		start = GetAlfaIndex(aStartLetter)
		stop_ = GetAlfaIndex(anEndLetter)
		' If either letter is not in g_Alfabet, this returns 0 and leaves the list unchanged.
		If (start = -1 Or stop_ = -1) Then
			Return 0
		End If

		If (start = 1 And stop_ = g_Alfabet.Count) Then
			Return m_WordListColl.Count
		End If

		For Each wordData In m_WordListColl
			For idx = start To stop_
				strItem = g_Alfabet(idx)
				' Keeps a word if its first character equals any g_Alfabet entry from start to
				' stop_. The match is exact, so the case of the loaded words must match the
				' alphabet's case. If start is greater than stop_, the inner loop never runs and
				' the list ends up empty.
				If (strItem = wordData.word.Substring(0, 1)) Then
					newColl.Add(wordData, Nothing, Nothing, Nothing)
					Exit For
				End If
			Next idx
		Next wordData
		SetCollection(newColl, True)
		Return m_WordListColl.Count
	End Function
	'--------------------------------------
	Public Function GetAlfaIndex(ByVal aLetter As String) As Integer
		Dim idx As Integer
		For idx = 1 To g_Alfabet.Count
			If (aLetter = g_Alfabet(idx)) Then
				Return idx
			End If
		Next idx
		Return -1
	End Function
	'--------------------------------------
	Public Sub SetCollection(ByRef aWordColl As Collection, ByVal aClearOrig As Boolean)
		Dim wordData As WordDataClass
		' The current list is cleared before copying, so the result holds only the entries of
		' aWordColl.
		m_WordListColl.Clear()
		For Each wordData In aWordColl
			m_WordListColl.Add(wordData, Nothing, Nothing, Nothing)
		Next wordData
		If (aClearOrig = True) Then
			aWordColl.Clear()
		End If
	End Sub
	'--------------------------------------
	Public Sub FillWordLists(ByRef aComboBox As ComboBox)
		Dim aryFiles() As System.IO.FileInfo
		Dim elem As Long

		' The file names listed here, extension included, are what LoadWordList expects.
		' m_WordListPath is joined to them directly, so it must end with a path separator.
		Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(m_WordListPath)
		aryFiles = di.GetFiles()
		aComboBox.Items.Clear()
		For elem = 0L To aryFiles.Length - 1L
			aComboBox.Items.Add(aryFiles(elem).Name.ToString())
		Next elem

	End Sub
	'--------------------------------------
	Public Sub FillWordLists(ByRef aListBox As ListBox)
		Dim aryFiles() As System.IO.FileInfo
		Dim elem As Long

		Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(m_WordListPath)
		aryFiles = di.GetFiles()
		aListBox.Items.Clear()
		For elem = 0L To aryFiles.Length - 1L
			aListBox.Items.Add(aryFiles(elem).Name.ToString())
		Next elem

	End Sub
	'--------------------------------------
	Public Function LoadWordList(ByVal aWordList As String, ByVal aKeepOld As Boolean, ByVal aUseCapital As Boolean) As Boolean
		Dim myReader As System.IO.StreamReader = Nothing
		Dim wordData As WordDataClass
		Dim idx As Integer
		Dim lidx As Integer

		If (aWordList = "") Then
			MsgBox("Internal Error. LoadWordList: No list specified.", MsgBoxStyle.Critical, g_Title)
			Return False
		End If
		' With aKeepOld True, the new file's words are appended after those already loaded, and
		' m_Name becomes the newest file.
		If (aKeepOld = False) Then
			CleanUp()
		End If
		Try
			myReader = New System.IO.StreamReader(m_WordListPath & aWordList, System.Text.Encoding.UTF8)
			While (myReader.EndOfStream = False)
				wordData = New WordDataClass
				wordData.wordList = aWordList
				wordData.word = myReader.ReadLine()
				wordData.imageStr = myReader.ReadLine()
				wordData.sound = myReader.ReadLine()
				wordData.word = LCase(wordData.word)		' Make all lower case, we are using Capital letters in separate images anyawy
				' Whether the whole word and each letter slot are stored in capitals or lower case
				' depends only on aUseCapital.
				If (aUseCapital = True) Then
					wordData.word = UCase(wordData.word)
				Else
					wordData.word = LCase(wordData.word)
				End If
				For idx = 0 To wordData.word.Length - 1
					If (aUseCapital = True) Then
						wordData.m_Letter(idx) = UCase(wordData.word.Substring(idx, 1))
					Else
						wordData.m_Letter(idx) = LCase(wordData.word.Substring(idx, 1))
					End If
				Next
				' Reads the 15 letter-sound lines that close every record, keeping the reader in
				' step with the next record's word line.
				For lidx = 0 To UBound(wordData.letterSound)
					wordData.letterSound(lidx) = myReader.ReadLine()
				Next
				m_WordListColl.Add(wordData, Nothing, Nothing, Nothing)
			End While
			myReader.Close()
			myReader.Dispose()
			myReader = Nothing
		Catch ex As Exception
			If Not myReader Is Nothing Then myReader.Close()
			MsgBox("Internal Error. Could not load wordlist. LoadWordList: " & ex.Message, MsgBoxStyle.Critical, g_Title)
			Return False
		End Try
		' m_Name is only updated when the whole file loaded without an exception.
		m_Name = aWordList
		Return True
	End Function
	'--------------------------------------
	Public Sub SaveWordList(ByVal aWordList As String)
		Dim myWriter As System.IO.StreamWriter
		Dim wordData As WordDataClass
		Dim word As String

		Try
			If (aWordList.Length = 0) Then
				Return
			End If
			' Overwrites the file. It writes word, image, sound and the 15 letter sounds in the
			' order LoadWordList reads them; m_Letter is not saved, because loading rebuilds it
			' from the word.
			myWriter = New System.IO.StreamWriter(m_WordListPath & aWordList, False, System.Text.Encoding.UTF8)
			For Each wordData In m_WordListColl
				myWriter.WriteLine(wordData.word)
				myWriter.WriteLine(wordData.imageStr)
				myWriter.WriteLine(wordData.sound)
				For Each word In wordData.letterSound
					myWriter.WriteLine(word)
				Next
			Next wordData
			myWriter.Close()
			myWriter.Dispose()
			myWriter = Nothing

		Catch ex As Exception
			MsgBox("Internal Error. SaveWordList: " & ex.Message, MsgBoxStyle.Critical, g_Title)
		End Try

	End Sub
	'--------------------------------------
	Public Function NewWordList() As String
		Dim fileName As String
		Dim fileInfo As System.IO.FileInfo
		Dim myWriter As System.IO.StreamWriter
		Dim asciiOnly As Boolean

		' Returns the new file name with ".dat" added, or "" if the user cancels, the name is
		' rejected, the file already exists or creation fails. The file it creates is empty.
		fileName = InputBox("Enter new list name", "New list")
		If (fileName = "") Then
			Return ""
		End If
		asciiOnly = False
		If (CheckCharacterInput(fileName, asciiOnly) = False) Then
			MsgBox("Illegal character in list name: " & fileName, MsgBoxStyle.Critical, g_Title)
			Return ""
		End If

		fileName = fileName & ".dat"

		fileInfo = New System.IO.FileInfo(m_WordListPath & fileName)
		If (fileInfo.Exists = True) Then
			MsgBox("List already exists: " & fileName, MsgBoxStyle.Critical, g_Title)
			Return ""
		End If
		Try
			myWriter = fileInfo.CreateText()
			myWriter.Close()
			myWriter.Dispose()
			myWriter = Nothing
		Catch ex As Exception
			MsgBox("Internal Error. NewWordList: " & ex.Message, MsgBoxStyle.Critical, g_Title)
			Return ""
		End Try
		Return fileName
	End Function
	'--------------------------------------
	Public Function GetUniqueWordListLetters(ByVal aNumToFind As Integer, ByRef aLetterColl As Collection, Optional ByVal aShuffle As Boolean = True) As Boolean
		Dim wordData As WordDataClass
		Dim letterColl As New Collection
		Dim letter As String
		Dim idx As Integer
		Dim pos As Integer
		Dim bFound As Boolean

		' Gathers each distinct first letter in list order; for cat, cow and dog this gives c and
		' d.
		For Each wordData In m_WordListColl
			letter = wordData.word.Substring(0, 1)
			bFound = False
			For pos = 1 To letterColl.Count
				If (letter = letterColl(pos)) Then
					bFound = True
					Exit For
				End If
			Next pos
			If (bFound = False) Then
				letterColl.Add(letter, Nothing, Nothing, Nothing)
			End If
		Next wordData
		' When there are too few distinct letters, the method returns False and leaves aLetterColl
		' untouched.
		If (letterColl.Count < aNumToFind) Then
			Return False
		End If
		If (aShuffle = True) Then
			ShuffleCollection(letterColl)
		End If
		aLetterColl.Clear()
		' Copies the first aNumToFind letters, which are random ones when the collection was
		' shuffled.
		For idx = 1 To aNumToFind
			aLetterColl.Add(letterColl(idx))
		Next idx
		Return True
	End Function
	'--------------------------------------
	Public Function NextWord() As WordDataClass
		If (m_WordListColl.Count < 1) Then
			Return Nothing
		End If
		' The index wraps round; with three words, successive calls return positions 1, 2, 3, 1
		' and so on.
		m_ListIndex = m_ListIndex + 1
		If (m_ListIndex > m_WordListColl.Count) Then
			m_ListIndex = 1
		End If

		Dim wordData As WordDataClass = CType(m_WordListColl(m_ListIndex), WordDataClass)
		Return wordData

	End Function
	'--------------------------------------
	Public Sub ShuffleList()
		' Shuffles the list in place without resetting m_ListIndex, so NextWord carries on from
		' its current position in the new order.
		ShuffleCollection(m_WordListColl)
	End Sub
	'--------------------------------------
	Public Function GetList() As Collection
		' Returns the internal collection itself, so any changes the caller makes alter this list.
		Return m_WordListColl
	End Function
	'--------------------------------------
	Public Sub CleanUp()
		m_WordListColl.Clear()
	End Sub
	'--------------------------------------
End Class
