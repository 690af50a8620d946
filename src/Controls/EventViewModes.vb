Namespace Controls
    ''' <summary>
    ''' The pattern view's event lanes. The values run from 0 without gaps: they are the indexes of
    ''' the view-mode menu's items.
    ''' </summary>
    Public Enum EventViewModes
        NoteVolume
        NoteRing
        Instrument
        PercussionBase
        ChannelVolume
        ChannelSlideVolume
        SongVolume
        SongSlideVolume
        Pan
        SlidePan
        Tempo
        SlideTempo
        FineTune
        Tremolo
        Vibrato
        SlideVibrato
        SlidePitch
        Echo
        EchoSources
        EchoParams
        EchoOff
        SlideEchoVolume
    End Enum
End Namespace
