''' <summary>
''' Plays wav files with the meaning of the Win32 PlaySound flags, through SoundPlayer so that it
''' runs on Windows and Mono alike. One sound plays at a time: a new one replaces the one playing.
''' </summary>
Module PlaySound
    Public Const SND_ASYNC = &H1       'Return at once, play in the background
    Public Const SND_NODEFAULT = &H2   'No default sound when the file is missing
    Public Const SND_LOOP = &H8        'Loop until another sound or a stop
    Public Const SND_NOWAIT = &H2000

    Private m_Player As System.Media.SoundPlayer = Nothing

    ''' <summary>
    ''' aName is relative to the program's folder ("sfx\wrong.wav") or absolute. Nothing or an
    ''' empty name stops what plays. Without SND_ASYNC it returns when the sound has ended. A file
    ''' that cannot be opened plays nothing and returns False.
    ''' </summary>
    Public Function PlaySoundAPI(ByVal aName As String, Optional ByVal aHmod As Integer = 0, Optional ByVal aFlags As Integer = SND_ASYNC Or SND_NODEFAULT) As Boolean
        If Not m_Player Is Nothing Then
            ' Replaced before it stops, so that a loop of it sees at once that it is to end.
            Dim aOld As System.Media.SoundPlayer = m_Player
            m_Player = Nothing
            aOld.Stop()
            aOld.Dispose()
        End If
        If aName Is Nothing OrElse aName.Length = 0 Then Return True

        If Not IO.Path.IsPathRooted(aName) Then aName = AppPath() & "\" & aName
        Try
            ' Loaded before playing, so a missing or unreadable file fails here and not on the
            ' thread that plays it.
            m_Player = New System.Media.SoundPlayer(aName.Replace("\"c, IO.Path.DirectorySeparatorChar))
            m_Player.Load()
        Catch ex As Exception
            m_Player = Nothing
            Return False
        End Try

        If (aFlags And SND_LOOP) <> 0 Then
            ' Looped here: PlayLooping under Mono loses a Stop that comes before its thread has
            ' started, and then plays for ever. This loop ends once the player is replaced.
            Dim aPlayer As System.Media.SoundPlayer = m_Player
            Dim aLoop As New Threading.Thread(Sub()
                                                 While aPlayer Is m_Player
                                                     aPlayer.PlaySync()
                                                 End While
                                             End Sub)
            aLoop.IsBackground = True
            aLoop.Start()
        ElseIf (aFlags And SND_ASYNC) <> 0 Then
            m_Player.Play()
        Else
            m_Player.PlaySync()
        End If
        Return True
    End Function

End Module
