' Stand-in for the sound device behind NAudio's WaveOut, which calls winmm.dll and so cannot run
' where winmm is missing (Mono). It implements NAudio's IWavePlayer and IWavePosition and consumes
' the wave provider in real time on a thread of its own, without making a sound. PlaybackStopped is
' raised when the provider runs out or Stop is called; like WaveOut, it is posted to the
' SynchronizationContext of the thread that created the device (the UI thread), if it had one.
Namespace Stubs
    Public Class SoundDevice
        Implements NAudio.Wave.IWavePlayer, NAudio.Wave.IWavePosition

        Public Event PlaybackStopped As EventHandler(Of NAudio.Wave.StoppedEventArgs) Implements NAudio.Wave.IWavePlayer.PlaybackStopped

        Public Property Volume As Single = 1 Implements NAudio.Wave.IWavePlayer.Volume
        Public ReadOnly Property PlaybackState As NAudio.Wave.PlaybackState Implements NAudio.Wave.IWavePlayer.PlaybackState

        Private Source As NAudio.Wave.IWaveProvider
        Private PlayedBytes As Long
        Private PlaybackThread As Threading.Thread
        Private ReadOnly SyncContext As Threading.SynchronizationContext = Threading.SynchronizationContext.Current

        Public ReadOnly Property OutputWaveFormat As NAudio.Wave.WaveFormat Implements NAudio.Wave.IWavePosition.OutputWaveFormat
            Get
                Return Source.WaveFormat
            End Get
        End Property

        ''' <summary>
        ''' Bytes played so far, like WaveOut.GetPosition.
        ''' </summary>
        Public Function GetPosition() As Long Implements NAudio.Wave.IWavePosition.GetPosition
            Return PlayedBytes
        End Function

        Public Sub Init(ByVal waveProvider As NAudio.Wave.IWaveProvider) Implements NAudio.Wave.IWavePlayer.Init
            Source = waveProvider
        End Sub

        Public Sub Play() Implements NAudio.Wave.IWavePlayer.Play
            If PlaybackState = NAudio.Wave.PlaybackState.Playing Then Return
            _PlaybackState = NAudio.Wave.PlaybackState.Playing
            PlaybackThread = New Threading.Thread(AddressOf PlaybackLoop) With {.IsBackground = True}
            PlaybackThread.Start()
        End Sub

        Public Sub Pause() Implements NAudio.Wave.IWavePlayer.Pause
            _PlaybackState = NAudio.Wave.PlaybackState.Paused
            If PlaybackThread IsNot Nothing Then PlaybackThread.Join()
        End Sub

        Public Sub [Stop]() Implements NAudio.Wave.IWavePlayer.Stop
            _PlaybackState = NAudio.Wave.PlaybackState.Stopped
            If PlaybackThread IsNot Nothing Then PlaybackThread.Join()
        End Sub

        Private Sub PlaybackLoop()
            ' Reads 10 ms at a time, and counts it played once that much real time has passed.
            Dim Clock As Stopwatch = Stopwatch.StartNew
            Dim StartBytes As Long = PlayedBytes
            Dim BytesPerSecond As Integer = Source.WaveFormat.AverageBytesPerSecond
            Dim Block(BytesPerSecond \ 100 - 1) As Byte
            Do While PlaybackState = NAudio.Wave.PlaybackState.Playing
                Dim Count As Integer = Source.Read(Block, 0, Block.Length)
                If Count = 0 Then
                    _PlaybackState = NAudio.Wave.PlaybackState.Stopped
                    Exit Do
                End If
                Dim Wait As Long = (PlayedBytes + Count - StartBytes) * 1000 \ BytesPerSecond - Clock.ElapsedMilliseconds
                If Wait > 0 Then Threading.Thread.Sleep(CInt(Wait))
                PlayedBytes += Count
            Loop
            If PlaybackState = NAudio.Wave.PlaybackState.Stopped Then
                Dim Handler = PlaybackStoppedEvent
                If Handler Is Nothing Then Return
                If SyncContext Is Nothing Then
                    Handler(Me, New NAudio.Wave.StoppedEventArgs)
                Else
                    SyncContext.Post(Sub() Handler(Me, New NAudio.Wave.StoppedEventArgs), Nothing)
                End If
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub
    End Class
End Namespace
