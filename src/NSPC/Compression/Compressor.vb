' Shrinks a song data block by finding byte runs that repeat in its routine data, storing each
' chosen run once at the block's end and replacing every occurrence with a 4-byte sequence (byte
' EF, the run's address, byte 01). The block is copied into a 64 KiB image of the SPC address
' space at its own address, so every map and table below is indexed by SPC address. Prep parses
' song pointers, headers, routine pointer groups and instructions into markers, then builds
' per-address maps and tables of repeated runs. GoUsingVQT then greedily picks the run with the
' largest estimated saving, cuts its occurrences out of the compressible segments and rebuilds the
' tables, until no run reaches MinSavings. ApplyCompression computes address shifts, rewrites
' every recorded pointer, emits the shortened block and patches in the run addresses, and
' ApplyInPlace can hand the result back to the source block.
Imports SMME.Globals
Imports SMME.NSPC.Instructions

Namespace NSPC.Compression
''' <summary>
''' One instance handles one block and compresses it at most once: after ApplyCompression sets
''' IsCompressed, Prep, GoUsingVQT and ApplyCompression return early.
''' </summary>
Public Class Compressor
    Const MinWindowBytes As Integer = 8
    ''' <summary>
    ''' Used in GetMarkers as the exclusive upper limit (128) for the byte after a note-length
    ''' command to count as part of that instruction.
    ''' </summary>
    Const MaxWindowBytes As Integer = 128
    ''' <summary>
    ''' Smallest CalcSavings value a repeated run must reach for FindVQTBestSavings to return it;
    ''' once no run reaches it, the greedy loop stops.
    ''' </summary>
    Const MinSavings As Integer = 32
    Const Strict As Boolean = True

    Public Property SongDataBlock As NspcBlock
    Public Property CompressedBlock As NspcBlock
    ''' <summary>
    ''' 64 KiB image indexed by SPC address. The constructor places the block at BlockAddress, and
    ''' ApplyPointerChanges rewrites pointers in it directly, so after ApplyCompression it no longer
    ''' matches the source block.
    ''' </summary>
    Public Property Data As Byte()
    Public Property BlockAddress As UShort
    Public Property BlockLength As UShort
    Public Property CompressedBlockLength As UShort
    ''' <summary>
    ''' Addresses of the 16-bit pointer words found by GetMarkers, not their targets;
    ''' ApplyPointerChanges rewrites the word at each one.
    ''' </summary>
    Public Property Pointers As List(Of UShort)
    Public Property PointersAndTypes As Dictionary(Of UShort, PointerTypes)
    Public Property Songs As List(Of Common.DataMarker)
    Public Property Sequences As List(Of Common.DataMarker)
    Public Property SequencesItems As List(Of Common.DataMarker)
    Public Property Routines As List(Of Common.DataMarker)
    ''' <summary>
    ''' Runs of instructions that may be replaced. They start as routine bodies split at stop bytes,
    ''' and ReprepVQT cuts out each chosen occurrence; list position is the segment index stored in
    ''' SegmentIndexMap.
    ''' </summary>
    Public Property CompressableSegments As List(Of Common.DataMarker)
    Public Property CompressableSegmentsByAddress As Dictionary(Of UShort, Common.DataMarker)
    Public Property Instructions As List(Of Common.DataMarker)
    Public Property InstructionsByAddress As Dictionary(Of UShort, Common.DataMarker)
    ''' <summary>
    ''' Resolves any address inside a segment to that segment's marker, via SegmentIndexMap and then
    ''' SegmentAddressMap. Returns Nothing before the maps exist, for index 0, for a start address
    ''' of 0, or when the start is missing from CompressableSegmentsByAddress.
    ''' </summary>
    Default Public ReadOnly Property SegmentByAddress(ByVal Address As UShort) As Common.DataMarker
        Get
            If SegmentIndexMap Is Nothing Then Return Nothing
            If SegmentAddressMap Is Nothing Then Return Nothing
            If CompressableSegmentsByAddress Is Nothing Then Return Nothing
            Dim Index As Byte = SegmentIndexMap(Address)
            If Index = 0 Then Return Nothing
            Dim Address2 As UShort = SegmentAddressMap(Index)
            If Address2 = 0 Then Return Nothing
            If Not CompressableSegmentsByAddress.ContainsKey(Address2) Then Return Nothing
            Return CompressableSegmentsByAddress.Item(Address2)
        End Get
    End Property
    Public Property Subroutines As List(Of Common.DataMarker)
    ''' <summary>
    ''' Instruction length at each instruction's start address, 0 elsewhere.
    ''' </summary>
    Public Property LengthMap As UShort()
    ''' <summary>
    ''' For each SPC address, the index of the compressible segment covering it; bytes outside every
    ''' segment stay 0.
    ''' </summary>
    Public Property SegmentIndexMap As Byte()
    Public Property SegmentAddressMap As UShort()
    ''' <summary>
    ''' 1 at the last byte of every parsed instruction; a candidate run must end on such a byte.
    ''' </summary>
    Public Property EOIMap As Byte()
    ''' <summary>
    ''' 1 at the last byte of an instruction whose first byte lies outside 80 to DF hex; a candidate
    ''' run may not end there.
    ''' </summary>
    Public Property BadEndByteMap As Byte()
    ''' <summary>
    ''' Two-byte prefix at instruction starts mapped to the start addresses, kept only for prefixes
    ''' seen at least twice.
    ''' </summary>
    Public Property BigQuickTable As Dictionary(Of UShort, List(Of UShort))
    ''' <summary>
    ''' Eight-byte value from MakeQword mapped to non-overlapping start addresses; HugeCountSort
    ''' orders these keys by descending occurrence count.
    ''' </summary>
    Public Property HugeQuickTable As Dictionary(Of ULong, List(Of UShort))
    Public Property HugeCountSort As List(Of ULong)
    ''' <summary>
    ''' Byte run, compared by content through ByteArrayComparer, mapped to its ascending,
    ''' non-overlapping start addresses; holds runs of 8 bytes and longer.
    ''' </summary>
    Public Property VariableQuickTable As Dictionary(Of Byte(), List(Of UShort))
    ''' <summary>
    ''' Chosen runs mapped to their occurrence addresses, in the order picked. SegmentsToCompress2
    ''' holds one marker per occurrence, and SegmentsToCompress3 holds the same markers inserted by
    ''' ascending address.
    ''' </summary>
    Public Property SegmentsToCompress As Dictionary(Of Byte(), List(Of UShort))
    Public Property SegmentsToCompress2 As List(Of Common.DataMarker)
    Public Property SegmentsToCompress3 As Dictionary(Of UShort, Common.DataMarker)
    Public Property FactoredRoutines As List(Of Byte())
    Public Property FactorLocationsByIndex As Dictionary(Of Integer, List(Of UShort))
    Public Property FactorIndexByAddress As Dictionary(Of UShort, Integer)
    Public Property SavingsDict As Dictionary(Of Byte(), Integer)
    ''' <summary>
    ''' For each old address, the number of bytes removed before it by the chosen replacements; a
    ''' pointer's new target is its old target minus this value.
    ''' </summary>
    Public Property AddressShifts As UShort()

    ''' <summary>
    ''' IsPrepped lets GoUsingVQT skip a second Prep; IsCompressed turns the prep and compression
    ''' steps into no-ops once ApplyCompression has run.
    ''' </summary>
    Private Property IsPrepped As Boolean = False
    Private Property IsCompressed As Boolean = False

    ''' <summary>
    ''' Copies the block into a zeroed 64 KiB image at its SPC address, so addresses read from the
    ''' data can index Data directly. A block that would run past FFFF hex makes the write throw,
    ''' because a MemoryStream over a fixed array cannot grow.
    ''' </summary>
    Public Sub New(ByVal SongDataBlock As NspcBlock)
        ReDim Me.Data(65535)

        Me.SongDataBlock = SongDataBlock
        BlockAddress = SongDataBlock.MapEntry.SpcAddress
        BlockLength = CUShort(SongDataBlock.Data.Length)
        Dim ms As New IO.MemoryStream(Data, True)
        Dim bw As New IO.BinaryWriter(ms)
        ms.Position = BlockAddress
        bw.Write(Me.SongDataBlock.Data)
        bw.Flush()
        bw.Close()
    End Sub

    ''' <summary>
    ''' Runs the full pipeline without touching SongDataBlock; the result is placed in
    ''' CompressedBlock.
    ''' </summary>
    Public Sub Compress()
        Prep()
        GoUsingVQT()
    End Sub

    ''' <summary>
    ''' Same as Compress, then swaps the result into SongDataBlock.
    ''' </summary>
    Public Sub CompressInPlace()
        Compress()
        ApplyInPlace()
    End Sub

    ''' <summary>
    ''' The order matters. GetMarkers fills Instructions and CompressableSegments, which every map
    ''' reads. MakeSegmentMaps must come before the quick tables that check segment bounds, and each
    ''' quick table is built from the previous one. Unless already compressed, this rebuilds
    ''' everything even if prep has run before.
    ''' </summary>
    Public Sub Prep()
        If IsCompressed Then Exit Sub

        CompressedBlockLength = 0

        GetMarkers()
        MakeLengthMap()
        MakeEOIMap()
        MakeBadEndByteMap()
        MakeSegmentMaps()
        MakeBigQuickTable()
        MakeHugeQuickTable()
        MakeVariableQuickTable()

        IsPrepped = True
    End Sub

    ''' <summary>
    ''' After a run is chosen, removes each of its occurrences from the compressible segments so
    ''' that no later pick can overlap it. It then rebuilds the segment maps and all three quick
    ''' tables from the shortened segments. Example: segment 1000 hex, 40 hex long, with a 0C-byte
    ''' run at 1010 and 1028 becomes the pieces 1000 (10 long), 101C (0C long) and 1034 (0C long).
    ''' </summary>
    Private Sub ReprepVQT(ByVal Buffer As Byte())
        If IsCompressed Then Exit Sub

        Dim Locations As List(Of UShort) = VariableQuickTable(Buffer)
        Dim Len As Integer = Buffer.Length

        Dim LookupByAddress As New Dictionary(Of UShort, Integer)
        Dim LookupByIndex As New Dictionary(Of Integer, List(Of UShort))
        For Each Loc As UShort In Locations.ToArray
            Dim Index As Integer = SegmentIndexMap(Loc)
            LookupByAddress.Add(Loc, Index)
            If Not LookupByIndex.ContainsKey(Index) Then LookupByIndex.Add(Index, New List(Of UShort))
            LookupByIndex(Index).Add(Loc)
        Next
        ' Occurrences within a segment are handled in ascending order, so LastAddr only moves
        ' forward.
        For Each key As Integer In LookupByIndex.Keys.ToArray
            LookupByIndex(key).Sort()
        Next

        Dim Segs As Common.DataMarker() = CompressableSegments.ToArray
        Dim NewSegments As New List(Of Common.DataMarker)
        Dim LastAddr As UShort = 0

        For CurrSegIndex As Integer = 0 To Segs.Length - 1
            Dim CurrSeg As Common.DataMarker = Segs(CurrSegIndex)
            ' CurrSegIndex matches the SegmentIndexMap value because MakeSegmentMaps numbers
            ' segments by their list position.
            If LookupByIndex.ContainsKey(CurrSegIndex) Then
                'current segment contains markers, so cut and/or skip as desired!
                Dim SmallSegs As New List(Of Common.DataMarker)
                Dim SkipSegs As New List(Of Common.DataMarker)
                LastAddr = CurrSeg.Address
                For Each StartAddress As UShort In LookupByIndex(CurrSegIndex)
                    ' A piece is emitted only when there is a gap; an occurrence at the segment
                    ' start, or directly after another occurrence, yields no piece.
                    If StartAddress > LastAddr Then
                        SmallSegs.Add(New Common.DataMarker(LastAddr, CUShort(StartAddress - LastAddr)))
                    End If
                    SkipSegs.Add(New Common.DataMarker(StartAddress, CUShort(Len)))
                    LastAddr = CUShort(StartAddress + Len)
                Next

                ' Keeps the tail after the last occurrence, if any remains.
                If LastAddr < CUShort(CurrSeg.Address + CurrSeg.Length) Then
                    SmallSegs.Add(New Common.DataMarker(LastAddr, CUShort(CUShort(CurrSeg.Address + CurrSeg.Length) - LastAddr)))
                End If

                NewSegments.AddRange(SmallSegs)
            Else
                'current segment does not contain markers, so leave as is
                NewSegments.Add(CurrSeg)
            End If
        Next

        CompressableSegments.Clear()
        CompressableSegments = NewSegments

        ' Rebuilt to match the new pieces, because SegmentByAddress looks up segments by their
        ' start address.
        CompressableSegmentsByAddress.Clear()
        For Each Marker In CompressableSegments
            CompressableSegmentsByAddress.Add(Marker.Address, Marker)
        Next

        ' Rebuilt in the same order as in Prep. Instructions, EOIMap and BadEndByteMap stay as
        ' parsed, because the bytes in Data do not change here.
        MakeSegmentMaps()
        MakeBigQuickTable()
        MakeHugeQuickTable()
        MakeVariableQuickTable()
    End Sub

    ''' <summary>
    ''' Greedy loop. Each pass takes the run with the largest CalcSavings, records its estimate and
    ''' occurrences, and removes those occurrences through ReprepVQT, so later estimates count only
    ''' the data still available. The loop ends when FindVQTBestSavings returns Nothing, and all
    ''' choices are then applied at once.
    ''' </summary>
    Public Sub GoUsingVQT()
        If IsCompressed Then Exit Sub
        If Not IsPrepped Then Prep()

        ' Keyed by content, so two arrays with equal bytes count as the same run.
        SegmentsToCompress = New Dictionary(Of Byte(), List(Of UShort))(Common.ByteArrayComparer.Default)
        SegmentsToCompress2 = New List(Of Common.DataMarker)
        SavingsDict = New Dictionary(Of Byte(), Integer)(Common.ByteArrayComparer.Default)
        Dim Passes As Integer = 0
        Dim BestArray As Byte()
        Dim Savings As Double
        Dim Total As Integer
        While True
            BestArray = FindVQTBestSavings()
            If BestArray Is Nothing Then Exit While
            Passes += 1
            SavingsDict.Add(BestArray, CalcSavings(BestArray))
            AddSegmentToCompress(BestArray)
            ReprepVQT(BestArray)
        End While
        Total = CalcTotalSavings()
        Savings = CDbl(Total) / CDbl(BlockLength)

        ApplyCompression()
    End Sub

    ''' <summary>
    ''' Compresses with only the single best run and no ReprepVQT pass. If no run reaches
    ''' MinSavings, nothing is applied and CompressedBlock is left as it was.
    ''' </summary>
    Public Sub GoUsingVQT1Pass()
        If Not IsPrepped Then Prep()

        Dim BestArray As Byte() = FindVQTBestSavings()
        If BestArray IsNot Nothing Then
            SegmentsToCompress = New Dictionary(Of Byte(), List(Of UShort))(Common.ByteArrayComparer.Default)
            SegmentsToCompress2 = New List(Of Common.DataMarker)
            AddSegmentToCompress(BestArray)
            ApplyCompression()
        End If
    End Sub

    ''' <summary>
    ''' Records a chosen segment with its table of addresses, and a marker for each address.
    ''' </summary>
    Private Sub AddSegmentToCompress(BestArray As Byte())
        ' The stored list is the one held by VariableQuickTable. ReprepVQT builds new tables with
        ' new lists, so later passes do not alter this record.
        SegmentsToCompress.Add(BestArray, VariableQuickTable(BestArray))
        For Each Marker As UShort In VariableQuickTable(BestArray)
            SegmentsToCompress2.Add(New Common.DataMarker(Marker, CUShort(BestArray.Length)))
        Next
    End Sub

    ''' <summary>
    ''' Debug view: lists the remaining (U) and replaced (C) spans in address order, with inclusive
    ''' end addresses, in a message box. Lookup.Add throws if a remaining segment and an occurrence
    ''' share a start address.
    ''' </summary>
    Private Sub DumpSegments()
        Dim SB As New Text.StringBuilder
        Dim UncompressedStarts As New List(Of UShort)
        Dim CompressedStarts As New List(Of UShort)
        Dim AllStarts As New List(Of UShort)
        Dim Lookup As New Dictionary(Of UShort, Common.DataMarker)

        For Each m In CompressableSegments
            UncompressedStarts.Add(m.Address)
            Lookup.Add(m.Address, m)
        Next
        For Each m In SegmentsToCompress2
            CompressedStarts.Add(m.Address)
            Lookup.Add(m.Address, m)
        Next

        AllStarts.AddRange(UncompressedStarts)
        AllStarts.AddRange(CompressedStarts)
        AllStarts.Sort()


        For Each u In AllStarts
            Dim Mode As Boolean = CompressedStarts.Contains(u)
            If CompressedStarts.Contains(u) Then
                Mode = True
            ElseIf UncompressedStarts.Contains(u) Then
                Mode = False
            Else
                Throw New Exception("!?")
            End If

            Dim m = Lookup(u)
            Dim ub As UShort = CUShort(m.Address + (m.Length - 1))

            If Mode Then
                SB.Append("C ")
            Else
                SB.Append("U ")
            End If

            SB.AppendLine(String.Format("{0}-{1}", m.Address.ToString("X4"), ub.ToString("X4")))
        Next

        MsgBox(SB.ToString)
    End Sub

    ''' <summary>
    ''' Builds the cumulative shift table used to relocate pointers. Occurrences are visited in
    ''' ascending address order. Every address up to and including an occurrence's LastAddress gets
    ''' the bytes saved by earlier occurrences, and the shift then grows by that occurrence's length
    ''' minus the 4 bytes that replace it. Example: occurrences of 12 and 10 bytes give shift 0 up
    ''' to the first one's end, 8 up to the second one's end, and 14 for everything after.
    ''' </summary>
    Private Sub MakeAddressShifts()
        ReDim Me.AddressShifts(65535)

        Dim OA As New List(Of UShort)
        Dim Lookup As New Dictionary(Of UShort, Common.DataMarker)
        For Each M In SegmentsToCompress2
            Lookup.Add(M.Address, M)
            OA.Add(M.Address)
        Next
        OA.Sort()
        ' ApplyCompression walks these keys to copy the data, and relies on their being inserted
        ' in sorted order.
        SegmentsToCompress3 = New Dictionary(Of UShort, Common.DataMarker)
        For Each OV In OA
            SegmentsToCompress3.Add(OV, Lookup(OV))
        Next

        Dim PrevAddr As UShort = 0
        Dim Shift As UShort = 0
        For Each OV In OA
            Dim M = SegmentsToCompress3(OV)
            ' PrevAddr restarts just past the previous occurrence, so the ranges cover 0 to FFFF
            ' hex without gaps.
            For i As Integer = PrevAddr To M.LastAddress
                AddressShifts(i) = Shift
            Next
            PrevAddr = CUShort(M.LastAddress + 1)
            Shift = CUShort(Shift + (M.Length - 4))
        Next
        For i As Integer = PrevAddr To &HFFFF
            AddressShifts(i) = Shift
        Next
    End Sub

    ''' <summary>
    ''' Numbers each chosen run by its position among the SegmentsToCompress keys. FactoredRoutines
    ''' holds the run bytes in that order, and FactorIndexByAddress maps each occurrence address to
    ''' its run's number, which ApplyCompression uses to patch in the right address. Lookup.Add
    ''' throws if two runs claim the same address.
    ''' </summary>
    Private Sub GetFactoredRoutines()
        Me.FactoredRoutines = New List(Of Byte())
        Me.FactorLocationsByIndex = New Dictionary(Of Integer, List(Of UShort))
        Dim Lookup As New Dictionary(Of UShort, Integer)
        Dim Addresses As New List(Of UShort)
        Me.FactorIndexByAddress = New Dictionary(Of UShort, Integer)

        Dim OA As Byte()() = SegmentsToCompress.Keys.ToArray
        For iFac As Integer = 0 To OA.Length - 1
            Dim Fac As Byte() = OA(iFac)

            FactoredRoutines.Add(Fac)
            FactorLocationsByIndex.Add(iFac, New List(Of UShort))

            For Each Addr As UShort In SegmentsToCompress(Fac)
                FactorLocationsByIndex(iFac).Add(Addr)
                Lookup.Add(Addr, iFac)
                Addresses.Add(Addr)
            Next
        Next
        Addresses.Sort()
        For Each Addr As UShort In Addresses
            FactorIndexByAddress.Add(Addr, Lookup(Addr))
        Next
    End Sub

    ''' <summary>
    ''' Shifts must exist before pointers are rewritten, and pointers are rewritten in Data before
    ''' it is copied, so the copied words already hold their new targets. The block is then rebuilt
    ''' in a second image at the same base: unchanged bytes are copied, each occurrence becomes EF,
    ''' a placeholder word and 01, the tail is copied, and each run is appended once followed by a 0
    ''' byte. Finally the placeholders are filled with the appended runs' addresses.
    ''' </summary>
    Public Sub ApplyCompression()
        If IsCompressed Then Exit Sub

        MakeAddressShifts()
        ApplyPointerChanges()
        GetFactoredRoutines()
        Dim CompressedData As Byte() = New Byte(65535) {}
        Dim Pointers As New Dictionary(Of UShort, Integer)
        Dim FR As New List(Of UShort)
        Dim L As UShort

        Using ms As New IO.MemoryStream(Me.Data), br As New IO.BinaryReader(ms)
            Using ms2 As New IO.MemoryStream(CompressedData, 0, 65535, True), bw As New IO.BinaryWriter(ms2)
                ms.Position = BlockAddress
                ms2.Position = BlockAddress

                ' Keys were inserted in ascending address order, so each occurrence lies at or
                ' after the read position.
                For Each O As UShort In SegmentsToCompress3.Keys.ToArray
                    ' Bytes between the read position and the occurrence are copied unchanged.
                    Dim Offset As UShort = CUShort(O - ms.Position)
                    Dim B1 As Byte() = br.ReadBytes(Offset)
                    bw.Write(B1)

                    Dim Seg As Common.DataMarker = SegmentsToCompress3(O)
                    ' ms.Position now equals O, the address of the occurrence.
                    Dim Fac As Integer = FactorIndexByAddress(CUShort(ms.Position))
                    ' Skipping the whole occurrence in the source while writing only 4 bytes
                    ' produces the shift of Length minus 4 that AddressShifts recorded.
                    ms.Seek(Seg.Length, IO.SeekOrigin.Current)

                    'Add pointer
                    WriteByte(bw, &HEF)
                    ' Remembers where the address word goes and which run it must point to.
                    Pointers.Add(CUShort(ms2.Position), Fac)
                    WriteUInt16(bw, 0)
                    WriteByte(bw, 1)
                Next

                ' Copies whatever follows the last occurrence, up to the original block end.
                If ms.Position < CUShort(BlockAddress + BlockLength) Then
                    Dim Offset As UShort = CUShort(CUShort(BlockAddress + BlockLength) - ms.Position)
                    Dim B1 As Byte() = br.ReadBytes(Offset)
                    bw.Write(B1)
                End If


                ' Runs are appended after the shortened data, so their addresses depend on every
                ' replacement made above.
                For [iF] As Integer = 0 To FactoredRoutines.Count - 1
                    Dim Fac As Byte() = FactoredRoutines([iF])
                    Dim FacAddr As UShort = CUShort(ms2.Position)
                    FR.Add(FacAddr)
                    bw.Write(Fac)
                    WriteByte(bw, 0)
                Next
                ' Example: a 1024-byte block whose replacements save 14 bytes, plus one appended
                ' 12-byte run and its 0 byte, gives L = 1024 - 14 + 13 = 1023.
                L = CUShort(ms2.Position - BlockAddress)
                ' Each placeholder is overwritten with the final address of its run. These
                ' addresses need no shift, since the runs did not exist in the source layout.
                For Each key In Pointers.Keys
                    Dim pos As Integer = Pointers(key)
                    Dim val As UShort = FR(pos)
                    ms2.Position = key
                    WriteUInt16(bw, val)
                Next

                bw.Close()
            End Using
            br.Close()
        End Using

        ' The new block keeps the source block's SPC address and ROM offset but takes the new
        ' length L.
        Me.CompressedBlock = New NspcBlock()
        ReDim Me.CompressedBlock.Data(L - 1)
        Buffer.BlockCopy(CompressedData, BlockAddress, Me.CompressedBlock.Data, 0, L)
        Me.CompressedBlock.MapEntry = New AddressMapEntry(Me.SongDataBlock.MapEntry.SpcAddress, Me.SongDataBlock.MapEntry.RomBlockOffset, L, False)
        IsCompressed = True
    End Sub

    ''' <summary>
    ''' Rewrites every recorded pointer in Data to its target's address after compression, using the
    ''' shift at the old target. Example: a pointer to 1300 hex with a shift of 14 becomes 12F2 hex.
    ''' The pointer words stay at their old addresses here; the copy in ApplyCompression moves them
    ''' along with the surrounding data.
    ''' </summary>
    Private Sub ApplyPointerChanges()
        For Each Addr As UShort In Pointers
            Dim Value As UShort = ReadUInt16(Data, Addr)
            Dim NewValue As UShort = CUShort(Value - AddressShifts(Value))
            SetUInt16(Data, Addr, NewValue)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the source block's data and map entry with the compressed ones; does nothing until
    ''' compression has run.
    ''' </summary>
    Public Sub ApplyInPlace()
        If Not IsCompressed Then Exit Sub
        With Me.SongDataBlock
            .Data = Me.CompressedBlock.Data
            .MapEntry = Me.CompressedBlock.MapEntry
        End With
    End Sub

    ''' <summary>
    ''' Debug view of a log keyed by pointer address that holds old and new values; only changed
    ''' entries are shown, with their pointer type. Every key must be present in PointersAndTypes.
    ''' </summary>
    Private Sub DumpChangeLog(ByVal log As Dictionary(Of UShort, UShort()))
        Dim SB As New Text.StringBuilder
        For Each k In log.Keys
            If log(k)(0) <> log(k)(1) Then
                Dim t As String = PtrTypeToString(PointersAndTypes(k))
                SB.AppendLine(String.Format("{0}: {1} -> {2} ({3})", k.ToString("X4"), log(k)(0).ToString("X4"), log(k)(1).ToString("X4"), t))
            End If
        Next
        MsgBox(SB.ToString)
    End Sub

    ''' <summary>
    ''' Returns a display name for a pointer type; unknown values give ???.
    ''' </summary>
    Private Function PtrTypeToString(ByVal pt As PointerTypes) As String
        Select Case pt
            Case PointerTypes.Routine
                Return "Routine"
            Case PointerTypes.Sheet
                Return "Sheet"
            Case PointerTypes.Song
                Return "Song"
            Case PointerTypes.Subroutine
                Return "Subroutine"
            Case Else
                Return "???"
        End Select
    End Function

    ''' <summary>
    ''' Indexed by address, so a length can be looked up without searching Instructions.
    ''' </summary>
    Private Sub MakeLengthMap()
        ReDim LengthMap(65535)
        For Each Instruction As Common.DataMarker In Instructions
            LengthMap(Instruction.Address) = Instruction.Length
        Next
    End Sub

    ''' <summary>
    ''' Numbers segments by their position in CompressableSegments, the same numbering ReprepVQT
    ''' relies on. The index is stored as a Byte, which is why more than 255 segments throws. Every
    ''' byte of a segment maps to its index, so later code can check that a window stays inside one
    ''' segment by comparing the indexes of its first and last bytes.
    ''' </summary>
    Private Sub MakeSegmentMaps()
        ReDim SegmentIndexMap(65535)
        ReDim SegmentAddressMap(CompressableSegments.Count - 1)
        Clear(SegmentIndexMap)
        Clear(SegmentAddressMap)

        If CompressableSegments.Count > 255 Then Throw New Exception("unable to handle more than 255 segments")

        For SegIndex As Byte = 0 To CByte(CompressableSegments.Count - 1)
            Dim Segment As Common.DataMarker = CompressableSegments.Item(SegIndex)
            SegmentAddressMap(SegIndex) = Segment.Address
            For BlockAddress As Integer = Segment.Address To Segment.Address + Segment.Length - 1
                SegmentIndexMap(BlockAddress) = SegIndex
            Next
        Next
    End Sub

    ''' <summary>
    ''' Example: a 3-byte instruction at 1200 hex marks 1202 hex.
    ''' </summary>
    Private Sub MakeEOIMap()
        ReDim EOIMap(65535)
        For Each inst As Common.DataMarker In Instructions
            EOIMap(CInt(inst.Address + (inst.Length - 1))) = 1
        Next
    End Sub

    ''' <summary>
    ''' Tests the instruction's first byte but marks its last byte, since that is where a candidate
    ''' run would end.
    ''' </summary>
    Private Sub MakeBadEndByteMap()
        ReDim BadEndByteMap(65535)
        For Each inst As Common.DataMarker In Instructions
            Dim x As Byte = Data(CInt(inst.Address))
            If x < &H80 OrElse x > &HDF Then
                BadEndByteMap(CInt(inst.Address + (inst.Length - 1))) = 1
            End If
        Next
    End Sub

#Region "Data Marker Gathering"

    ''' <summary>
    ''' Walks the block's structure from BlockAddress: a table of song pointers, each song's header
    ''' of sheet pointers ended by a zero word, groups of eight routine pointers, and the
    ''' instruction stream of each routine. Each pointer location goes into Pointers with its type,
    ''' each instruction into Instructions, and each routine body up to a stop byte becomes a
    ''' compressible segment.
    ''' </summary>
    Private Sub GetMarkers()
        Using ms As New IO.MemoryStream(Me.Data), br As New IO.BinaryReader(ms)
            Dim c As UShort
            Songs = New List(Of Common.DataMarker)
            Routines = New List(Of Common.DataMarker)
            Instructions = New List(Of Common.DataMarker)
            InstructionsByAddress = New Dictionary(Of UShort, Common.DataMarker)
            Pointers = New List(Of UShort)
            PointersAndTypes = New Dictionary(Of UShort, PointerTypes)
            Sequences = New List(Of Common.DataMarker)
            SequencesItems = New List(Of Common.DataMarker)
            CompressableSegments = New List(Of Common.DataMarker)
            CompressableSegmentsByAddress = New Dictionary(Of UShort, Common.DataMarker)
            Subroutines = New List(Of Common.DataMarker)
            Dim SongStartOffsets As New List(Of UShort)

            c = CUShort(CUShort(BlockAddress + BlockLength) - 2) 'start assuming song header end is at block end - 2 (i.e. one song with no terminator)

            ms.Position = BlockAddress

            'run through song headers and set c to the start address of the first sequence
            While ms.Position < c
                ' The location of each table word is recorded as a Song pointer; the word itself
                ' is a song's start address.
                If Not Pointers.Contains(CUShort(ms.Position)) Then Pointers.Add(CUShort(ms.Position))
                If Not PointersAndTypes.ContainsKey(CUShort(ms.Position)) Then PointersAndTypes.Add(CUShort(ms.Position), PointerTypes.Song)

                Dim value As UShort = br.ReadUInt16()
                If Not SongStartOffsets.Contains(value) Then SongStartOffsets.Add(value)
                ' Only targets inside the block lower c, so the table ends where the first song
                ' begins. Example: if a block at 5800 hex has 5806 hex as its first word, c
                ' becomes 5806, and the words at 5800, 5802 and 5804 are read as song pointers.
                If value < c AndAlso value >= BlockAddress Then c = value
            End While

            'SongStartOffsets now has a list of all song start addresses
            'c is now set to the lowest song start address

            Dim SeqStarts As New List(Of UShort)

            For Each SongStart As UShort In SongStartOffsets
                ms.Position = SongStart
                Dim NewDM As Common.DataMarker
                Dim ThisAddress As UShort
                NewDM = New Common.DataMarker(SongStart)
                ThisAddress = CUShort(ms.Position)

                'read sequence pointers in current song header
                Do
                    Dim xp As UShort
                    Dim xls As UShort
                    Dim NewDM2 As Common.DataMarker
                    NewDM2 = New Common.DataMarker(CUShort(ms.Position))
                    xp = CUShort(ms.Position)
                    xls = 2
                    Dim w As UShort = br.ReadUInt16()
                    ' A zero word ends the header.
                    If w = 0 Then Exit Do
                    ' A word of FF makes this item 4 bytes long and records the following word as
                    ' a Sheet pointer.
                    If w = &HFF Then
                        xls = 4
                        If Not Pointers.Contains(CUShort(ms.Position)) Then Pointers.Add(CUShort(ms.Position))
                        If Not PointersAndTypes.ContainsKey(CUShort(ms.Position)) Then PointersAndTypes.Add(CUShort(ms.Position), PointerTypes.Sheet)
                    Else
                        ' Any other nonzero word is itself a pointer, at the position just read.
                        If Not Pointers.Contains(CUShort(ms.Position - 2)) Then Pointers.Add(CUShort(ms.Position - 2))
                        If Not PointersAndTypes.ContainsKey(CUShort(ms.Position - 2)) Then PointersAndTypes.Add(CUShort(ms.Position - 2), PointerTypes.Sheet)
                    End If
                    SequencesItems.Add(New Common.DataMarker(xp, xls))
                Loop
                'end read sequence pointers in current song header
                '(some sequence pointers may not be processed)

                Sequences.Add(New Common.DataMarker(ThisAddress, CUShort(ms.Position - ThisAddress)))

                'process sequences beyond the current song header until

                'ms.Position >= start of the first unprocessed sequence pointer
                'processed sequence pointers are not used as a termination marker

                Dim StartOfSeq As UShort
                StartOfSeq = CUShort(ms.Position)

                'when BlockMaxEndAddress is used:
                'BlockMaxEndAddress is initially the address of the start of the sequence
                ' pointer after the song header for SongStartOffsets(0)
                'after processing a sequence header or sequence(s), BlockMaxEndAddress will
                ' match some position in ms that is after one or more sequence pointers (or
                ' after the song header end)
                'any sequence pointers that we've seen so far are then either ignored or
                ' used to reduce BlockMaxEndAddress

                Dim BlockMaxEndAddress As UShort

                ' Reset for each song. It starts at the block end minus 2 and is lowered by each
                ' routine target inside the block, so reading stops at the first routine body.
                BlockMaxEndAddress = CUShort(CUShort(BlockAddress + BlockLength) - 2)
                Dim AllSeqOffsets As New List(Of UShort)

                While CUShort(ms.Position) < BlockMaxEndAddress
                    'we have not reached the start of the first sequence pointer that we need to process

                    'process current sequence
                    'end code processes sequence data, starting from position in ms

                    Dim NumOffsets As Integer = 0
                    ' Each group holds eight words; zero words are empty entries and are not
                    ' recorded.
                    Do
                        Dim ap As UShort
                        ap = CUShort(ms.Position)
                        Dim v = br.ReadUInt16()
                        If v <> 0 Then
                            If Not Pointers.Contains(ap) Then Pointers.Add(ap)
                            If Not PointersAndTypes.ContainsKey(ap) Then PointersAndTypes.Add(ap, PointerTypes.Routine)
                            If Not AllSeqOffsets.Contains(v) Then AllSeqOffsets.Add(v)
                            ' Example: if the header ends at 5810 hex and the first group points
                            ' at 5830 hex, the groups at 5810 and 5820 are read, 16 bytes each,
                            ' and the loop stops at 5830.
                            If v < BlockMaxEndAddress AndAlso v >= BlockAddress Then BlockMaxEndAddress = v
                        End If
                        NumOffsets += 1
                    Loop While NumOffsets < 8

                End While

                ' Sorting lets each target's parse stop at the next higher target.
                AllSeqOffsets.Sort()

                For Each ao As UShort In AllSeqOffsets
                    ' Targets already parsed, for example by an earlier song, are skipped so their
                    ' instructions are added once; InstructionsByAddress.Add would otherwise
                    ' throw.
                    If InstructionsByAddress.ContainsKey(ao) Then Continue For
                    Dim pos As Integer = AllSeqOffsets.IndexOf(ao)
                    Dim Length As UShort = CUShort(CUShort(BlockAddress + BlockLength) - ao)
                    Dim ub As UShort = CUShort(BlockAddress + BlockLength)
                    ' ub is the next higher target, or the block end for the last target.
                    If pos < (AllSeqOffsets.Count - 1) Then
                        Dim v As UShort = AllSeqOffsets(pos + 1)
                        If v > 0 Then
                            Length = CUShort(v - ao)
                            ub = v
                        End If
                    End If
                    ms.Position = ao
                    Dim RoutineStart As UShort = CUShort(ms.Position)
                    While ms.Position < ub
                        Dim ac As UShort = CUShort(ms.Position)
                        Dim x As Byte = PeekByte(br)
                        Dim c2 As Commands = SMME.NSPC.Instructions.Instruction.ByteToCommand(x)
                        Dim Size As Integer
                        ' A note-length command takes one more byte only when the next byte is 1
                        ' to 127, below MaxWindowBytes; at ub minus 1 the next byte is not read.
                        If c2 = Commands.NoteLength Then
                            If ac >= ub - 1 Then
                                Size = 0
                            Else
                                br.ReadByte()
                                Dim v As Byte = br.ReadByte()
                                ' Rewinds to the instruction start, since the Seek below advances
                                ' by Size from there.
                                ms.Position = ms.Position - 2
                                If v > 0 AndAlso v < MaxWindowBytes Then
                                    Size = 2
                                Else
                                    Size = 1
                                End If
                            End If
                        Else
                            ' Other commands get their fixed length; a length of zero or less
                            ' stops parsing with an exception.
                            Size = SMME.NSPC.Instructions.Instruction.CommandToByteLength(c2)
                            If Size <= 0 Then
                                Throw New Exception()
                            End If
                        End If
                        Dim DM As New Common.DataMarker(ac, CUShort(Size))

                        Instructions.Add(DM)
                        InstructionsByAddress.Add(ac, DM)

                        ' Blocks that already contain subroutine calls are rejected.
                        If c2 = Commands.ExecSubroutine Then
                            Throw New NotImplementedException("Can't yet compress blocks that already contain subroutines")
                        ElseIf c2 = Commands.Stop Then
                            Dim Temp2 As UShort = CUShort(ms.Position)
                            ms.Seek(1, IO.SeekOrigin.Current)
                            If Temp2 > RoutineStart Then
                                Dim DM2 As New Common.DataMarker(RoutineStart, CUShort(Temp2 - RoutineStart))
                                CompressableSegments.Add(DM2)
                                CompressableSegmentsByAddress.Add(DM2.Address, DM2)
                            End If
                            RoutineStart = CUShort(ms.Position)
                            Exit While
                        End If

                        ms.Seek(Size, IO.SeekOrigin.Current)
                    End While

                    ' A routine that reaches ub without a stop byte still yields its remaining run
                    ' as a segment.
                    If ms.Position > RoutineStart Then
                        Dim DM2 As New Common.DataMarker(RoutineStart, CUShort(ms.Position - RoutineStart))
                        CompressableSegments.Add(DM2)
                        CompressableSegmentsByAddress.Add(DM2.Address, DM2)
                    End If
                    ' Routine spans include the stop byte.
                    Routines.Add(New Common.DataMarker(ao, CUShort(ms.Position - ao)))

                Next


                ' The song's length reaches from its header to the end of the last routine parsed
                ' for it.
                NewDM.Length = CUShort(ms.Position - SongStart)
                Songs.Add(NewDM)
            Next

            SeqStarts.Sort()

            ' Parses each address in SeqStarts as a subroutine with the same instruction rules,
            ' bounded by the next start or the block end; a nested subroutine call throws.
            For Each ss As UShort In SeqStarts
                Dim pos As Integer = SeqStarts.IndexOf(ss)
                Dim Length As UShort = CUShort(CUShort(BlockAddress + BlockLength) - ss)
                Dim ub As UShort = CUShort(BlockAddress + BlockLength)
                If pos < (SeqStarts.Count - 1) Then
                    Dim v As UShort = SeqStarts(pos + 1)
                    If v > 0 Then
                        Length = CUShort(v - ss)
                        ub = v
                    End If
                End If
                ms.Position = ss
                While ms.Position < ub
                    Dim ac As UShort = CUShort(ms.Position)
                    Dim x As Byte = PeekByte(br)
                    Dim c2 As Commands = SMME.NSPC.Instructions.Instruction.ByteToCommand(x)
                    Dim Size As Integer
                    If c2 = Commands.NoteLength Then
                        If ac >= ub - 1 Then
                            Size = 0
                        Else
                            br.ReadByte()
                            Dim v As Byte = br.ReadByte()
                            ms.Position = ms.Position - 2
                            If v > 0 AndAlso v < MaxWindowBytes Then
                                Size = 2
                            Else
                                Size = 1
                            End If
                        End If
                    Else
                        Size = SMME.NSPC.Instructions.Instruction.CommandToByteLength(c2)
                        If Size <= 0 Then
                            Throw New Exception()
                        End If
                    End If
                    Dim DM As New Common.DataMarker(ac, CUShort(Size))

                    Instructions.Add(DM)
                    InstructionsByAddress.Add(ac, DM)

                    If c2 = Commands.ExecSubroutine Then
                        Throw New Exception("EXEC command found in subroutine")
                    ElseIf c2 = Commands.Stop Then
                        ms.Seek(1, IO.SeekOrigin.Current)
                        Exit While
                    End If

                    ms.Seek(Size, IO.SeekOrigin.Current)
                End While

                Subroutines.Add(New Common.DataMarker(ss, CUShort(ms.Position - ss)))
            Next

            ' Pointers is sorted ascending, and the marker lists use DataMarker.Sorter. This order
            ' of CompressableSegments becomes the segment numbering in MakeSegmentMaps.
            Dim Sorter As New Common.DataMarker.Sorter

            Songs.Sort(Sorter)
            Pointers.Sort()
            Sequences.Sort(Sorter)
            SequencesItems.Sort(Sorter)
            Routines.Sort(Sorter)
            CompressableSegments.Sort(Sorter)
            Instructions.Sort(Sorter)
            Subroutines.Sort(Sorter)

            br.Close()
        End Using
    End Sub

    ''' <summary>
    ''' First filter for repeats: groups instruction start addresses by their first two bytes, so
    ''' every candidate run begins on an instruction boundary. A start counts only if both bytes
    ''' share a nonzero segment index, and prefixes seen once are dropped, since a run needs at
    ''' least two occurrences.
    ''' </summary>
    Private Sub MakeBigQuickTable()
        BigQuickTable = New Dictionary(Of UShort, List(Of UShort))
        For Each i In Instructions
            If (SegmentIndexMap(i.Address) <> 0) AndAlso (SegmentIndexMap(i.Address) = SegmentIndexMap(i.Address + 1)) Then
                Dim BigWord As UShort = MakeWord(Data(i.Address), Data(i.Address + 1))
                If Not BigQuickTable.ContainsKey(BigWord) Then BigQuickTable.Add(BigWord, New List(Of UShort))
                BigQuickTable(BigWord).Add(i.Address)
            End If
        Next


        For Each key As UShort In BigQuickTable.Keys.ToArray
            If BigQuickTable(key).Count < 2 Then BigQuickTable.Remove(key)
        Next
    End Sub

    ''' <summary>
    ''' Extends each two-byte candidate to 8 bytes when the whole window stays in one segment (the
    ''' same index at ad and ad + 7), groups the windows by their 8-byte value, and again drops
    ''' values seen only once.
    ''' </summary>
    Private Sub MakeHugeQuickTable()
        HugeQuickTable = New Dictionary(Of ULong, List(Of UShort))
        For Each key As UShort In BigQuickTable.Keys.ToArray
            For Each ad As UShort In BigQuickTable(key).ToArray
                If SegmentIndexMap(ad) = SegmentIndexMap(ad + 7) Then
                    Dim thing As ULong = MakeQword(Data(ad), Data(ad + 1), Data(ad + 2), Data(ad + 3), Data(ad + 4), Data(ad + 5), Data(ad + 6), Data(ad + 7))
                    If Not HugeQuickTable.ContainsKey(thing) Then HugeQuickTable.Add(thing, New List(Of UShort))
                    HugeQuickTable(thing).Add(ad)
                End If
            Next
        Next

        For Each key As ULong In HugeQuickTable.Keys.ToArray
            If HugeQuickTable(key).Count < 2 Then HugeQuickTable.Remove(key)
        Next

        ' HugeCountSort lists keys by descending occurrence count; the counts are taken before
        ' overlapping occurrences are removed below.
        Dim CountList As New List(Of ULong)
        For Each l In HugeQuickTable.Values.ToArray
            Dim c = l.Count
            If Not CountList.Contains(CULng(c)) Then CountList.Add(CULng(c))
        Next
        CountList.Sort()
        CountList.Reverse()
        HugeCountSort = New List(Of ULong)
        For Each i In CountList.ToArray
            Dim num As Integer = CInt(i)
            For Each key In HugeQuickTable.Keys.ToArray
                If HugeQuickTable(key).Count = num Then HugeCountSort.Add(key)
            Next
        Next

        For Each key In HugeQuickTable.Keys.ToArray
            HugeQuickTable(key).Sort()
        Next

        ' An occurrence closer than 8 bytes to the last kept one overlaps it and is dropped.
        ' Example: 1000, 1004 and 1008 hex keep 1000 and 1008.
        For Each key In HugeQuickTable.Keys.ToArray
            Dim LastAddress As Integer = -8
            For Each Addr In HugeQuickTable(key).ToArray
                If (Addr - LastAddress) < 8 Then
                    HugeQuickTable(key).Remove(Addr)
                Else
                    LastAddress = Addr
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Grows candidate runs one byte at a time, starting from the 8-byte table. Each round extends
    ''' every surviving occurrence by one byte, regroups them by content, and keeps groups with two
    ''' or more non-overlapping occurrences. Every length that still has such groups is added, so a
    ''' run and its shorter prefixes can both be present. The loop stops at the first length with no
    ''' group left.
    ''' </summary>
    Private Sub MakeVariableQuickTable()
        Me.VariableQuickTable = New Dictionary(Of Byte(), List(Of UShort))(Common.ByteArrayComparer.Default)
        For Each hqk As ULong In HugeQuickTable.Keys
            ' Each 8-byte key becomes a byte-array key, and its address list is copied, so edits
            ' here leave HugeQuickTable as it is.
            VariableQuickTable.Add(BitConverter.GetBytes(hqk), New List(Of UShort)(HugeQuickTable(hqk)))
        Next

        Dim CurrentLength = 8
        Dim PrevVariableList = Me.VariableQuickTable
        Dim CurrVariableList As Dictionary(Of Byte(), List(Of UShort)) = Nothing

        While True
            CurrentLength += 1

            CurrVariableList = New Dictionary(Of Byte(), List(Of UShort))(Common.ByteArrayComparer.Default)

            'populate new variable-length list with stuff

            For Each key As Byte() In PrevVariableList.Keys.ToArray
                For Each u As UShort In PrevVariableList(key).ToArray
                    ' The longer window must still end inside the same segment.
                    If SegmentIndexMap(u) = SegmentIndexMap(u + (CurrentLength - 1)) Then
                        Dim new_k(CurrentLength - 1) As Byte
                        Buffer.BlockCopy(Data, u, new_k, 0, CurrentLength)
                        If Not CurrVariableList.ContainsKey(new_k) Then
                            CurrVariableList.Add(new_k, New List(Of UShort))
                        End If
                        CurrVariableList(new_k).Add(u)
                    End If
                Next
            Next

            'Eliminate locations with only 1 reference in the list
            For Each key As Byte() In CurrVariableList.Keys.ToArray
                If CurrVariableList(key).Count < 2 Then
                    CurrVariableList.Remove(key)
                End If
            Next

            'Eliminate references too close to other references
            For Each key As Byte() In CurrVariableList.Keys.ToArray
                ' Example with CurrentLength 10: occurrences at 1000, 1006 and 100A hex keep 1000
                ' and 100A.
                Dim LastAddress As Integer = -(CurrentLength + 1)
                For Each val As UShort In CurrVariableList(key).ToArray
                    If (val - LastAddress) < CurrentLength Then
                        CurrVariableList(key).Remove(val)
                    Else
                        LastAddress = val
                    End If
                Next
                If CurrVariableList(key).Count <= 0 Then
                    CurrVariableList.Remove(key)
                End If
            Next


            If CurrVariableList.Keys.Count <= 0 Then Exit While

            'Save new list to PrevVariableList

            For Each new_k As Byte() In CurrVariableList.Keys.ToArray
                VariableQuickTable.Add(new_k, CurrVariableList(new_k))
            Next

            PrevVariableList = CurrVariableList
        End While

        ' Final filter: a run must end on an instruction's last byte, and that instruction may not
        ' be flagged in BadEndByteMap; only the end of the first occurrence is checked.
        For Each key As Byte() In VariableQuickTable.Keys.ToArray
            Dim L As Integer = key.Length
            Dim v As UShort = VariableQuickTable(key)(0)
            If (EOIMap(v + (L - 1)) <> 1) OrElse (BadEndByteMap(v + (L - 1)) <> 0) Then
                VariableQuickTable.Remove(key)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scans every candidate for the highest CalcSavings, and a tie keeps the earlier key. Returns
    ''' Nothing unless the best reaches MinSavings, which also covers an empty table.
    ''' </summary>
    Private Function FindVQTBestSavings() As Byte()
        Dim Best As Integer = 0
        Dim BestKey As Byte() = New Byte(-1) {}

        For Each key As Byte() In VariableQuickTable.Keys.ToArray
            Dim Savings As Integer = CalcSavings(key)
            If Savings > Best Then
                Best = Savings
                BestKey = key
            End If
        Next

        If Best < MinSavings Then
            Return Nothing
        End If
        Return BestKey
    End Function

    ''' <summary>
    ''' Estimate: each occurrence shrinks by the run length minus the 4 bytes that replace it.
    ''' Example: a 12-byte run found 5 times gives 8 * 5 - 1 = 39, enough to pass MinSavings of 32;
    ''' a 10-byte run found 3 times gives 17 and is rejected.
    ''' </summary>
    Private Function CalcSavings(ByVal Buffer As Byte()) As Integer
        Dim BufLen As Integer = Buffer.Length
        Dim Locations As List(Of UShort) = VariableQuickTable(Buffer)
        Dim Count As Integer = Locations.Count
        Dim BufLessStuff As Integer = BufLen - 4
        Return ((BufLessStuff * Count) - 1)
    End Function

    ''' <summary>
    ''' Sum of the estimates recorded for each pass in SavingsDict.
    ''' </summary>
    Private Function CalcTotalSavings() As Integer
        Dim Total As Integer = 0
        For Each savings As Integer In SavingsDict.Values
            Total += savings
        Next
        Return Total
    End Function

    ''' <summary>
    ''' Copies a marker's bytes out of Data. Returns Nothing if Data is unset or if the marker's end
    ''' reaches Data.Length, so a marker ending exactly at FFFF hex is rejected as well.
    ''' </summary>
    Private Function MarkerToArray(ByVal Marker As Common.DataMarker) As Byte()
        If Me.Data Is Nothing Then
            DOCL("MarkerToArray(): Data array is not set yet", TraceCategories.Compression)
            Return Nothing
        End If
        If Me.Data.Length <= (Marker.Address + Marker.Length) Then
            DOCL("MarkerToArray(): Marker extends beyond bounds of stored data", TraceCategories.Compression)
            Return Nothing
        End If
        Dim Buffer(Marker.Length - 1) As Byte
        System.Buffer.BlockCopy(Me.Data, Marker.Address, Buffer, 0, Marker.Length)
        Return Buffer
    End Function

    Private Class LocSize
        Public Address As UShort
        Public Length As Integer

        Public Sub New(ByVal Address As UShort, ByVal Length As Integer)
            Me.Address = Address
            Me.Length = Length
        End Sub
    End Class

    Public Structure ByteArrayCount
        Dim ByteArray As Byte()
        Dim Count As Integer
    End Structure

#End Region
End Class
End Namespace
