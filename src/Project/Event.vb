' Represents one command in a pattern as an event type with up to three integer parameters or, for
' SetInstrument, a link to an instrument. ToNspcBytes builds an NSPC instruction object from the
' type and parameters and returns that object's bytes, while NspcOpcode gives only the command
' byte. Serialize and Deserialize share one layout: SetInstrument carries only an instrument id,
' and every other type carries three parameters. Deserialize leaves InstRef as Nothing, so InstRef
' has to be assigned again before ToNspcInstruction runs on a SetInstrument event, or it throws.
' The copy methods differ in how they carry the instrument link.
Namespace Project
<System.Diagnostics.DebuggerDisplay("{EventType} Tick={Tick} Length={Length}")> _
Partial Public Class [Event]
    Inherits PatternItem

#Region "Props"
    ''' <summary>
    ''' Decides how Param1 to Param3 are read and which NSPC instruction ToNspcInstruction builds;
    ''' it starts as Unknown, which cannot be converted.
    ''' </summary>
    Private _EventType As EventTypes

    ''' <summary>
    ''' The three parameters start at -1, and their meaning depends on EventType: for Tremolo they
    ''' are delay, rate and depth, and for ChannelSlideVolume they are time and volume, with Param3
    ''' unused.
    ''' </summary>
    Private _Param1 As Integer
    Private _Param2 As Integer
    Private _Param3 As Integer

    ''' <summary>
    ''' Instrument used by SetInstrument, and by PercussionBase in place of Param1 when set;
    ''' assigning it through InstRef keeps the instrument's UsedBy list in step.
    ''' </summary>
    Private _InstRef As Instrument

    ''' <summary>
    ''' MakeDeepCopy2 fills this with the referenced instrument's FileIndex when that is above zero,
    ''' and with -1 otherwise; MakeDeepCopyForItemExport passes it on unchanged.
    ''' </summary>
    Private _IndexRefForCopy As Integer

    ''' <summary>
    ''' Instrument id that survives serialization, where -1 means none; the InstRef setter
    ''' overwrites it with the new instrument's id, or with -1.
    ''' </summary>
    Private _InstrumentId As Integer

#End Region


#Region "Interface"

#Region "Custom Props Updated for this PatternItem"

    Public Overrides ReadOnly Property Type() As PatternItemTypes
        Get
            Return PatternItemTypes.Event
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Unlike the parameter setters, changing the type raises no change notification.
    ''' </summary>
    Public Property EventType() As EventTypes
        Get
            Return Me._EventType
        End Get
        Set(ByVal value As EventTypes)
            Me._EventType = value
        End Set
    End Property

    ''' <summary>
    ''' True only for the eleven types listed here; every other type, Unknown included, gives False.
    ''' </summary>
    Public ReadOnly Property IsGlobalEvent() As Boolean
        Get
            Select Case EventType
                Case EventTypes.SongVolume, _
                    EventTypes.SongSlideVolume, _
                    EventTypes.Tempo, _
                    EventTypes.SongSlideTempo, _
                    EventTypes.SongTranspose, _
                    EventTypes.EchoSources, _
                    EventTypes.EchoOff, _
                    EventTypes.EchoParams, _
                    EventTypes.PercussionBase, _
                    EventTypes.FastForwardOn, _
                    EventTypes.FastForwardOff
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public Property Param1() As Integer
        Get
            Return Me._Param1
        End Get
        Set(ByVal value As Integer)
            ' Each parameter setter calls RaiseChanged only when SetWithDiff returns True.
            If SetWithDiff(Me._Param1, value) Then RaiseChanged()
        End Set
    End Property

    Public Property Param2() As Integer
        Get
            Return Me._Param2
        End Get
        Set(ByVal value As Integer)
            If SetWithDiff(Me._Param2, value) Then RaiseChanged()
        End Set
    End Property

    Public Property Param3() As Integer
        Get
            Return Me._Param3
        End Get
        Set(ByVal value As Integer)
            If SetWithDiff(Me._Param3, value) Then RaiseChanged()
        End Set
    End Property

    Public Property InstRef() As Instrument
        Get
            Return Me._InstRef
        End Get
        Set(ByVal value As Instrument)
            ' Nothing happens unless Diff reports that the new instrument differs from the current
            ' one. The old instrument drops this event from UsedBy before the field is replaced,
            ' so this setter leaves the event listed only under its new instrument. The cached id
            ' then follows the new instrument, or becomes -1 when the new value is Nothing.
            If Diff(Me._InstRef, value) Then
                If Not Me._InstRef Is Nothing Then Me._InstRef.UsedBy.Remove(Me)
                Me._InstRef = value
                If Not Me._InstRef Is Nothing Then
                    Me._InstRef.UsedBy.Add(Me)
                    Me._InstrumentId = Me._InstRef.InstrumentId
                Else
                    Me._InstrumentId = -1
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Maps each event type to its command byte. Stop, Unknown and any unlisted type all give
    ''' &amp;HFF, and NoteLength gives &amp;H1, the same value ImItemNoteLength reports.
    ''' </summary>
    Public Overrides ReadOnly Property NspcOpcode() As Byte
        Get
            Select Case EventType
                Case EventTypes.ChannelMute : Return &HFC
                Case EventTypes.ChannelPan : Return &HE1
                Case EventTypes.ChannelSlidePan : Return &HE2
                Case EventTypes.ChannelSlideVolume : Return &HEE
                Case EventTypes.ChannelTranspose : Return &HEA
                Case EventTypes.ChannelVolume : Return &HED
                Case EventTypes.EchoOff : Return &HF6
                Case EventTypes.EchoParams : Return &HF7
                Case EventTypes.EchoSources : Return &HF5
                Case EventTypes.EndSlide : Return &HF3
                Case EventTypes.FastForwardOff : Return &HFE
                Case EventTypes.FastForwardOn : Return &HFD
                Case EventTypes.FineTune : Return &HF4
                Case EventTypes.Nop : Return &HFB
                Case EventTypes.NoteLength : Return &H1
                Case EventTypes.Percussion : Return &HCA
                Case EventTypes.PercussionBase : Return &HFA
                Case EventTypes.SetInstrument : Return &HE0
                Case EventTypes.SlideEchoVolume : Return &HF8
                Case EventTypes.SlideIn : Return &HF2
                Case EventTypes.SlideOut : Return &HF1
                Case EventTypes.SlidePitch : Return &HF9
                Case EventTypes.SlideVibrato : Return &HF0
                Case EventTypes.SongSlideTempo : Return &HE8
                Case EventTypes.SongSlideVolume : Return &HE6
                Case EventTypes.Tempo : Return &HE7
                Case EventTypes.SongTranspose : Return &HE9
                Case EventTypes.SongVolume : Return &HE5
                Case EventTypes.Stop : Return &HFF
                Case EventTypes.Tremolo : Return &HEB
                Case EventTypes.Unknown : Return &HFF
                Case EventTypes.Vibrato : Return &HE3
                Case Else
                    Return &HFF
            End Select
        End Get
    End Property


    Public Property IndexRefForCopy() As Integer
        Get
            Return Me._IndexRefForCopy
        End Get
        Set(ByVal value As Integer)
            Me._IndexRefForCopy = value
        End Set
    End Property


#Region "Updated properties"

    ''' <summary>
    ''' InstIndex, InstIsCommon and InstOrigAddress reuse Param1 to Param3, so writing them goes
    ''' through the parameter setters and can raise change notifications.
    ''' </summary>
    Public Property InstIndex() As Integer
        Get
            Return Me.Param1
        End Get
        Set(ByVal value As Integer)
            Me.Param1 = value
        End Set
    End Property

    ''' <summary>
    ''' True is stored as 1 and False as 2; the initial -1 also reads as False.
    ''' </summary>
    Public Property InstIsCommon() As Boolean
        Get
            Return Me.Param2 = 1
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.Param2 = 1
            Else
                Me.Param2 = 2
            End If
        End Set
    End Property

    Public Property InstOrigAddress() As Integer
        Get
            Return Me.Param3
        End Get
        Set(ByVal value As Integer)
            Me.Param3 = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the id directly and leaves InstRef and UsedBy untouched; an InstRef assignment that
    ''' changes the instrument overwrites it.
    ''' </summary>
    Public Property InstrumentId() As Integer
        Get
            Return Me._InstrumentId
        End Get
        Set(ByVal value As Integer)
            Me._InstrumentId = value
        End Set
    End Property

#End Region


#End Region


#Region "Constructor / Init"

    ''' <summary>
    ''' Used by the deep copy methods, which set the base properties afterwards through
    ''' DeepCopyBasePropsTo2 instead of passing a pattern here.
    ''' </summary>
    Protected Sub New()
        Me.NewInitAll()
    End Sub

    Public Sub New(ByVal Pattern As Pattern)
        MyBase.New(Pattern)
        Me.NewInitAll()
    End Sub

    ''' <summary>
    ''' Writes the fields directly, so construction raises no change notifications and registers the
    ''' event with no instrument.
    ''' </summary>
    Private Sub NewInitAll()
        Me._EventType = EventTypes.Unknown
        Me._Param1 = -1
        Me._Param2 = -1
        Me._Param3 = -1
        Me._InstRef = Nothing
        Me._IndexRefForCopy = -1

        Me._InstrumentId = -1
    End Sub

#End Region


    ''' <summary>
    ''' After the base data comes one byte of EventType, then either a single 32-bit instrument id
    ''' for SetInstrument or the three parameters as 32-bit integers for every other type.
    ''' Deserialize reads in the same order, so the two must change together. CByte requires the
    ''' EventType value to fit in a byte.
    ''' </summary>
    Public Overrides Sub Serialize(ByVal bw As IO.BinaryWriter)
        MyBase.Serialize(bw)
        bw.Write(CByte(Me._EventType))
        If Me._EventType = EventTypes.SetInstrument Then
            ' The cached id wins; InstRef's own id is written only when the cached id is still -1
            ' while InstRef is set. For example, a cached -1 with an instrument of id 7 writes 7.
            If Not Me._InstRef Is Nothing AndAlso Me._InstrumentId = -1 Then
                WriteInt32(bw, Me._InstRef.InstrumentId)
            Else
                WriteInt32(bw, Me._InstrumentId)
            End If
        Else
            bw.Write(Me._Param1)
            bw.Write(Me._Param2)
            bw.Write(Me._Param3)
        End If
    End Sub

    ''' <summary>
    ''' Reads the layout Serialize writes and sets to -1 whatever the stream does not carry: the
    ''' three parameters for SetInstrument, and the instrument id for every other type.
    ''' </summary>
    Public Overrides Sub Deserialize(ByVal br As IO.BinaryReader)
        MyBase.Deserialize(br)
        Me._EventType = CType(br.ReadByte(), EventTypes)
        ' The field is cleared directly, not through the setter, so any instrument that listed
        ' this event in UsedBy keeps it listed.
        Me._InstRef = Nothing
        If Me._EventType = EventTypes.SetInstrument Then
            Me._Param1 = -1
            Me._Param2 = -1
            Me._Param3 = -1
            Me._InstrumentId = br.ReadInt32()
        Else
            Me._Param1 = br.ReadInt32()
            Me._Param2 = br.ReadInt32()
            Me._Param3 = br.ReadInt32()
            Me._InstrumentId = -1
        End If
    End Sub


    ''' <summary>
    ''' Exceptions from ToNspcInstruction, such as for NoteLength or a SetInstrument without
    ''' InstRef, pass straight to the caller.
    ''' </summary>
    Public Overrides Function ToNspcBytes() As Byte()
        Dim inst As NSPC.Instructions.Instruction = Me.ToNspcInstruction()
        Return inst.ToByteArray()
    End Function

    ''' <summary>
    ''' Builds the instruction object for this type and copies the parameters into its fields in the
    ''' order Param1, Param2, Param3. NoteLength, SetInstrument without InstRef, and Unknown or any
    ''' other unlisted type throw instead of returning.
    ''' </summary>
    Public Function ToNspcInstruction() As NSPC.Instructions.Instruction
        Select Case Me.EventType
            Case EventTypes.ChannelTranspose
                Dim E As New NSPC.Instructions.ChannelTranspose
                E.Steps = Me.Param1
                Return E
            Case EventTypes.Nop
                Dim E As New NSPC.Instructions.Nop
                Return E
            Case EventTypes.Percussion
                Dim E As New NSPC.Instructions.Percussion
                E.Index = Me.Param1
                Return E
            Case EventTypes.Stop
                Dim E As New NSPC.Instructions.[Stop]
                Return E
            Case EventTypes.NoteLength
                'should never happen
                Throw New NotImplementedException()
            Case EventTypes.SetInstrument
                Dim E As New NSPC.Instructions.SetInstrument
                If Not Me.InstRef Is Nothing Then
                    ' The instruction index comes from the instrument's NspcIndex, not from
                    ' InstIndex or Param1.
                    E.Index = Me.InstRef.NspcIndex
                Else
                    Throw New Exception("InstRef not set")
                End If
                Return E
            Case EventTypes.ChannelVolume
                Dim E As New NSPC.Instructions.ChannelVolume
                E.Volume = Me.Param1
                Return E
            Case EventTypes.ChannelSlideVolume
                Dim E As New NSPC.Instructions.ChannelVolumeSlide
                E.Time = Me.Param1
                E.Volume = Me.Param2
                Return E
            Case EventTypes.ChannelMute
                Dim E As New NSPC.Instructions.ChannelMute
                Return E
            Case EventTypes.ChannelPan
                Dim E As New NSPC.Instructions.ChannelPan
                E.PanValue = Me.Param1
                Return E
            Case EventTypes.ChannelSlidePan
                Dim E As New NSPC.Instructions.ChannelPanSlide
                E.Time = Me.Param1
                E.PanValue = Me.Param2
                Return E
            Case EventTypes.Tremolo
                Dim E As New NSPC.Instructions.TremoloOn
                E.Delay = Me.Param1
                E.Rate = Me.Param2
                E.Depth = Me.Param3
                Return E
            Case EventTypes.Vibrato
                Dim E As New NSPC.Instructions.VibratoOn
                E.Delay = Me.Param1
                E.Rate = Me.Param2
                E.Depth = Me.Param3
                Return E
            Case EventTypes.SlideVibrato
                Dim E As New NSPC.Instructions.VibratoSlide
                E.Time = Me.Param1
                Return E
            Case EventTypes.SlidePitch
                Dim E As New NSPC.Instructions.PitchSlide
                E.Delay = Me.Param1
                E.Time = Me.Param2
                E.NoteValue = Me.Param3
                Return E
            Case EventTypes.SlideOut
                Dim E As New NSPC.Instructions.SlideOut
                E.Delay = Me.Param1
                E.Time = Me.Param2
                E.Steps = Me.Param3
                Return E
            Case EventTypes.EndSlide
                Dim E As New NSPC.Instructions.SlideEnd
                Return E
            Case EventTypes.SlideIn
                Dim E As New NSPC.Instructions.SlideIn
                E.Delay = Me.Param1
                E.Time = Me.Param2
                E.Steps = Me.Param3
                Return E
            Case EventTypes.FineTune
                Dim E As New NSPC.Instructions.ChannelFineTune
                E.PitchOffset = Me.Param1
                Return E
            Case EventTypes.EchoOff
                Dim E As New NSPC.Instructions.EchoOff
                Return E
            Case EventTypes.EchoParams
                Dim E As New NSPC.Instructions.SetEchoParams
                E.Delay = Param1
                E.Feedback = Param2
                E.FIR = Param3
                Return E
            Case EventTypes.EchoSources
                Dim E As New NSPC.Instructions.SetEchoSources
                E.Channels = Me.Param1
                E.LeftVol = Me.Param2
                E.RightVol = Me.Param3
                Return E
            Case EventTypes.SlideEchoVolume
                Dim E As New NSPC.Instructions.EchoVolumeSlide
                E.Time = Me.Param1
                E.LeftVol = Me.Param2
                E.RightVol = Me.Param3
                Return E
            Case EventTypes.SongVolume
                Dim E As New NSPC.Instructions.SongVolume
                E.Volume = Me.Param1
                Return E
            Case EventTypes.SongSlideVolume
                Dim E As New NSPC.Instructions.SongVolumeSlide
                E.Time = Me.Param1
                E.Volume = Me.Param2
                Return E
            Case EventTypes.Tempo
                Dim E As New NSPC.Instructions.SongTempo
                E.Tempo = Me.Param1
                Return E
            Case EventTypes.SongSlideTempo
                Dim E As New NSPC.Instructions.SongTempoSlide
                E.Time = Me.Param1
                E.Tempo = Me.Param2
                Return E
            Case EventTypes.SongTranspose
                Dim E As New NSPC.Instructions.SongTranspose
                E.Steps = Me.Param1
                Return E
            Case EventTypes.PercussionBase
                Dim E As New NSPC.Instructions.SetPercussionBase
                ' With an instrument set, its ItemIndex is offset by &H18, so ItemIndex 3 gives
                ' &H1B; without one, Param1 is used as is.
                If Not Me.InstRef Is Nothing Then
                    E.Index = Me.InstRef.ItemIndex + &H18
                Else
                    E.Index = Me.Param1
                End If
                Return E
            Case EventTypes.FastForwardOff
                Dim E As New NSPC.Instructions.FastForwardOff
                Return E
            Case EventTypes.FastForwardOn
                Dim E As New NSPC.Instructions.FastForwardOn
                Return E
            Case Else  'EventTypes.Unknown
                'should NOT get here
                Throw New Exception("Invalid event type")
        End Select
    End Function


    ''' <summary>
    ''' Copies into the same pattern this event belongs to.
    ''' </summary>
    Public Function MakeCopy() As [Event]
        Return Me.MakeCopy(Me.Pattern)
    End Function

    ''' <summary>
    ''' Shallow copy into the given pattern. InstRef is assigned through the field, so the copy is
    ''' not added to the instrument's UsedBy list, and IndexRefForCopy stays at the -1 set by the
    ''' constructor.
    ''' </summary>
    Public Function MakeCopy(ByVal Pattern As Pattern) As [Event]
        Dim x = New [Event](Pattern)
        With x
            ._Tick = Me._Tick
            ._Length = Me._Length
            ._EventType = Me._EventType
            ._Param1 = Me._Param1
            ._Param2 = Me._Param2
            ._Param3 = Me._Param3
            ._InstRef = Me._InstRef
            ._InstrumentId = Me._InstrumentId
        End With
        Return x
    End Function


    ''' <summary>
    ''' Copy that drops the live instrument link: InstRef stays Nothing, and only the instrument's
    ''' FileIndex is kept in IndexRefForCopy. For example, FileIndex 4 gives 4, while FileIndex 0 or
    ''' no instrument gives -1. The cached InstrumentId is copied as is.
    ''' </summary>
    Public Function MakeDeepCopy2(ByVal NewPattern As Pattern) As [Event]
        'For stand-alone or reusable items ONLY
        Dim x = New [Event]()
        Me.DeepCopyBasePropsTo2(x, NewPattern)
        With x
            ._EventType = Me._EventType
            ._Param1 = Me._Param1
            ._Param2 = Me._Param2
            ._Param3 = Me._Param3
            ._InstrumentId = Me._InstrumentId
            If Not Me._InstRef Is Nothing Then
                If Me._InstRef.FileIndex > 0 Then
                    ._IndexRefForCopy = Me._InstRef.FileIndex
                Else
                    ._IndexRefForCopy = -1
                End If
            Else
                ._IndexRefForCopy = -1
            End If
        End With
        Return x
    End Function

    ''' <summary>
    ''' Same as MakeDeepCopy2, except that it keeps InstRef through the field, without UsedBy
    ''' registration, and passes on this event's IndexRefForCopy unchanged instead of deriving it.
    ''' </summary>
    Public Function MakeDeepCopyForItemExport(ByVal NewPattern As Pattern) As [Event]
        'For stand-alone or reusable items ONLY
        Dim x = New [Event]()
        Me.DeepCopyBasePropsTo2(x, NewPattern)
        With x
            ._EventType = Me._EventType
            ._Param1 = Me._Param1
            ._Param2 = Me._Param2
            ._Param3 = Me._Param3
            ._InstrumentId = Me._InstrumentId
            ._InstRef = Me._InstRef
            ._IndexRefForCopy = Me.IndexRefForCopy
            ._InstrumentId = Me._InstrumentId
        End With
        Return x
    End Function

End Class
End Namespace
