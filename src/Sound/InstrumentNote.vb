Namespace Sound
    ''' <summary>
    ''' The debugger view reads Length, IsLooped and HasADSR, so showing a note evaluates both
    ''' WaveData and the owning Instrument.
    ''' </summary>
    <DebuggerDisplay("Note:{Note} Length:{Length} IsLooped:{IsLooped} HasADSR:{HasADSR}")> _
    Public Class InstrumentNote
        Public Property Instrument As Instrument
        Public Property Note As Integer
        Public Property WaveData As Short()
        ''' <summary>
        ''' Delegates to the owning Instrument, so every note built from one instrument shares its
        ''' looping flag.
        ''' </summary>
        Public ReadOnly Property IsLooped As Boolean
            Get
                Return Me.Instrument.IsLooped
            End Get
        End Property
        ''' <summary>
        ''' Already scaled to this note's wave, or -1 when the instrument does not loop.
        ''' </summary>
        Public Property LoopPoint As Integer
        Public ReadOnly Property HasADSR As Boolean
            Get
                Return Me.Instrument.HasADSR
            End Get
        End Property
        ''' <summary>
        ''' Comes from the owning Instrument, like IsLooped and HasADSR, so Instrument must be set
        ''' before reading it.
        ''' </summary>
        Public ReadOnly Property ADSR As ADSR
            Get
                Return Instrument.ADSR
            End Get
        End Property
        ''' <summary>
        ''' Counts Short samples in WaveData, not bytes.
        ''' </summary>
        Public ReadOnly Property Length As Integer
            Get
                Return Me.WaveData.Length
            End Get
        End Property
        Public Sub New(ByVal Instrument As Instrument, ByVal Note As Integer, ByVal WaveData As Short(), ByVal LoopPoint As Integer)
            Me.Instrument = Instrument
            Me.Note = Note
            ' Stored as given, without checking it against the length of WaveData.
            Me.LoopPoint = LoopPoint
            Me.WaveData = WaveData
        End Sub
    End Class
End Namespace
