' Tracks one sounding note of an instrument: when it started, when it was released, and how much
' of its wave has been handed out. A note is created at note-on with IsNoteOn set, and NoteOff
' later records the release timestamp and clears that flag. GetData hands out the instrument
' note's wave data in consecutive chunks by advancing SamplesRead, so calls must come in playback
' order. The envelope helper maps a timestamp to an envelope phase and an offset into that phase,
' using the note-on and note-off times.
Namespace Sound
<DebuggerDisplay("IsNoteOn:{IsNoteOn}")> _
Public Class PlayingNote
	Public TestWave() As Short
    Private _NoteOnTime As Integer
    Public Property NoteOnTime() As Integer

        Get
            Return Me._NoteOnTime
        End Get
        Set(ByVal value As Integer)
            Me._NoteOnTime = value
        End Set
    End Property
    Private _NoteOffTime As Integer
    Public Property NoteOffTime() As Integer

        Get
            Return Me._NoteOffTime
        End Get
        Set(ByVal value As Integer)
            Me._NoteOffTime = value
        End Set
    End Property
    Private _IsNoteOn As Boolean
    Public Property IsNoteOn() As Boolean

        Get
            Return Me._IsNoteOn
        End Get
        Set(ByVal value As Boolean)
            Me._IsNoteOn = value
        End Set
    End Property
    ''' <summary>
    ''' Index in WaveData of the next sample GetData will return; it starts at 0 and only grows.
    ''' </summary>
    Private _SamplesRead As Long = 0
    Public Property SamplesRead() As Long

        Get
            Return Me._SamplesRead
        End Get
        Set(ByVal value As Long)
            Me._SamplesRead = value
        End Set
    End Property
    Private _InstrumentNote As InstrumentNote
    Public Property InstrumentNote() As InstrumentNote

        Get
            Return Me._InstrumentNote
        End Get
        Set(ByVal value As InstrumentNote)
            Me._InstrumentNote = value
        End Set
    End Property
    ''' <summary>
    ''' Default indexed property, so note(ts) gives the time elapsed since note-on; NoteOnTime 100
    ''' and Timestamp 250 give 150, and a timestamp before note-on gives a negative age.
    ''' </summary>
    Default Public ReadOnly Property NoteAge(Timestamp As Integer) As Integer
        Get
            Return Timestamp - NoteOnTime
        End Get
    End Property
    ''' <summary>
    ''' Reads through InstrumentNote, so that must be set first; the constructor sets it.
    ''' </summary>
    ReadOnly Property WaveData As Short()
        Get
            Return InstrumentNote.WaveData
        End Get
    End Property
    ''' <summary>
    ''' A new note sounds at once: IsNoteOn stays True until NoteOff is called.
    ''' </summary>
    Public Sub New(StartTime As Integer, InstrumentNote As InstrumentNote)
        NoteOnTime = StartTime
        IsNoteOn = True
        Me.InstrumentNote = InstrumentNote
        InitTest()
    End Sub
    Sub InitTest()
    End Sub
    ''' <summary>
    ''' Looped instrument notes get Nothing; otherwise the result is the next run of at most Samples
    ''' values, and SamplesRead moves past them.
    ''' </summary>
    Function GetData(Timestamp As Integer, Samples As Integer, Format As SlimDX.Multimedia.WaveFormat) As Short()
        If InstrumentNote.IsLooped Then
            Return Nothing
        End If

        ' Clamps to what remains; with 1000 samples, SamplesRead 900 and Samples 256, only 100 are
        ' returned, and once the wave is used up the length is 0. Math.Min returns a Long here
        ' because SamplesRead is Long, hence the CInt.
        Dim DataLength As Integer = CInt(Math.Min(Samples, WaveData.Length - SamplesRead))
        Dim DataStart As Integer = SamplesRead
        ' The start is captured before advancing, so the copy begins at the old position.
        SamplesRead += DataLength

        Return SMME.Globals.SubArray(WaveData, DataStart, DataLength)
    End Function
    ''' <summary>
    ''' The release time is what the envelope later measures post-release offsets from.
    ''' </summary>
    Sub NoteOff(Timestamp As Integer)
        NoteOffTime = Timestamp
        IsNoteOn = False
    End Sub
    Private Function TimestampToSampleIndex(Timestamp As Integer) As Integer
        Dim NoteAge As Integer = Me.NoteAge(Timestamp)
        'Loop (Beginning, Middle, End)
        Return 0
    End Function
    ''' <summary>
    ''' Looped instruments with ADSR go Attack, Decay, Sustain while held, then Release and
    ''' Finished; looped without ADSR are Constant while held and Finished once released; non-looped
    ''' are Constant until Length elapses, then Finished. Offset is the time already spent in the
    ''' returned phase.
    ''' </summary>
    Private Function TimestampToEnvelopeState(Timestamp As Integer) As EnvelopeState
        Dim NoteAge As Integer = Me.NoteAge(Timestamp)
        With InstrumentNote
            With .Instrument
                If InstrumentNote.Instrument.IsLooped Then
                    If InstrumentNote.Instrument.HasADSR Then
                        With .ADSR
                            If IsNoteOn Then
                                ' SustainPoint is compared with the age since note-on, not since
                                ' the end of attack; with Attack 50 and SustainPoint 200, age 30
                                ' gives Attack offset 30, age 120 gives Decay offset 70, age 250
                                ' gives Sustain offset 50.
                                If NoteAge < .Attack Then
                                    Return New EnvelopeState With {.Phase = EnvelopePhases.Attack, .Offset = NoteAge}
                                ElseIf NoteAge < .SustainPoint Then
                                    Return New EnvelopeState With {.Phase = EnvelopePhases.Decay, .Offset = NoteAge - InstrumentNote.ADSR.Attack}
                                Else 'age >= SustainPoint
                                    Return New EnvelopeState With {.Phase = EnvelopePhases.Sustain, .Offset = NoteAge - InstrumentNote.ADSR.SustainPoint}
                                End If
                            Else 'not note on
                                ' With Release 80 and note-off at 500, timestamp 550 gives Release
                                ' offset 50, and 600 gives Finished offset 20.
                                Dim PostOff As Integer = Timestamp - NoteOffTime
                                If PostOff < .Release Then
                                    Return New EnvelopeState With {.Phase = EnvelopePhases.Release, .Offset = PostOff}
                                Else 'PostOff >= .Release
                                    Return New EnvelopeState With {.Phase = EnvelopePhases.Finished, .Offset = PostOff - InstrumentNote.ADSR.Release}
                                End If
                            End If
                        End With
                    Else 'no ADSR
                        If IsNoteOn Then
                            Return New EnvelopeState With {.Phase = EnvelopePhases.Constant, .Offset = NoteAge}
                        Else 'not note on
                            Dim PostOff As Integer = Timestamp - NoteOffTime
                            Return New EnvelopeState With {.Phase = EnvelopePhases.Finished, .Offset = PostOff}
                        End If
                    End If
                Else 'not looped
                    If IsNoteOn Then
                        ' A held non-looped note ends by itself; with Length 300, age 350 gives
                        ' Finished offset 50.
                        If NoteAge < InstrumentNote.Length Then
                            Return New EnvelopeState With {.Phase = EnvelopePhases.Constant, .Offset = NoteAge}
                        Else 'NoteAge >= Length
                            Dim PostOff As Integer = NoteAge - InstrumentNote.Length
                            Return New EnvelopeState With {.Phase = EnvelopePhases.Finished, .Offset = PostOff}
                        End If
                    Else 'not note on
                        ' A released non-looped note skips any release phase and is Finished at
                        ' once, offset from the release time.
                        Dim PostOff As Integer = Timestamp - NoteOffTime
                        Return New EnvelopeState With {.Phase = EnvelopePhases.Finished, .Offset = PostOff}
                    End If

                End If
            End With
        End With

    End Function
End Class
End Namespace
