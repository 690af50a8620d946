Namespace Sound
    ''' <summary>
    ''' Where a playing note is in its envelope: the phase, and the time since that phase began.
    ''' </summary>
    Public Structure EnvelopeState
        Public Phase As EnvelopePhases
        Public Offset As Integer
    End Structure

    Public Enum EnvelopePhases
        Attack
        Decay
        Sustain
        Release
        Finished
        ''' <summary>Full level with no envelope: a note without ADSR, or a one-shot sample.</summary>
        Constant
    End Enum
End Namespace
