Namespace NSPC.Instructions
    ''' <summary>
    ''' The N-SPC sequence commands, in the order of their bytes (see Instruction.ByteToCommand).
    ''' </summary>
    Public Enum Commands
        ''' <summary>
        ''' Stop is bracketed because it is a Visual Basic keyword, and it takes the value 0.
        ''' </summary>
        [Stop]
        NoteLength
        Note
        Tie
        Rest
        Percussion
        SetInstrument
        ChannelPan
        ChannelPanSlide
        VibratoOn
        VibratoOff
        SongVolume
        SongVolumeSlide
        SongTempo
        SongTempoSlide
        SongTranspose
        ChannelTranspose
        TremoloOn
        TremoloOff
        ChannelVolume
        ChannelVolumeSlide
        ExecSubroutine
        VibratoSlide
        SlideOut
        SlideIn
        SlideEnd
        ChannelFineTune
        SetEchoSources
        EchoOff
        SetEchoParams
        EchoVolumeSlide
        PitchSlide
        SetPercussionBase
        Nop
        ChannelMute
        FastForwardOn
        FastForwardOff
        ''' <summary>
        ''' Values are implicit, so Invalid is 37, after the 37 commands numbered 0 to 36. Inserting
        ''' a member renumbers every member after it.
        ''' </summary>
        Invalid
    End Enum
End Namespace
