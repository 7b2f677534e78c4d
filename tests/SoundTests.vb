''' <summary>
''' Writes silent wav files and calls the program's sound functions on its UI thread. To see what is
''' playing, it reads the private static player of the PlaySound type through reflection. The tests
''' cover every PlaySoundAPI flag set and stopping with Nothing, missing files, the per-game letter
''' and word sound switches, and the end-music length with music on and off. Files written under the
''' application's sfx folder are deleted, and the profile switches are set back to 1 in Finally.
''' </summary>
Public Class SoundTests

    'Writes a silent 8 kHz 16 bit mono wav of aMs milliseconds
    Private Shared Sub WriteWav(ByVal aPath As String, ByVal aMs As Integer)
        ' 8000 samples a second at 2 bytes each is 16000 bytes a second, or 16 bytes per
        ' millisecond. For example, 300 ms gives 4800 data bytes.
        Dim aData As Integer = 16 * aMs
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(aPath))
        Using w As New IO.BinaryWriter(IO.File.Create(aPath))
            ' The RIFF size counts everything after its own 8 bytes: the 36 header bytes that
            ' follow plus the data.
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + aData)
            ' A 16-byte fmt chunk with format 1 (PCM) and 1 channel.
            w.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : w.Write(16) : w.Write(CShort(1)) : w.Write(CShort(1))
            ' Sample rate 8000 and byte rate 16000 (8000 × 2). The block is 2 bytes and each
            ' sample 16 bits.
            w.Write(8000) : w.Write(16000) : w.Write(CShort(2)) : w.Write(CShort(16))
            ' The data chunk is followed by aData zero bytes, which play as silence.
            w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(aData) : w.Write(New Byte(aData - 1) {})
        End Using
    End Sub

    'The sound PlaySound is playing, Nothing when none
    Private Shared Function Playing() As Media.SoundPlayer
        ' The type and field are found by name at run time, so renaming either one breaks this
        ' helper only when the tests run.
        Return CType(GetType(CommonModule).Assembly.GetType("Letters_And_More.PlaySound").GetField("m_Player", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing), Media.SoundPlayer)
    End Function

    <Fact>
    Public Sub AWavPlaysWithEveryFlagAndNothingStopsIt()
        Menu()
        Dim aWav As String = IO.Path.Combine(IO.Path.GetTempPath(), "lam-sound-" & Guid.NewGuid().ToString("N") & ".wav")
        WriteWav(aWav, 300)
        ' On the program's UI thread, where the games play and stop their sounds.
        UI(Sub()
               ' Five flag sets, from synchronous to async looping. Each must return True and
               ' leave the player set to this file.
               For Each aFlags As Integer In {SND_NODEFAULT, SND_NODEFAULT Or SND_NOWAIT, SND_ASYNC Or SND_NODEFAULT, SND_ASYNC Or SND_NODEFAULT Or SND_NOWAIT, SND_ASYNC Or SND_LOOP Or SND_NODEFAULT}
                   Assert.True(PlaySoundAPI(aWav, 0, aFlags))
                   Assert.Equal(aWav, Playing().SoundLocation)
               Next
               ' A Nothing name with flags 0 stops the sound and clears the player.
               Assert.True(PlaySoundAPI(Nothing, 0, 0))
               Assert.Null(Playing())
           End Sub)
        ' The loop stopped at once plays no more: on ALSA's null device a loop that goes on keeps
        ' a processor busy.
        Dim aStart As TimeSpan = Process.GetCurrentProcess().TotalProcessorTime
        Threading.Thread.Sleep(1000)
        ' Over one second of sleep the process may use at most 500 ms of processor time.
        Assert.InRange((Process.GetCurrentProcess().TotalProcessorTime - aStart).TotalMilliseconds, 0, 500)
        IO.File.Delete(aWav)
    End Sub

    <Fact>
    Public Sub AMissingFilePlaysNothingAndReturns()
        ' A relative path that does not exist returns False, both synchronously and with
        ' SND_ASYNC.
        Assert.False(PlaySoundAPI("sfx\no-such-sound.wav", 0, SND_NODEFAULT))
        Assert.False(PlaySoundAPI("sfx\no-such-sound.wav", 0, SND_ASYNC Or SND_NODEFAULT))
        Dim aMedia As New MMedia
        ' A failed open reports a length of 0. The PlayMedia and CloseMedia calls that follow must
        ' still return without throwing.
        Assert.False(aMedia.OpenMedia(AppPath() & "\music\no-such-tune.mp3"))
        Assert.Equal(0L, aMedia.Length)
        aMedia.PlayMedia()
        aMedia.CloseMedia()
    End Sub

    <Fact>
    Public Sub LetterAndWordSoundsPlayOnlyWhenTheyAreOn()
        Menu()
        For i As Integer = 0 To 5
            ' Six 800 ms files, 0.wav to 5.wav, under the application's sfx/show folder, so the
            ' letter and word sounds have files to play.
            WriteWav(AppPath() & "/sfx/show/" & i & ".wav", 800)
        Next
        Try
            ' First with both switches on (1), when a sound must play, then off (0), when none may
            ' play.
            For Each aOn As Integer In {1, 0}
                UI(Sub()
                       g_Profile.m_LetterSound(g_GameId) = aOn
                       g_Profile.m_WordSound(g_GameId) = aOn
                   End Sub)
                Assert.Equal(aOn = 1, UI(Function()
                                             ' Any earlier sound is stopped first, so that
                                             ' Playing() reflects only the call after it.
                                             PlaySoundAPI(Nothing)
                                             PlayLetterSound(g_GameId, False, True)
                                             Return Playing() IsNot Nothing
                                         End Function))
                Assert.Equal(aOn = 1, UI(Function()
                                             PlaySoundAPI(Nothing)
                                             PlayWordSound(g_GameId)
                                             Return Playing() IsNot Nothing
                                         End Function))
            Next
        Finally
            UI(Sub()
                   g_Profile.m_LetterSound(g_GameId) = 1
                   g_Profile.m_WordSound(g_GameId) = 1
               End Sub)
            ' Deleted recursively: the whole sfx folder goes, not only the files written here.
            IO.Directory.Delete(AppPath() & "/sfx", True)
        End Try
    End Sub

    <Fact>
    Public Sub EndMusicGivesTheTunesLengthWhenOnAndTenWhenOff()
        Menu()
        Dim aMedia As New MMedia
        ' The game id is read once, so that both calls and the Finally act on the same game.
        Dim aId As Integer = UI(Function() g_GameId)
        Try
            ' The placeholder tunes are 40 mp3 frames of 1152 samples at 44.1 kHz: 1045 ms.
            Assert.InRange(UI(Function() PlayRndEndMusic(aMedia, aId)), 1040L, 1050L)
            UI(Sub() g_Profile.m_EndMusic(aId) = 0)
            ' With end music off for this game, the result is 10 instead of the tune's length.
            Assert.Equal(10L, UI(Function() PlayRndEndMusic(aMedia, aId)))
        Finally
            UI(Sub() g_Profile.m_EndMusic(aId) = 1)
            aMedia.CloseMedia()
        End Try
    End Sub

End Class
