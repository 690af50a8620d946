Namespace Project

    ''' <summary>Written to the project file as a byte.</summary>
    Public Enum ProjectItemTypes As Byte
        ''' <summary>
        ''' Invalid is 0, so an unset field reads as Invalid. Because the values are implicit and
        ''' stored as bytes, inserting or reordering members changes how saved projects load.
        ''' </summary>
        Invalid
        Project
        Collection
        SoundFile
        Instrument
        Song
        Sheet
        Pattern
        SongsFolder
        InstrumentsFolder
        SoundFilesFolder
    End Enum

    ''' <summary>Written to the project file as a byte.</summary>
    Public Enum ProjectItemCreationTypes As Byte
        ''' <summary>
        ''' None is 0, the value an unset field holds.
        ''' </summary>
        None
        Unmodified
        Modified
        FromScratch
        Deleted
    End Enum

    ''' <summary>
    ''' Written to the project file as a byte. The Set* names are the same events under the names
    ''' that the automatic start-of-sheet events use.
    ''' </summary>
    Public Enum EventTypes As Byte
        ''' <summary>
        ''' Unknown is 0 and the plain members run up to Percussion at 31. Stop is 29 here but 0 in
        ''' Commands, so the two enums do not convert into each other by a cast.
        ''' </summary>
        Unknown
        SetInstrument
        ChannelPan
        ChannelSlidePan
        Vibrato
        SongVolume
        SongSlideVolume
        Tempo
        SongSlideTempo
        SongTranspose
        ChannelTranspose
        Tremolo
        ChannelVolume
        ChannelSlideVolume
        SlideVibrato
        SlideOut
        SlideIn
        EndSlide
        FineTune
        EchoSources
        EchoOff
        EchoParams
        SlideEchoVolume
        SlidePitch
        PercussionBase
        Nop
        ChannelMute
        FastForwardOn
        FastForwardOff
        [Stop]
        NoteLength
        Percussion
        ''' <summary>
        ''' Each alias reuses an existing member's number and adds no byte value, so ToString on
        ''' such a value may give either name.
        ''' </summary>
        SetGlobalVolume = SongVolume
        SetTempo = Tempo
        SetEchoVolume = EchoSources
        SetEchoParams = EchoParams
        SetPanning = ChannelPan
        SetVolume = ChannelVolume
        SetTuning = FineTune
        EchoFadeIn = SlideEchoVolume
        ''' <summary>
        ''' Shares 18 with FineTune and SetTuning, while NoteVolume shares 12 with ChannelVolume and
        ''' SetVolume.
        ''' </summary>
        ReleaseRateSust = FineTune
        NoteVolume = ChannelVolume
    End Enum

    Public Enum PatternItemTypes
        None
        Note
        [Event]
        ImItemNote
        ImItemRest
        ImItemTie
        ImItemStop
        ImItemNoteLength
        ImItemTranspose
        ImItemEventEnd
    End Enum

    Public Enum FolderTypes
        Folder
        SongsFolder
        InstrumentsFolder
        SoundFilesFolder
    End Enum

    Public Enum ProjectTypes As Byte
        SmRom
    End Enum

    Public Enum WarningTypes
        SheetTempo
        SheetEchoSources
        SheetEchoParams
        SheetSongVolume
        SheetAllChannels
        PatternChannelVolume
        PatternChannelPan
        PatternChannelFineTune
        PatternInstrument
        NoteOverlap
        EventOverlap
    End Enum

    ''' <summary>
    ''' The only member, ProjectName, is 0.
    ''' </summary>
    Public Enum ProjectItemPathTokenTypes
        ProjectName
    End Enum

End Namespace
