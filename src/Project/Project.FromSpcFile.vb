' Turns an SPC file into a project tree. The file is parsed, converted into an NSPC collection,
' and then used to build one Collection that holds sound files, instruments and songs. Each song
' holds sheets, and each sheet holds one pattern per used channel. A pattern's notes and events
' come from replaying its routine's instructions against a running tick counter. Sound files must
' exist before instruments look them up, instruments before percussion events reference them, and
' sheets before the song's play sequence points at them. A debug helper then walks the finished
' tree to find notes played below full volume multiplier.
Option Strict On
Option Explicit On

Imports SMME.Globals
Imports SMME.AMK.CommonExtensions

Namespace Project

    Partial Public Class Project
        Inherits ProjectItem

#Region "Methods"

#Region "BuildFromSpcFile"

        ''' <summary>
        ''' Fills this project from the SPC at SpcPath, adding exactly one Collection to ChildDict
        ''' and refreshing Collections at the end. Any exception thrown during the build leaves the
        ''' collection unattached, because it is only added to the project in the last steps.
        ''' </summary>
        Public Sub BuildFromSpcFile(SpcPath As String)
            Dim Spc As New SMME.Formats.SpcFile(SpcPath)
            Author = GlobalConfig.Author
            ' The converted collection supplies everything read below: the Samples, Instruments
            ' and Songs tables, SampleDict for looking up sample data by SPC address, and
            ' ExpandRoutine for turning a track address into an instruction list.
            Dim nspcCollection = Formats.Converter.ToNspcCollection(Spc)

            Dim Collection As New Collection()
            Collection.Name = "Collection"
            Collection.OriginalName = Collection.Name
            Collection.Project = Me
            Collection.ParentItem = Me
            Collection.Creation = ProjectItemCreationTypes.Modified
            ' The collection covers the whole SPC RAM image, which starts at 0 and spans &H10000 =
            ' 65536 bytes.
            Collection.OriginalSpcAddress = &H0
            Collection.OriginalSpcLength = &H10000
            Collection.CollectionIndex = &H0

            '' SampleData
            Dim SoundFiles As New Dictionary(Of SByte, SoundFile)
            Dim InstrIndices As New Dictionary(Of SByte, Short)
            ' Maps the SPC address of a sample data block to the index of the first sample that
            ' uses it. Several samples can share one data block, and this map lets them all
            ' resolve to a single sound file. The instrument loop depends on it for that lookup.
            Dim SampleDataSpcAddressSampleIndex As New Dictionary(Of UInt16, SByte)
            ' Names are numbered separately from the table index, so gaps in the table leave no
            ' gaps in the names. For example, if slots 0 and 2 are filled and slot 1 is Nothing,
            ' the names are "Sound 1" and "Sound 2".
            Dim SoundIndex As Integer = 1
            For si = 0 To nspcCollection.Samples.Length - 1
                Dim nspcsample = nspcCollection.Samples(si)
                ' An empty slot in the sample table is skipped without using up a name number.
                If nspcsample Is Nothing Then
                    Continue For
                End If

                ' The array position si serves as the key in both dictionaries, so a sample whose
                ' own Index disagrees with its position would be stored under the wrong key. The
                ' import stops on such a sample instead.
                If Not nspcsample.Index = si Then
                    Throw New Exception("Expected different index")
                End If
                Dim nspcsampledata As NSPC.Music.SampleData = nspcCollection.SampleDict(nspcsample.SampleDataSpcAddress)
                ' A repeated data block makes no second sound file. For example, if samples 3 and
                ' 5 both point at the same data address, only sample 3 creates a sound. An
                ' instrument that uses sample 5 is later sent to sample 3's sound through this
                ' map.
                If SampleDataSpcAddressSampleIndex.ContainsKey(nspcsampledata.SpcAddress) Then
                    Continue For
                End If
                SampleDataSpcAddressSampleIndex.Add(nspcsampledata.SpcAddress, CSByte(si))

                ' A sound keeps two address ranges: the sample's directory entry
                ' (OriginalSpcAddress and OriginalSpcLength) and the BRR data block it points to
                ' (OriginalDataSpcAddress and OriginalDataSpcLength).
                Dim sound As New SoundFile
                sound.Name = "Sound " + SoundIndex.ToString()
                sound.OriginalName = sound.Name
                SoundIndex += 1
                sound.Project = Me
                sound.ParentItem = Collection
                sound.Creation = ProjectItemCreationTypes.Modified
                sound.RomPath = BaseRomPath
                sound.OriginalSpcAddress = nspcsample.SpcAddress
                sound.OriginalSpcLength = nspcsample.SpcLength

                sound.OriginalDataSpcAddress = nspcsampledata.SpcAddress
                sound.OriginalDataSpcLength = nspcsampledata.SpcLength

                ' The sample's loop point is copied only when the data block is marked as looped.
                ' Otherwise -1 is stored to mean that there is no loop.
                If nspcsampledata.IsLooped Then
                    sound.LoopPoint(False) = nspcsample.LoopSample
                Else
                    sound.LoopPoint(False) = -1
                End If

                sound.FileType = SoundFile.SoundFileTypes.RomBrr

                ' CSByte raises an OverflowException for an index above 127, so only sample slots
                ' 0 through 127 can be stored here.
                SoundFiles.Add(CSByte(si), sound)
                sound.IsInited = True
                Collection.ChildDict.Add(sound.Name, sound)

            Next

            ' Keyed by the instrument's table position ii, not by an address. Percussion events
            ' and percussion base events look instruments up here by index.
            Dim BaseInstrumentAddresses As New Dictionary(Of SByte, Instrument)


            Dim InstrumentIndex As Integer = 1
            ' Instruments are named with their own counter, so empty slots leave no gaps in the
            ' names, just as with the sounds.
            For ii = 0 To nspcCollection.Instruments.Length - 1
                Dim nspcinstrument = nspcCollection.Instruments(ii)
                If nspcinstrument Is Nothing Then
                    Continue For
                End If
                If nspcinstrument Is Nothing Then
                    Continue For
                End If

                Dim nspcsample = nspcinstrument.Sample

                ' Like the sample check, this guarantees that the key ii used in
                ' BaseInstrumentAddresses matches the instrument number that percussion commands
                ' refer to.
                If Not nspcinstrument.Index = ii Then
                    Throw New Exception("Expected different index")
                End If


                Dim controllerInstrument As New Instrument
                controllerInstrument.Name = "Instrument " + InstrumentIndex.ToString()
                controllerInstrument.OriginalName = controllerInstrument.Name
                InstrumentIndex += 1
                controllerInstrument.Project = Me
                controllerInstrument.ParentItem = Collection
                controllerInstrument.Creation = ProjectItemCreationTypes.Modified
                controllerInstrument.OriginalSpcAddress = nspcinstrument.SpcAddress
                controllerInstrument.OriginalSpcLength = nspcinstrument.SpcLength
                BaseInstrumentAddresses.Add(CSByte(ii), controllerInstrument)

                ' The sound is found in two steps. First the sample's data address gives the first
                ' sample index that owns that data, and then that index gives the sound file. This
                ' requires the sample loop to have run first. An instrument whose sample was
                ' skipped as Nothing has no entry here, and the dictionary lookup throws.
                controllerInstrument.SoundFile = SoundFiles(SampleDataSpcAddressSampleIndex(nspcsample.SampleDataSpcAddress))

                ' Each NSPC gain mode maps one to one onto the project's gain mode. Any mode not
                ' listed leaves GainMode at its default value.
                Select Case nspcinstrument.GainMode
                    Case NSPC.Music.Instrument.GainModes.Direct
                        controllerInstrument.GainMode = Instrument.GainModes.Direct
                    Case NSPC.Music.Instrument.GainModes.LinearIncrease
                        controllerInstrument.GainMode = Instrument.GainModes.LinearIncrease
                    Case NSPC.Music.Instrument.GainModes.BentIncrease
                        controllerInstrument.GainMode = Instrument.GainModes.BentIncrease
                    Case NSPC.Music.Instrument.GainModes.LinearDecrease
                        controllerInstrument.GainMode = Instrument.GainModes.LinearDecrease
                    Case NSPC.Music.Instrument.GainModes.ExponentialDecrease
                        controllerInstrument.GainMode = Instrument.GainModes.ExponentialDecrease
                End Select
                controllerInstrument.GainLevel = nspcinstrument.GainParameter

                ' The mode only chooses which envelope is active. The ADSR rates and the gain
                ' level are both copied whatever the mode, so switching modes later keeps the
                ' other envelope's values.
                If nspcinstrument.UseADSR Then
                    controllerInstrument.Mode = Instrument.Modes.ADSR
                Else
                    controllerInstrument.Mode = Instrument.Modes.Gain
                End If
                controllerInstrument.AdsrAttack = nspcinstrument.RawAttackRate
                controllerInstrument.AdsrDecay = nspcinstrument.RawDecayRate
                controllerInstrument.AdsrSustain = nspcinstrument.RawSustainLevel
                controllerInstrument.AdsrRelease = nspcinstrument.RawReleaseRate

                ' The raw pitch multiplier is split into two byte-sized parts by GetHiByte and
                ' GetLoByte and stored as the Major and Minor components.
                controllerInstrument.PitchMultMajor = GetHiByte(nspcinstrument.PitchMultiplierRaw)
                controllerInstrument.PitchMultMinor = GetLoByte(nspcinstrument.PitchMultiplierRaw)
                Collection.ChildDict.Add(controllerInstrument.Name, controllerInstrument)
            Next

            '' BaseSongs

            For i = 0 To nspcCollection.Songs.Length - 1
                ' Songs are not checked for Nothing. Each is named after its table position plus
                ' one, so "Song 1" is always table entry 0.
                Dim nspcSong = nspcCollection.Songs(i)
                Dim controllerSong As Song
                controllerSong = New Song
                controllerSong.Name = "Song " + (i + 1).ToString()
                controllerSong.OriginalName = controllerSong.Name
                controllerSong.Project = Me
                controllerSong.ParentItem = Collection
                controllerSong.Creation = ProjectItemCreationTypes.Modified
                controllerSong.OriginalSpcAddress = nspcSong.SpcAddress
                controllerSong.OriginalSpcLength = nspcSong.SpcLength
                controllerSong.SequenceOriginalRomAddress = nspcSong.SequenceRomAddress
                controllerSong.SequenceLength = nspcSong.SequenceLength


                ' Sheet names and de-duplication are per song. A sheet that the sequence plays
                ' several times gets one Sheet object, keyed by its SPC address.
                Dim SheetIndex As Integer = 1
                Dim BaseSheetAddresses As New Dictionary(Of UInt16, Sheet)

                ' The first pass over the sequence only builds sheets. The play order is built in
                ' a second pass further down, once every sheet exists.
                For isb = 0 To nspcSong.Sequence.Length - 1
                    Dim nspcSequenceItem = nspcSong.Sequence(isb)
                    Dim nspcSheet = nspcSequenceItem.Sheet
                    ' Sequence entries that carry no sheet, such as loop markers, have nothing to
                    ' build here.
                    If nspcSheet Is Nothing Then
                        Continue For
                    End If
                    If BaseSheetAddresses.ContainsKey(nspcSheet.SpcAddress) Then
                        Continue For
                    End If
                    Dim controllerSheet As New Sheet
                    controllerSheet.Name = "Sheet " + SheetIndex.ToString()
                    controllerSheet.OriginalName = controllerSheet.Name

                    SheetIndex += 1
                    controllerSheet.Project = Me
                    controllerSheet.ParentItem = controllerSong
                    controllerSheet.Creation = ProjectItemCreationTypes.Modified
                    controllerSheet.OriginalSpcAddress = nspcSheet.SpcAddress
                    controllerSheet.OriginalSpcLength = nspcSheet.SpcLength

                    controllerSheet.Length(False) = CUInt(nspcSheet.TotalLength)

                    ' Every sheet has eight track slots, one for each channel. The slot number
                    ' becomes the pattern's channel and its name, so the names run "Channel 1" to
                    ' "Channel 8".
                    For ip = 0 To 7
                        Dim PatternAddress = nspcSheet.Tracks(ip)

                        ' A track address of &H0 or &HFFFF marks an unused channel, and no pattern
                        ' is created for it. A sheet that uses only channels 1 and 3 therefore
                        ' holds only "Channel 1" and "Channel 3".
                        If PatternAddress = &H0 OrElse PatternAddress = &HFFFFUS Then
                            Continue For
                        End If
                        ' The expanded routine must contain no ExecSubroutine, Nop, FastForward or
                        ' Invalid commands, because the instruction switch below throws on each of
                        ' them.
                        Dim nspcRoutine As NSPC.Music.Routine = nspcCollection.ExpandRoutine(PatternAddress)

                        Dim controllerSequence As New Pattern
                        controllerSequence.Name = "Channel " + (ip + 1).ToString()
                        controllerSequence.OriginalName = controllerSequence.Name
                        controllerSequence.Project = Me
                        controllerSequence.ParentItem = controllerSheet
                        controllerSequence.Creation = ProjectItemCreationTypes.Modified
                        ' The routine must report the same channel as the slot it was read from.
                        ' The pattern's channel comes from the slot, so a mismatch stops the
                        ' import rather than being stored.
                        If Not ip = nspcRoutine.Channel Then
                            Throw New Exception("Unexpected channel")
                        End If
                        controllerSequence.Channel = CSByte(ip)
                        controllerSequence.OriginalSpcAddress = nspcRoutine.SpcAddress
                        controllerSequence.OriginalSpcLength = nspcRoutine.SpcLength

                        ' These hold the currently open note and the open tremolo, vibrato and
                        ' slide events. Each stays open until a closing command arrives, and its
                        ' Length is then set to the ticks that passed since it started.
                        Dim CurrentNote As Note = Nothing

                        Dim CurrentTremoloEvent As [Event] = Nothing
                        Dim CurrentVibratoEvent As [Event] = Nothing
                        Dim CurrentSlideEvent As [Event] = Nothing

                        ' Percussion commands give an offset, and this base is added to it to find
                        ' the instrument. It starts at 0 until a SetPercussionBase command changes
                        ' it.
                        Dim CurrentPercussionBase As SByte = 0

                        ' Holds the start tick of the most recent time-consuming command. A
                        ' PitchSlide comes after the note it bends, so it is placed here rather
                        ' than at CurrentTick.
                        Dim CurrentPitchslideStartTime As Integer = 0

                        Dim CurrentTick As Integer = 0

                        ' These values persist until a NoteLength command changes them. Until then
                        ' each timed command advances by 1 tick, and notes get volume multiplier
                        ' index &HF and ring length index 7.
                        Dim DefaultLength As Integer = 1
                        Dim CurrentVolumeMult As Byte = &HF
                        Dim CurrentRingLength As Byte = &H7
                        ' Holds one SetInstrument event per tick, so that several SetInstrument
                        ' commands at the same tick collapse into one event holding the last
                        ' index.
                        Dim SetInstrumentEvents As New Dictionary(Of Integer, [Event])
                        For isrci = 0 To nspcRoutine.Instructions.Length - 1
                            Dim nspcInstruction = nspcRoutine.Instructions(isrci)

                            ' Open items are closed before the new command is handled, while
                            ' CurrentTick still equals this command's start tick. For example, a
                            ' note at tick 0 with a length of 24, then a Tie, then a Note gives
                            ' the first note a length of 48. The Tie does not close it, and the
                            ' second note closes it at tick 48.
                            If Not CurrentNote Is Nothing Then
                                If {NSPC.Instructions.Commands.Note, NSPC.Instructions.Commands.Rest, NSPC.Instructions.Commands.Percussion, NSPC.Instructions.Commands.Stop}.Contains(nspcInstruction.Command) Then
                                    CurrentNote.Length = CurrentTick - CurrentNote.Tick
                                    CurrentNote = Nothing
                                End If
                            End If
                            ' A new TremoloOn closes the previous tremolo, and TremoloOff only
                            ' closes it. The TremoloOff case in the switch therefore needs no code
                            ' of its own.
                            If Not CurrentTremoloEvent Is Nothing Then
                                If {NSPC.Instructions.Commands.TremoloOff, NSPC.Instructions.Commands.TremoloOn, NSPC.Instructions.Commands.Stop}.Contains(nspcInstruction.Command) Then
                                    CurrentTremoloEvent.Length = CurrentTick - CurrentTremoloEvent.Tick
                                    CurrentTremoloEvent = Nothing
                                End If
                            End If
                            ' Vibrato follows the same rule as tremolo: VibratoOn, VibratoOff and
                            ' Stop all end the open vibrato event.
                            If Not CurrentVibratoEvent Is Nothing Then
                                If {NSPC.Instructions.Commands.VibratoOff, NSPC.Instructions.Commands.VibratoOn, NSPC.Instructions.Commands.Stop}.Contains(nspcInstruction.Command) Then
                                    CurrentVibratoEvent.Length = CurrentTick - CurrentVibratoEvent.Tick
                                    CurrentVibratoEvent = Nothing
                                End If
                            End If
                            If Not CurrentSlideEvent Is Nothing Then
                                ' Starting a new SlideIn or SlideOut, or a SlideEnd, replaces the
                                ' open slide's preset Length with the ticks that actually passed.
                                If {NSPC.Instructions.Commands.SlideEnd, NSPC.Instructions.Commands.SlideIn, NSPC.Instructions.Commands.SlideOut, NSPC.Instructions.Commands.Stop}.Contains(nspcInstruction.Command) Then
                                    CurrentSlideEvent.Length = CurrentTick - CurrentSlideEvent.Tick
                                    CurrentSlideEvent = Nothing
                                End If
                            End If

                            Select Case nspcInstruction.Command
                                Case NSPC.Instructions.Commands.Stop
                                    ' Open items were already closed above at the Stop's tick. The
                                    ' closers after the loop handle routines that run out of
                                    ' instructions without a Stop.
                                    Exit For
                                Case NSPC.Instructions.Commands.NoteLength
                                    ' The length applies to every later Note, Rest, Tie and
                                    ' Percussion until the next NoteLength. The ring and volume
                                    ' indices are optional, and when one is missing the previous
                                    ' value is kept.
                                    With CType(nspcInstruction, NSPC.Instructions.NoteLength)
                                        DefaultLength = .Ticks
                                        If Not .RingLengthIndex Is Nothing Then
                                            CurrentRingLength = CByte(.RingLengthIndex)
                                        End If
                                        If Not .VolumeMultIndex Is Nothing Then
                                            CurrentVolumeMult = CByte(.VolumeMultIndex)
                                        End If
                                    End With
                                ' The note's Length is not set here. It is filled in when the next
                                ' Note, Rest, Percussion or Stop closes it, or after the loop
                                ' ends.
                                Case NSPC.Instructions.Commands.Note
                                    Dim controllerNote As New Note(controllerSequence)

                                    controllerNote.Tick = CurrentTick
                                    controllerNote.NoteValue = DirectCast(nspcInstruction, NSPC.Instructions.Note).NoteValue
                                    controllerNote.VolMultIndex = CurrentVolumeMult
                                    controllerNote.RingLengthIndex = CurrentRingLength
                                    controllerSequence.Notes.Add(controllerNote)
                                    CurrentNote = controllerNote
                                ' Tie and Rest produce no events and only advance time. A Rest
                                ' closes the open note, while a Tie leaves it open so the note
                                ' grows by one more length.
                                Case NSPC.Instructions.Commands.Tie
                                Case NSPC.Instructions.Commands.Rest
                                Case NSPC.Instructions.Commands.Percussion
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.Percussion
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.Percussion)
                                        ' The instrument number is the percussion base plus the
                                        ' command's offset. For example, a base of 20 and an
                                        ' offset of 3 gives instrument 23. If no instrument was
                                        ' built at that index, the dictionary lookup throws.
                                        event1.InstRef = BaseInstrumentAddresses(CSByte(CurrentPercussionBase + .Index))
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.SetInstrument
                                    Dim update As Boolean
                                    Dim setInstrumentEvent As [Event]
                                    ' A second SetInstrument at the same tick reuses the existing
                                    ' event and overwrites its index instead of adding another
                                    ' event.
                                    If SetInstrumentEvents.ContainsKey(CurrentTick) Then
                                        update = True
                                        setInstrumentEvent = SetInstrumentEvents(CurrentTick)
                                    Else
                                        update = False
                                        setInstrumentEvent = New [Event](controllerSequence)
                                        SetInstrumentEvents.Add(CurrentTick, setInstrumentEvent)
                                    End If

                                    setInstrumentEvent.EventType = EventTypes.SetInstrument
                                    setInstrumentEvent.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SetInstrument)
                                        setInstrumentEvent.Param1 = .Index
                                        setInstrumentEvent.Param2 = 1
                                    End With

                                    ' Only a new event is added to the pattern. A reused one is
                                    ' already in Events.
                                    If Not update Then
                                        controllerSequence.Events.Add(setInstrumentEvent)

                                    End If

                                Case NSPC.Instructions.Commands.ChannelPan
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.ChannelPan
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.ChannelPan)
                                        event1.Param1 = .PanValue
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.ChannelPanSlide
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.ChannelSlidePan
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.ChannelPanSlide)
                                        event1.Param1 = .Time
                                        event1.Param2 = .PanValue
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.VibratoOn
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.Vibrato
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.VibratoOn)
                                        event1.Param1 = .Delay
                                        event1.Param2 = .Rate
                                        event1.Param3 = .Depth
                                    End With
                                    CurrentVibratoEvent = event1
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.VibratoOff
                                Case NSPC.Instructions.Commands.SongVolume
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.SongVolume
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SongVolume)
                                        event1.Param1 = .Volume
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.SongVolumeSlide
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.SongSlideVolume
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SongVolumeSlide)
                                        event1.Param1 = .Time
                                        event1.Param2 = .Volume
                                        ' The song volume slide's Length is set to its Time, so
                                        ' the event spans the ticks the slide lasts.
                                        event1.Length = .Time
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.SongTempo
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.Tempo
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SongTempo)
                                        event1.Param1 = .Tempo
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.SongTempoSlide
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.SongSlideTempo
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SongTempoSlide)
                                        event1.Param1 = .Time
                                        event1.Param2 = .Tempo
                                        ' As with the volume slide, the tempo slide's event covers
                                        ' its Time in ticks.
                                        event1.Length = .Time
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.SongTranspose
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.SongTranspose
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SongTranspose)
                                        event1.Param1 = .Steps
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.ChannelTranspose
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.ChannelTranspose
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.ChannelTranspose)
                                        event1.Param1 = .Steps
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.TremoloOn
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.Tremolo
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.TremoloOn)
                                        event1.Param1 = .Delay
                                        event1.Param2 = .Rate
                                        event1.Param3 = .Depth
                                    End With
                                    CurrentTremoloEvent = event1
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.TremoloOff
                                Case NSPC.Instructions.Commands.ChannelVolume
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.ChannelVolume
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.ChannelVolume)
                                        event1.Param1 = .Volume
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.ChannelVolumeSlide
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.ChannelSlideVolume
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.ChannelVolumeSlide)
                                        event1.Param1 = .Time
                                        event1.Param2 = .Volume
                                    End With
                                    controllerSequence.Events.Add(event1)
                                ' These commands are rejected because they cannot be turned into a
                                ' pattern event. Finding one throws and stops the whole import.
                                Case NSPC.Instructions.Commands.ExecSubroutine, NSPC.Instructions.Commands.Nop, NSPC.Instructions.Commands.FastForwardOn, NSPC.Instructions.Commands.FastForwardOff, NSPC.Instructions.Commands.Invalid
                                    Throw New Exception("Invalid NSPC instruction")
                                Case NSPC.Instructions.Commands.VibratoSlide
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.SlideVibrato
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.VibratoSlide)
                                        event1.Param1 = .Time
                                        ' The vibrato slide's Length is taken from its Time and is
                                        ' never changed by the open-vibrato tracking above.
                                        event1.Length = .Time
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.SlideOut
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.SlideOut
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SlideOut)
                                        event1.Param1 = .Delay
                                        event1.Param2 = .Time
                                        event1.Param3 = .Steps
                                        ' The preset length is Delay plus Time. For example, a
                                        ' Delay of 4 and a Time of 8 give 12. It stays only if no
                                        ' later slide command, Stop or routine end closes the
                                        ' event first.
                                        event1.Length = .Delay + .Time
                                    End With
                                    CurrentSlideEvent = event1
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.SlideIn
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.SlideIn
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SlideIn)
                                        event1.Param1 = .Delay
                                        event1.Param2 = .Time
                                        event1.Param3 = .Steps
                                        ' SlideIn gets the same preset length as SlideOut, and the
                                        ' same later closing can overwrite it.
                                        event1.Length = .Delay + .Time
                                    End With
                                    CurrentSlideEvent = event1
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.SlideEnd
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.EndSlide
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SlideEnd)
                                    End With
                                    ' An EndSlide event marks the tick where the slide ended. The
                                    ' previous slide's length was already closed at this tick
                                    ' above.
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.ChannelFineTune
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.FineTune
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.ChannelFineTune)
                                        event1.Param1 = .PitchOffset
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.SetEchoSources
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.EchoSources
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SetEchoSources)
                                        event1.Param1 = .Channels
                                        event1.Param2 = .LeftVol
                                        event1.Param3 = .RightVol
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.EchoOff
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.EchoOff
                                    event1.Tick = CurrentTick
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.SetEchoParams
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.EchoParams
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SetEchoParams)
                                        event1.Param1 = .Delay
                                        event1.Param2 = .Feedback
                                        event1.Param3 = .FIR
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.EchoVolumeSlide
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.SlideEchoVolume
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.EchoVolumeSlide)
                                        event1.Param1 = .Time
                                        event1.Param2 = .LeftVol
                                        event1.Param3 = .RightVol
                                        event1.Length = .Time
                                    End With
                                    ' A trace message under the Import category is logged each
                                    ' time this command is imported.
                                    DOCL("SlideEchoVolume not fully set", TraceCategories.Import)
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.PitchSlide
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.SlidePitch
                                    ' For example, with a length of 24, a note at tick 0 moves
                                    ' CurrentTick to 24 but leaves the start time at 0. A
                                    ' PitchSlide that follows is then placed at tick 0, where the
                                    ' bent note starts.
                                    event1.Tick = CurrentPitchslideStartTime
                                    With CType(nspcInstruction, NSPC.Instructions.PitchSlide)
                                        event1.Param1 = .Delay
                                        event1.Param2 = .Time
                                        event1.Param3 = .NoteValue
                                        event1.Length = .Delay + .Time
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.SetPercussionBase
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.PercussionBase
                                    event1.Tick = CurrentTick
                                    With CType(nspcInstruction, NSPC.Instructions.SetPercussionBase)
                                        ' The new base applies to every later Percussion command
                                        ' in this pattern only, because it is reset for each
                                        ' channel.
                                        CurrentPercussionBase = CSByte(.Index)
                                        event1.Param1 = .Index
                                        ' A base that names no built instrument is still recorded
                                        ' in Param1, but InstRef is left unset.
                                        If BaseInstrumentAddresses.ContainsKey(CSByte(.Index)) Then
                                            event1.InstRef = BaseInstrumentAddresses(CSByte(.Index))
                                        End If
                                    End With
                                    controllerSequence.Events.Add(event1)
                                Case NSPC.Instructions.Commands.ChannelMute
                                    Dim event1 As New [Event](controllerSequence)
                                    event1.EventType = EventTypes.ChannelMute
                                    event1.Tick = CurrentTick
                                    controllerSequence.Events.Add(event1)
                                Case Else
                                    ' Any command not listed above stops the import.
                                    Throw New Exception("Unknown NSPC instruction")
                            End Select

                            ' Only Note, Rest, Tie and Percussion use up time. Every other command sits
                            ' at the tick where it is read, so several events can share one tick.
                            If {NSPC.Instructions.Commands.Note, NSPC.Instructions.Commands.Rest, NSPC.Instructions.Commands.Tie, NSPC.Instructions.Commands.Percussion}.Contains(nspcInstruction.Command) Then
                                ' For example, with a DefaultLength of 24, three Notes in a row
                                ' start at ticks 0, 24 and 48, and CurrentTick ends at 72.
                                CurrentPitchslideStartTime = CurrentTick
                                CurrentTick += DefaultLength
                            End If
                        Next

                        ' Items still open when the routine ends are closed at the final tick, so
                        ' every note and tracked effect gets a length.
                        If Not CurrentNote Is Nothing Then
                            CurrentNote.Length = CurrentTick - CurrentNote.Tick
                            CurrentNote = Nothing
                        End If
                        If Not CurrentTremoloEvent Is Nothing Then
                            CurrentTremoloEvent.Length = CurrentTick - CurrentTremoloEvent.Tick
                            CurrentTremoloEvent = Nothing
                        End If
                        If Not CurrentVibratoEvent Is Nothing Then
                            CurrentVibratoEvent.Length = CurrentTick - CurrentVibratoEvent.Tick
                            CurrentVibratoEvent = Nothing
                        End If
                        If Not CurrentSlideEvent Is Nothing Then
                            CurrentSlideEvent.Length = CurrentTick - CurrentSlideEvent.Tick
                            CurrentSlideEvent = Nothing
                        End If

                        ' The pattern is added to the sheet only after all its instructions have
                        ' been read.
                        controllerSheet.ChildDict.Add(controllerSequence.Name, controllerSequence)
                    Next
                    ' The measure length is detected only after all of the sheet's patterns are in
                    ' place, since it is worked out from the finished sheet.
                    controllerSheet.TicksPerMeasure = controllerSheet.DetectTicksPerMeasure
                    ' Registering the address makes later sequence entries that repeat this sheet
                    ' skip the build step above.
                    BaseSheetAddresses.Add(nspcSheet.SpcAddress, controllerSheet)
                    controllerSong.ChildDict.Add(controllerSheet.Name, controllerSheet)
                Next


                ' The second pass turns the NSPC sequence into the song's play list, using the
                ' shared Sheet objects built above.
                Dim sequenceE As New List(Of SequenceItem)
                For iss = 0 To nspcSong.Sequence.Length - 1
                    Dim nspcSequenceItem = nspcSong.Sequence(iss)
                    Dim nspcSheet = nspcSequenceItem.Sheet
                    Dim item As SequenceItem = Nothing
                    Select Case nspcSequenceItem.Type
                        Case NSPC.Music.SequenceItem.SequenceItemTypes.PlaySheet
                            If nspcSheet Is Nothing Then
                                Continue For
                            End If
                            ' This lookup always finds the sheet, because the first pass
                            ' registered every non-Nothing sheet in this song's sequence.
                            item = New SequenceItem(BaseSheetAddresses(nspcSheet.SpcAddress))
                        Case NSPC.Music.SequenceItem.SequenceItemTypes.PlaySheetN
                            If nspcSheet Is Nothing Then
                                Continue For
                            End If
                            ' PlaySheetN carries a repeat count, which is passed on with the
                            ' sheet.
                            item = New SequenceItem(BaseSheetAddresses(nspcSheet.SpcAddress), nspcSequenceItem.PlayTimes)
                        Case NSPC.Music.SequenceItem.SequenceItemTypes.[Loop]
                            ' A loop entry adds no list item. It only records the index the song
                            ' loops back to. A later loop entry overwrites an earlier one.
                            controllerSong.SequenceLoopIndex = CShort(nspcSequenceItem.LoopIndex)
                            Continue For
                        Case Else
                            ' Other entry types add a Nothing item, so they still take a position
                            ' in the list.
                            item = Nothing
                    End Select
                    sequenceE.Add(item)
                Next
                controllerSong.Sequence = sequenceE
                Collection.ChildDict.Add(controllerSong.Name, controllerSong)
            Next

            ' The collection is attached to the project only after all songs are built.
            ChildDict.Add(Collection.Name, Collection)

            ' Collections is refreshed from the child items so that it includes the collection
            ' just added.
            Collections = GetChildrenOfType(Of Collection)()

        End Sub

#End Region

#Region "DEBUG"

        ''' <summary>
        ''' Lists every pattern that has notes with a volume multiplier index below 15, the default
        ''' used when a NoteLength gives no index. Each line reads Collection\Song\Sheet\Pattern
        ''' followed by " - " and the count of such notes, and the lines are joined with newlines.
        ''' Patterns with no such notes produce no line.
        ''' </summary>
        Public Function DebugCheckForLowerNoteVols() As String
            Dim res As New List(Of String)
            For Each projectCollection In Collections
                For Each projectSong In projectCollection.Songs
                    For Each projectSheet In projectSong.Sheets
                        For Each projectPattern In projectSheet.Patterns
                            Dim cnt As Integer = 0
                            For Each projectNote In projectPattern.Notes
                                If projectNote.VolMultIndex < 15 Then
                                    cnt += 1
                                End If
                            Next
                            If cnt > 0 Then
                                res.Add(projectCollection.Name + "\" + projectSong.Name + "\" + projectSheet.Name + "\" + projectPattern.Name + " - " + cnt.ToString())
                            End If
                        Next
                    Next
                Next
            Next
            Return String.Join(vbNewLine, res.ToArray())
        End Function

#End Region

#End Region

    End Class

End Namespace
