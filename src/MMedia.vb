''' <summary>
''' One tune: an mp3 (decoded with NLayer) or a wav, played through SoundPlayer without blocking.
''' </summary>
Public Class MMedia
    Private m_Player As System.Media.SoundPlayer = Nothing
    Private m_Stream As IO.MemoryStream = Nothing
    Private m_Length As Long = 0

    ''' <summary>
    ''' Length of the open tune in milliseconds, 0 when nothing could be opened.
    ''' </summary>
    Public ReadOnly Property Length() As Long
        Get
            Return m_Length
        End Get
    End Property

    Public Function OpenMedia(ByVal aPath As String) As Boolean
        Dim aFile As String = aPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
        Dim aBytes() As Byte

        CloseMedia()
        Try
            If aFile.ToLower.EndsWith(".mp3") Then
                aBytes = DecodeMp3(aFile)
            Else
                aBytes = IO.File.ReadAllBytes(aFile)
            End If
            m_Stream = New IO.MemoryStream(aBytes)
            m_Player = New System.Media.SoundPlayer(m_Stream)
            m_Player.Load()
            ' Bytes per second are at offset 28 of the wav header, the data follows the 44 bytes
            ' of header.
            m_Length = CLng(aBytes.Length - 44) * 1000 / BitConverter.ToInt32(aBytes, 28)
        Catch ex As Exception
            CloseMedia()
            Return False
        End Try
        Return True
    End Function

    'Plays the tune from its start
    Public Sub PlayMedia()
        If m_Player Is Nothing Then Exit Sub
        m_Player.Stop()
        m_Stream.Position = 0
        m_Player.Play()
    End Sub

    Public Sub StopMedia()
        If m_Player Is Nothing Then Exit Sub
        m_Player.Stop()
    End Sub

    Public Sub CloseMedia()
        If Not m_Player Is Nothing Then
            m_Player.Stop()
            m_Player.Dispose()
            m_Player = Nothing
        End If
        If Not m_Stream Is Nothing Then
            m_Stream.Dispose()
            m_Stream = Nothing
        End If
        m_Length = 0
    End Sub

    'Decodes an mp3 file into the bytes of a 16 bit PCM wav file
    Private Function DecodeMp3(ByVal aFile As String) As Byte()
        Dim aMpeg As New NLayer.MpegFile(aFile)
        Dim aSamples(4095) As Single
        Dim aRead As Integer
        Dim aData As New IO.MemoryStream
        Dim aWriter As New IO.BinaryWriter(aData)
        Dim i As Integer

        aWriter.Write(New Byte(43) {})
        aRead = aMpeg.ReadSamples(aSamples, 0, aSamples.Length)
        While aRead > 0
            For i = 0 To aRead - 1
                aWriter.Write(CShort(Math.Max(-1.0F, Math.Min(1.0F, aSamples(i))) * 32767))
            Next
            aRead = aMpeg.ReadSamples(aSamples, 0, aSamples.Length)
        End While

        aWriter.Seek(0, IO.SeekOrigin.Begin)
        aWriter.Write(Text.Encoding.ASCII.GetBytes("RIFF"))
        aWriter.Write(CInt(aData.Length - 8))
        aWriter.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt "))
        aWriter.Write(16)
        aWriter.Write(CShort(1))
        aWriter.Write(CShort(aMpeg.Channels))
        aWriter.Write(aMpeg.SampleRate)
        aWriter.Write(aMpeg.SampleRate * aMpeg.Channels * 2)
        aWriter.Write(CShort(aMpeg.Channels * 2))
        aWriter.Write(CShort(16))
        aWriter.Write(Text.Encoding.ASCII.GetBytes("data"))
        aWriter.Write(CInt(aData.Length - 44))
        aMpeg.Dispose()
        Return aData.ToArray()
    End Function

End Class
