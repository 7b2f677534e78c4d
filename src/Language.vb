''' <summary>
''' Sets up the program's data folder and its language resources at startup. LoadDataPath reads
''' paths.txt, fills in defaults, and makes sure the data folder exists. It then calls LoadLangData,
''' which builds the resource paths from g_Lang and fills the shared string collections, one entry
''' per file line. GetLangString reads those collections by 1-based position, so LoadDataPath must
''' run first or every lookup returns the placeholder.
''' </summary>
Module Language

    ''' <summary>
    ''' ZERO = 0 makes the first named member 1, which matches the 1-based Collection index that
    ''' GetLangString expects.
    ''' </summary>
    Enum InfoStrings
        ZERO = 0
        DATAERROR
        CDMISSING
        WRONGLICENCE
        EXPIRED
        INSTALLERROR
    End Enum

    ''' <summary>
    ''' As with InfoStrings, a member's value is its line number in the file that feeds the
    ''' collection it indexes.
    ''' </summary>
    Enum ProfileStrings
        ZERO = 0
        TITLE
        NEWNAME
        PRO_STR_DEL
        PRO_STR_OK
        PRO_STR_CANCEL
        PRO_STR_CREATE
        PRO_STR_NAME
        PRO_STR_EXISTS
        PRO_STR_ILLEGAL
        EASY
        MEDIUM
        HARD
    End Enum

    ''' <summary>
    ''' Members must stay in the same order as the lines of settings.txt: adding or removing one
    ''' shifts every later value.
    ''' </summary>
    Enum SettingsStrings
        ZERO = 0
        WORDLIST
        MAXWORDLEN
        STARTLETTER
        ENDLETTER
        RANDOMWORD
        USECAPITAL
        MENUMUSIC
        ENDMUSIC

        ALFATABLE
        ALFATABLECAPS
        LETTERSPEECH
        SOUNDSPEECH
        LETTERSOUND
        WORDSPEECH
        WORDSOUND
        STOPBUTTONGAMES
        ALWAYSHELP
        STOPBUTTONMENU
        TWOCONTACTS
        ONECONTACT
        CONTACTTIME
        EXTRACURSOR
        PERCVISIBLE
        NUMPIECES
        MIXEDCAP
        ANIMALCARDS
        LETTERIMAGES
        LETTERSHIDDEN
        NUMCLOUDS
        NUMCOWS
        TRAINSPEED
        TRAININTROSND
        OPENHATCH
        GUESSIMAGE
        NUMHEAPS
        SAYBEEWORD
        SHOWTIME
        OK
        DEFAULTSETTINGS
        GAMESETTINGS
        ALLSETTINGS
        ALLWORDSLIST
        DEFAULTLIST
        ANIMALLIST
        FOODLIST
        TITLE
        VERSION
        MANUAL
        HINTS


    End Enum

    Public g_DataPath As String = ""
    Public g_Lang As String = ""
    Public g_Title As String = ""

    Public m_LetterBasePath As String = ""
    Public m_WordListPath As String = ""
    Public m_ImagePath As String = ""
    Public m_SpeechPath As String = ""
    Public m_LetterSpeechPath As String = ""

    ''' <summary>
    ''' LoadLangCollection fills this from letters.txt, one entry per line.
    ''' </summary>
    Public g_Alfabet As New Collection

    Public g_ProfileStrings As New Collection
    Public g_SettingsStrings As New Collection
    Public g_ErrorStrings As New Collection
    Public g_HelpStrings As New Collection

    Public Function LoadDataPath() As Boolean

        Try
            ' paths.txt is read as UTF-16. It holds three lines: data path, title and language.
            Dim aStreamReader As New IO.StreamReader(AppPath() & "\paths.txt", System.Text.Encoding.Unicode)
            g_DataPath = aStreamReader.ReadLine
            g_Title = aStreamReader.ReadLine
            g_Lang = aStreamReader.ReadLine
            aStreamReader.Close()
            aStreamReader.Dispose()

        Catch ex As Exception
            g_DataPath = ""
            g_Title = ""
        End Try

        ' Len(Nothing) is 0, so a file with fewer than three lines has the missing values filled
        ' in by these defaults.
        If Len(g_DataPath) <= 0 Then g_DataPath = "USER"
        If Len(g_Title) <= 0 Then g_Title = "LAM"
        If Len(g_Lang) <= 0 Then g_Lang = "swedish"

        ' "USER" means the Documents folder plus the title. The default title gives
        ' ...\Documents\LAM\.
        If UCase(g_DataPath) = "USER" Then
            g_DataPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            g_DataPath = g_DataPath & "\" & g_Title & "\"
        End If

        ' Later code appends file names straight to g_DataPath, so it must end with a backslash.
        If Not g_DataPath.EndsWith("\") Then g_DataPath = g_DataPath & "\"

        ' CreateDirectory also creates any missing parent folders on the path.
        If Not IO.Directory.Exists(g_DataPath) Then
            Try
                IO.Directory.CreateDirectory(g_DataPath)
            Catch ex As Exception
                MsgBox("Could not create profile directory. Aborting.", MsgBoxStyle.Critical)
                ' Returning here means no language data is loaded.
                Return False
            End Try

        End If

        ' LoadLangCollection has no Try, so a missing language file throws out of LoadDataPath
        ' instead of returning False.
        LoadLangData()

        Return True

    End Function

    ''' <summary>
    ''' Must run after g_Lang is set, because every path and file name below depends on it.
    ''' </summary>
    Private Sub LoadLangData()

        Dim aAppPath As String = AppPath()

        m_WordListPath = aAppPath & "\wordlists\" & g_Lang & "\"
        m_ImagePath = aAppPath & "\images\"
        m_SpeechPath = aAppPath & "\speech\" & g_Lang & "\"
        m_LetterSpeechPath = aAppPath & "\speech\" & g_Lang & "\letters\"

        ' Letter images start in the uppercase set. Calling SetLetterPath later changes only this
        ' shared path.
        SetLetterPath(True)

        LoadLangCollection(g_Alfabet, "letters.txt")
        LoadLangCollection(g_ProfileStrings, "profiles.txt")
        LoadLangCollection(g_SettingsStrings, "settings.txt")
        LoadLangCollection(g_ErrorStrings, "errors.txt")
        LoadLangCollection(g_HelpStrings, "help.txt")

    End Sub

    ''' <summary>
    ''' Each line of the UTF-8 file becomes one entry, in file order. There is no Try, so a missing
    ''' file throws to the caller.
    ''' </summary>
    Public Sub LoadLangCollection(ByRef aColl As Collection, ByVal aFile As String)

        Dim aStreamReader As IO.StreamReader = New IO.StreamReader(AppPath() & "\lang\" & g_Lang & "\" & aFile, System.Text.Encoding.UTF8)
        ' Clearing first means a second load replaces the entries instead of adding to them.
        aColl.Clear()
        Dim S As String

        While Not aStreamReader.EndOfStream
            S = aStreamReader.ReadLine
            aColl.Add(S)
        End While

        aStreamReader.Close()
        aStreamReader.Dispose()
        aStreamReader = Nothing


    End Sub

    ''' <summary>
    ''' Collection indexes start at 1. For example, with a three-line file, id 3 returns the third
    ''' line and id 4 returns "STRING MISSING".
    ''' </summary>
    Public Function GetLangString(ByRef aLangColl As Collection, ByVal aStringId As Integer) As String

        ' An id outside 1 to Count returns a placeholder instead of throwing.
        If aLangColl.Count = 0 Or aStringId < 1 Or aStringId > aLangColl.Count Then
            Return "STRING MISSING"
        End If

        Return aLangColl(aStringId)

    End Function

    Public Sub SetLetterPath(ByVal aUseCaps As Boolean)

        Dim aCapStr As String = "upper"

        If Not aUseCaps Then
            aCapStr = "lower"
        End If

        ' Letter images come from the "upper" or "lower" folder, depending on aUseCaps.
        m_LetterBasePath = AppPath() & "\gfx\letters\" + aCapStr + "\"

    End Sub

End Module
