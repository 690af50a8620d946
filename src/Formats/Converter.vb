' Reads music data out of an SmRom, where each collection is a list of records made of a 16-bit
' length, a 16-bit SPC address and a payload. It lays those payloads into an ARAM image, wraps the
' image in an NspcState and parses the state into a Music.Collection of instruments, samples,
' songs, sheets and routines. It can also write NspcData into an SPC file built from a template.
' The public members forward to private converters. The main chain is SmRom to NspcState
' (SmRomToNspcState or SmRomToAramByAddress), then NspcStateToNspcCollection. Methods that read
' the ROM stream save and restore its position with Globals.PushPosition and PopPosition, so the
' caller's position survives.
Imports SMME.NSPC

Namespace Formats
Public Module Converter

    ''' <summary>
    ''' Address is a LoROM address. The callee converts it to a file offset and flags the result as
    ''' common when it equals the 24-bit pointer read by GetCommonEngineAddress.
    ''' </summary>
    <System.Obsolete()>
    Public Function ToNspcDataByAddress(obj As SMME.SM.SmRom, Address As UInt32) As NspcData
        Return SmRomToNspcDataByAddress(obj, Address)
    End Function
    ''' <summary>
    ''' Resolves Index to a LoROM address through SM.Globals.GetMusicAddress, then reads that block
    ''' list. Index is not range-checked here.
    ''' </summary>
    Public Function ToNspcDataByIndex(obj As SMME.SM.SmRom, Index As Integer) As NspcData
        Return SmRomToNspcDataByIndex(obj, Index)
    End Function

    ''' <summary>
    ''' Reads the state with common data merged in (IncludeCommon True), then parses it with
    ''' IncludeUnused False.
    ''' </summary>
    <System.Obsolete()>
    Public Function ToNspcCollectionByAddress(obj As SMME.SM.SmRom, Address As UInt32) As SMME.NSPC.Music.Collection
        Return SmRomToNspcCollectionByAddress(obj, Address)
    End Function
    ''' <summary>
    ''' Defaults to IncludeUnused False and IncludeCommon True.
    ''' </summary>
    Public Function ToNspcCollectionByIndex(obj As SMME.SM.SmRom, Index As Integer) As SMME.NSPC.Music.Collection
        Return SmRomToNspcCollectionByIndex(obj, Index)
    End Function
    Public Function ToNspcCollectionByIndex(obj As SMME.SM.SmRom, Index As Integer, IncludeUnused As Boolean) As SMME.NSPC.Music.Collection
        Return SmRomToNspcCollectionByIndex(obj, Index, IncludeUnused)
    End Function
    ''' <summary>
    ''' IncludeCommon decides whether the common collection's blocks are laid into ARAM before this
    ''' collection's. IncludeUnused keeps instruments and samples that nothing marked as used.
    ''' </summary>
    Public Function ToNspcCollectionByIndex(obj As SMME.SM.SmRom, Index As Integer, IncludeUnused As Boolean, IncludeCommon As Boolean) As SMME.NSPC.Music.Collection
        Return SmRomToNspcCollectionByIndex(obj, Index, IncludeUnused, IncludeCommon)
    End Function

    ''' <summary>
    ''' Builds a fresh ARAM holding only obj's blocks and copies obj.IsCommon onto it.
    ''' </summary>
    <System.Obsolete()>
    Public Function ToAram(obj As NspcData) As ARAM
        Return NspcDataToAram(obj)
    End Function

    ''' <summary>
    ''' Throws when obj is common or CollectionIndex is 0. A CollectionIndex of -1 means no index is
    ''' passed to NspcState.Init.
    ''' </summary>
    Public Function ToNspcCollection(obj As NspcData, Optional CommonData As NspcData = Nothing, Optional CollectionIndex As Integer = -1) As SMME.NSPC.Music.Collection
        Return NspcDataToNspcCollection(obj, CommonData, CollectionIndex)
    End Function

    ''' <summary>
    ''' Copies every block of obj into RAM and appends each block's map entry to RAM.AddressTable.
    ''' Throws IndexOutOfRangeException when a block would run past the end of RAM.Data.
    ''' </summary>
    Public Sub WriteAram(obj As SMME.NSPC.NspcData, ByRef RAM As SMME.NSPC.ARAM)
        WriteNspcDataToAram(obj, RAM)
    End Sub

    ''' <summary>
    ''' Uses the built-in SpcTemplate resource and writes song index 0 into the image.
    ''' </summary>
    Public Sub ToSpcFile(obj As NspcData, Path As String)
        NspcDataToSpcFile(obj, Path)
    End Sub
    ''' <summary>
    ''' TemplateFile is a path here, and the whole file is read into memory as the template.
    ''' </summary>
    Public Sub ToSpcFile(obj As NspcData, Path As String, TemplateFile As String)
        NspcDataToSpcFile(obj, Path, System.IO.File.ReadAllBytes(TemplateFile))
    End Sub
    ''' <summary>
    ''' Uses the built-in SpcTemplate resource with the given song index.
    ''' </summary>
    Public Sub ToSpcFile(obj As NspcData, Path As String, SongIndex As Integer)
        NspcDataToSpcFile(obj, Path, SongIndex)
    End Sub
    Public Sub ToSpcFile(obj As NspcData, Path As String, TemplateFile As Byte(), SongIndex As Integer)
        NspcDataToSpcFile(obj, Path, TemplateFile, SongIndex)
    End Sub

    ''' <summary>
    ''' Returns the finished SPC image as bytes, built from the built-in template with song index 0.
    ''' </summary>
    Public Function ToSpcMemFile(obj As NspcData) As Byte()
        Return NspcDataToSpcMemFile(obj)
    End Function
    ''' <summary>
    ''' Reads the template from the path given, then builds the image in memory.
    ''' </summary>
    Public Function ToSpcMemFile(obj As NspcData, TemplateFile As String) As Byte()
        Return NspcDataToSpcMemFile(obj, System.IO.File.ReadAllBytes(TemplateFile))
    End Function
    Public Function ToSpcMemFile(obj As NspcData, SongIndex As Integer) As Byte()
        Return NspcDataToSpcMemFile(obj, SongIndex)
    End Function

    ''' <summary>
    ''' Parses with IncludeUnused False, so only instruments and samples marked as used are kept.
    ''' </summary>
    Public Function ToNspcCollection(obj As NspcState) As Music.Collection
        Return NspcStateToNspcCollection(obj)
    End Function
    Public Function ToNspcCollection(obj As NspcState, IncludeUnused As Boolean) As Music.Collection
        Return NspcStateToNspcCollection(obj, IncludeUnused)
    End Function

    ''' <summary>
    ''' The state gets ram.MakeCopy, not ram itself, and AllObjects is set True.
    ''' </summary>
    Public Function ToNspcState(obj As ARAM) As NspcState
        Return AramToNspcState(obj)
    End Function

    ''' <summary>
    ''' Reads common data and counts every present object as used (both flags True).
    ''' </summary>
    <System.Obsolete()>
    Public Function ToNspcState(ROM As SM.SmRom, MusicIndex As Integer) As NspcState
        Return SmRomToNspcState(ROM, MusicIndex, True, True)
    End Function
    Public Function ToNspcState(ROM As SM.SmRom, MusicIndex As Integer, ReadCommon As Boolean, AllObjects As Boolean) As NspcState
        Return SmRomToNspcState(ROM, MusicIndex, ReadCommon, AllObjects)
    End Function

    ''' <summary>
    ''' Returns the file's RamBytes as the ARAM.
    ''' </summary>
    Public Function ToAram(obj As SpcFile) As ARAM
        Return obj.RamBytes
    End Function
    ''' <summary>
    ''' Goes through the ARAM overload, so AllObjects ends up True.
    ''' </summary>
    Public Function ToNspcState(obj As SpcFile) As NspcState
        Return ToNspcState(obj.RamBytes)
    End Function
    ''' <summary>
    ''' Parses the file's RAM with IncludeUnused False. The state's AllObjects is True, so every
    ''' present instrument and sample still counts as used.
    ''' </summary>
    Public Function ToNspcCollection(obj As SpcFile) As Music.Collection
        Return ToNspcCollection(ToNspcState(obj.RamBytes))
    End Function

    ''' <summary>
    ''' Walks the record list at Address. Each record is a 16-bit length L, a 16-bit SPC address A
    ''' and L payload bytes. Only L=0 together with A=0x1500 ends the list. RomLength counts from
    ''' the list start through the 4 terminator bytes, e.g. one 0x10-byte block gives 4+0x10+4 =
    ''' 0x18. If the terminator is never met, ReadUInt16 eventually throws at the end of the stream.
    ''' </summary>
    Private Function SmRomToNspcDataByAddress(ByVal ROM As SMME.SM.SmRom, ByVal Address As UInt32) As NspcData
        Globals.TraceMethodStart("SmRomToNspcDataByAddress")

        Dim d As New NspcData
        Dim br As System.IO.BinaryReader = ROM.Reader
        Dim bs As System.IO.Stream = br.BaseStream

        ' Saved here and restored before returning, so the caller's stream position is unchanged.
        Globals.PushPosition(bs)

        Dim EngineAddr = GetCommonEngineAddress(ROM)
        ' The comparison is against the pointer stored at SM.Globals.MusicAddresses.
        d.IsCommon = (Address = EngineAddr)

        Dim off As UInt32 = SMME.Snes.SnesRom.LoROMToOffset(Address)
        bs.Position = off

        Do
            Dim L As UInt16 = br.ReadUInt16
            Dim A As UInt16 = br.ReadUInt16

            ' A zero length with any other address is stored as an empty block and reading goes
            ' on.
            If L = 0 And A = &H1500 Then
                d.RomAddress = Address
                ' The position is already past the terminator, so its 4 bytes are included in the
                ' length.
                d.RomLength = bs.Position - off
                Exit Do
            End If

            Dim b As New NspcBlock
            b.MapEntry.FromCommonData = d.IsCommon
            b.MapEntry.PayloadLength = L
            ' This is the file offset right after the 4-byte record header, where the payload
            ' begins.
            b.MapEntry.RomPayloadOffset = bs.Position
            b.MapEntry.SpcAddress = A

            Dim bt As Byte() = br.ReadBytes(L)
            b.Data = bt

            d.Blocks.Add(b)
        Loop

        Globals.PopPosition(bs)
        Globals.TraceMethodEnd()

        Return d
    End Function

    ''' <summary>
    ''' Index to address through GetMusicAddress, then the address reader.
    ''' </summary>
    Private Function SmRomToNspcDataByIndex(ByVal ROM As SMME.SM.SmRom, ByVal Index As Integer) As NspcData
        Return SmRomToNspcDataByAddress(ROM, SMME.SM.Globals.GetMusicAddress(ROM, Index))
    End Function

    ''' <summary>
    ''' Common data is whatever collection music index 0 points to.
    ''' </summary>
    Private Function SmRomToCommonNspcData(ByVal ROM As SMME.SM.SmRom) As NspcData
        Globals.TraceMethodStart("SmRomToCommonNspcData")

        Dim ret As NspcData = SmRomToNspcDataByAddress(ROM, SMME.SM.Globals.GetMusicAddress(ROM, 0))

        Globals.TraceMethodEnd()

        Return ret
    End Function

    ''' <summary>
    ''' Builds one collection for each index from 0 to NumMusicPointers-1, each with IncludeUnused
    ''' False and IncludeCommon True.
    ''' </summary>
    <Obsolete("???")>
    Public Function SmRomToNspcCollectionArray(ByVal ROM As SMME.SM.SmRom) As SMME.NSPC.Music.Collection()
        Globals.TraceMethodStart("SmRomToNspcCollectionArray")

        Dim ret(SMME.SM.Globals.NumMusicPointers - 1) As SMME.NSPC.Music.Collection

        For i = 0 To SMME.SM.Globals.NumMusicPointers - 1
            Dim c As SMME.NSPC.Music.Collection = ToNspcCollectionByIndex(ROM, i)
            ret(i) = c
        Next

        Globals.TraceMethodEnd()

        Return ret
    End Function

    ''' <summary>
    ''' CommonData is written first and data second, so data's blocks replace common bytes at the
    ''' same SPC addresses. Map entries from both go into AddressTable. IsCommon comes from data
    ''' alone.
    ''' </summary>
    <Obsolete("?")>
    Private Function NspcDataToAram(ByVal data As NspcData, ByVal CommonData As NspcData) As ARAM
        Dim RAM As New ARAM

        If CommonData IsNot Nothing Then
            WriteNspcDataToAram(CommonData, RAM)
        End If
        WriteNspcDataToAram(data, RAM)

        RAM.IsCommon = data.IsCommon

        Return RAM
    End Function
    <Obsolete("?")>
    Private Function NspcDataToAram(ByVal data As NspcData) As ARAM
        Return NspcDataToAram(data, Nothing)
    End Function

    ''' <summary>
    ''' Handles the blocks in list order. The map entry is appended before the bounds check, so a
    ''' block that throws still leaves its entry in AddressTable, along with the payloads already
    ''' written.
    ''' </summary>
    Private Sub WriteNspcDataToAram(ByVal data As NspcData, ByRef RAM As ARAM)
        Globals.TraceMethodStart("WriteNspcDataToAram")

        For Each b In data.Blocks
            RAM.AddressTable.Add(b.MapEntry)

            ' The sum is checked as Integer. With a 65536-byte RAM.Data, a block at 0xFF00 of
            ' length 0x100 ends exactly at 65536 and passes, while length 0x101 throws.
            If RAM.Data.Length < CInt(b.MapEntry.SpcAddress) + b.MapEntry.PayloadLength Then Throw New IndexOutOfRangeException

            Globals.WriteBlock(RAM.Data, b.Data, b.MapEntry.SpcAddress, b.MapEntry.PayloadLength)
        Next

        Globals.TraceMethodEnd()
    End Sub

    ''' <summary>
    ''' Loads the SPC file from Path and returns its RAM image.
    ''' </summary>
    Private Function SpcFileToAram(ByVal Path As String) As ARAM
        Dim spc As New SMME.Formats.SpcFile(Path)
        Return spc.RamBytes
    End Function

    ''' <summary>
    ''' AllObjects True makes the parser treat every present instrument and sample as used.
    ''' </summary>
    Private Function AramToNspcState(ByVal ram As ARAM) As NspcState
        Globals.TraceMethodStart("AramToNspcState")
        Dim state As New NspcState
        state.AllObjects = True
        state.IsCommon = ram.IsCommon

        state.RAM = ram.MakeCopy

        Globals.TraceMethodEnd()
        Return state
    End Function

    Private Function NspcStateToNspcCollection(ByVal state As NspcState) As Music.Collection
        Return NspcStateToNspcCollection(state, False)
    End Function
    ''' <summary>
    ''' Parses the RAM image in a fixed order. First 24 bytes at 0x5800, then 39 six-byte instrument
    ''' records at 0x6C00, then 39 four-byte sample pointers at 0x6D00. Next come the song pointer
    ''' table, each song's sequence, and each sheet's eight track pointers with their routines read
    ''' by state.ReadRoutine. It then decides which instruments and samples to keep and links every
    ''' object's Parent and Root to the new collection.
    ''' </summary>
    Private Function NspcStateToNspcCollection(ByVal state As NspcState, IncludeUnused As Boolean) As Music.Collection
        ' Arrays are declared with these as upper bounds, so each has 39 slots, indices 0 to 38.
        Const NumSamples As Integer = 38
        Const NumInst As Integer = 38
        Globals.TraceMethodStart("NspcStateToNspcCollection")
        ' Slots stay Nothing unless SetAddresses gives the record a positive RomOffset.
        Dim Instruments(NumInst) As SMME.NSPC.Music.Instrument
        Dim InstUsed(NumInst) As Boolean
        Dim col As SMME.NSPC.Music.Collection
        Dim header As Byte()
        ' Keyed by the BRR data's SPC address, so sample pointers that share data share one
        ' SampleData.
        Dim Samples As New Dictionary(Of UInt16, NSPC.Music.SampleData)
        Dim sampleUsed(NumSamples) As Boolean
        Dim samples_(NumSamples) As NSPC.Music.Sample

        ' Filled by state.ReadRoutine and keyed by track address. It is shared across all songs,
        ' so each routine address is parsed once per collection.
        Dim Routines As New Dictionary(Of UInt16, SMME.NSPC.Music.Routine)

        ' Keyed by each song's SpcAddress. Two songs reporting the same SpcAddress would make Add
        ' throw ArgumentException.
        Dim dict As New Dictionary(Of UInt16, SMME.NSPC.Music.Song)

        Dim RoutineUsed As New List(Of UInt16)

        ' A read-only view over RAM.Data, so stream positions equal SPC addresses.
        Using stream As New System.IO.MemoryStream(state.RAM.Data, False)
            Using reader As New System.IO.BinaryReader(stream)
                stream.Seek(&H5800, IO.SeekOrigin.Begin)
                ' Globals.SubArray later splits these bytes into NoteRings and NoteVolumes.
                header = reader.ReadBytes(24)

                stream.Seek(&H6C00, IO.SeekOrigin.Begin)
                For i = 0 To NumInst
                    Dim inst As New SMME.NSPC.Music.Instrument
                    With inst
                        ' SetAddresses is given the record's SPC start before the read advances
                        ' the stream, with a fixed length of 6.
                        .SetAddresses(stream.Position, 6, state.AddressTable)

                        Dim d As Byte() = reader.ReadBytes(6)

                        .Index = i
                        .SampleIndex = d(0)
                        .AdsrRaw = Globals.MakeWord(d(2), d(1))
                        .GainRaw = d(3)
                        .PitchMultiplierRaw = Globals.MakeWord(d(5), d(4))

                        If .RomOffset > 0 Then
                            Instruments(i) = inst
                        End If
                    End With
                Next
                ' The instrument table is 39*6 = 234 bytes (0x6C00 to 0x6CEA), so an explicit seek
                ' is needed to reach the sample table.
                stream.Seek(&H6D00, IO.SeekOrigin.Begin)
                ' Each pointer pair is two words, the BRR data address and the loop pointer: 39*4
                ' = 156 bytes, ending at 0x6D9C.
                For i = 0 To NumSamples
                    Dim SampleP As New SMME.NSPC.Music.Sample
                    With SampleP
                        .Index = i

                        Dim samplePPos As UInt16 = stream.Position
                        .SampleDataSpcAddress = reader.ReadUInt16
                        .LoopPointer = reader.ReadUInt16
                        ' Always 4, the two words just read.
                        Dim spcPSize As UInt32 = stream.Position - samplePPos

                        .SetAddresses(samplePPos, spcPSize, state.AddressTable)

                        ' An address of 0 or 0xFFFF marks an empty slot. No BRR data is read and
                        ' the slot stays Nothing.
                        If .SampleDataSpcAddress = 0 Or .SampleDataSpcAddress = &HFFFF Then
                            samples_(i) = Nothing
                        Else

                            Dim s As NSPC.Music.SampleData
                            ' BRR data is decoded only the first time its address is seen. Later
                            ' pointers to it reuse the same SampleData.
                            If Not Samples.ContainsKey(.SampleDataSpcAddress) Then
                                Globals.PushPosition(stream)
                                stream.Seek(.SampleDataSpcAddress, System.IO.SeekOrigin.Begin)
                                Dim b As BrrFile
                                s = New SMME.NSPC.Music.SampleData

                                Globals.PushPosition(stream)
                                Dim brrStartPos As UInt32 = stream.Position
                                b = New BrrFile(stream)
                                ' BrrFile's constructor leaves the stream at the end of what it
                                ' parsed, so this difference is the raw byte count that is re-read
                                ' below.
                                Dim brrLength As UInt32 = stream.Position - brrStartPos
                                Globals.PopPosition(stream)
                                s.BrrData = reader.ReadBytes(brrLength)

                                s.Waveform = b.Waveform
                                s.IsLooped = b.IsLooped

                                ' After ReadBytes the stream sits at the data's end, so this
                                ' length equals brrLength.
                                s.SetAddresses(.SampleDataSpcAddress, stream.Position - .SampleDataSpcAddress, state.AddressTable)

                                Globals.PopPosition(stream)

                                Samples.Add(.SampleDataSpcAddress, s)
                            Else
                                s = Samples(.SampleDataSpcAddress)
                            End If

                            ' The pointer takes the looped flag from its decoded data.
                            .IsLooped = s.IsLooped

                            ' A pointer with no positive RomOffset is dropped, but its decoded
                            ' data stays in Samples and so reaches SampleDict.
                            If .RomOffset > 0 Then
                                samples_(i) = SampleP
                            End If
                        End If
                    End With
                Next
                ' The song pointer table starts at 0x5820 for common data and at 0x5828 otherwise.
                If state.IsCommon Then
                    stream.Seek(&H5820, IO.SeekOrigin.Begin)
                Else
                    stream.Seek(&H5828, IO.SeekOrigin.Begin)
                End If

                ' The table length is not stored. The scan reads words until the stream reaches
                ' the lowest pointer seen that lies above the table start. E.g. table at 0x5828
                ' with a first word of 0x5830: the limit becomes 0x5830, and words at 0x5828,
                ' 0x582A, 0x582C and 0x582E are read, giving 4 pointers. Pointers at or below the
                ' table start are still added but do not lower the limit. 0xFFFD caps the scan.
                Dim playlistPointers As New List(Of UInt16)
                Dim lastPosition As UInt16 = stream.Position
                Dim firstPlaylist As UInt16 = &HFFFD
                Dim currentPointer As UInt16
                Do
                    If stream.Position >= firstPlaylist Then Exit Do
                    currentPointer = reader.ReadUInt16

                    If currentPointer < firstPlaylist And currentPointer > lastPosition Then
                        firstPlaylist = currentPointer
                    End If

                    playlistPointers.Add(currentPointer)
                Loop

                ' Each pointer is parsed as a sequence of 16-bit words.
                For i = 0 To playlistPointers.Count - 1
                    Dim s As New SMME.NSPC.Music.Song
                    With s
                        Dim addr As UInt16 = playlistPointers(i)
                        stream.Seek(addr, System.IO.SeekOrigin.Begin)

                        Dim list As New List(Of SMME.NSPC.Music.SequenceItem)
                        Dim jmps As New List(Of UInt16)
                        Dim JmpList As New Dictionary(Of UInt16, SMME.NSPC.Music.SequenceItem)
                        ' Maps a word's SPC address to its index in list, so a loop's target
                        ' address can become LoopIndex.
                        Dim pos As New Dictionary(Of UInt16, UInt16)
                        Dim loopPointers As New List(Of UInt16)

                        Dim size As Integer = 0

                        Dim start As UInt16 = stream.Position

                        ' Word meanings: 0 ends the sequence. 1 to 0x7F means play the sheet at
                        ' the next word that many times, e.g. 0x0003 then 0x6000 plays 0x6000
                        ' three times. 0x80 and 0x81 toggle fast-forward. 0x82 to 0xFF is a loop
                        ' to the next word's address. Any value of 0x100 or more is itself a sheet
                        ' address.
                        Do
                            Dim n As UInt16 = CUShort(stream.Position And &HFFFF)
                            Dim x As UInt16 = reader.ReadUInt16
                            ' The terminating 0 word has already been consumed, so it counts in
                            ' loopLen.
                            If x = 0 Then Exit Do

                            jmps.Add(n)

                            Dim si As New SMME.NSPC.Music.SequenceItem
                            If x <= &H7F Then
                                si.Type = SMME.NSPC.Music.SequenceItem.SequenceItemTypes.PlaySheetN
                                si.PlayTimes = CByte(x And &H7F)
                                si.TargetAddress = reader.ReadUInt16
                                loopPointers.Add(si.TargetAddress)
                            ElseIf x = &H80 Then
                                si.Type = SMME.NSPC.Music.SequenceItem.SequenceItemTypes.FastForwardOn
                            ElseIf x = &H81 Then
                                si.Type = SMME.NSPC.Music.SequenceItem.SequenceItemTypes.FastForwardOff
                            ElseIf x <= &HFF Then
                                si.Type = SMME.NSPC.Music.SequenceItem.SequenceItemTypes.Loop
                                si.TargetAddress = reader.ReadUInt16
                                ' A loop target must be a sequence word already read. Any other
                                ' target is missing from pos and throws KeyNotFoundException.
                                si.LoopIndex = pos(si.TargetAddress)
                            Else
                                si.Type = SMME.NSPC.Music.SequenceItem.SequenceItemTypes.PlaySheet
                                si.TargetAddress = x

                                loopPointers.Add(si.TargetAddress)
                            End If
                            list.Add(si)
                            ' n only increases within one sequence, so these Adds never meet a
                            ' duplicate key.
                            JmpList.Add(n, si)
                            pos.Add(n, size)
                            size += 1
                        Loop

                        ' Bytes from sequence start through the terminator, e.g. one PlaySheet
                        ' word plus the 0 word gives 4.
                        Dim loopLen As UInt16 = stream.Position - start

                        ''''''''''''''Looking for routines

                        Dim sheets As New Dictionary(Of UInt16, SMME.NSPC.Music.Sheet)

                        For Each lp In loopPointers
                            If sheets.ContainsKey(lp) Then Continue For

                            Dim sheet As New SMME.NSPC.Music.Sheet

                            Dim sheetStart As UInt16 = lp
                            stream.Seek(sheetStart, IO.SeekOrigin.Begin)

                            Dim sheetSize As Integer = 0
                            Dim totalLen As Integer = 0

                            With sheet
                                ' Eight channels (0 to 7), each a 16-bit track pointer. A pointer
                                ' of 0 means the channel is silent in this sheet.
                                ReDim .Tracks(7)

                                For i2 = 0 To 7
                                    .Tracks(i2) = reader.ReadUInt16

                                    ' Only routine addresses not yet parsed are read. The next
                                    ' line relies on ReadRoutine having added an entry at that
                                    ' address, and Channel records the first channel that led to
                                    ' it. InstUsed is passed in and is the array used later to
                                    ' decide which instruments are kept.
                                    If .Tracks(i2) <> 0 AndAlso (Not Routines.ContainsKey(.Tracks(i2))) Then
                                        Dim rlen As Integer = 1
                                        state.ReadRoutine(stream, .Tracks(i2), Routines, InstUsed, sheetSize, rlen, False, totalLen)

                                        Routines(.Tracks(i2)).Channel = i2
                                    End If
                                Next
                                .TotalLength = totalLen

                                .SetAddresses(sheetStart, stream.Position - sheetStart, state.AddressTable)

                                sheets.Add(sheetStart, sheet)
                            End With
                        Next

                        ' Items whose TargetAddress matches a parsed sheet get that Sheet. Loop
                        ' and fast-forward items normally do not match and keep Sheet as Nothing.
                        For Each si In list
                            If sheets.ContainsKey(si.TargetAddress) Then
                                si.Sheet = sheets(si.TargetAddress)
                            End If
                        Next

                        .Sequence = list.ToArray
                        .SetAddresses(addr, stream.Position - addr, state.AddressTable)
                        ' CalcRomOffset maps the SPC address back to a ROM file offset through
                        ' AddressTable. That offset is then turned into a LoROM address.
                        Dim rompos As Integer = state.AddressTable.CalcRomOffset(addr)
                        .SequenceRomAddress = SMME.Snes.SnesRom.OffsetToLoROM(rompos)
                        .SequenceLength = loopLen
                    End With
                    dict.Add(s.SpcAddress, s)
                Next

                reader.Close()
            End Using
        End Using

        ' With AllObjects, every instrument or sample slot that survived parsing counts as used,
        ' whether or not anything references it.
        If state.AllObjects Then
            For i2 = 0 To NumInst
                If Instruments(i2) IsNot Nothing Then InstUsed(i2) = True
            Next
            For i2 = 0 To NumSamples
                If samples_(i2) IsNot Nothing Then sampleUsed(i2) = True
            Next
        End If

        ' A used instrument, or every instrument when IncludeUnused is set, marks its sample as
        ' used. SampleIndex must be at most 38, or indexing sampleUsed throws.
        For i2 = 0 To NumInst
            If InstUsed(i2) Or IncludeUnused Then
                If Instruments(i2) IsNot Nothing Then sampleUsed(Instruments(i2).SampleIndex) = True
            End If
        Next

        Dim sampleUsedList As New List(Of UInt16)

        For i2 = 0 To NumSamples
            If sampleUsed(i2) Or IncludeUnused Then
                If samples_(i2) IsNot Nothing Then
                    If sampleUsedList.Contains(samples_(i2).SampleDataSpcAddress) = False Then
                        sampleUsedList.Add(samples_(i2).SampleDataSpcAddress)
                    End If
                End If
            End If
        Next

        col = New SMME.NSPC.Music.Collection

        With col
            ' The collection is its own Root, matching the Root given to every child below.
            .Root = col
            .CollectionIndex = state.MusicIndex
            .IsCommon = state.IsCommon

            ' The ROM range comes from the fields a loader stored on state.RAM.
            .SetAddresses(state.RAM.CollectionRomAddress, state.RAM.CollectionRomLength)

            .NoteRings = Globals.SubArray(header, 8)
            .NoteVolumes = Globals.SubArray(header, 8, 16)

            ' All 39 slots exist, and unkept ones are Nothing, so an array index always equals the
            ' instrument number.
            ReDim .Instruments(NumInst)
            For i = 0 To NumInst
                If (InstUsed(i) Or IncludeUnused) And Instruments(i) IsNot Nothing Then
                    .Instruments(i) = Instruments(i)
                    .Instruments(i).Parent = col
                    .Instruments(i).Root = col
                Else
                    .Instruments(i) = Nothing
                End If
            Next

            ' Same slot rule as instruments. Sample index i stays at slot i.
            ReDim .Samples(NumSamples)
            For i = 0 To NumSamples
                If (sampleUsed(i) Or IncludeUnused) And samples_(i) IsNot Nothing Then
                    .Samples(i) = samples_(i)
                    .Samples(i).Parent = col
                    .Samples(i).Root = col
                Else
                    .Samples(i) = Nothing
                End If
            Next

            ' Every decoded SampleData is linked, including data reached only through dropped
            ' sample pointers.
            For Each smp In Samples.Keys
                Samples(smp).Parent = col
                Samples(smp).Root = col
            Next

            .SampleDict = Samples
            .Songs = dict.Values.ToArray
            .Routines = Routines

            ' Sheets get their song as Parent. A sheet used by several items of one song is simply
            ' set again to the same values.
            For Each sng In .Songs
                sng.Parent = col
                sng.Root = col
                For Each seq In sng.Sequence
                    Dim sh As NSPC.Music.Sheet = seq.Sheet
                    If sh IsNot Nothing Then
                        sh.Parent = sng
                        sh.Root = col
                    End If
                Next
            Next

            ' Routines are children of the collection itself, not of a sheet or song.
            For Each rout In .Routines.Keys
                With .Routines(rout)
                    .Parent = col
                    .Root = col
                End With
            Next
        End With
        Globals.TraceMethodEnd()
        Return col

    End Function

    ''' <summary>
    ''' A collection is common when Address equals the engine pointer. For any other collection with
    ''' IncludeCommon, the common blocks go in first and this collection's blocks overwrite where
    ''' they overlap. The common collection is never written twice. The collection's ROM range is
    ''' copied onto the ARAM for later parsing.
    ''' </summary>
    Private Function SmRomToAramByAddress(ByRef ROM As SM.SmRom, ByVal Address As UInt32, ByVal IncludeCommon As Boolean) As ARAM
        Globals.TraceMethodStart("SmRomToAramByAddress")

        Dim EngineAdr = GetCommonEngineAddress(ROM)
        Dim inclCommon As Boolean = EngineAdr = Address

        Dim RAM As New ARAM()

        RAM.IsCommon = inclCommon

        ' inclCommon is True only for the common collection itself, which skips the separate
        ' common read.
        If IncludeCommon = True AndAlso inclCommon = False Then
            Dim common As NspcData = SmRomToCommonNspcData(ROM)

            WriteAram(common, RAM)
        End If

        Dim data As NspcData = SmRomToNspcDataByAddress(ROM, Address)
        ' Set again from the address comparison, which matches what SmRomToNspcDataByAddress
        ' already computed.
        data.IsCommon = inclCommon
        WriteAram(data, RAM)
        RAM.CollectionRomAddress = data.RomAddress
        RAM.CollectionRomOffset = data.RomOffset
        RAM.CollectionRomLength = data.RomLength

        Globals.TraceMethodEnd()

        Return RAM
    End Function

    <Obsolete("?")>
    Private Function SmRomToAramByAddress(ByRef ROM As SM.SmRom, ByVal Address As UInt32) As ARAM
        Return SmRomToAramByAddress(ROM, Address, True)
    End Function

    <Obsolete("?")>
    Private Function SmRomToAramByIndex(ByRef ROM As SM.SmRom, ByVal Index As Integer, ByVal IncludeCommon As Boolean) As ARAM
        Return SmRomToAramByAddress(ROM, SM.Globals.GetMusicAddress(ROM, Index), IncludeCommon)
    End Function

    <Obsolete("?")>
    Private Function SmRomToAramByIndex(ByRef ROM As SM.SmRom, ByVal Index As Integer) As ARAM
        Return SmRomToAramByIndex(ROM, Index, True)
    End Function

    ''' <summary>
    ''' IsCommon is decided by comparing Address with the engine pointer. MusicIndex is left for the
    ''' by-index caller to set.
    ''' </summary>
    Private Function SmRomToNspcStateByAddress(ByRef ROM As SM.SmRom, ByVal Address As UInt32, ByVal IncludeCommon As Boolean) As NspcState
        Globals.TraceMethodStart("SmRomToNspcStateByAddress")

        Dim ret As New NspcState
        Dim EngineAdr As Integer = GetCommonEngineAddress(ROM)
        Dim inclCommon As Boolean = EngineAdr = Address

        ret.IsCommon = inclCommon
        ret.RAM = SmRomToAramByAddress(ROM, Address, IncludeCommon)

        Globals.TraceMethodEnd()

        Return ret
    End Function

    <Obsolete("?")>
    Private Function SmRomToNspcStateByAddress(ByRef ROM As SM.SmRom, ByVal Address As UInt32) As NspcState
        Return SmRomToNspcStateByAddress(ROM, Address, True)
    End Function

    ''' <summary>
    ''' Adds MusicIndex, which NspcStateToNspcCollection copies into CollectionIndex.
    ''' </summary>
    Private Function SmRomToNspcStateByIndex(ByRef ROM As SM.SmRom, ByVal Index As Integer, ByVal IncludeCommon As Boolean) As NspcState
        Globals.TraceMethodStart("SmRomToNspcStateByIndex")

        Dim ret As NspcState = SmRomToNspcStateByAddress(ROM, SM.Globals.GetMusicAddress(ROM, Index), IncludeCommon)
        ret.MusicIndex = Index

        Globals.TraceMethodEnd()

        Return ret
    End Function

    <Obsolete("?")>
    Private Function SmRomToNspcStateByIndex(ByRef ROM As SM.SmRom, ByVal Index As Integer) As NspcState
        Return SmRomToNspcStateByIndex(ROM, Index, True)
    End Function

    <Obsolete("?")>
    Private Function SmRomToNspcCollectionByAddress(ByRef ROM As SM.SmRom, ByVal Address As UInt32, ByVal IncludeCommon As Boolean) As SMME.NSPC.Music.Collection
        Dim state As NspcState = SmRomToNspcStateByAddress(ROM, Address, IncludeCommon)

        Return NspcStateToNspcCollection(state, IncludeCommon)
    End Function

    <Obsolete("?")>
    Private Function SmRomToNspcCollectionByAddress(ByRef ROM As SM.SmRom, ByVal Address As UInt32) As SMME.NSPC.Music.Collection
        Dim state As NspcState = SmRomToNspcStateByAddress(ROM, Address, True)

        Return NspcStateToNspcCollection(state)
    End Function

    Private Function SmRomToNspcCollectionByIndex(ByRef ROM As SM.SmRom, ByVal Index As Integer) As SMME.NSPC.Music.Collection
        Return SmRomToNspcCollectionByIndex(ROM, Index, False, True)
    End Function
    Private Function SmRomToNspcCollectionByIndex(ByRef ROM As SM.SmRom, ByVal Index As Integer, IncludeUnused As Boolean) As SMME.NSPC.Music.Collection
        Return SmRomToNspcCollectionByIndex(ROM, Index, IncludeUnused, True)
    End Function
    ''' <summary>
    ''' Resolves Index to a state, merging common data when IncludeCommon is set, then parses it
    ''' with the IncludeUnused rule.
    ''' </summary>
    Private Function SmRomToNspcCollectionByIndex(ByRef ROM As SM.SmRom, ByVal Index As Integer, IncludeUnused As Boolean, IncludeCommon As Boolean) As SMME.NSPC.Music.Collection
        Globals.TraceMethodStart("SmRomToNspcCollectionByIndex")

        Dim state As NspcState = SmRomToNspcStateByIndex(ROM, Index, IncludeCommon)

        Dim ret As SMME.NSPC.Music.Collection = NspcStateToNspcCollection(state, IncludeUnused)

        Globals.TraceMethodEnd()

        Return ret
    End Function

    <Obsolete("?")>
    Private Function SmRomToNspcCollectionByAddress_Old(ByRef ROM As SM.SmRom, ByVal Address As UInt32, ByVal IncludeCommon As Boolean) As SMME.NSPC.Music.Collection
        Dim state As NspcState = SmRomToNspcStateByAddress(ROM, Address, IncludeCommon)

        Return NspcStateToNspcCollection(state)
    End Function

    <Obsolete("?")>
    Private Function SmRomToNspcCollectionByAddress_Old(ByRef ROM As SM.SmRom, ByVal Address As UInt32) As SMME.NSPC.Music.Collection
        Dim state As NspcState = SmRomToNspcStateByAddress(ROM, Address, True)

        Return NspcStateToNspcCollection(state)
    End Function

    <Obsolete("?")>
    Private Function SmRomToNspcCollectionByIndex_Old(ByRef ROM As SM.SmRom, ByVal Index As Integer, ByVal IncludeCommon As Boolean) As SMME.NSPC.Music.Collection
        Dim state As NspcState = SmRomToNspcStateByIndex(ROM, Index, IncludeCommon)

        Return NspcStateToNspcCollection(state)
    End Function

    <Obsolete("?")>
    Private Function SmRomToNspcCollectionByIndex_Old(ByRef ROM As SM.SmRom, ByVal Index As Integer) As SMME.NSPC.Music.Collection
        Dim state As NspcState = SmRomToNspcStateByIndex(ROM, Index, True)

        Return NspcStateToNspcCollection(state)
    End Function

    ''' <summary>
    ''' Rejects common data and index 0 up front. After Init, it stores Data's ROM range on the
    ''' state's RAM, writes CommonData if given, then lays Data's blocks on top. AllObjects False
    ''' means only instruments that routine parsing marked in InstUsed are kept, along with their
    ''' samples.
    ''' </summary>
    Private Function NspcDataToNspcCollection(ByVal Data As NspcData,
                                              Optional ByVal CommonData As NspcData = Nothing,
                                              Optional ByVal CollectionIndex As Integer = -1) As SMME.NSPC.Music.Collection
        If Data.IsCommon OrElse CollectionIndex = 0 Then Throw New Exception("Common data not implemented yet")
        Dim state As New NspcState
        state.MusicIndex = CollectionIndex
        state.AllObjects = False
        If CollectionIndex = -1 Then
            state.Init(True, False)
        Else
            state.Init(True, False, CollectionIndex)
        End If
        state.RAM.CollectionRomAddress = Data.RomAddress
        state.RAM.CollectionRomLength = Data.RomLength
        state.RAM.CollectionRomOffset = Data.RomOffset

        If CommonData IsNot Nothing Then state.WriteCommonData(CommonData)
        WriteAram(Data, state.RAM)
        Return ToNspcCollection(state, False)
    End Function

    ''' <summary>
    ''' Loads the SPC file and wraps its RAM in a state with AllObjects True.
    ''' </summary>
    Private Function SpcFileToNspcState(ByVal Path As String) As NspcState
        Dim aram As ARAM = SpcFileToAram(Path)

        Return ToNspcState(aram)
    End Function

    ''' <summary>
    ''' AramToNspcState sets AllObjects True, so all present instruments and samples are kept.
    ''' </summary>
    Private Function SpcFileToNspcCollection(ByVal Path As String) As SMME.NSPC.Music.Collection
        Dim aram As ARAM = SpcFileToAram(Path)

        Dim state As NspcState = AramToNspcState(aram)
        Dim c As SMME.NSPC.Music.Collection = NspcStateToNspcCollection(state)

        Return c
    End Function

    ''' <summary>
    ''' The template is read as a 256-byte header, a 65536-byte RAM image, and whatever follows,
    ''' which is copied through unchanged. data's blocks are laid over the template RAM. Byte 0xF4
    ''' gets SongIndex for common data, otherwise SongIndex+5, e.g. 2 becomes 7. Closing the
    ''' BinaryWriter also closes the caller's stream.
    ''' </summary>
    Private Sub NspcDataToSpcFileStream(ByVal data As NspcData, ByVal TemplateFile As Byte(), ByRef stream As System.IO.Stream, ByVal SongIndex As Integer)
        Globals.TraceMethodStart("NspcDataToSpcFileStream")

        Using ms As New System.IO.MemoryStream(TemplateFile)
            Using br As New System.IO.BinaryReader(ms)

                Dim Header As Byte() = br.ReadBytes(256)
                Dim RamData As Byte() = br.ReadBytes(65536)
                Dim Unknown As Byte() = br.ReadBytes(ms.Length - ms.Position)
                br.Close()

                Dim RAM As New ARAM
                RAM.Data = RamData
                WriteAram(data, RAM)

                ' The song byte differs by whether data is common: SongIndex as is, or plus 5.
                If data.IsCommon = True Then
                    RAM.Data(&HF4) = CByte(SongIndex)
                Else
                    RAM.Data(&HF4) = CByte(SongIndex + 5)
                End If

                Dim bw As New System.IO.BinaryWriter(stream)

                bw.Write(Header)
                bw.Write(RAM.Data)
                bw.Write(Unknown)

                bw.Close()
            End Using
        End Using

        Globals.TraceMethodEnd()
    End Sub

    ''' <summary>
    ''' The writer closes ms inside the callee, but MemoryStream.ToArray still returns its bytes
    ''' after close.
    ''' </summary>
    Private Function NspcDataToSpcMemFile(ByVal data As NspcData, ByVal TemplateFile As Byte(), ByVal SongIndex As Integer) As Byte()
        Globals.TraceMethodStart("NspcDataToSpcMemFile")

        Dim ret As Byte()
        Dim ms As New System.IO.MemoryStream
        NspcDataToSpcFileStream(data, TemplateFile, ms, SongIndex)

        ret = ms.ToArray
        ms.Close()

        Globals.TraceMethodEnd()

        Return ret
    End Function
    ''' <summary>
    ''' Uses the built-in SpcTemplate resource.
    ''' </summary>
    Private Function NspcDataToSpcMemFile(ByVal data As NspcData, ByVal SongIndex As Integer) As Byte()
        Globals.TraceMethodStart("NspcDataToSpcMemFile")

        Dim ret As Byte() = NspcDataToSpcMemFile(data, Resources.Global_Resources.SpcTemplate, SongIndex)

        Globals.TraceMethodEnd()

        Return ret
    End Function

    Private Sub NspcDataToSpcFile(ByVal data As NspcData, ByVal SavePath As String, ByVal TemplateFile As Byte(), ByVal SongIndex As Integer)
        Globals.TraceMethodStart("NspcDataToSpcFile")

        ' FileMode.Create replaces any existing file at SavePath.
        Using fs As New System.IO.FileStream(SavePath, IO.FileMode.Create)
            NspcDataToSpcFileStream(data, TemplateFile, fs, SongIndex)

            fs.Close()
        End Using

        Globals.TraceMethodEnd()
    End Sub
    ''' <summary>
    ''' Uses the built-in SpcTemplate resource.
    ''' </summary>
    Private Sub NspcDataToSpcFile(ByVal data As NspcData, ByVal SavePath As String, ByVal SongIndex As Integer)
        Globals.TraceMethodStart("NspcDataToSpcFile")

        NspcDataToSpcFile(data, SavePath, Resources.Global_Resources.SpcTemplate, SongIndex)

        Globals.TraceMethodEnd()
    End Sub

    ''' <summary>
    ''' Writes song index 0 into the image.
    ''' </summary>
    Private Function NspcDataToSpcMemFile(ByVal data As NspcData, ByVal TemplateFile As Byte()) As Byte()
        Globals.TraceMethodStart("NspcDataToSpcMemFile")

        Dim ret(-1) As Byte
        Using ms As New System.IO.MemoryStream
            NspcDataToSpcFileStream(data, TemplateFile, ms, 0)

            ret = ms.ToArray
            ms.Close()
        End Using

        Globals.TraceMethodEnd()

        Return ret
    End Function
    ''' <summary>
    ''' Built-in template with song index 0.
    ''' </summary>
    Private Function NspcDataToSpcMemFile(ByVal data As NspcData) As Byte()
        Globals.TraceMethodStart("NspcDataToSpcMemFile")

        Dim ret As Byte() = NspcDataToSpcMemFile(data, Resources.Global_Resources.SpcTemplate)

        Globals.TraceMethodEnd()

        Return ret
    End Function

    ''' <summary>
    ''' Writes song index 0 and replaces any existing file.
    ''' </summary>
    Private Sub NspcDataToSpcFile(ByVal data As NspcData, ByVal SavePath As String, ByVal TemplateFile As Byte())
        Globals.TraceMethodStart("NspcDataToSpcFile")

        Using fs As New System.IO.FileStream(SavePath, IO.FileMode.Create)
            NspcDataToSpcFileStream(data, TemplateFile, fs, 0)

            fs.Close()
        End Using

        Globals.TraceMethodEnd()
    End Sub
    Private Sub NspcDataToSpcFile(ByVal data As NspcData, ByVal SavePath As String)
        Globals.TraceMethodStart("NspcDataToSpcFile")

        NspcDataToSpcFile(data, SavePath, Resources.Global_Resources.SpcTemplate)

        Globals.TraceMethodEnd()
    End Sub

    ''' <summary>
    ''' Reads records straight from the ROM into a fresh ARAM through a writable MemoryStream over
    ''' RAM.Data. Here a list ends at the first zero length, whatever its address. If ReadCommon is
    ''' set, the blocks of the collection at the MusicAddresses pointer go in first. Then the blocks
    ''' for MusicIndex are written, overwriting where they overlap. IsCommon is MusicIndex = 0, not
    ''' an address comparison. AllObjects comes from the caller.
    ''' </summary>
    Public Function SmRomToNspcState(ByVal ROM As SM.SmRom, ByVal MusicIndex As Integer, ByVal ReadCommon As Boolean, ByVal AllObjects As Boolean) As NspcState
        Globals.TraceMethodStart("SmRomToNspcState")
        Dim ramRanges As New List(Of RomRange)
        Dim commonRanges As New List(Of RomRange)

        Dim RAM As New ARAM
        ' A MemoryStream over an existing array cannot grow, so a block running past the end of
        ' RAM.Data makes the write throw.
        Dim ms As New System.IO.MemoryStream(RAM.Data, True)
        Dim bw As New System.IO.BinaryWriter(ms)
        Dim br As New System.IO.BinaryReader(ROM.Stream)
        Dim _isCommon As Boolean = MusicIndex = 0

        RAM.IsCommon = _isCommon

        Dim address As UInt32

        Globals.PushPosition(ROM.Stream)
        If ReadCommon = True Then
            ROM.Stream.Seek(Snes.SnesRom.LoROMToOffset(SM.Globals.MusicAddresses), IO.SeekOrigin.Begin)
            address = Globals.ReadUInt24(ROM.Reader)

            ROM.Stream.Seek(Snes.SnesRom.LoROMToOffset(address), IO.SeekOrigin.Begin)
            Do
                Dim l As UInt16 = br.ReadUInt16
                Dim a As UInt16 = br.ReadUInt16

                If l = 0 Then Exit Do

                ' The position is just past the 4-byte header, the payload's file offset.
                commonRanges.Add(New RomRange(ROM.Stream.Position, a, l))

                ms.Seek(a, IO.SeekOrigin.Begin)
                bw.Write(br.ReadBytes(l))
            Loop
        End If

        address = SM.Globals.GetMusicAddress(ROM, MusicIndex)

        ROM.Stream.Seek(Snes.SnesRom.LoROMToOffset(address), IO.SeekOrigin.Begin)
        Do
            Dim l As UInt16 = br.ReadUInt16
            Dim a As UInt16 = br.ReadUInt16

            If l = 0 Then Exit Do

            ramRanges.Add(New RomRange(ROM.Stream.Position, a, l))

            ms.Seek(a, IO.SeekOrigin.Begin)
            bw.Write(br.ReadBytes(l))
        Loop

        ' Closing the writer closes ms too. The bytes stay in RAM.Data.
        bw.Close()
        Globals.PopPosition(ROM.Stream)

        ' This sets AllObjects True, which the next lines then replace with the caller's value.
        Dim ret As NspcState = ToNspcState(RAM)
        ret.MusicIndex = MusicIndex
        ret.AllObjects = AllObjects
        ret.IsCommon = _isCommon

        Globals.TraceMethodEnd()

        Return ret
    End Function

#Region "Convenience"
    ''' <summary>
    ''' Reads only the collection's own blocks, with no common data merged. The SPC is written with
    ''' the built-in template and the given song index.
    ''' </summary>
    Public Sub SpcFileFromRom(ByVal ROM As SM.SmRom, ByVal CollectionIndex As Integer, ByVal SongIndex As Integer, ByVal SavePath As String)
        Dim data As NspcData = ToNspcDataByIndex(ROM, CollectionIndex)

        ToSpcFile(data, SavePath, SongIndex)
    End Sub
#End Region

    ''' <summary>
    ''' Maps an instruction's command to a project event type. ChannelTranspose and ChannelFineTune
    ''' both give ChannelTranspose, and any command without a case gives Unknown.
    ''' </summary>
    Public Function NspcInstToEventType(inst As NSPC.Instructions.Instruction) As Project.EventTypes
        Select Case inst.Command
            Case Instructions.Commands.ChannelMute : Return Project.EventTypes.ChannelMute
            Case Instructions.Commands.ChannelPan : Return Project.EventTypes.ChannelPan
            Case Instructions.Commands.ChannelPanSlide : Return Project.EventTypes.ChannelSlidePan
            Case Instructions.Commands.ChannelTranspose : Return Project.EventTypes.ChannelTranspose
            Case Instructions.Commands.ChannelFineTune : Return Project.EventTypes.ChannelTranspose
            Case Instructions.Commands.ChannelVolume : Return Project.EventTypes.ChannelVolume
            Case Instructions.Commands.ChannelVolumeSlide : Return Project.EventTypes.ChannelSlideVolume
            Case Instructions.Commands.EchoOff : Return Project.EventTypes.EchoOff
            Case Instructions.Commands.EchoVolumeSlide : Return Project.EventTypes.SlideEchoVolume
            Case Instructions.Commands.FastForwardOff : Return Project.EventTypes.FastForwardOff
            Case Instructions.Commands.FastForwardOn : Return Project.EventTypes.FastForwardOn
            Case Instructions.Commands.NoteLength : Return Project.EventTypes.NoteLength
            Case Instructions.Commands.PitchSlide : Return Project.EventTypes.SlidePitch
            Case Instructions.Commands.SetEchoParams : Return Project.EventTypes.EchoParams
            Case Instructions.Commands.SetEchoSources : Return Project.EventTypes.EchoSources
            Case Instructions.Commands.SetInstrument : Return Project.EventTypes.SetInstrument
            Case Instructions.Commands.SetPercussionBase : Return Project.EventTypes.PercussionBase
            Case Instructions.Commands.SlideEnd : Return Project.EventTypes.EndSlide
            Case Instructions.Commands.SlideIn : Return Project.EventTypes.SlideIn
            Case Instructions.Commands.SlideOut : Return Project.EventTypes.SlideOut
            Case Instructions.Commands.SongTempo : Return Project.EventTypes.Tempo
            Case Instructions.Commands.SongTempoSlide : Return Project.EventTypes.SongSlideTempo
            Case Instructions.Commands.SongTranspose : Return Project.EventTypes.SongTranspose
            Case Instructions.Commands.SongVolume : Return Project.EventTypes.SongVolume
            Case Instructions.Commands.SongVolumeSlide : Return Project.EventTypes.SongSlideVolume
            Case Instructions.Commands.Percussion : Return Project.EventTypes.Percussion
            Case Instructions.Commands.Stop : Return Project.EventTypes.Stop
            Case Instructions.Commands.TremoloOn : Return Project.EventTypes.Tremolo
            Case Instructions.Commands.VibratoOn : Return Project.EventTypes.Vibrato
            Case Instructions.Commands.VibratoSlide : Return Project.EventTypes.SlideVibrato
            Case Else : Return Project.EventTypes.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Reads the 24-bit pointer stored at SM.Globals.MusicAddresses and restores the stream
    ''' position. Callers compare it with a collection address to decide whether that collection is
    ''' the common one.
    ''' </summary>
    Public Function GetCommonEngineAddress(ByVal ROM As SM.SmRom) As Integer
        Dim strm As IO.Stream = ROM.Stream
        Dim bin As IO.BinaryReader = ROM.Reader
        Globals.PushPosition(strm)
        strm.Position = Snes.SnesRom.LoROMToOffset(SM.Globals.MusicAddresses)
        Dim ret As Integer = Globals.ReadUInt24(bin)
        Globals.PopPosition(strm)

        Return ret
    End Function

End Module
End Namespace
