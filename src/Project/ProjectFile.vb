' Builds a project tree from a base ROM by reading each music collection and converting it into
' Collection items holding SoundFiles, Instruments and Songs. Each Song gets its Sheets, each
' Sheet gets one Pattern per used channel, and each Pattern gets Notes and Events decoded from
' NSPC instructions. Collection 0 is handled first and marked read-only. Its entries with an index
' below 24 fill shared dictionaries and an address range that every later collection uses to skip
' duplicates and to resolve references. The ROM is closed in a Finally block, and unused items are
' removed afterwards if the configuration asks for it.
Imports SMME.Project
Imports System.IO
Imports SMME.SM
Imports SMME.Snes

Namespace Project
Partial Public Class Project
	Inherits ProjectItem

	''' <summary>
	''' Build this project from a Base Rom.
	''' </summary>
	Public Sub BuildFromBaseRom()
		' Paired with TraceMethodEnd at the end of the method; the Try/Finally below covers only
		' the ROM reading.
		Globals.TraceMethodStart("BuildFromBaseRom")

		'set BaseRomHash
		BaseRomHash = Globals.HashFile(BaseRomPath)

		'open rom
		Dim rom As New SmRom(BaseRomPath)
		' Every exception thrown during the import, such as the index and channel checks below,
		' leaves the method after the Finally block has closed the ROM.
		Try

		'set author
		Author = Globals.GlobalConfig.Author

		'collections
		Dim smFirstSampleDict As New Dictionary(Of SByte, SoundFile)
		' Maps a sample-data SPC address to the sample index that first used it in collection 0,
		' limited to common samples. Later collections use it to find a shared SoundFile when
		' their own dictionaries don't contain one.
		Dim smFirstRemappedSampleDict As New Dictionary(Of UShort, SByte)
		' Common instruments of collection 0, keyed by NSPC index. SetInstrument instructions with
		' an index below 24 in any collection are resolved here, so this must be filled before any
		' song is decoded.
		Dim smFirstInstrumentDict As New Dictionary(Of SByte, Instrument)
		' File-offset range of collection 0, with both ends inclusive. It is set only in the first
		' iteration and compared against in every later one. For example, a low offset of 1000 and
		' a ROM length of 200 give a high offset of 1199.
		Dim firstCollectionLowAddress As UInteger = 0
		Dim firstCollectionHighAddress As UInteger = 0

		' Collections are read in index order. Order matters because collection 0 fills the shared
		' dictionaries and range that later iterations read.
		For collectionCounter = 0 To SM.Globals.NumMusicPointers - 1
			'is first
			Dim isFirst = (collectionCounter = 0)
			' Only the items of collection 0 are marked read-only; every item created below copies
			' this flag.
			Dim makeReadOnly = isFirst

			'convert collection from NSPC to project
			Dim nspcCollection = Formats.Converter.ToNspcCollectionByIndex(rom, collectionCounter, True, True)
			' Each new item gets Project set to this project and ParentItem set to its owner in
			' the tree, and is marked Unmodified.
			Dim newCollection As New Collection
			newCollection.IsReadOnly = makeReadOnly
			newCollection.Project = Me
			newCollection.ParentItem = Me
			newCollection.Creation = ProjectItemCreationTypes.Unmodified

			'origs
			newCollection.OriginalRomAddress = CInt((nspcCollection.RomAddress))
			newCollection.OriginalRomLength = CInt(nspcCollection.RomLength)
			newCollection.OriginalSpcAddress = nspcCollection.SpcAddress
			newCollection.OriginalSpcLength = nspcCollection.SpcLength

			'get hi and lo addresses for first collection
			If isFirst Then
				' Converts the LoROM address to a file offset so it can be compared with the
				' sample and instrument offsets converted the same way below.
				firstCollectionLowAddress = SnesRom.LoROMToOffset(nspcCollection.RomAddress)
				' Length minus one makes the high end inclusive, matching the <= comparisons
				' below.
				firstCollectionHighAddress = firstCollectionLowAddress + nspcCollection.RomLength - 1
			End If

			'name
			newCollection.Name = SM.Names.Names.GetKnownCollectionName(nspcCollection.RomAddress, collectionCounter + 1, False)
			newCollection.OriginalName = newCollection.Name
			newCollection.CollectionIndex = CShort(collectionCounter)

			'SOUND FILES
			Dim collSampleDict As New Dictionary(Of SByte, SoundFile)
			' Maps each sample-data SPC address to the first sample index that used it. Later
			' samples that share the same data are skipped, so only one SoundFile is created per
			' data block.
			Dim seenSampleDataSpcAddresses As New Dictionary(Of UShort, SByte)
			Dim sampleCounter As Integer = 1
			For t2 = 0 To nspcCollection.Samples.Length - 1
				Dim nspcSample = nspcCollection.Samples(t2)
				' Empty slots in the sample array are skipped without creating anything.
				If nspcSample Is Nothing Then Continue For

				'is this a common sound file?
				Dim isCommon As Boolean
				' Indices below 24 count as common. Only collection 0 imports them, and the next
				' line drops them in every other collection.
				If nspcSample.Index < 24 Then isCommon = True Else isCommon = False
				If Not isFirst AndAlso isCommon Then Continue For
				' The array position t2 is used as the dictionary key below, so it must agree with
				' the sample's own index.
				If nspcSample.Index <> t2 Then Throw New Exception("Expected different index")

				'get unterlying sample data
				Dim nspcSampleData = nspcCollection.SampleDict(nspcSample.SampleDataSpcAddress)

				'ensure that the sound file is not in the rom range of the first collection
				'by comparing
				If Not isFirst AndAlso Not isCommon Then
					' Both the sample header address and its data address are converted. If either
					' one falls within collection 0's range, the sample is treated as already
					' imported and skipped. For example, with a range of 1000–1199, a header at
					' 1100 is skipped even if its data lies elsewhere.
					Dim smSampleRomOffsetLo As UInteger = SnesRom.LoROMToOffset(nspcSample.RomAddress)
					Dim smSampleDataRomOffsetHi As UInteger = SnesRom.LoROMToOffset(nspcSampleData.RomAddress)

					If (smSampleRomOffsetLo >= firstCollectionLowAddress AndAlso smSampleRomOffsetLo <= firstCollectionHighAddress) OrElse
					 (smSampleDataRomOffsetHi >= firstCollectionLowAddress AndAlso smSampleDataRomOffsetHi <= firstCollectionHighAddress) Then
						'this is already the SM common sound file
						Continue For
					End If
				End If

				'check if the decoded sample data already is in the collection
				If seenSampleDataSpcAddresses.ContainsKey(nspcSampleData.SpcAddress) Then Continue For
				' This records the data address before any SoundFile exists. A duplicate data
				' address never reaches this Add, because of the ContainsKey check just above.
				seenSampleDataSpcAddresses.Add(nspcSampleData.SpcAddress, CSByte(t2))

				'handle the first soundfile collection differently
				If isFirst AndAlso isCommon Then
					' Only common samples of collection 0 are registered globally; later
					' collections look them up through this map in the instrument loop.
					smFirstRemappedSampleDict.Add(nspcSampleData.SpcAddress, CSByte(t2))
				End If

				'new
				Dim newSoundFile As New SoundFile
				' Sound files follow the same read-only, ownership and Unmodified setup as the
				' collection.
				newSoundFile.IsReadOnly = makeReadOnly
				newSoundFile.NspcIndex = nspcSample.Index
				newSoundFile.Project = Me
				newSoundFile.ParentItem = newCollection
				newSoundFile.Creation = ProjectItemCreationTypes.Unmodified

				'paths
				newSoundFile.RomPath = BaseRomPath

				'yes, store a lot of history, because a lot will change during this decoders existence
				newSoundFile.OriginalRomAddress = CInt(nspcSample.RomAddress)
				' Both the sample header location and the location of its underlying data block
				' are kept.
				newSoundFile.OriginalRomLength = CInt(nspcSample.RomLength)
				newSoundFile.OriginalSpcAddress = nspcSample.SpcAddress
				newSoundFile.OriginalSpcLength = nspcSample.SpcLength
				newSoundFile.OriginalDataRomOffset = CInt(nspcSampleData.RomOffset)
				newSoundFile.OriginalDataRomLength = CInt(nspcSampleData.RomLength)
				newSoundFile.OriginalDataSpcAddress = nspcSampleData.SpcAddress
				newSoundFile.OriginalDataSpcLength = nspcSampleData.SpcLength

				'name
				newSoundFile.Name = SM.Names.Names.GetKnownSampleName(nspcSample.RomAddress, sampleCounter, True)
				newSoundFile.OriginalName = newSoundFile.Name

				'loop
				If nspcSampleData.IsLooped Then newSoundFile.LoopPoint(False) = nspcSample.LoopSample Else newSoundFile.LoopPoint(False) = -1

				'file type
				newSoundFile.FileType = SoundFile.SoundFileTypes.RomBrr

				' Keyed by array position. CSByte throws an OverflowException for a position above
				' 127.
				collSampleDict.Add(CSByte(t2), newSoundFile)
				If isFirst AndAlso isCommon Then
					' Collection 0's common sound files are also stored globally, under the same
					' key used in smFirstRemappedSampleDict.
					smFirstSampleDict.Add(CSByte(t2), newSoundFile)
				End If

				'is inited
				newSoundFile.IsInited = True

				'add child
				newCollection.ChildDict.Add(newSoundFile.Name, newSoundFile)
			Next

			'INSTRUMENTS
			Dim collInstrumentDict As New Dictionary(Of SByte, Instrument)
			Dim instrumentCounter As Integer = 1
			' Instruments use the same index-below-24 and skip rules as samples. Here, though,
			' only the instrument header address is compared with collection 0's range.
			For t2 = 0 To nspcCollection.Instruments.Length - 1
				Dim nspcInstrument = nspcCollection.Instruments(t2)
				If nspcInstrument Is Nothing Then Continue For

				'is this a common instrument?
				Dim isCommon As Boolean
				If nspcInstrument.Index < 24 Then isCommon = True Else isCommon = False
				If Not isFirst AndAlso isCommon Then Continue For
				If nspcInstrument Is Nothing Then Continue For
				' The linked NSPC sample may be Nothing; that case ends up in the "SoundFile not
				' found" branch below.
				Dim nspcSample = nspcInstrument.Sample
				' As with samples, t2 is used as the key, so it must match the instrument's index.
				If nspcInstrument.Index <> t2 Then Throw New Exception("Expected different index")

				'ensure that the instrument is not in the rom range of the first collection
				'by comparing
				If Not isFirst AndAlso Not isCommon Then
					' Only the header offset is checked. An instrument outside the range is
					' imported even if its sample lies inside it.
					Dim smInstrumentRomOffsetLo As UInteger = SnesRom.LoROMToOffset(nspcInstrument.RomAddress)
					If (smInstrumentRomOffsetLo >= firstCollectionLowAddress AndAlso smInstrumentRomOffsetLo <= firstCollectionHighAddress) Then
						'this is already the SM common instrument
						Continue For
					End If
				End If

				'new
				Dim newInstrument As New Instrument
				newInstrument.IsReadOnly = makeReadOnly
				newInstrument.NspcIndex = nspcInstrument.Index
				' Whether the instrument should be preserved depends on both the collection index
				' and the instrument index.
				newInstrument.ShouldPreserve = NSPC.Music.Preservations.IsInstrumentPreserved(collectionCounter, newInstrument.NspcIndex)
				newInstrument.Project = Me
				newInstrument.ParentItem = newCollection
				newInstrument.Creation = ProjectItemCreationTypes.Unmodified

				'origs
				newInstrument.OriginalRomAddress = CInt(nspcInstrument.RomAddress)
				newInstrument.OriginalRomLength = CInt(nspcInstrument.RomLength)
				newInstrument.OriginalSpcAddress = nspcInstrument.SpcAddress
				newInstrument.OriginalSpcLength = nspcInstrument.SpcLength

				'name
				newInstrument.Name = SM.Names.Names.GetKnownInstrumentName(nspcInstrument.RomAddress, instrumentCounter, True)
				newInstrument.OriginalName = newInstrument.Name

				'instr id
				AssignIdToInstrument(newInstrument)

				'add to both dictionaries
				collInstrumentDict.Add(CSByte(t2), newInstrument)
				' The instrument is put into both dictionaries before its sound file is resolved.
				' So an instrument dropped at the Continue For below stays reachable by
				' SetInstrument and Percussion events, even though it never becomes a child of the
				' collection.
				If isFirst AndAlso isCommon Then
					smFirstInstrumentDict.Add(CSByte(t2), newInstrument)
				End If

				'get corresponding sound file
				'there is no instrument without a sample
				Dim assoc As SoundFile = Nothing
				' First looks for a sound file in this collection, then for a common one from
				' collection 0. For example, if collection 0 stored data at SPC address X under
				' sample index 5, then an instrument in collection 3 whose sample uses X gets
				' smFirstSampleDict(5).
				If nspcSample IsNot Nothing AndAlso
				  seenSampleDataSpcAddresses.ContainsKey(nspcSample.SampleDataSpcAddress) AndAlso
				  collSampleDict.ContainsKey(seenSampleDataSpcAddresses(nspcSample.SampleDataSpcAddress)) Then
					assoc = collSampleDict(seenSampleDataSpcAddresses(nspcSample.SampleDataSpcAddress))

				ElseIf nspcSample IsNot Nothing AndAlso
				  smFirstRemappedSampleDict.ContainsKey(nspcSample.SampleDataSpcAddress) AndAlso
				  smFirstSampleDict.ContainsKey(smFirstRemappedSampleDict(nspcSample.SampleDataSpcAddress)) Then
					assoc = smFirstSampleDict(smFirstRemappedSampleDict(nspcSample.SampleDataSpcAddress))
				Else
					' Logs the miss in the Import trace category and goes on with the next
					' instrument.
					Globals.DOCL("SoundFile not found", TraceCategories.Import)
					Continue For 'do not add instrument to project if no associated sound file is available
				End If

				'set soundfile
				newInstrument.SoundFile = assoc

				'gain
				Select Case nspcInstrument.GainMode
					' A gain mode not listed here leaves GainMode at its default value.
					Case NSPC.Music.Instrument.GainModes.Direct
						newInstrument.GainMode = Instrument.GainModes.Direct
					Case NSPC.Music.Instrument.GainModes.LinearIncrease
						newInstrument.GainMode = Instrument.GainModes.LinearIncrease
					Case NSPC.Music.Instrument.GainModes.BentIncrease
						newInstrument.GainMode = Instrument.GainModes.BentIncrease
					Case NSPC.Music.Instrument.GainModes.LinearDecrease
						newInstrument.GainMode = Instrument.GainModes.LinearDecrease
					Case NSPC.Music.Instrument.GainModes.ExponentialDecrease
						newInstrument.GainMode = Instrument.GainModes.ExponentialDecrease
				End Select
				' The gain level is copied whatever the mode.
				newInstrument.GainLevel = nspcInstrument.GainParameter

				'adsr
				If nspcInstrument.UseADSR Then
					' UseADSR only chooses the Mode. All four ADSR values below are copied in both
					' cases.
					newInstrument.Mode = Instrument.Modes.ADSR
				Else
					newInstrument.Mode = Instrument.Modes.Gain
				End If
				newInstrument.AdsrAttack = nspcInstrument.RawAttackRate
				newInstrument.AdsrDecay = nspcInstrument.RawDecayRate
				newInstrument.AdsrSustain = nspcInstrument.RawSustainLevel
				newInstrument.AdsrRelease = nspcInstrument.RawReleaseRate

				'tuning
				newInstrument.PitchMultMajor = Globals.GetHiByte(nspcInstrument.PitchMultiplierRaw)
				newInstrument.PitchMultMinor = Globals.GetLoByte(nspcInstrument.PitchMultiplierRaw)

				'add child
				newCollection.ChildDict.Add(newInstrument.Name, newInstrument)
			Next

			'SONGS
			For t2 = 0 To nspcCollection.Songs.Length - 1
				' Song entries are not checked for Nothing, unlike samples and instruments. A null
				' entry would fail at the next property access.
				Dim nspcSong = nspcCollection.Songs(t2)

				'new
				Dim newSong As New Song
				newSong.IsReadOnly = makeReadOnly
				newSong.Project = Me
				newSong.ParentItem = newCollection
				newSong.Creation = ProjectItemCreationTypes.Unmodified

				'origs
				newSong.OriginalRomAddress = CInt(nspcSong.RomAddress)
				newSong.OriginalRomLength = CInt(nspcSong.RomLength)
				newSong.OriginalSpcAddress = nspcSong.SpcAddress
				newSong.OriginalSpcLength = nspcSong.SpcLength

				'name
				newSong.Name = SM.Names.Names.GetKnownSongName(nspcSong.RomAddress, t2 + 1, False)
				newSong.OriginalName = newSong.Name

				'sequence
				newSong.SequenceOriginalRomAddress = nspcSong.SequenceRomAddress
				newSong.SequenceLength = nspcSong.SequenceLength

				'SHEETS
				Dim sheetCounter As Integer = 1
				' Sheets are keyed by SPC address, and the dictionary exists once per song. A
				' sheet that the sequence plays several times is built once and shared by every
				' sequence entry that plays it.
				Dim collSheetDict As New Dictionary(Of UShort, Sheet)
				' Sheets are found by walking the sequence. Entries without a sheet, such as loop
				' markers, are skipped.
				For t3 = 0 To nspcSong.Sequence.Length - 1
					Dim seq = nspcSong.Sequence(t3)
					Dim nspcSheet = seq.Sheet
					If nspcSheet Is Nothing Then Continue For

					'? already inited
					If collSheetDict.ContainsKey(nspcSheet.SpcAddress) Then Continue For

					' Each sheet is owned by its song and recorded with its original ROM and SPC
					' location.
					Dim newSheet As New Sheet
					newSheet.IsReadOnly = makeReadOnly
					newSheet.Project = Me
					newSheet.ParentItem = newSong
					newSheet.Creation = ProjectItemCreationTypes.Unmodified

					'origs
					newSheet.OriginalRomAddress = CInt(nspcSheet.RomAddress)
					newSheet.OriginalRomLength = CInt(nspcSheet.RomLength)
					newSheet.OriginalSpcAddress = nspcSheet.SpcAddress
					newSheet.OriginalSpcLength = nspcSheet.SpcLength

					' Named like the other items; the name is the key under the song.
					newSheet.Name = SM.Names.Names.GetKnownSheetName(nspcSheet.RomAddress, sheetCounter, True)
					newSheet.OriginalName = newSheet.Name
					' The sheet length comes from the NSPC sheet's total length.
					newSheet.Length(False) = CUInt(nspcSheet.TotalLength)

					'channels
					For t4 = 0 To 7
						Dim routAddr = nspcSheet.Tracks(t4)
						' A track address of 65535 or 0 gives no pattern for that channel.
						If routAddr = 65535 OrElse routAddr = 0 Then Continue For

						'expand nspc routine
						Dim nspcRoutine As NSPC.Music.Routine = nspcCollection.ExpandRoutine(routAddr)
						Dim newPattern As New Pattern
						newPattern.IsReadOnly = makeReadOnly
						' The 1-based channel name is also the pattern's key in the sheet's
						' ChildDict, so each channel appears at most once per sheet.
						newPattern.Name = "Channel " & (t4 + 1).ToString
						newPattern.OriginalName = newPattern.Name
						newPattern.Project = Me
						newPattern.ParentItem = newSheet
						newPattern.Creation = ProjectItemCreationTypes.Unmodified

						' The routine must belong to the channel slot it was read from.
						If t4 <> nspcRoutine.Channel Then Throw New Exception("Unexpected channel")
						newPattern.Channel = CSByte(t4)

						newPattern.OriginalRomAddress = CInt(nspcRoutine.RomAddress)
						newPattern.OriginalRomLength = CInt(nspcRoutine.RomLength)
						newPattern.OriginalSpcAddress = nspcRoutine.SpcAddress
						newPattern.OriginalSpcLength = nspcRoutine.SpcLength

						'nspc declarations
						Dim nspcCurrentNote As Note = Nothing
						Dim nspcCurrentTremolo As [Event] = Nothing
						Dim nspcCurrentVibrato As [Event] = Nothing
						Dim nspcCurrentSlide As [Event] = Nothing
						Dim nspcCurrentPercussionBase As SByte = 0
						Dim nspcLastNoteTick As Integer = 0
						' nspcNextTick is the tick at which the next instruction takes effect.
						' nspcLastNoteTick is the start tick of the most recent Note, Rest, Tie or
						' Percussion.
						Dim nspcNextTick As Integer = 0
						' Until the first NoteLength instruction, notes last 1 tick and use ring
						' index 7 and volume index 15.
						Dim nspcNoteLength As Integer = 1
						Dim nspcRingLength As Byte = 7
						Dim nspcVolume As Byte = 15

						'each NSPC instruction
						Dim hashInstruments As New Dictionary(Of Integer, [Event])
						' Maps a tick to the SetInstrument event already made at that tick.
						' Several SetInstrument instructions at one tick then share a single
						' event, and the last one sets its instrument.
						For t = 0 To nspcRoutine.Instructions.Length - 1
							Dim nspcInstruction = nspcRoutine.Instructions(t)

							'stop a previous note?
							If nspcCurrentNote IsNot Nothing Then
								' An open note ends at the next Note, Rest, Percussion or Stop. A Tie does not
								' end it, so ties lengthen the note. For example, a note at tick 0
								' with length 24 followed by one tie, then a note at tick 48, gets
								' length 48.
								If {NSPC.Instructions.Commands.Note, NSPC.Instructions.Commands.Rest, NSPC.Instructions.Commands.Percussion, NSPC.Instructions.Commands.Stop}.Contains(nspcInstruction.Command) Then
									nspcCurrentNote.Length = nspcNextTick - nspcCurrentNote.Tick
									nspcCurrentNote = Nothing
								End If
							End If

							'stop a previous tremolo?
							If nspcCurrentTremolo IsNot Nothing Then
								' A tremolo ends at TremoloOff, at a new TremoloOn, or at Stop.
								' For example, TremoloOn at tick 10 followed by TremoloOff at tick
								' 58 gives a length of 48.
								If {NSPC.Instructions.Commands.TremoloOff, NSPC.Instructions.Commands.TremoloOn, NSPC.Instructions.Commands.Stop}.Contains(nspcInstruction.Command) Then
									nspcCurrentTremolo.Length = nspcNextTick - nspcCurrentTremolo.Tick
									nspcCurrentTremolo = Nothing
								End If
							End If

							'stop a previous vibrato?
							If nspcCurrentVibrato IsNot Nothing Then
								' A vibrato closes by the same rule as a tremolo, using its own
								' commands.
								If {NSPC.Instructions.Commands.VibratoOff, NSPC.Instructions.Commands.VibratoOn, NSPC.Instructions.Commands.Stop}.Contains(nspcInstruction.Command) Then
									nspcCurrentVibrato.Length = nspcNextTick - nspcCurrentVibrato.Tick
									nspcCurrentVibrato = Nothing
								End If
							End If

							'stop a previous pitch slide?
							If nspcCurrentSlide IsNot Nothing Then
								' An open slide ends at SlideEnd, SlideIn, SlideOut or Stop. Its
								' Length, first set to Delay plus Time, is then overwritten with
								' the elapsed ticks.
								If {NSPC.Instructions.Commands.SlideEnd, NSPC.Instructions.Commands.SlideIn, NSPC.Instructions.Commands.SlideOut, NSPC.Instructions.Commands.Stop}.Contains(nspcInstruction.Command) Then
									nspcCurrentSlide.Length = nspcNextTick - nspcCurrentSlide.Tick
									nspcCurrentSlide = Nothing
								End If
							End If

							Select Case nspcInstruction.Command
								Case NSPC.Instructions.Commands.Stop
									' The open items were already closed above for Stop. The code
									' after the loop finds nothing left open.
									Exit For

								Case NSPC.Instructions.Commands.NoteLength
									Dim cmd = DirectCast(nspcInstruction, NSPC.Instructions.NoteLength)
									nspcNoteLength = cmd.Ticks
									' The ring and volume indices change only when the instruction
									' carries them. Otherwise the previous values stay.
									If cmd.RingLengthIndex IsNot Nothing Then
										nspcRingLength = CByte(cmd.RingLengthIndex)
									End If
									If cmd.VolumeMultIndex IsNot Nothing Then
										nspcVolume = CByte(cmd.VolumeMultIndex)
									End If

								Case NSPC.Instructions.Commands.Note
									' A note starts at the current tick and takes the current
									' volume and ring indices. Its length is set only when it is
									' closed.
									Dim newNote As New Note(newPattern)
									newNote.Tick = nspcNextTick
									newNote.NoteValue = DirectCast(nspcInstruction, NSPC.Instructions.Note).NoteValue
									newNote.VolMultIndex = nspcVolume
									newNote.RingLengthIndex = nspcRingLength
									newPattern.Notes.Add(newNote)
									nspcCurrentNote = newNote

								' Ties and rests add no item, but they still advance the tick
								' below. A tie also keeps the open note going.
								Case NSPC.Instructions.Commands.Tie
								'do nothing

								Case NSPC.Instructions.Commands.Rest
								'do nothing

								Case NSPC.Instructions.Commands.Percussion
									' Percussion resolves its instrument as base plus index in
									' this collection only. For example, a base of 10 and an index
									' of 3 look up instrument 13, and a missing key throws a
									' KeyNotFoundException.
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.Percussion
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.Percussion)
									evt.Param1 = c.Index
									evt.InstRef = collInstrumentDict(CSByte(nspcCurrentPercussionBase + c.Index))
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.SetInstrument
									Dim alreadyExists As Boolean
									Dim evt As [Event]
									If hashInstruments.ContainsKey(nspcNextTick) Then
										alreadyExists = True
										evt = hashInstruments(nspcNextTick)
									Else
										alreadyExists = False
										evt = New [Event](newPattern)
										hashInstruments.Add(nspcNextTick, evt)
									End If
									evt.EventType = EventTypes.SetInstrument
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SetInstrument)
									' Indices below 24 come from collection 0's common
									' instruments. Others must exist in this collection, or the
									' lookup throws.
									If c.Index < 24 Then
										If smFirstInstrumentDict.ContainsKey(CSByte(c.Index)) Then
											evt.InstRef = smFirstInstrumentDict(CSByte(c.Index))
										Else
											Throw New Exception("missing from common instrument dictionary")
										End If
									Else
										evt.InstRef = collInstrumentDict(CSByte(c.Index))
									End If
									evt.InstrumentId = evt.InstRef.InstrumentId
									' An InstrumentId of -1 means the instrument was given no id,
									' and the import stops here.
									If evt.InstrumentId = -1 Then Throw New Exception("Instrument Id not set")
									' A reused event is already in the pattern, so it is not added
									' a second time.
									If Not alreadyExists Then
										newPattern.Events.Add(evt)
									Else
										'do not add it again
									End If

								' The events below each start at the current tick and copy the
								' instruction's parameters into Param1 to Param3. Some also set a
								' Length.
								Case NSPC.Instructions.Commands.ChannelPan
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.ChannelPan
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.ChannelPan)
									evt.Param1 = c.PanValue
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.ChannelPanSlide
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.ChannelSlidePan
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.ChannelPanSlide)
									evt.Param1 = c.Time
									evt.Param2 = c.PanValue
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.VibratoOn
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.Vibrato
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.VibratoOn)
									evt.Param1 = c.Delay
									evt.Param2 = c.Rate
									evt.Param3 = c.Depth
									' This vibrato stays open, and its length is fixed when a
									' later instruction closes it.
									nspcCurrentVibrato = evt
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.VibratoOff
								'do nothing

								Case NSPC.Instructions.Commands.SongVolume
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.SongVolume
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SongVolume)
									evt.Param1 = c.Volume
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.SongVolumeSlide
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.SongSlideVolume
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SongVolumeSlide)
									evt.Param1 = c.Time
									evt.Param2 = c.Volume
									' A song volume slide gets a fixed Length equal to its Time.
									evt.Length = c.Time
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.SongTempo
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.Tempo
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SongTempo)
									evt.Param1 = c.Tempo
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.SongTempoSlide
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.SongSlideTempo
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SongTempoSlide)
									evt.Param1 = c.Time
									evt.Param2 = c.Tempo
									' A song tempo slide also gets a fixed Length equal to its
									' Time.
									evt.Length = c.Time
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.SongTranspose
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.SongTranspose
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SongTranspose)
									evt.Param1 = c.Steps
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.ChannelTranspose
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.ChannelTranspose
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.ChannelTranspose)
									evt.Param1 = c.Steps
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.TremoloOn
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.Tremolo
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.TremoloOn)
									evt.Param1 = c.Delay
									evt.Param2 = c.Rate
									evt.Param3 = c.Depth
									' This tremolo stays open until a later instruction closes it.
									nspcCurrentTremolo = evt
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.TremoloOff
								'do nothing

								Case NSPC.Instructions.Commands.ChannelVolume
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.ChannelVolume
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.ChannelVolume)
									evt.Param1 = c.Volume
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.ChannelVolumeSlide
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.ChannelSlideVolume
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.ChannelVolumeSlide)
									evt.Param1 = c.Time
									evt.Param2 = c.Volume
									' This event sets only Param1 and Param2; no Length is given.
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.ExecSubroutine,
								  NSPC.Instructions.Commands.Nop,
								  NSPC.Instructions.Commands.FastForwardOn,
								  NSPC.Instructions.Commands.FastForwardOff,
								  NSPC.Instructions.Commands.Invalid
									' Any of these commands in an expanded routine aborts the
									' whole import.
									Throw New Exception("Invalid NSPC instruction")

								Case NSPC.Instructions.Commands.VibratoSlide
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.SlideVibrato
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.VibratoSlide)
									evt.Param1 = c.Time
									' A vibrato slide gets a fixed Length equal to its Time.
									evt.Length = c.Time
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.SlideOut
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.SlideOut
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SlideOut)
									evt.Param1 = c.Delay
									evt.Param2 = c.Time
									evt.Param3 = c.Steps
									' The starting Length is Delay plus Time; for example, a delay
									' of 4 and a time of 12 give 16. It is replaced by the elapsed
									' ticks when the slide is closed.
									evt.Length = c.Delay + c.Time
									nspcCurrentSlide = evt
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.SlideIn
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.SlideIn
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SlideIn)
									evt.Param1 = c.Delay
									evt.Param2 = c.Time
									evt.Param3 = c.Steps
									evt.Length = c.Delay + c.Time
									' The slide-in is kept open in the same way as the slide-out.
									nspcCurrentSlide = evt
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.SlideEnd
									' SlideEnd gets its own zero-parameter event. The open slide
									' it ends was already closed above.
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.EndSlide
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SlideEnd)
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.ChannelFineTune
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.FineTune
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.ChannelFineTune)
									evt.Param1 = c.PitchOffset
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.SetEchoSources
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.EchoSources
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SetEchoSources)
									evt.Param1 = c.Channels
									evt.Param2 = c.LeftVol
									evt.Param3 = c.RightVol
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.EchoOff
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.EchoOff
									evt.Tick = nspcNextTick
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.SetEchoParams
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.EchoParams
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SetEchoParams)
									evt.Param1 = c.Delay
									evt.Param2 = c.Feedback
									evt.Param3 = c.FIR
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.EchoVolumeSlide
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.SlideEchoVolume
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.EchoVolumeSlide)
									evt.Param1 = c.Time
									evt.Param2 = c.LeftVol
									evt.Param3 = c.RightVol
									' The echo volume slide gets a fixed Length equal to its Time.
									evt.Length = c.Time

									' Writes this message to the Import trace category before
									' adding the event.
									Globals.DOCL("SlideEchoVolume not fully set", TraceCategories.Import)
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.PitchSlide
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.SlidePitch
									' Unlike the other events, this one is placed at the tick
									' where the last Note, Rest, Tie or Percussion started, not at the next
									' tick.
									evt.Tick = nspcLastNoteTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.PitchSlide)
									evt.Param1 = c.Delay
									evt.Param2 = c.Time
									evt.Param3 = c.NoteValue
									evt.Length = c.Delay + c.Time
									' The pitch slide's Length is Delay plus Time. It is never
									' added to the open-slide tracking.
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.SetPercussionBase
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.PercussionBase
									evt.Tick = nspcNextTick
									Dim c = DirectCast(nspcInstruction, NSPC.Instructions.SetPercussionBase)
									' Later Percussion instructions add this base to their index.
									nspcCurrentPercussionBase = CSByte(c.Index)
									evt.Param1 = c.Index
									' The event links to an instrument only when the base index
									' exists in this collection. A missing one is not an error
									' here.
									If collInstrumentDict.ContainsKey(CSByte(c.Index)) Then
										evt.InstRef = collInstrumentDict(CSByte(c.Index))
									End If
									newPattern.Events.Add(evt)

								Case NSPC.Instructions.Commands.ChannelMute
									Dim evt As New [Event](newPattern)
									evt.EventType = EventTypes.ChannelMute
									evt.Tick = nspcNextTick
									newPattern.Events.Add(evt)

								Case Else
									' Commands this converter does not recognise abort the import.
									Throw New Exception("Unknown NSPC instruction")
							End Select

							'next tick
							If {NSPC.Instructions.Commands.Note, NSPC.Instructions.Commands.Rest, NSPC.Instructions.Commands.Tie, NSPC.Instructions.Commands.Percussion}.Contains(nspcInstruction.Command) Then
								' Only Note, Rest, Tie and Percussion use up time. For example,
								' NoteLength 24, then Note, Tie, Note gives starts at 0, 24 and
								' 48, and nspcNextTick ends at 72.
								nspcLastNoteTick = nspcNextTick
								nspcNextTick += nspcNoteLength
							End If
						Next

						'finish nspc declarations
						If nspcCurrentNote IsNot Nothing Then
							' When the routine ends without closing them, items still open run to
							' the final tick.
							nspcCurrentNote.Length = nspcNextTick - nspcCurrentNote.Tick
							nspcCurrentNote = Nothing
						End If
						If nspcCurrentTremolo IsNot Nothing Then
							nspcCurrentTremolo.Length = nspcNextTick - nspcCurrentTremolo.Tick
							nspcCurrentTremolo = Nothing
						End If
						If nspcCurrentVibrato IsNot Nothing Then
							nspcCurrentVibrato.Length = nspcNextTick - nspcCurrentVibrato.Tick
							nspcCurrentVibrato = Nothing
						End If
						If nspcCurrentSlide IsNot Nothing Then
							nspcCurrentSlide.Length = nspcNextTick - nspcCurrentSlide.Tick
							nspcCurrentSlide = Nothing
						End If

						' Adds the finished pattern to its sheet.
						newSheet.ChildDict.Add(newPattern.Name, newPattern)
					Next

					' The measure size is detected only after all channel patterns have been
					' added.
					newSheet.TicksPerMeasure = newSheet.DetectTicksPerMeasure
					' Registering by SPC address lets the duplicate check above, and the sequence
					' lookup below, find this sheet.
					collSheetDict.Add(nspcSheet.SpcAddress, newSheet)
					' The sheet name is the key here, so two different sheets with the same name
					' in one song make the Add throw.
					newSong.ChildDict.Add(newSheet.Name, newSheet)
				Next

				'SEQUENCE
				Dim seqList As New List(Of SequenceItem)
				' Loop entries and entries without a sheet add nothing to the list. Positions in
				' seqList can therefore be lower than in nspcSong.Sequence.
				For t4 = 0 To nspcSong.Sequence.Length - 1
					Dim nspcSeqItem As NSPC.Music.SequenceItem = nspcSong.Sequence(t4)
					Dim nspcSheet = nspcSeqItem.Sheet

					Dim seqItem As SequenceItem = Nothing

					Select Case nspcSeqItem.Type
						Case NSPC.Music.SequenceItem.SequenceItemTypes.PlaySheet
							If nspcSheet Is Nothing Then Continue For
							' Every sheet that is played was registered in the sheet pass above,
							' so this lookup relies on that pass.
							seqItem = New SequenceItem(collSheetDict(nspcSheet.SpcAddress))

						Case NSPC.Music.SequenceItem.SequenceItemTypes.PlaySheetN
							If nspcSheet Is Nothing Then Continue For
							' PlaySheetN also carries the number of times the sheet is played.
							seqItem = New SequenceItem(collSheetDict(nspcSheet.SpcAddress), nspcSeqItem.PlayTimes)

						Case NSPC.Music.SequenceItem.SequenceItemTypes.[Loop]
							' A Loop entry only records the loop index on the song.
							newSong.SequenceLoopIndex = CShort(nspcSeqItem.LoopIndex)
							Continue For

						Case Else
							' Other entry types are added as Nothing, which keeps a slot for them
							' in the list.
							seqItem = Nothing
					End Select

					seqList.Add(seqItem)
				Next
				' The song's sequence is replaced by the new list as a whole.
				newSong.Sequence = seqList

				'add child
				newCollection.ChildDict.Add(newSong.Name, newSong)
			Next

			'add child
			ChildDict.Add(newCollection.Name, newCollection)
		Next

		'add collections list
		Collections = GetChildrenOfType(Of Collection)()

		Finally
		'close
		rom.Close()
		End Try

		'delete unused items if configured
		If Globals.GlobalConfig.ImportDeleteUnused Then DeleteAllUnusedItems()

		' Reached only when the import and the optional cleanup of unused items finish without an
		' exception.
		Globals.TraceMethodEnd()
	End Sub

End Class
End Namespace
