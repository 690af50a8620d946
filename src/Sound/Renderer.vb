Namespace Sound
    ''' <summary>
    ''' Streams 16-bit mono sound at 32 kHz through a looping buffer of BlockCount blocks of
    ''' BlockSamples samples. Once per block of real time the playback thread raises BufferHit
    ''' with the index of the block the play cursor enters, and LoopCounterChanged each time the
    ''' cursor wraps to the start of the buffer.
    ''' </summary>
    Public Class Renderer
        Implements IDisposable

        Const SampleRate As Integer = 32000
        Const BlockSamples As Integer = 1600
        Const BlockCount As Integer = 4

        Public Event BufferHit(ByVal sender As Object, ByVal e As BufferHitArgs)
        Public Event LoopCounterChanged(ByVal sender As Object, ByVal e As LoopCounterArgs)

        Public Property Format As SlimDX.Multimedia.WaveFormat
        Public Property Buffer As SlimDX.DirectSound.SecondarySoundBuffer
        Public ReadOnly Property BlockSilence As Short() = GetSilence(BlockSamples)
        ''' <summary>
        ''' Samples played since Play.
        ''' </summary>
        Public ReadOnly Property CurrentTimestamp As Long
        ''' <summary>
        ''' Setting it ends the playback thread.
        ''' </summary>
        Public ReadOnly Property StopPlaybackThreadHandle As New Threading.ManualResetEvent(False)
        Public ReadOnly Property Disposed As Boolean
        Private PlaybackThread As Threading.Thread

        ''' <summary>
        ''' DirectSound would bind the device to Owner's window; the stand-in device needs none.
        ''' </summary>
        Public Sub Init(ByVal Owner As Control)
            Format = New SlimDX.Multimedia.WaveFormat
            Buffer = New SlimDX.DirectSound.SecondarySoundBuffer
        End Sub

        Public Shared Function GetSilence(ByVal Samples As Integer) As Short()
            Return New Short(Samples - 1) {}
        End Function

        ''' <summary>
        ''' The byte offset of the block to fill on notification Index: the one the cursor has just
        ''' left, so index 0 gives the last block.
        ''' </summary>
        Public Function GetWritePositionForNotifyIndex(ByVal Index As Integer) As Integer
            Return ((Index + BlockCount - 1) Mod BlockCount) * BlockSamples * 2
        End Function

        Public Sub Play()
            StopPlaybackThreadHandle.Reset()
            PlaybackThread = New Threading.Thread(AddressOf PlaybackLoop) With {.IsBackground = True}
            PlaybackThread.Start()
        End Sub

        Public Sub [Stop]()
            EndPlaybackThread()
        End Sub

        Public Sub EndPlaybackThread()
            StopPlaybackThreadHandle.Set()
            If PlaybackThread IsNot Nothing Then PlaybackThread.Join()
        End Sub

        Private Sub PlaybackLoop()
            Dim Clock As Stopwatch = Stopwatch.StartNew
            Dim Hits As Long = 0
            Do
                _CurrentTimestamp = Hits * BlockSamples
                If Hits > 0 AndAlso Hits Mod BlockCount = 0 Then RaiseEvent LoopCounterChanged(Me, New LoopCounterArgs(CInt(Hits \ BlockCount)))
                RaiseEvent BufferHit(Me, New BufferHitArgs(CInt(Hits Mod BlockCount)))
                Hits += 1
                ' Waits until the next block is due, or until the stop handle is set.
            Loop Until StopPlaybackThreadHandle.WaitOne(CInt(Math.Max(0, Hits * BlockSamples * 1000 \ SampleRate - Clock.ElapsedMilliseconds)))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            EndPlaybackThread()
            _Disposed = True
        End Sub
    End Class
End Namespace
