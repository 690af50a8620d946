Imports System.IO
Imports SMME.Globals

Namespace Project
<DebuggerDisplay("{Name}")> _
Public Class Collection
    Inherits [ProjectItem]

#Region "Imported Properties"

    ''' <summary>
    ''' Type of item
    ''' </summary>
    ''' <value>ProjectItemTypes.Collection</value>
    ''' <returns>ProjectItemTypes.Collection</returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ItemType() As ProjectItemTypes
        Get
            Return ProjectItemTypes.Collection
        End Get
    End Property

#End Region

#Region "Properties"

    Private _CollectionIndex As Int16
    ''' <summary>
    ''' Index of this collection. Must be 0 for common data. 
    ''' Should not be set for any other collection (default value of 0 
    ''' will be preserved until a project has been loaded from file)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property CollectionIndex() As Int16
        Get
            Return _CollectionIndex
        End Get
        Set(ByVal value As Int16)
            _CollectionIndex = value
        End Set
    End Property
    Public Overrides ReadOnly Property ItemIndex() As Integer
        Get
            Return CollectionIndex
        End Get
    End Property

    Private _NoteVolumeTable As Byte() = NSPC.NspcGlobals.DefaultNoteVolumeTable
    Public Property NoteVolumeTable() As [Byte]()
        Get
            Return _NoteVolumeTable
        End Get
        Set(ByVal value As [Byte]())
            _NoteVolumeTable = value
        End Set
    End Property
    Private _NoteRingTable As Byte() = NSPC.NspcGlobals.DefaultNoteRingTable
    Public Property NoteRingTable() As [Byte]()
        Get
            Return _NoteRingTable
        End Get
        Set(ByVal value As [Byte]())
            _NoteRingTable = value
        End Set
    End Property
    ''' <summary>
    ''' Array of all songs in this collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Songs() As Song()
        Get
            Dim ret As New List(Of Song)
            For Each Item As ProjectItem In Me.Children
                If Item.ItemType = ProjectItemTypes.Song Then
                    ret.Add(Item)
                End If
            Next
            Return ret.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Array of all songs in this collection that have not been marked deleted
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NonDeletedSongs() As Song()
        Get
            Dim ret As New List(Of Song)
            For Each Item As ProjectItem In Me.Children
                If Item.ItemType = ProjectItemTypes.Song AndAlso _
                    Item.Creation <> ProjectItemCreationTypes.Deleted Then
                    ret.Add(Item)
                End If
            Next
            Return ret.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Array of all instruments in this collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Instruments() As Instrument()
        Get
            Dim ret As New List(Of Instrument)
            For Each Item As ProjectItem In Me.Children
                If Item.ItemType = ProjectItemTypes.Instrument Then
                    ret.Add(Item)
                End If
            Next
            Return ret.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Array of all instruments in this collection that have not been marked deleted
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NonDeletedInstruments() As Instrument()
        Get
            Dim ret As New List(Of Instrument)
            For Each Item As ProjectItem In Me.Children
                If Item.ItemType = ProjectItemTypes.Instrument AndAlso _
                    Item.Creation <> ProjectItemCreationTypes.Deleted Then
                    ret.Add(Item)
                End If
            Next
            Return ret.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Array of all sound files in this collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SoundFiles() As SoundFile()
        Get
            Dim ret As New List(Of SoundFile)
            For Each Item As ProjectItem In Me.Children
                If Item.ItemType = ProjectItemTypes.SoundFile Then
                    ret.Add(Item)
                End If
            Next
            Return ret.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Array of all sound files in this collection that have not been marked deleted
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NonDeletedSoundFiles() As SoundFile()
        Get
            Dim ret As New List(Of SoundFile)
            For Each Item As ProjectItem In Me.Children
                If Item.ItemType = ProjectItemTypes.SoundFile AndAlso _
                    Item.Creation <> ProjectItemCreationTypes.Deleted Then
                    ret.Add(Item)
                End If
            Next
            Return ret.ToArray
        End Get
    End Property

#End Region

#Region "Imported Properties"

    Protected Overrides ReadOnly Property ValidCreationTypes() As ProjectItemCreationTypes()
        Get
            ' A collection itself is never FromScratch or Deleted.
            Return New ProjectItemCreationTypes() {ProjectItemCreationTypes.Modified, _
                                            ProjectItemCreationTypes.Unmodified}
        End Get
    End Property

#End Region

#Region "Read-only Properties"

    ''' <summary>
    ''' Is this the common data?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsCommon() As Boolean
        Get
            ' A new collection has index 0 and so counts as common until CollectionIndex is set.
            Return Me.CollectionIndex = 0
        End Get
    End Property
    ''' <summary>
    ''' Should this collection (including all children, except those with
    ''' Creation = None) be exported
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ShouldExport() As Boolean
        Get
            Return EnumShouldExport(Me)
        End Get
    End Property
    ''' <summary>
    ''' Number of allocated instrument slots in this collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumUsedInstrumentSlots() As Integer
        Get
            Dim ret As Integer = 0
            For Each ins As Instrument In Instruments
                If ins.Creation <> ProjectItemCreationTypes.Deleted Then
                    ret += 1
                End If
            Next
            Return ret
        End Get
    End Property
    ''' <summary>
    '''  Number of unallocated instrument slots in this collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumAvailableInstrumentSlots() As Integer
        Get
            If Me.IsCommon Then
                ' The common collection allows 39 slots and others allow 15. The result goes
                ' negative if more non-deleted items exist than the limit.
                Return 39 - Me.NumUsedInstrumentSlots
            Else
                Return 15 - Me.NumUsedInstrumentSlots
            End If
        End Get
    End Property
    ''' <summary>
    ''' Number of allocated sound file slots in this collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumUsedSampleSlots() As Integer
        Get
            Dim ret As Integer = 0
            For Each sf As SoundFile In SoundFiles
                If sf.Creation <> ProjectItemCreationTypes.Deleted Then
                    ret += 1
                End If
            Next
            Return ret
        End Get
    End Property
    ''' <summary>
    ''' Number of unallocated sound file slots in this collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumAvailableSampleSlots() As Integer
        Get
            If Me.IsCommon Then
                Return 39 - Me.NumUsedSampleSlots
            Else
                Return 15 - Me.NumUsedSampleSlots
            End If
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
        TraceMethodStart("Project.Collection.New")

        TraceMethodEnd()
    End Sub

#End Region

#Region "Read and Write"

    ''' <summary>
    ''' Writes this collection (and all of its used children) to the open project file
    ''' </summary>
    ''' <param name="bw"></param>
    ''' <remarks></remarks>
    Public Overrides Sub WriteToProjectFile(ByVal bw As System.IO.BinaryWriter)
        TraceMethodStart("Project.Collection.WriteToProjectFile")

        CommonWriteToProjectFile(bw)
        ' CollectionIndex is written as an Int16 after the common data. ReadFromProjectFile reads
        ' it back in the same order.
        bw.Write(Me.CollectionIndex)

        TraceMethodEnd()
    End Sub

#End Region

#Region "Export - common"

    Public Function ToNspcData_Common(ByVal RomOffset As UInt32, Optional SingleSong As Int32 = -1, _
                                      Optional SkipSizeChecks As Boolean = False, _
                                      Optional Status As StatusCallback = Nothing) As NSPC.NspcData
        Throw New NotImplementedException("Can't export common data (yet)")
    End Function

#End Region

#Region "Export - non-common"

    Public Function ToNspcData(ByVal RomOffset As UInt32, Optional SingleSong As Int32 = -1, _
                               Optional SkipSizeChecks As Boolean = False, _
                               Optional Status As StatusCallback = Nothing) As NSPC.NspcData
        ' Common data goes through ToNspcData_Common, which always throws NotImplementedException,
        ' so only non-common collections can be exported.
        If Me.IsCommon Then
            Return ToNspcData_Common(RomOffset, SingleSong, SkipSizeChecks, Status)
        End If

        Dim Result As New NSPC.NspcData
        Result.IsCommon = Me.IsCommon
        Result.RomOffset = RomOffset
        ' Reindexing runs before the arrays are fetched. A non-deleted item left at NspcIndex -1
        ' makes the table writers throw.
        ReindexSoundFilesIfNeeded()
        ReindexInstrumentsIfNeeded()
        Dim CurrentRomOffset As UInt32
        Dim Songs As Song()
        Dim Instruments As Instrument()
        Dim SoundFiles As SoundFile()
#Region "NoteLengthTable"
        Dim NoteLengthTableBlock As NSPC.NspcBlock
#End Region
#Region "SampleDataBlock"
        '19178 unreserved
        Dim SampleDataBlock As NSPC.NspcBlock
        Dim SampleOffsetMap As Dictionary(Of Integer, UInt16)
#End Region
#Region "SampleTableBlock"
        '64 unreserved
        Dim SampleTableBlock As NSPC.NspcBlock
#End Region
#Region "InstrumentTableBlock"
        '90 unreserved
        Dim InstrumentTableBlock As NSPC.NspcBlock
#End Region
#Region "SongDataBlock"
        '4863
        Dim SongDataBlock As NSPC.NspcBlock
#End Region
        If SingleSong = -1 Then
            Songs = Me.NonDeletedSongs
        Else
            ' SingleSong is an item index into Songs, which includes deleted songs. An
            ' out-of-range value throws.
            Songs = {Me.Songs(SingleSong)}
        End If
        Instruments = Me.NonDeletedInstruments
        SoundFiles = Me.NonDeletedSoundFiles
#Region "Basic prep work"

        NoteLengthTableBlock = New NSPC.NspcBlock
        SampleDataBlock = New NSPC.NspcBlock
        SampleTableBlock = New NSPC.NspcBlock
        InstrumentTableBlock = New NSPC.NspcBlock
        SongDataBlock = New NSPC.NspcBlock

        SampleOffsetMap = New Dictionary(Of Integer, UInt16)

        If Not (Status Is Nothing) Then
            Status("Writing ...")
        End If
#End Region
#Region "Write NoteLengthTableBlock"
        ' The ring table is written before the volume table. Together they must fit in 24 bytes.
        Using m As New MemoryStream, bw As New BinaryWriter(m)
            NoteLengthTableBlock.MapEntry.FromCommonData = Me.IsCommon
            NoteLengthTableBlock.MapEntry.SpcAddress = NSPC.SPCA_NoteLengthTable
            bw.Write(Me.NoteRingTable)
            bw.Write(Me.NoteVolumeTable)
            NoteLengthTableBlock.Data = m.ToArray
            NoteLengthTableBlock.MapEntry.PayloadLength = m.Length
        End Using
        If Not SkipSizeChecks Then
            AssertFit("Note Length Table", NoteLengthTableBlock.MapEntry.PayloadLength, NSPC.MaxLength_NoteLengthTable)
        End If
#End Region
#Region "Write SampleDataBlock"
        If Not (Status Is Nothing) Then
            Status("Writing ...")
        End If
        Using m As New MemoryStream, bw As New BinaryWriter(m)
            SampleDataBlock.MapEntry.FromCommonData = Me.IsCommon
            If Me.IsCommon Then
                SampleDataBlock.MapEntry.SpcAddress = NSPC.SPCA_CommonSampleData
            Else
                SampleDataBlock.MapEntry.SpcAddress = NSPC.SPCA_SampleData
            End If
            For i As Integer = 0 To SoundFiles.Length - 1
                If SoundFiles(i).Creation <> ProjectItemCreationTypes.Deleted Then
                    ' The key is the sample's NSPC index and the value is the absolute SPC address
                    ' of its BRR data. Two sound files sharing an index make Add throw. The data so
                    ' far is checked first, as the address is a UInt16.
                    If Not SkipSizeChecks Then AssertFit("Sample Data", m.Length, NSPC.MaxLength_SampleData)
                    SampleOffsetMap.Add(SoundFiles(i).NspcIndex, SampleDataBlock.MapEntry.SpcAddress + m.Position)
                    bw.Write(SoundFiles(i).BrrData)
                End If
            Next
            ' Pads with 0xFF so the block ends on a 16-byte SPC boundary. For example, &HB516 +
            ' 100 ends at &HB57A, which is 10 mod 16, so (16 - 10) Mod 16 = 6 bytes are added. The
            ' outer Mod 16 makes an already aligned end add 0 bytes rather than 16.
            For i As Integer = 0 To ((16 - ((SampleDataBlock.MapEntry.SpcAddress + m.Position) Mod 16)) Mod 16) - 1
                bw.Write(CType(&HFF, Byte))
            Next
            ' Checked before PayloadLength (a UInt16) takes the length.
            If Not SkipSizeChecks Then
                AssertFit("Sample Data", m.Length, NSPC.MaxLength_SampleData)
            End If
            SampleDataBlock.Data = m.ToArray
            SampleDataBlock.MapEntry.PayloadLength = m.Length
            bw.Close()
        End Using
#End Region
#Region "Write SampleTableBlock"
        If Not (Status Is Nothing) Then
            Status("Writing ...")
        End If

        Using m As New MemoryStream, bw As New BinaryWriter(m)
            SampleTableBlock.MapEntry.FromCommonData = Me.IsCommon
            If IsCommon Then
                SampleTableBlock.MapEntry.SpcAddress = NSPC.SPCA_CommonSampleTable
            Else
                SampleTableBlock.MapEntry.SpcAddress = NSPC.SPCA_SampleTable
            End If
            Dim SoundFileMap As New Dictionary(Of Integer, SoundFile)
            Dim LastID As Integer = -1
            Dim MaxID As Integer = -1
            Dim FirstIDIndex As Integer = 0
            ' A non-common table starts at index 24. Sound files indexed below FirstIDIndex are
            ' mapped but never written.
            If Not Me.IsCommon Then
                FirstIDIndex = 24
            End If
            For Each snd As SoundFile In SoundFiles
                If snd.NspcIndex = -1 Then
                    Throw New Exception("nspc index not set. we'll need to reindex before exporting")
                End If
                SoundFileMap.Add(snd.NspcIndex, snd)
                If snd.NspcIndex > MaxID Then
                    MaxID = snd.NspcIndex
                End If
                If LastID = -1 Then
                    LastID = snd.NspcIndex
                Else
                    If LastID < snd.NspcIndex Then
                        LastID = snd.NspcIndex
                    End If
                End If
            Next
            ' Fills every gap from FirstIDIndex up to MaxID so the table has no holes. A missing
            ' index reuses the nearest lower present entry. If FirstIDIndex itself is missing, it
            ' reuses the highest index, because LastPresentIndex starts at LastID. For example, indices
            ' 24 and 26 give 24, 24, 26, and indices 25 and 27 give 27, 25, 25, 27.
            If MaxID <> -1 AndAlso LastID <> -1 Then
                Dim LastPresentIndex As Integer = LastID
                For i As Integer = FirstIDIndex To MaxID
                    If Not SoundFileMap.ContainsKey(i) Then
                        SoundFileMap.Add(i, SoundFileMap(LastPresentIndex))
                    Else
                        LastPresentIndex = i
                    End If
                Next
            End If
            Dim LoopLoc As UInt16
            Dim LoopOffset As UInt16
            Dim sf As SoundFile
            ' Each entry is a start address word followed by a loop address word, so the 64-byte
            ' limit holds 16 entries. With no sound files MaxID stays -1 and no entries are
            ' written.
            For i As Integer = FirstIDIndex To MaxID
                sf = SoundFileMap(i)
                bw.Write(SampleOffsetMap(sf.NspcIndex))
                If sf.IsLooped Then
                    ' BRR stores every 16 samples in one 9-byte block, so the loop point in
                    ' samples becomes a byte offset in whole blocks. For example, loop point 100
                    ' gives floor(100 / 16) = 6 blocks, which is 54 bytes past the sample's start.
                    LoopOffset = Math.Floor(sf.LoopPoint(True) / 16) * 9
                    LoopLoc = SampleOffsetMap(sf.NspcIndex) + LoopOffset
                Else
                    ' An unlooped sample's loop address is the first byte after its BRR data.
                    LoopLoc = (SampleOffsetMap(sf.NspcIndex) + sf.BrrData.Length)
                End If
                bw.Write(LoopLoc)
            Next
            For i As Integer = 0 To ((16 - ((SampleTableBlock.MapEntry.SpcAddress + m.Position) Mod 16)) Mod 16) - 1
                bw.Write(CType(&HFF, Byte))
            Next
            SampleTableBlock.Data = m.ToArray
            SampleTableBlock.MapEntry.PayloadLength = m.Length
            bw.Close()
        End Using
        If Not SkipSizeChecks Then
            AssertFit("Sample Table", SampleTableBlock.MapEntry.PayloadLength, NSPC.MaxLength_SampleTable)
        End If
#End Region
#Region "Write InstrumentTableBlock"
        If Not (Status Is Nothing) Then
            Status("Writing ...")
        End If

        Using m As New MemoryStream, bw As New BinaryWriter(m)
            InstrumentTableBlock.MapEntry.FromCommonData = Me.IsCommon
            If Me.IsCommon Then
                InstrumentTableBlock.MapEntry.SpcAddress = NSPC.SPCA_CommonInstrumentTable
            Else
                InstrumentTableBlock.MapEntry.SpcAddress = NSPC.SPCA_InstrumentTable
            End If
            Dim InstrumentMap As New Dictionary(Of Integer, Instrument)
            Dim MaxID As Integer = -1
            Dim LastID As Integer = -1
            Dim FirstIDIndex As Integer = 0
            If Not Me.IsCommon Then
                FirstIDIndex = 24
            End If
            For Each ins As Instrument In Instruments
                If ins.NspcIndex = -1 Then
                    Throw New Exception("nspc index not set. we'll need to reindex before exporting")
                End If
                ' Instruments without a sound file are left out of the map, but they still raise
                ' MaxID, so their slot is filled by a neighbour's entry.
                If ins.HasSoundFile Then
                    InstrumentMap.Add(ins.NspcIndex, ins)
                    If LastID = -1 Then
                        LastID = ins.NspcIndex
                    Else
                        If LastID < ins.NspcIndex Then
                            LastID = ins.NspcIndex
                        End If
                    End If
                End If
                If ins.NspcIndex > MaxID Then
                    MaxID = ins.NspcIndex
                End If
            Next
            ' Same gap filling as the sample table. A missing index takes the nearest lower
            ' instrument, or the highest one when FirstIDIndex is missing.
            If MaxID <> -1 AndAlso LastID <> -1 Then
                Dim LastPresentIndex As Integer = LastID
                For i As Integer = FirstIDIndex To MaxID
                    If Not InstrumentMap.ContainsKey(i) Then
                        InstrumentMap.Add(i, InstrumentMap(LastPresentIndex))
                    Else
                        LastPresentIndex = i
                    End If
                Next
            End If
            For i As Integer = FirstIDIndex To MaxID
                Dim inst As Instrument = InstrumentMap(i)
                ' The sample index is narrowed to one byte, so it must be 0 to 255.
                bw.Write(CByte(inst.SoundFile.NspcIndex))
                bw.Write(inst.MakeAdsrWord)
                bw.Write(inst.MakeGainByte)
                bw.Write(inst.MakePitchWord)
            Next
            InstrumentTableBlock.Data = m.ToArray
            InstrumentTableBlock.MapEntry.PayloadLength = m.Length
            bw.Close()
        End Using
        If Not SkipSizeChecks Then
            AssertFit("Instrument Table", InstrumentTableBlock.MapEntry.PayloadLength, NSPC.MaxLength_InstrumentTable)
        End If
#End Region
#Region "Write SongDataBlock"
        If Not (Status Is Nothing) Then
            Status("Writing ...")
        End If
        Using m As New MemoryStream, bw As New BinaryWriter(m)
            SongDataBlock.MapEntry.FromCommonData = Me.IsCommon
            If Me.IsCommon Then
                SongDataBlock.MapEntry.SpcAddress = NSPC.SPCA_CommonSongData
            Else
                SongDataBlock.MapEntry.SpcAddress = NSPC.SPCA_SongData
            End If
            ' The array has Songs.Length + 1 elements because VB array bounds are inclusive. Only
            ' the first Songs.Length are written out.
            Dim SongOffsets() As UInt16 = New UInt16(Songs.Length) {}
            'allocate table
            'Length of allocated table = Songs.LEngth +1
            'Currently allocated bytes = 2 * (Length of allocated table)

            'Write song data:
            'i.e. For each song
            'The first location is the SongsTableLength * 2
            'Then each sheet table is 8*2 bytes

            'Once all song data has been written we go back and fill in the Offset Table
            For i As Integer = 0 To Songs.Length - 1
                ' Reserves one 2-byte pointer per song. The real values are written at the end,
                ' once every song's position is known.
                bw.Write(CType(0, UInt16))
            Next
            Dim ms As Song
            Dim SheetInstanceOffsets As UInt16
            Dim SheetTableOffset As UInt16
            ' Each song is laid out as its sequence list, then one 16-byte pointer table per
            ' sheet, then the pattern event data.
            For x As Integer = 0 To Songs.Length - 1
                ms = Songs(x)
                ' With SingleSong set, Songs holds one song, so x is always 0 and both branches
                ' store into entry 0.
                If SingleSong = -1 Then
                    SongOffsets(x) = m.Position
                Else
                    SongOffsets(0) = m.Position
                End If
                'Store Locaiton of song data
                SheetTableOffset = m.Position
                'Store Location of sheet table 
                SheetInstanceOffsets = SheetTableOffset

                'Make Note of the location to write to
                'Each sheet is 2 bytes 
                'plus there is another 2 bytes to mark the end of the list

                For Each si In ms.Sequence
                    Select Case si.Type
                        Case SequenceItem.SequenceItemTypes.PlaySheetN, SequenceItem.SequenceItemTypes.Loop
                            SheetInstanceOffsets = SheetInstanceOffsets + 4
                        Case Else
                            SheetInstanceOffsets = SheetInstanceOffsets + 2
                    End Select
                Next
                ' SequenceLoopIndex is expected to be -1 or non-negative. The check here (>= 0)
                ' and the one at the loop-back write (<> -1) only agree on those values.
                If ms.SequenceLoopIndex >= 0 Then
                    SheetInstanceOffsets = SheetInstanceOffsets + 4
                End If
                ' For example, a song starting at offset 4 with a PlaySheet, a PlaySheetN and a
                ' loop-back needs 4 + 2 + 4 + 4 + 2 = 16. Its sheet 0 table then sits at offset 16
                ' and sheet 1 at offset 32.
                SheetInstanceOffsets = SheetInstanceOffsets + 2

                For y As Integer = 0 To ms.Sheets.Length - 1
                    Dim sht As Sheet = ms.Sheets(y)
                    ' Sheet tables are 16 bytes each: eight 2-byte channel pointers.
                    Dim ShtOffset As UInt16 = SheetInstanceOffsets + (y * 16)
                    ' Sheet addresses are absolute SPC addresses. Sheet indices are renumbered
                    ' from 0 in array order on every export.
                    sht.NspcAddress = SongDataBlock.MapEntry.SpcAddress + ShtOffset
                    sht.NspcIndex = y
                Next
                For i As Integer = 0 To ms.Sequence.Count - 1
                    Dim si As SequenceItem
                    si = ms.Sequence(i)
                    If si.Type = SequenceItem.SequenceItemTypes.PlaySheet Then
                        bw.Write(si.Sheet.NspcAddress)
                    ElseIf si.Type = SequenceItem.SequenceItemTypes.PlaySheetN Then
                        bw.Write(CType(si.PlayTimes, UInt16))
                        bw.Write(si.Sheet.NspcAddress)
                    End If
                Next
                If ms.SequenceLoopIndex <> -1 Then
                    ' The loop-back is a 0x00FF word followed by the absolute address of the
                    ' target entry. The target is counted from the start of this song's list,
                    ' using the size of each entry written before it.
                    Dim LoopTargetOffset As Integer = 0
                    For i As Integer = 0 To ms.SequenceLoopIndex - 1
                        If ms.Sequence(i).Type = SequenceItem.SequenceItemTypes.PlaySheetN Then
                            LoopTargetOffset += 4
                        Else
                            LoopTargetOffset += 2
                        End If
                    Next
                    bw.Write(CType(&HFF, UInt16))
                    bw.Write(CType(SongDataBlock.MapEntry.SpcAddress + SheetTableOffset + LoopTargetOffset, UInt16))
                End If
                ' A 0 word ends the song's sequence list.
                bw.Write(CType(0, UInt16))
                'End Song(end of song data)
                Dim PatternOffsetTableOffset As UInt16 = m.Position
                Dim PatternOffsetTable(ms.Sheets.Length - 1)() As UInt16
                'allocate table
                For i As Integer = 0 To ms.Sheets.Length - 1
                    For j As Integer = 0 To 7
                        bw.Write(CType(0, UInt16))
                    Next
                Next
                For i As Integer = 0 To ms.Sheets.Length - 1
                    Dim sht As Sheet = ms.Sheets(i)
                    ' One pointer per channel, 0 to 7. A channel with no non-deleted pattern keeps
                    ' pointer 0. pt.Channel must be in 0 to 7.
                    Dim Offsets(7) As UInt16
                    For k As Integer = 0 To sht.Patterns.Length - 1
                        Dim pt As Pattern = sht.Patterns(k)
                        If pt.Creation <> ProjectItemCreationTypes.Deleted Then
                            ' If two patterns share a channel, both are written, but only the
                            ' later one's address is kept.
                            Offsets(pt.Channel) = m.Position + SongDataBlock.MapEntry.SpcAddress
                            Dim bt As PatternByTimeStep = PatternByTimeStep.BuildFromPattern(pt)
                            For Each ts In bt.TSIDict.Values
                                For Each pi In ts.AllItems()
                                    bw.Write(pi.ToNspcBytes)
                                Next
                            Next
                            ' Each pattern's event stream ends with a 0 byte.
                            WriteByte(bw, 0)
                        End If
                    Next
                    PatternOffsetTable(i) = Offsets
                Next
                'Write pattern offset table
                PushPosition(m)
                ' Seeks back to fill the sheet tables reserved above, then returns to the end so
                ' the next song is appended after this one's data.
                m.Position = PatternOffsetTableOffset
                For i As Integer = 0 To ms.Sheets.Length - 1
                    For j As Integer = 0 To 7
                        bw.Write(PatternOffsetTable(i)(j))
                    Next
                Next
                PopPosition(m)
            Next


            PushPosition(m)
            ' Song pointers are stored as absolute SPC addresses: the block address plus the
            ' offset of the song.
            m.Position = 0
            For i As Integer = 0 To Songs.Length - 1
                bw.Write(CType(SongOffsets(i) + SongDataBlock.MapEntry.SpcAddress, UInt16))
            Next
            PopPosition(m)
            SongDataBlock.Data = m.ToArray
            SongDataBlock.MapEntry.PayloadLength = m.Length
            bw.Close()
        End Using
        ' Compression runs only when the raw data would not fit the limit asserted below. The
        ' compressed block replaces the raw one and is checked against the same limit.
        If SongDataBlock.MapEntry.PayloadLength > NSPC.MaxLength_SongData Then
            If Not (Status Is Nothing) Then
                Status("Compressing song data...")
            End If
            Dim Comp As New NSPC.Compression.Compressor(SongDataBlock)
            Comp.Prep()
            Comp.GoUsingVQT()
            SongDataBlock = Comp.CompressedBlock
        End If
        If Not SkipSizeChecks Then
            AssertFit("Song Data", SongDataBlock.MapEntry.PayloadLength, NSPC.MaxLength_SongData)
        End If
#End Region
        ' ROM order is SampleTableBlock, SampleDataBlock, InstrumentTableBlock, NoteLengthTableBlock, SongDataBlock, which differs from the
        ' build order. Each block starts where the previous block's BlockLength ends.
        CurrentRomOffset = RomOffset
        Result.RomAddress = Snes.SnesRom.OffsetToLoROM(CurrentRomOffset)
        SampleTableBlock.MapEntry.RomBlockAddress = Snes.SnesRom.OffsetToLoROM(CurrentRomOffset)
        Result.Blocks.Add(SampleTableBlock)
        CurrentRomOffset += SampleTableBlock.MapEntry.BlockLength

        SampleDataBlock.MapEntry.RomBlockAddress = Snes.SnesRom.OffsetToLoROM(CurrentRomOffset)
        Result.Blocks.Add(SampleDataBlock)
        CurrentRomOffset += SampleDataBlock.MapEntry.BlockLength

        InstrumentTableBlock.MapEntry.RomBlockAddress = Snes.SnesRom.OffsetToLoROM(CurrentRomOffset)
        Result.Blocks.Add(InstrumentTableBlock)
        CurrentRomOffset += InstrumentTableBlock.MapEntry.BlockLength

        NoteLengthTableBlock.MapEntry.RomBlockAddress = Snes.SnesRom.OffsetToLoROM(CurrentRomOffset)
        Result.Blocks.Add(NoteLengthTableBlock)
        CurrentRomOffset += NoteLengthTableBlock.MapEntry.BlockLength

        SongDataBlock.MapEntry.RomBlockAddress = Snes.SnesRom.OffsetToLoROM(CurrentRomOffset)
        Result.Blocks.Add(SongDataBlock)
        CurrentRomOffset += SongDataBlock.MapEntry.BlockLength

        ' This must equal CalcedRomLength or the export throws.
        Result.RomLength = CurrentRomOffset - RomOffset + 4
        If Result.CalcedRomLength <> Result.RomLength Then
            Throw New Exception("RomLength not equal to CalcedRomLength")
        End If

        Return Result
    End Function

#Region "Export - assert fit functions"

    ''' <summary>
    ''' A length equal to MaxLength passes; only longer data throws.
    ''' </summary>
    Private Sub AssertFit(ByVal SectionName As String, ByVal Length As Long, ByVal MaxLength As Long)
        If Length > MaxLength Then
            Throw New Exceptions.DataTooLongException( _
                String.Format("{0} is too long ({1} bytes). It should be no more than {2} bytes.", _
                                    SectionName, Length, MaxLength))
        End If
    End Sub

#End Region

#End Region

#Region "Get item by index"
    ''' <summary>
    ''' Get sound file at specified file index (unlike item index, file index does not count deleted sound files)
    ''' </summary>
    ''' <param name="FileIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSoundFileByFileIndex(ByVal FileIndex As Integer) As SoundFile
        ' File index 0 never matches an item and returns Nothing.
        If FileIndex = 0 Then
            Return Nothing
        End If
        For Each sf As SoundFile In Me.SoundFiles
            If sf.FileIndex = FileIndex Then
                Return sf
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Get instrument at specified file index (unlike item index, file index does not count deleted instruments)
    ''' </summary>
    ''' <param name="FileIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetInstrumentByFileIndex(ByVal FileIndex As Integer) As Instrument
        If FileIndex = 0 Then
            Return Nothing
        End If
        For Each inst As Instrument In Me.Instruments
            If inst.FileIndex = FileIndex Then
                Return inst
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Get song at specified file index (unlike item index, file index does not count deleted songs)
    ''' </summary>
    ''' <param name="FileIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSongByFileIndex(ByVal FileIndex As Integer) As Song
        If FileIndex = 0 Then
            Return Nothing
        End If
        For Each sng As Song In Me.Songs
            If sng.FileIndex = FileIndex Then
                Return sng
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Gets item index of sound file. If sound file is not in this collection, returns -1
    ''' </summary>
    ''' <param name="SoundFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSoundFileItemIndex(ByVal SoundFile As SoundFile) As Integer
        Dim n As SoundFile() = Me.SoundFiles
        For j As Integer = 0 To n.Length - 1
            ' Items are matched by FullItemPath, not by reference. The returned index counts
            ' deleted items.
            If n(j).FullItemPath = SoundFile.FullItemPath Then
                Return j
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Gets item index of instrument. If sound instrument is not in this collection, returns -1
    ''' </summary>
    ''' <param name="Instrument"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetInstrumentItemIndex(ByVal Instrument As Instrument) As Integer
        Dim n As Instrument() = Me.Instruments
        For j As Integer = 0 To n.Length - 1
            If n(j).FullItemPath = Instrument.FullItemPath Then
                Return j
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Gets item index of song. If song is not in this collection, returns -1
    ''' </summary>
    ''' <param name="Song"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSongItemIndex(ByVal Song As Song) As Integer
        Dim n As Song() = Me.Songs
        For j As Integer = 0 To n.Length - 1
            If n(j).FullItemPath = Song.FullItemPath Then
                Return j
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Get sound file at specified item index (unlike file index, item index does count deleted sound files)
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSoundFileByItemIndex(ByVal Index As Integer) As SoundFile
        Return Me.SoundFiles(Index)
    End Function
    ''' <summary>
    ''' Get instrument at specified item index (unlike file index, item index does count deleted sound files)
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetInstrumentByItemIndex(ByVal Index As Integer) As Instrument
        Return Me.Instruments(Index)
    End Function
    ''' <summary>
    ''' Get song at specified item index (unlike file index, item index does count deleted sound files)
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSongByItemIndex(ByVal Index As Integer) As Song
        Return Me.Songs(Index)
    End Function
#End Region

#Region "Add item"
    ''' <summary>
    ''' Add a single sound file from a wav file. If the NSPC project file does not contain the wav file, it will be added.
    ''' </summary>
    ''' <param name="FilePath">Path of the wav file to import. Make sure to use Application.StartupPath & "\FILENAME.wav" or something similar, otherwise you may end up with inconsistent results</param>
    ''' <remarks></remarks>
    Public Sub AddSoundFileFromFile(ByVal FilePath As String)
        ' The slot check comes first, so a full collection throws before any file is prepared or
        ' imported.
        If Me.NumAvailableSampleSlots < 1 Then
            Throw New Exceptions.TooManySoundFilesException
        End If
        Dim dest As String = Project.PrepareFileImport(FilePath)
        If String.IsNullOrEmpty(dest) Then Exit Sub
        If Not System.IO.File.Exists(dest) Then
            Exit Sub
        End If

        Dim sf As SoundFile = Nothing
        sf = SoundFile.ImportFromFile(dest)
        If sf Is Nothing Then
            Exit Sub
        End If
        sf.Project = Me.Project
        sf.ParentItem = Me
        sf.Creation = ProjectItemCreationTypes.FromScratch
        ' ChildDict is keyed by name across all child types, so a song, an instrument and a sound
        ' file cannot share a name.
        If Me.ChildDict.ContainsKey(sf.Name) Then
            MsgBox("An item with that name already exists", , "ERROR")
            Exit Sub
        End If
        Me.ChildDict.Add(sf.Name, sf)
        ' The file reference is counted only after the sound file is actually added.
        Project.IncrementFileRef(dest)
        Project.RaiseItemAdded(Me, sf, True)
    End Sub
    ''' <summary>
    ''' Copy the specified sound to this project
    ''' </summary>
    ''' <param name="SourceSoundFile"></param>
    ''' <remarks></remarks>
    Public Sub AddSoundFileFromSoundFile(ByVal SourceSoundFile As SoundFile)
        If Me.NumAvailableSampleSlots < 1 Then
            Throw New Exceptions.TooManySoundFilesException
        End If
        Dim SoundFile As SoundFile = SourceSoundFile.MakeCopyForOtherCollection(Me.Project, Me)
        If SoundFile Is Nothing Then
            Exit Sub
        End If
        SoundFile.Project = Me.Project
        SoundFile.ParentItem = Me
        SoundFile.Creation = ProjectItemCreationTypes.FromScratch
        If Me.ChildDict.ContainsKey(SoundFile.Name) Then
            MsgBox("An item with that name already exists", , "ERROR")
            Exit Sub
        End If
        Me.ChildDict.Add(SoundFile.Name, SoundFile)
        Project.RaiseItemAdded(Me, SoundFile, True)
    End Sub
    ''' <summary>
    ''' Finds a song name not in use in this collection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAvailableSongName() As String
        Dim s As New List(Of String)
        For Each Song As Song In Me.Songs
            s.Add(Song.Name)
        Next
        Dim x As String
        ' Tries "Song 1" to "Song 99" and returns Nothing when all are taken. Names of songs
        ' marked Deleted count as taken.
        For i As Integer = 1 To 99
            x = "Song " & i.ToString
            If Not s.Contains(x) Then
                Return x
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Finds an instrument name not in use in this collection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAvailableInstrumentName() As String
        Dim s As New List(Of String)
        For Each ins As Instrument In Me.Instruments
            s.Add(ins.Name)
        Next
        Dim x As String
        ' Tries "Instrument 1" to "Instrument 99" and returns Nothing when all are taken. Deleted
        ' instruments' names count as taken.
        For i As Integer = 1 To 99
            x = "Instrument " & i.ToString
            If Not s.Contains(x) Then
                Return x
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Add a new instrument with the specified name to this collection
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <remarks></remarks>
    Public Sub AddNewInstrument(ByVal Name As String)
        If Me.NumAvailableInstrumentSlots < 1 Then
            Throw New Exceptions.TooManyInstrumentsException
        End If
        Dim ins As Instrument
        ins = New Instrument
        With ins
            .Name = Name
            .OriginalName = Name
            .Creation = ProjectItemCreationTypes.FromScratch
            .ParentItem = Me
            .Project = Me.Project
            .SetDefaults()
            ' Dictionary.Add throws on a duplicate name. Unlike the copy methods, this one does
            ' not check first.
            Me.ChildDict.Add(.Name, ins)
            Me.Project.AssignIdToInstrument(ins)
        End With
        If Not Me.Project Is Nothing Then
            Me.Project.RaiseItemAdded(Me, ins, True)
        End If
    End Sub
    ''' <summary>
    ''' Copy the specified instrument to this collection
    ''' </summary>
    ''' <param name="SourceInstrument"></param>
    ''' <remarks></remarks>
    Public Sub AddInstrumentFromInstrument(ByVal SourceInstrument As Instrument)
        If Me.NumAvailableInstrumentSlots < 1 Then
            Throw New Exceptions.TooManyInstrumentsException
        End If
        Dim Instrument As Instrument = SourceInstrument.MakeCopyForOtherCollection(Me.Project, Me)
        If Instrument Is Nothing Then
            Exit Sub
        End If
        Instrument.Project = Me.Project
        Instrument.ParentItem = Me
        Instrument.Creation = ProjectItemCreationTypes.FromScratch
        If Me.ChildDict.ContainsKey(Instrument.Name) Then
            MsgBox("An item with that name already exists", , "ERROR")
            Exit Sub
        End If
        Me.ChildDict.Add(Instrument.Name, Instrument)
        ' The copy is a new instrument and needs its own id, as AddNewInstrument gives one: a
        ' project file with an instrument lacking an id cannot be opened.
        Project.AssignIdToInstrument(Instrument)
        Project.RaiseItemAdded(Me, Instrument, True)
    End Sub
    ''' <summary>
    ''' Add a new song with the specified name to this collection
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <remarks></remarks>
    Public Sub AddNewSong(ByVal Name As String)
        Dim ms As New Song
        With ms
            .Name = Name
            .OriginalName = Name
            .Creation = ProjectItemCreationTypes.FromScratch
            .ParentItem = Me
            .Project = Me.Project
            .SetDefaults()
            ' Throws on a duplicate name, the same as AddNewInstrument.
            Me.ChildDict.Add(.Name, ms)
        End With
        If Not Me.Project Is Nothing Then
            Me.Project.RaiseItemAdded(Me, ms, True)
        End If
    End Sub
#End Region

#Region "Delete sound file"
    ''' <summary>
    ''' Delete (mark it for deletion) a sound file. 
    ''' </summary>
    ''' <param name="sf"></param>
    ''' <remarks>
    ''' Deletion will fail if this sound file is preserved or it is being used by any 
    ''' instrument that is preserved
    ''' </remarks>
    Public Sub DeleteSoundFile(ByVal sf As SoundFile)
        If sf.Creation = ProjectItemCreationTypes.Deleted Then
            Exit Sub
        End If
        If sf.ShouldPreserve Then
            MsgBox("Cannot delete preserved sound file")
            Exit Sub
        End If
        ' UsedBy is rebuilt first so the preserved-instrument check sees current usage.
        Project.RebuildUsedByDictionaries(False, False)
        For Each ins In sf.UsedBy
            If ins.ShouldPreserve Then
                MsgBox("Cannot delete sound file because a preserved instrument is using it")
                Exit Sub
            End If
        Next
        RemoveSoundFileRefs(sf)
        ' Sound files created from scratch are removed outright. Others stay in ChildDict marked
        ' Deleted, so their slot still exists.
        If sf.Creation = ProjectItemCreationTypes.FromScratch Then
            Me.ChildDict.Remove(sf.Name)
        Else
            sf.Creation = ProjectItemCreationTypes.Deleted
        End If
        If Not Project Is Nothing Then
            Project.RaiseItemRemoved(Me, sf, True)
        End If
    End Sub
    ''' <summary>
    ''' Fully remove a sound file from the project
    ''' </summary>
    ''' <param name="sf"></param>
    ''' <remarks>
    ''' Deletion will fail if this sound file is preserved or it is being used by any 
    ''' instrument that is preserved
    ''' </remarks>
    Public Sub SuperDeleteSoundFile(ByVal sf As SoundFile)
        ' There is no Deleted check here, so an item already marked Deleted is removed from
        ' ChildDict as well.
        If sf.ShouldPreserve Then
            MsgBox("Cannot delete preserved sound file")
            Exit Sub
        End If
        Project.RebuildUsedByDictionaries(False, False)
        For Each ins In sf.UsedBy
            If ins.ShouldPreserve Then
                MsgBox("Cannot delete sound file because a preserved instrument is using it")
                Exit Sub
            End If
        Next
        RemoveSoundFileRefs(sf)
        Me.ChildDict.Remove(sf.Name)
        If Not Project Is Nothing Then
            Project.RaiseItemRemoved(Me, sf, True)
        End If
    End Sub
    ''' <summary>
    ''' Removes all references to sound file <paramref name="sf" /> from the project.
    ''' </summary>
    ''' <param name="sf"></param>
    ''' <remarks></remarks>
    Public Sub RemoveSoundFileRefs(ByVal sf As SoundFile)
        If sf Is Nothing OrElse sf.UsedBy Is Nothing Then Exit Sub
        ' Iterates a copy so that SetSoundFile may change UsedBy while instruments are detached.
        For Each inst In sf.UsedBy.ToArray
            inst.SetSoundFile(Nothing)
        Next
    End Sub
#End Region

#Region "Delete instrument"
    ''' <summary>
    ''' Delete an instrument. 
    ''' </summary>
    ''' <param name="ins"></param>
    ''' <remarks>
    ''' Deletion will fail if the instrument is preserved.
    ''' </remarks>
    Public Sub DeleteInstrument(ByVal ins As Instrument)
        If ins.Creation = ProjectItemCreationTypes.Deleted Then
            Exit Sub
        End If
        If ins.ShouldPreserve Then
            MsgBox("Cannot delete preserved instrument")
            Exit Sub
        End If
        RemoveInstrumentRefs(ins)
        ' A from-scratch instrument is unlinked from its sound file and its id is released before
        ' it leaves ChildDict.
        If ins.Creation = ProjectItemCreationTypes.FromScratch Then
            If ins.HasSoundFile Then
                ins.SoundFile.UsedBy.Remove(ins)
            End If
            Me.Project.RemoveIdFromInstrument(ins)
            Me.ChildDict.Remove(ins.Name)
        Else
            ins.Creation = ProjectItemCreationTypes.Deleted
        End If
        If Not Project Is Nothing Then
            Project.RaiseItemRemoved(Me, ins, True)
        End If
    End Sub
    ''' <summary>
    ''' Fully remove an instrument from the project
    ''' </summary>
    ''' <param name="ins"></param>
    ''' <remarks></remarks>
    Public Sub SuperDeleteInstrument(ByVal ins As Instrument)
        If ins.ShouldPreserve Then
            MsgBox("Cannot delete preserved instrument")
            Exit Sub
        End If
        RemoveInstrumentRefs(ins)
        If ins.HasSoundFile Then
            ins.SoundFile.UsedBy.Remove(ins)
        End If
        Me.Project.RemoveIdFromInstrument(ins)
        Me.ChildDict.Remove(ins.Name)
        If Not Project Is Nothing Then
            Project.RaiseItemRemoved(Me, ins, True)
        End If
    End Sub
    ''' <summary>
    ''' Removes all references to instrument <paramref name="ins" /> from the project.
    ''' </summary>
    ''' <param name="ins"></param>
    ''' <remarks></remarks>
    Public Sub RemoveInstrumentRefs(ByVal ins As Instrument)
        ' need to keep in mind that removing instruments will not have any retargeting effect (that happens in game automatically)
        For Each ms As Song In Me.Songs.ToArray
            For Each sht As Sheet In ms.Sheets.ToArray
                For Each pt As Pattern In sht.Patterns.ToArray
                    For Each ev As [Event] In pt.Events.ToArray
                        If ev.EventType = EventTypes.SetInstrument AndAlso ev.InstRef IsNot Nothing Then
                            If ev.InstRef.FullItemPath = ins.FullItemPath Then
                                pt.DeleteEvent(ev)
                            End If
                        End If
                    Next
                Next
            Next
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Delete song. If IncludeChildren is true, remove all sheets used by this song
    ''' 4/28/12 - Delete all sheet refs
    ''' </summary>
    ''' <param name="sng"></param>
    ''' <remarks>
    ''' Songs created from scratch are removed; other songs are marked deleted.
    ''' </remarks>
    Public Sub DeleteSong(ByVal sng As Song, _
                          Optional ByVal IncludeChildren As Boolean = True)
        If sng.Creation = ProjectItemCreationTypes.Deleted Then
            Exit Sub
        End If
        ' A from-scratch song is removed without deleting its sheets. IncludeChildren only applies
        ' to songs that are marked Deleted.
        If sng.Creation = ProjectItemCreationTypes.FromScratch Then
            Me.ChildDict.Remove(sng.Name)
        Else
            If IncludeChildren Then
                For Each sht As Sheet In sng.Sheets
                    sng.DeleteSheet(sht, True)
                Next
            End If
            sng.Creation = ProjectItemCreationTypes.Deleted
        End If
        If Not Project Is Nothing Then
            Project.RaiseItemRemoved(Me, sng, True)
        End If
    End Sub


    Public Function EnumShouldExport(ByVal pi As ProjectItem) As Boolean
        ' True if the item or any descendant is anything other than Unmodified. The recursion goes
        ' as deep as the item tree.
        If pi.Creation <> ProjectItemCreationTypes.Unmodified Then
            Return True
        End If
        For Each child As ProjectItem In pi.Children
            If EnumShouldExport(child) Then
                Return True
            End If
        Next
        Return False
    End Function

#Region "Reindexing"
    ''' <summary>
    ''' Reindexes sound files if necessary. This needs to take place in album orders, otherwise bad things will happen, but will probably only need to be called if a file is imported and at exportion/compiling time
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReindexSoundFilesIfNeeded()
        Dim ReindexAnyways As Boolean = False
        For Each sf As SoundFile In Me.SoundFiles
            If sf.Creation <> ProjectItemCreationTypes.Deleted AndAlso _
              sf.NspcIndex = -1 Then
                ReindexAnyways = True
                Exit For
            End If
        Next
        ' When any non-deleted sound file lacks an index, every non-preserved sound file is
        ' renumbered in item order, not just the unindexed ones. Preserved ones keep their index.
        If ReindexAnyways Then
            Dim UsedIndices As New List(Of Integer)
            For Each sf As SoundFile In Me.SoundFiles
                If sf.Creation <> ProjectItemCreationTypes.Deleted AndAlso _
                    sf.ShouldPreserve Then
                    UsedIndices.Add(sf.NspcIndex)
                End If
            Next
            ' Numbering starts at 24 and skips indices held by preserved files. For example, with
            ' 24 and 25 preserved, three other files get 26, 27 and 28.
            Dim n As Integer = 24
            For Each sf As SoundFile In Me.SoundFiles
                If sf.Creation <> ProjectItemCreationTypes.Deleted Then
Top:
                    ' Skipping stops at 38. From there a new index can equal a preserved one.
                    If UsedIndices.Contains(n) AndAlso n < 38 Then
                        n += 1
                        GoTo Top
                    End If
                    ' A preserved file still passes through the skip step but does not consume n.
                    If Not sf.ShouldPreserve Then
                        sf.NspcIndex = n
                        n += 1
                    End If
                End If
            Next sf
        End If
    End Sub
    ''' <summary>
    ''' Reindexes instruments if necessary. This needs to take place in album orders, otherwise bad things will happen, but will probably only need to be called if a song is imported and at exportion/compiling time
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReindexInstrumentsIfNeeded()
        Dim ReindexAnyways As Boolean = False
        For Each inst As Instrument In Me.Instruments
            If inst.Creation <> ProjectItemCreationTypes.Deleted AndAlso _
              inst.NspcIndex = -1 Then
                ReindexAnyways = True
                Exit For
            End If
        Next
        ' Same scheme as for sound files: starts at 24, skips preserved indices below 38, and
        ' renumbers all non-preserved instruments in item order.
        If ReindexAnyways Then
            Dim UsedIndices As New List(Of Integer)
            For Each inst As Instrument In Me.Instruments
                If inst.Creation <> ProjectItemCreationTypes.Deleted AndAlso _
                    inst.ShouldPreserve Then
                    UsedIndices.Add(inst.NspcIndex)
                End If
            Next
            Dim n As Integer = 24
            For Each inst As Instrument In Me.Instruments
                If inst.Creation <> ProjectItemCreationTypes.Deleted Then
                    Do While (UsedIndices.Contains(n) AndAlso n < 38)
                        n += 1
                    Loop
                    If Not inst.ShouldPreserve Then
                        inst.NspcIndex = n
                        n += 1
                    End If
                End If
            Next inst
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sets all sequences and sheets in this project to their unmodified (base rom) state
    ''' </summary>
    ''' <remarks></remarks>
    <Obsolete("Old, but keep for now in case there are problems with new one")> _
    Public Overrides Sub RevertToBaseRom_Old()
        MyBase.RevertToBaseRom_Old()
    End Sub

    Protected Overrides Function GetPropBag() As Object()
        Dim RetList As New List(Of Object)(MyBase.GetPropBag)
        RetList.Add(Me.CollectionIndex)
        RetList.Add(Me.IsCommon)
        Return RetList.ToArray
    End Function

#Region "Deep and Shallow Copy"
    Protected Friend Overrides Function MakeDeepCopy() As ProjectItem
        Dim ret As New Collection
        Me.DeepCopyBasePropsTo(ret)
        ret.CollectionIndex = Me.CollectionIndex
        If Me._NoteVolumeTable IsNot Nothing Then
            ret._NoteVolumeTable = BufferCopy(Me._NoteVolumeTable)
        End If
        If Me._NoteRingTable IsNot Nothing Then
            ret._NoteRingTable = BufferCopy(Me._NoteRingTable)
        End If
        Return ret
    End Function
    Protected Friend Overrides Sub ShallowCopyFrom(ByVal Item As ProjectItem)
        Me.ShallowCopyBasePropsFrom(Item)
        Dim c As Collection = CType(Item, Collection)
        Me.CollectionIndex = c.CollectionIndex
        ' A null table on the source becomes null here rather than keeping this collection's
        ' table.
        If c._NoteVolumeTable IsNot Nothing Then
            Me._NoteVolumeTable = BufferCopy(c._NoteVolumeTable)
        Else
            Me._NoteVolumeTable = Nothing
        End If
        If c._NoteRingTable IsNot Nothing Then
            Me._NoteRingTable = BufferCopy(c._NoteRingTable)
        Else
            Me._NoteRingTable = Nothing
        End If
    End Sub
#Region "New Version"
    ''' <summary>
    ''' Be very careful when using MakeDeepCopy2, as what is returning is not a complete
    ''' Project Item. Namely the Project, ParentItem, and ParentFileIndex variable will
    ''' not be set.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeDeepCopy2_Old() As Collection
        Dim ret As New Collection
        Me.DeepCopyBasePropsTo2(ret)
        With ret
            ._CollectionIndex = Me._CollectionIndex
            ._NoteRingTable = BufferCopy(Me._NoteRingTable)
            ._NoteVolumeTable = BufferCopy(Me._NoteVolumeTable)
        End With
        Return ret
    End Function
    Public Function MakeDeepCopy2(ByVal Project As Project) As Collection
        Dim ret As New Collection
        Me.DeepCopyBasePropsTo2(ret)
        With ret
            .Project = Project
            .ParentItem = Project
            .ParentFileIndex = Project.FileIndex
            ._CollectionIndex = Me._CollectionIndex
            ._NoteRingTable = BufferCopy(Me._NoteRingTable)
            ._NoteVolumeTable = BufferCopy(Me._NoteVolumeTable)
            ' Children are copied with ret as their parent, in the order sound files, instruments,
            ' songs. Each name must be unique across all three types because they share one
            ' ChildDict.
            For Each sf As SoundFile In Me.SoundFiles
                Dim NewChild As SoundFile = sf.MakeDeepCopy2(Project, ret)
                .ChildDict.Add(NewChild.Name, NewChild)
                .ChildFileIndices.Add(NewChild.FileIndex)
            Next
            For Each inst As Instrument In Me.Instruments
                Dim NewChild As Instrument = inst.MakeDeepCopy2(Project, ret)
                .ChildDict.Add(NewChild.Name, NewChild)
                .ChildFileIndices.Add(NewChild.FileIndex)
            Next
            For Each sng As Song In Me.Songs
                Dim NewChild As Song = sng.MakeDeepCopy2(Project, ret)
                .ChildDict.Add(NewChild.Name, NewChild)
                .ChildFileIndices.Add(NewChild.FileIndex)
            Next
        End With
        Return ret
    End Function
#End Region

#End Region

#Region "Static read from central dictionary"
    ''' <summary>
    ''' Reads a collection (and all of its used children) from an open project
    ''' </summary>
    ''' <param name="br"></param>
    ''' <returns>The collection that was read</returns>
    ''' <remarks></remarks>
    Public Shared Function ReadFromProjectFile(ByVal br As System.IO.BinaryReader) As Collection
        TraceMethodStart("Project.Collection.ReadFromProjectFile")

        Dim ret As New Collection
        ret.CommonReadFromProjectFile(br)
        ' Must mirror WriteToProjectFile: common data first, then the Int16 index.
        ret.CollectionIndex = br.ReadInt16

        TraceMethodEnd()
        Return ret
    End Function


#End Region

End Class
End Namespace
