' Models a sampled instrument: a waveform recorded at a base note, with an optional loop point, an
' optional envelope, and a note cache of its own. GetNote asks the cache. On a miss the cache
' calls back into MakeNote, which resamples the waveform for the requested pitch, so each pitch is
' resampled once and then reused.
Namespace Sound
    <DebuggerDisplay("BaseNote:{BaseNote} IsLooped:{IsLooped} HasADSR:{HasADSR}")> _
    Public Class Instrument
        Public Property WaveData As Short()
        Public Property BaseNote As Integer
        Public Property IsLooped As Boolean
        Public Property LoopPoint As Integer
        Public Property HasADSR As Boolean
        Public Property ADSR As ADSR
        ''' <summary>
        ''' Created in the parameterless constructor with a reference back to this instrument, which
        ''' is why every other constructor chains to New().
        ''' </summary>
        Public Property NoteCache As InstrumentNoteCache 'HAX

        Public Sub New()
            NoteCache = New InstrumentNoteCache(Me)
        End Sub

        Public Sub New(ByVal WaveData As Short(), ByVal BaseNote As Integer)
            Me.New(WaveData, BaseNote, -1, Nothing)
        End Sub
        Public Sub New(ByVal WaveData As Short(), ByVal BaseNote As Integer, ByVal LoopPoint As Integer)
            Me.New(WaveData, BaseNote, LoopPoint, Nothing)
        End Sub
        Public Sub New(ByVal WaveData As Short(), ByVal BaseNote As Integer, ByVal LoopPoint As Integer, ByVal ADSR As ADSR)
            Me.New()
            Me.WaveData = WaveData
            Me.BaseNote = BaseNote
            ' A loop point of -1 marks a one-shot sample: looping and ADSR stay off and ADSR stays
            ' Nothing. Any other value turns both on, and a missing ADSR falls back to
            ' Globals.DefaultADSR.
            If LoopPoint = -1 Then
                Me.IsLooped = False
                Me.HasADSR = False
            Else
                Me.IsLooped = True
                Me.HasADSR = True
                Me.LoopPoint = LoopPoint
                If ADSR Is Nothing Then
                    Me.ADSR = Globals.DefaultADSR
                Else
                    Me.ADSR = ADSR
                End If
            End If
        End Sub

        Public Function GetNote(ByVal Note As Integer) As InstrumentNote
            Return NoteCache(Note)
        End Function

        Public Function MakeNote(ByVal Note As Integer) As InstrumentNote
            ' The factor comes from the semitone distance to BaseNote. The loop point is divided
            ' by it so that it lands on the matching sample of the resampled wave; for example,
            ' loop point 1000 with factor 2 rounds to 500.
            Dim FreqFactor As Double = Globals.GetFreqFactor(Note - Me.BaseNote)
            Dim ScaledLoopPoint As Integer
            Dim ScaledWave() As Short = Globals.Resample2(Me.WaveData, FreqFactor)
            If Me.IsLooped Then
                ScaledLoopPoint = CInt(Math.Round(Me.LoopPoint / FreqFactor))
            Else
                ScaledLoopPoint = -1
            End If
            Dim NewNote As New InstrumentNote(Me, Note, ScaledWave, ScaledLoopPoint)
            Return NewNote
        End Function

    End Class
End Namespace
