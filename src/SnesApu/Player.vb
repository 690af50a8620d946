Namespace SnesApu
    ''' <summary>
    ''' Plays an SPC file image, as Converter.ToSpcMemFile builds it, on a background thread.
    ''' PlayedSampleCounter counts the 32 kHz samples played since the last LoadSPC or Reset.
    ''' Playback runs until Stop, Unload or the next LoadSPC; PlaybackEnded is then raised on the
    ''' playback thread while the caller waits for it, so a handler must not wait for the UI thread.
    ''' </summary>
    Public Class Player
        ''' <summary>
        ''' 10 ms at 32 kHz, so the counter is never more than 10 ms behind the sound.
        ''' </summary>
        Const BlockSamples As Integer = 320

        Public Event PlaybackEnded()

        Private ReadOnly Emulator As New SpcEmulator
        Private Image As Byte()
        Private PlaybackThread As Threading.Thread
        Private StopRequested As Boolean

        Public ReadOnly Property PlayedSampleCounter As Integer

        Public Sub LoadSPC(ByVal Path As String)
            LoadSPC(IO.File.ReadAllBytes(Path))
        End Sub

        ''' <summary>
        ''' Stops playback and loads Data. Nothing leaves the player empty, and Play then does
        ''' nothing.
        ''' </summary>
        Public Sub LoadSPC(ByVal Data As Byte())
            Image = Data
            Reset()
        End Sub

        ''' <summary>
        ''' Starts or resumes playback; does nothing while playing or with nothing loaded.
        ''' </summary>
        Public Sub Play()
            If Image Is Nothing OrElse PlaybackThread IsNot Nothing Then Return
            StopRequested = False
            PlaybackThread = New Threading.Thread(AddressOf PlaybackLoop) With {.IsBackground = True}
            PlaybackThread.Start()
        End Sub

        ''' <summary>
        ''' Pauses playback where it is, and returns once the playback thread has ended.
        ''' </summary>
        Public Sub [Stop]()
            If PlaybackThread Is Nothing Then Return
            StopRequested = True
            PlaybackThread.Join()
            PlaybackThread = Nothing
        End Sub

        ''' <summary>
        ''' Stops, and loads the image again, so that Play starts it over with the counter at 0.
        ''' </summary>
        Public Sub Reset()
            [Stop]()
            Emulator.Load(Image)
            _PlayedSampleCounter = 0
        End Sub

        Public Sub Unload()
            LoadSPC(CType(Nothing, Byte()))
        End Sub

        Private Sub PlaybackLoop()
            Do Until StopRequested
                Emulator.Play(BlockSamples)
                _PlayedSampleCounter += BlockSamples
            Loop
            Emulator.Pause()
            RaiseEvent PlaybackEnded()
        End Sub
    End Class
End Namespace
