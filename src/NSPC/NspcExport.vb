' Plans how a set of music collections is written back to the ROM and turns that plan into a list
' of byte patches. CalculateRanges lays the collections end to end to get their current sizes and
' packed offsets. The fit checks compare those sizes with each collection's original slot, and
' CompressToPreserve and CompressCollection shrink collections that have grown too large.
' GetDeltas drives the whole sequence: it recalculates ranges, resolves the alignment mode,
' compresses or falls back to compact layout, and emits pointer patches followed by data and
' padding patches. Every per-collection array is indexed by collection number and sized to
' SM.Globals.NumMusicPointers, and RangesCalced lets the checks calculate ranges lazily on first
' use.
Namespace NSPC
    Public Class NspcExport
        ''' <summary>
        ''' Layout actually used when writing: ModifiedOnly rewrites only flagged collections in
        ''' their original slots, Preserve rewrites every set collection in its original slot, and
        ''' Compact packs collections back to back from a start offset chosen by the skip option.
        ''' </summary>
        Public Enum ExportModes
            ModifiedOnly
            Preserve
            Compact
        End Enum

        ''' <summary>
        ''' Indexed by collection number; a Nothing entry means the collection is not set, and
        ''' layout, fit checks and export all skip it.
        ''' </summary>
        Public Property Collections() As NspcData()
            Get
                Return m_Collections
            End Get
            Set(value As NspcData())
                m_Collections = value
            End Set
        End Property
        Private m_Collections() As NspcData
        ''' <summary>
        ''' Size in bytes of each collection's original slot, which the fit checks and Preserve
        ''' padding compare against; nothing in this class fills it in, so it stays zero until set
        ''' from outside.
        ''' </summary>
        Public Property OriginalLengths() As UInt32()
            Get
                Return m_OriginalLengths
            End Get
            Set(value As UInt32())
                m_OriginalLengths = value
            End Set
        End Property
        Private m_OriginalLengths() As UInt32
        ''' <summary>
        ''' File offset of each original slot; non-compact export writes the data and its padding
        ''' there.
        ''' </summary>
        Public Property OriginalOffsets() As UInt32()
            Get
                Return m_OriginalOffsets
            End Get
            Set(value As UInt32())
                m_OriginalOffsets = value
            End Set
        End Property
        Private m_OriginalOffsets() As UInt32
        ''' <summary>
        ''' Current size of each collection as computed by CalculateRanges, or 0 for an unset
        ''' collection; it goes stale after compression done with RecalcRanges False until
        ''' CalculateRanges runs again.
        ''' </summary>
        Public Property Lengths() As UInt32()
            Get
                Return m_Lengths
            End Get
            Set(value As UInt32())
                m_Lengths = value
            End Set
        End Property
        Private m_Lengths() As UInt32
        ''' <summary>
        ''' Per-collection flag that is read only when the ModifiedOnly behaviour is requested; this
        ''' class never sets it.
        ''' </summary>
        Public Property IsModified() As Boolean()
            Get
                Return m_IsModified
            End Get
            Set(value As Boolean())
                m_IsModified = value
            End Set
        End Property
        Private m_IsModified() As Boolean
        ''' <summary>
        ''' Packed file offsets from CalculateRanges, chained from the first collection address;
        ''' unset collections get 0.
        ''' </summary>
        Public Property CompactOffsets() As UInt32()
            Get
                Return m_CompactOffsets
            End Get
            Set(value As UInt32())
                m_CompactOffsets = value
            End Set
        End Property
        Private m_CompactOffsets() As UInt32
        ''' <summary>
        ''' A second packed layout from CalculateRanges that starts at the second collection address
        ''' and leaves out index 0, so its entry 0 is never written.
        ''' </summary>
        Public Property CompactNcOffsets() As UInt32()
            Get
                Return m_CompactNcOffsets
            End Get
            Set(value As UInt32())
                m_CompactNcOffsets = value
            End Set
        End Property
        Private m_CompactNcOffsets() As UInt32
        ''' <summary>
        ''' Sum of all set collection lengths from the last CalculateRanges.
        ''' </summary>
        Public Property TotalSize() As UInt32
            Get
                Return m_TotalSize
            End Get
            Set(value As UInt32)
                m_TotalSize = value
            End Set
        End Property
        Private m_TotalSize As UInt32
        ''' <summary>
        ''' Sum of the lengths of set collections at index 1 and above, matching the second packed
        ''' layout.
        ''' </summary>
        Public Property TotalNcSize() As UInt32
            Get
                Return m_TotalNcSize
            End Get
            Set(value As UInt32)
                m_TotalNcSize = value
            End Set
        End Property
        Private m_TotalNcSize As UInt32
        ''' <summary>
        ''' Set once CalculateRanges has run; only the constructor sets it back to False, so later
        ''' edits to a collection need an explicit CalculateRanges.
        ''' </summary>
        Private Property RangesCalced() As Boolean
            Get
                Return m_RangesCalced
            End Get
            Set(value As Boolean)
                m_RangesCalced = value
            End Set
        End Property
        Private m_RangesCalced As Boolean

        ''' <summary>
        ''' Allocates each per-collection array with NumMusicPointers entries (the VB bound is the
        ''' last index), all Nothing, zero or False.
        ''' </summary>
        Public Sub New()
            Collections = New NspcData(SM.Globals.NumMusicPointers - 1) {}
            OriginalLengths = New UInt32(SM.Globals.NumMusicPointers - 1) {}
            OriginalOffsets = New UInt32(SM.Globals.NumMusicPointers - 1) {}
            Lengths = New UInt32(SM.Globals.NumMusicPointers - 1) {}
            IsModified = New Boolean(SM.Globals.NumMusicPointers - 1) {}
            CompactOffsets = New UInt32(SM.Globals.NumMusicPointers - 1) {}
            CompactNcOffsets = New UInt32(SM.Globals.NumMusicPointers - 1) {}
            RangesCalced = False
        End Sub

        Public Sub New(Collections() As NspcData)
            Me.New
            ' Rejects any array whose length differs from NumMusicPointers so that every index
            ' lines up with the other arrays; ranges are then calculated at once.
            If Collections.Length <> SM.Globals.NumMusicPointers Then Throw New Exception("Wrong number of collections")
            Me.Collections = Collections
            CalculateRanges()
        End Sub

        ''' <summary>
        ''' Lays the set collections end to end in index order, giving each the running offset and
        ''' adding its CalcedRomLength to the totals. Example: lengths 100, unset, 50 give
        ''' CompactOffsets start, 0 and start+100, TotalSize 150, and in the second layout index 2
        ''' lands at that layout's start with TotalNcSize 50.
        ''' </summary>
        Public Sub CalculateRanges()
            ' Both chains begin at the file offsets of the LoROM addresses held in
            ' CollectionAddresses.
            Dim NextOffset As UInt32 = Snes.SnesRom.LoROMToOffset(SM.Globals.CollectionAddresses(0))
            Dim NextNcOffset As UInt32 = Snes.SnesRom.LoROMToOffset(SM.Globals.CollectionAddresses(1))
            Dim TotalSize As UInt32 = 0
            Dim TotalNcSize As UInt32 = 0
            For i As Integer = 0 To SM.Globals.NumMusicPointers - 1
                ' Unset collections take no space and do not advance the running offsets.
                If Collections(i) Is Nothing Then
                    CompactOffsets(i) = 0
                    Lengths(i) = 0
                    Continue For
                End If
                Dim Length As UInt32 = Collections(i).CalcedRomLength
                CompactOffsets(i) = NextOffset
                Lengths(i) = Length
                NextOffset += Length
                TotalSize += Length
                ' Index 0 is kept out of the second layout and its total.
                If i > 0 Then
                    CompactNcOffsets(i) = NextNcOffset
                    NextNcOffset += Length
                    TotalNcSize += Length
                End If
            Next

            Me.TotalSize = TotalSize
            Me.TotalNcSize = TotalNcSize

            RangesCalced = True
        End Sub

        ''' <summary>
        ''' Returns True when every set collection, or with ModifiedOnly every set and modified one,
        ''' fits within its original length; when nothing is left to check the result is True.
        ''' </summary>
        Public Function CanAllCollectionsFit(Optional ModifiedOnly As Boolean = False) As Boolean
            If Not RangesCalced Then CalculateRanges()
            For i As Integer = 0 To SM.Globals.NumMusicPointers - 1
                If Collections(i) Is Nothing Then Continue For
                If ModifiedOnly AndAlso Not IsModified(i) Then Continue For
                If Not CanCollectionFit(i) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' An unset collection has length 0 and so always fits; Index must be a valid collection
        ''' number.
        ''' </summary>
        Public Function CanCollectionFit(Index As Integer) As Boolean
            If Not RangesCalced Then CalculateRanges()
            Return Lengths(Index) <= OriginalLengths(Index)
        End Function

        ''' <summary>
        ''' Compresses, in index order, each set collection that is larger than its original slot,
        ''' and reports whether all of them now fit. It stops at the first collection that is still
        ''' too large after compression, leaving later ones untouched, and recalculates ranges on
        ''' both exits so that Lengths reflects what was compressed.
        ''' </summary>
        Public Function CompressToPreserve(Optional ModifiedOnly As Boolean = False, Optional Status As Globals.StatusCallback = Nothing) As Boolean
            If Not RangesCalced Then CalculateRanges()
            Dim NumToCompress As Integer = 0
            ' The total shown in the status text counts every oversized index, including
            ' unmodified ones that ModifiedOnly skips below.
            For i As Integer = 0 To SM.Globals.NumMusicPointers - 1
                If Lengths(i) > OriginalLengths(i) Then NumToCompress += 1
            Next
            Dim NumCompressed As Integer = 0
            For i As Integer = 0 To SM.Globals.NumMusicPointers - 1
                If Collections(i) Is Nothing Then Continue For
                If ModifiedOnly AndAlso Not IsModified(i) Then Continue For
                If Lengths(i) > OriginalLengths(i) Then
                    ' Example: if indices 2 and 6 are the oversized ones, the first message reads
                    ' "Compressing collection 3 (1 of 2)".
                    If Status IsNot Nothing Then Status(String.Format("Compressing collection {0} ({1} of {2})", i + 1, NumCompressed + 1, NumToCompress))
                    ' Ranges are not recalculated after each collection because each comparison
                    ' reads only its own index's Lengths entry, which no earlier compression in
                    ' this loop has changed.
                    If CompressCollection(i, False) > OriginalLengths(i) Then
                        CalculateRanges()
                        Return False
                    End If
                    NumCompressed += 1
                End If
            Next
            CalculateRanges()
            Return True
        End Function

        ''' <summary>Compresses a collection and, if requested, recalculates the Lengths and CompactOffsets arrays</summary>
        ''' <returns>New size of the collection</returns>
        Public Function CompressCollection(Index As Integer, Optional RecalcRanges As Boolean = True) As UInt32
            ' An unset collection is left alone and reported as size 0.
            If Collections(Index) Is Nothing Then Return 0
            If RecalcRanges AndAlso Not RangesCalced Then CalculateRanges()
            Dim Collection As NspcData = Collections(Index)

            ' The song data block is compressed in place, and CalcedRomLength is read only
            ' afterwards, so RomLength and the returned size both come from the compressed data.
            Dim Compressor As New Compression.Compressor(Collection.SongDataBlock)
            Compressor.CompressInPlace()

            Collection.RomLength = Collection.CalcedRomLength

            ' With RecalcRanges False the caller must run CalculateRanges before relying on
            ' Lengths or offsets.
            If RecalcRanges Then CalculateRanges()

            Return Collection.CalcedRomLength
        End Function

        ''' <summary>
        ''' Compact layout needs every collection from the first exported index onward to be set;
        ''' the skip option moves that first index to 0, 1 or 2, and unknown options fall back to 0.
        ''' </summary>
        Public Function CanCompact(Options As Project.Project.ExportOptions) As Boolean
            Dim Offset As Integer
            Select Case Options.Skip
                Case Project.Project.ExportSkipOptions.None
                    Offset = 0
                Case Project.Project.ExportSkipOptions.Common
                    Offset = 1
                Case Project.Project.ExportSkipOptions.CommonAndTitle
                    Offset = 2
                Case Else
                    Offset = 0
            End Select
            For i As Integer = Offset To SM.Globals.NumMusicPointers - 1
                If Collections(i) Is Nothing Then Return False
            Next
            Return True
        End Function

        ''' <summary>Calculates deltas for exporting the changes made to this project</summary>
        Public Function GetDeltas(Options As Project.Project.ExportOptions, Optional Status As Globals.StatusCallback = Nothing, Optional SubStatus As Globals.StatusCallback = Nothing) As Delta()
            If Status IsNot Nothing Then Status("Aligning collections")

            ' Recalculated unconditionally so that the fit checks and lengths reflect the current
            ' collection contents, even if ranges were calculated earlier.
            CalculateRanges()

            Dim EffectiveMode As ExportModes = GetEffectiveMode(Options)
            ' Preserve and ModifiedOnly first compress oversized collections and then run a fresh
            ' fit check; the return value of CompressToPreserve is not used, and a failed check
            ' switches to Compact.
            If EffectiveMode = ExportModes.Preserve Then
                CompressToPreserve(Status:=SubStatus)
                If Not CanAllCollectionsFit() Then
                    Globals.DOCL("Even after compression, can't preserve. Falling back to compact.", TraceCategories.Export)
                    EffectiveMode = ExportModes.Compact
                End If
            ElseIf EffectiveMode = ExportModes.ModifiedOnly Then
                CompressToPreserve(ModifiedOnly:=True, Status:=SubStatus)
                If Not CanAllCollectionsFit(True) Then
                    Globals.DOCL("Even after compression, can't preserve. Falling back to compact.", TraceCategories.Export)
                    EffectiveMode = ExportModes.Compact
                End If
            End If
            ' Compact layout cannot leave gaps for unset collections, so the export stops here
            ' with a message box and a Nothing result.
            If EffectiveMode = ExportModes.Compact AndAlso Not CanCompact(Options) Then
                MsgBox("Cannot export in compact alignment mode because not all non-skipped collections are set." & vbLf & _
                       "TODO: In this case, try compressing every collection", MsgBoxStyle.Critical)
                Return Nothing
            End If

            Dim Compact As Boolean = (EffectiveMode = ExportModes.Compact)

            Dim Offset As Integer
            Dim FirstOffset As UInt32
            Dim NextOffset As UInt32
            Dim AvailableSize As UInt32
            ' The skip option fixes the first collection exported, where compact data starts, and
            ' how many bytes compact data may occupy.
            Select Case Options.Skip
                Case Project.Project.ExportSkipOptions.None
                    Offset = 0
                    FirstOffset = SM.Globals.CommonData_FirstOffset
                    AvailableSize = SM.Globals.AllData_Length
                Case Project.Project.ExportSkipOptions.Common
                    Offset = 1
                    FirstOffset = SM.Globals.NonCommonData_FirstOffset
                    AvailableSize = SM.Globals.Usable_Length
                Case Project.Project.ExportSkipOptions.CommonAndTitle
                    Offset = 2
                    FirstOffset = SM.Globals.NonCommonData_FirstOffset_SkipTitle
                    AvailableSize = SM.Globals.Usable_Length_SkipTitle
                Case Else
                    Offset = 0
                    FirstOffset = SM.Globals.CommonData_FirstOffset
                    AvailableSize = SM.Globals.AllData_Length
            End Select
            NextOffset = FirstOffset

            If Status IsNot Nothing Then Status("Collecting export data")

            Dim PointerDeltas As New List(Of Delta)
            Dim DataDeltas As New List(Of Delta)
            For i As Integer = Offset To SM.Globals.NumMusicPointers - 1
                If Collections(i) Is Nothing Then Continue For
                If EffectiveMode = ExportModes.ModifiedOnly AndAlso Not IsModified(i) Then Continue For

                ' Each collection has a 3-byte pointer in the table at MusicAddresses, so
                ' collection i's pointer sits at the table's file offset plus i*3; for example,
                ' index 4 is at offset + 12.
                Dim PointerDeltaOffset As UInt32 = Snes.SnesRom.LoROMToOffset(SM.Globals.MusicAddresses) + i * 3
                Dim DataDeltaOffset As UInt32
                If Compact Then
                    DataDeltaOffset = NextOffset
                Else
                    DataDeltaOffset = OriginalOffsets(i)
                End If
                ' The pointer holds the LoROM address of wherever this data is being written, as a
                ' 24-bit value.
                Dim PointerDelta As Byte() = Globals.ToUInt24Bytes(Snes.SnesRom.OffsetToLoROM(DataDeltaOffset))

                PointerDeltas.Add(New DataDelta(PointerDeltaOffset, PointerDelta))

                Dim DataDelta As Byte() = Collections(i).ToRomBytes()
                Dim Length As Integer = DataDelta.Length
                ' Offsets were planned from CalcedRomLength, so the serialized bytes must match it
                ' exactly or the layout would overlap or leave gaps.
                If Length <> Collections(i).CalcedRomLength Then Throw New Exception("Calced ROM length doesn't match length of data")
                ' Stops the export when this collection would run past the space available from
                ' FirstOffset. Example: with 0x100 bytes already placed, a 0x80-byte collection
                ' and 0x150 available, 0x180 exceeds 0x150 and the export is abandoned.
                If Compact AndAlso NextOffset - FirstOffset + Length > AvailableSize Then
                    MsgBox("Cannot export in compact alignment mode because the collections don't fit in the available space.", MsgBoxStyle.Critical)
                    Return Nothing
                End If
                DataDeltas.Add(New DataDelta(DataDeltaOffset, DataDelta))

                If Compact Then
                    NextOffset += Length
                Else
                    ' Pad unused space
                    If Options.PadUnusedSpace Then
                        ' The fit check that chose this mode ensures Length is at most the
                        ' original slot length, so the pad fills the rest of the slot with &HFF
                        ' bytes and may be empty.
                        Dim PadOffset As Integer = OriginalOffsets(i) + Length
                        Dim PadLength As Integer = OriginalLengths(i) - Length
                        Dim PadDelta As New RleDelta(PadOffset, &HFF, PadLength)
                        DataDeltas.Add(PadDelta)
                    End If
                End If

            Next
            ' Pad unused space at end
            If Compact AndAlso Options.PadUnusedSpace Then
                ' Fills from the end of the packed data through AllData_LastOffset inclusive,
                ' whatever the skip option. Example: FirstOffset 0x1000, last offset 0x1FFF and
                ' NextOffset 0x1C00 give a 0x400-byte pad starting at 0x1C00.
                Dim PadOffset As Integer = NextOffset
                Dim UsedLength As Integer = NextOffset - FirstOffset
                Dim TotalLength As Integer = SM.Globals.AllData_LastOffset - FirstOffset + 1
                Dim PadLength As Integer = TotalLength - UsedLength
                Dim PadDelta As New RleDelta(PadOffset, &HFF, PadLength)
                DataDeltas.Add(PadDelta)
            End If


            ' Pointer patches come first, followed by data and padding patches in collection
            ' order.
            Dim Deltas As New List(Of Delta)
            Deltas.AddRange(PointerDeltas)
            Deltas.AddRange(DataDeltas)
            Return Deltas.ToArray()
        End Function

        ''' <summary>
        ''' Auto picks Preserve only when every set collection already fits before any compression,
        ''' and otherwise Compact. The explicit options map straight across, AutoNoCompress throws
        ''' NotImplementedException and unknown values throw.
        ''' </summary>
        Public Function GetEffectiveMode(Options As Project.Project.ExportOptions) As ExportModes
            Select Case Options.Alignment
                Case Project.Project.ExportAlignmentOptions.Auto
                    If CanAllCollectionsFit() Then
                        Return ExportModes.Preserve
                    Else
                        Return ExportModes.Compact
                    End If
                Case Project.Project.ExportAlignmentOptions.AutoNoCompress
                    Throw New NotImplementedException()
                Case Project.Project.ExportAlignmentOptions.Compact
                    Return ExportModes.Compact
                Case Project.Project.ExportAlignmentOptions.ModifiedOnly
                    Return ExportModes.ModifiedOnly
                Case Project.Project.ExportAlignmentOptions.Preserve
                    Return ExportModes.Preserve
                Case Else
                    Throw New Exception("Invalid alignment option")
            End Select
        End Function

#Region "Deltas"

        ''' <summary>
        ''' Base type for one patch to the ROM file: Offset is the file offset where Bytes are
        ''' written and Length is their count, and DeltaType tells the two kinds apart without a
        ''' type check.
        ''' </summary>
        Public MustInherit Class Delta

            Public Sub New(Offset As UInt32)
                Me.Offset = Offset
            End Sub

            Public Enum DeltaTypes As Integer
                Data
                RLE
            End Enum

            Public MustOverride ReadOnly Property Length() As UInt32

            Public MustOverride ReadOnly Property Bytes() As Byte()

            Public MustOverride ReadOnly Property DeltaType() As DeltaTypes

            Public Property Offset() As UInt32
                Get
                    Return m_Offset
                End Get
                Set(value As UInt32)
                    m_Offset = value
                End Set
            End Property
            Private m_Offset As UInt32
        End Class

        ''' <summary>
        ''' A patch that carries literal bytes; Length is taken from the array, so Data must be set
        ''' before it is read.
        ''' </summary>
        Public Class DataDelta : Inherits Delta

            Public Sub New(Offset As UInt32, Data() As Byte)
                MyBase.New(Offset)
                Me.Data = Data
            End Sub

            Public Overrides ReadOnly Property Bytes() As Byte()
                Get
                    Return Data
                End Get
            End Property

            Public Overrides ReadOnly Property Length() As UInt32
                Get
                    Return Data.Length
                End Get
            End Property

            Public Property Data() As Byte()
                Get
                    Return m_Data
                End Get
                Set(value As Byte())
                    m_Data = value
                End Set
            End Property
            Private m_Data() As Byte

            Public Overrides ReadOnly Property DeltaType() As Delta.DeltaTypes
                Get
                    Return DeltaTypes.Data
                End Get
            End Property
        End Class

        ''' <summary>
        ''' A patch that describes RleLength copies of a single byte, stored compactly and expanded
        ''' only when Bytes is read.
        ''' </summary>
        Public Class RleDelta : Inherits Delta

            Public Sub New(Offset As UInt32, RleByte As Byte, RleLength As UInt32)
                MyBase.New(Offset)
                Me.RleByte = RleByte
                Me.RleLength = RleLength
            End Sub

            Public Overrides ReadOnly Property Bytes() As Byte()
                Get
                    ' A new array is built on every read; with RleLength 0 the bound is -1, which
                    ' gives an empty array and no loop iterations.
                    Dim Data(RleLength - 1) As Byte
                    For l As Integer = 0 To RleLength - 1
                        Data(l) = RleByte
                    Next
                    Return Data
                End Get
            End Property

            Public Overrides ReadOnly Property Length() As UInt32
                Get
                    Return RleLength
                End Get
            End Property

            Public Property RleByte() As Byte
                Get
                    Return m_RleByte
                End Get
                Set(value As Byte)
                    m_RleByte = value
                End Set
            End Property
            Private m_RleByte As Byte

            Public Property RleLength() As UInt32
                Get
                    Return m_RleLength
                End Get
                Set(value As UInt32)
                    m_RleLength = value
                End Set
            End Property
            Private m_RleLength As UInt32

            Public Overrides ReadOnly Property DeltaType() As Delta.DeltaTypes
                Get
                    Return DeltaTypes.RLE
                End Get
            End Property
        End Class
#End Region

    End Class
End Namespace
