' Represents one NSPC data block: a byte payload plus an AddressMapEntry that records its SPC
' address, payload length and ROM address, and the SPC address alone decides the block type. A
' block can be written back as a length/address/payload record, or rendered as text: plain hex
' dumps, and assembly-style listings whose layout depends on the block type. For song data,
' DumpToPjText follows pointers from the start of the payload through the song table, each song's
' sequence, its sheet tables, the channel data and any EF routines. It sizes every piece from
' instruction lengths in NspcGlobals before disassembling it. The nested PjDumpSongMarkers class
' walks the same pointer structure with a BinaryReader to collect start addresses and DataMarker
' ranges; its Init runs its passes in a fixed order and does the work only once. DumpToPjText2
' writes the same header as DumpToPjText and hands the body to a separate method for each block
' type.
Imports SMME.Common
Imports System.Text
Imports ADDR = System.UInt16

Namespace NSPC

    ''' <summary>
    ''' The debugger summary reads Data.Length directly, not MapEntry.PayloadLength.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("Length:{Data.Length}")> _
    Public Class NspcBlock


        Sub New()
            ' Every block gets its own fresh map entry, so MapEntry is set from construction on,
            ' while Data stays Nothing until a caller assigns it.
            MapEntry = New AddressMapEntry
        End Sub


        ''' <summary>
        ''' Note that rather than just setting the Length, you set the data and it sets the length for you
        ''' </summary>
        Public Property Data As Byte()
            Set(value As Byte())
                ' The array is stored first and its length copied second, so
                ' MapEntry.PayloadLength tracks Data.Length only for whole-array assignments;
                ' assigning Nothing replaces _Data and then throws on value.Length.
                _Data = value
                Me.MapEntry.PayloadLength = value.Length
            End Set
            Get
                Return _Data
            End Get
        End Property
        Private _Data As Byte()

        ''' <summary>
        ''' Holds the SPC address that BlockType, ToString and every dump read, the ROM address used
        ''' for the ROM column of the listings, and the payload length that the dump loops run to.
        ''' </summary>
        Public Property MapEntry As AddressMapEntry

        Public ReadOnly Property BlockType As BlockTypes
            Get
                ' The type comes only from an exact match of the SPC address against the fixed
                ' values below; payload size and content play no part, and any other address gives
                ' Unknown. Two different addresses both yield CommonSongData, and the dumps and
                ' GetBlockTypeString all branch on this result.
                Select Case Me.MapEntry.SpcAddress
                    Case 5376 : Return BlockTypes.CommonEngine
                    Case 22560 : Return BlockTypes.CommonSongData
                    Case 27648 : Return BlockTypes.CommonInstrumentTable
                    Case 27904 : Return BlockTypes.CommonSampleTable
                    Case 28160 : Return BlockTypes.CommonSongData
                    Case 22528 : Return BlockTypes.NoteLengthTable
                    Case 22568 : Return BlockTypes.SongData
                    Case 27792 : Return BlockTypes.InstrumentTable
                    Case 28000 : Return BlockTypes.SampleTable
                    Case 46358 : Return BlockTypes.SampleData
                    Case Else : Return BlockTypes.Unknown
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Stored as Byte; Unknown is the first member and so the value 0, which is also what an
        ''' uninitialised variable of this type holds.
        ''' </summary>
        Enum BlockTypes As Byte
            Unknown
            CommonEngine
            CommonSongData
            CommonInstrumentTable
            CommonSampleTable
            CommonSampleData
            NoteLengthTable
            SongData
            InstrumentTable
            SampleTable
            SampleData
        End Enum

        ''' <summary>
        ''' PjDumpSongMarkers sizes its ByteMap with one element of this type per payload byte.
        ''' </summary>
        Enum ByteTypes As Byte
            Unknown
            SongPointers
            Sequence
            ''' <summary>
            ''' Also called a "Channel"
            ''' </summary>
            Sheet
            Routine
            Subroutine
        End Enum

        ''' <summary>
        ''' Serializes the block as one record: a length word, then the SPC address word, then the
        ''' payload bytes, all through a single BinaryWriter over a MemoryStream.
        ''' </summary>
        Public Function ToRomBytes() As Byte()
            Dim BaseStream As New IO.MemoryStream
            Dim store As New IO.BinaryWriter(BaseStream)
            Try
                ' The length written is Data.Length, not MapEntry.PayloadLength; the Data setter
                ' keeps the two equal when Data is assigned.
                WriteUInt16(store, Me.Data.Length)
                WriteUInt16(store, Me.MapEntry.SpcAddress)
                store.Write(Data)
                ' ToArray is taken before the Finally block closes the writer, which also closes
                ' the MemoryStream under it.
                Dim x() As Byte = BaseStream.ToArray
                Return x
            Finally
                store.Close()
            End Try
        End Function

        ''' <summary>
        ''' Collects start addresses and DataMarker ranges for a song-data block by reading its
        ''' payload with a BinaryReader and following the pointers it finds: the song table, then
        ''' the sequences, then the sheet tables. A caller constructs it with the block and calls
        ''' Init; the public lists hold the results. Every address it stores is an SPC address,
        ''' turned into a stream offset through StreamAddress.
        ''' </summary>
        Public Class PjDumpSongMarkers

            Sub New(Block As NspcBlock)
                Me.Block = Block
                ' One ByteTypes element per payload byte, each starting as Unknown; an empty
                ' payload gives an empty array, and a block whose Data is Nothing throws here.
                Me.ByteMap = New ByteTypes(Block.Data.Length - 1) {}
            End Sub

            Public Property Block As NspcBlock

            Public Property ByteMap As ByteTypes()

            ''' <summary>
            ''' Init sets this to the address of payload offset 0, so the song table is read from
            ''' the very start of the block.
            ''' </summary>
            Public Property SongTableStart As ADDR

            ''' <summary>
            ''' SongStarts is filled by GetSongStarts; SequenceStarts, SequenceItemStarts,
            ''' SheetTableStarts and SheetStarts are filled by ParseSequences. Each of these is
            ''' sorted ascending when its pass finishes.
            ''' </summary>
            Public Property SongStarts As New List(Of ADDR)
            Public Property SequenceStarts As New List(Of ADDR)
            Public Property SequenceItemStarts As New List(Of ADDR)
            Public Property SheetTableStarts As New List(Of ADDR)
            Public Property SheetStarts As New List(Of ADDR)
            Public Property RoutineStarts As New List(Of ADDR)
            Public Property SubroutineStarts As New List(Of ADDR)
            Public Property InstructionStarts As New List(Of ADDR)

            ''' <summary>
            ''' Marker lists pair an SPC start address with a length in bytes and a PjMarkerTypes
            ''' kind; ParseSequences fills the sequence and sequence-item lists, GetSheetMarkers the
            ''' sheet list.
            ''' </summary>
            Public Property SongTableMarker As New DataMarker
            Public Property SongMarkers As New List(Of DataMarker)
            Public Property SequenceMarkers As New List(Of DataMarker)
            Public Property SequenceItemMarkers As New List(Of DataMarker)
            Public Property SheetTableMarkers As New List(Of DataMarker)
            Public Property SheetMarkers As New List(Of DataMarker)
            Public Property RoutineMarkers As New List(Of DataMarker)
            Public Property SubroutineMarkers As New List(Of DataMarker)
            Public Property InstructionMarkers As New List(Of DataMarker)

            Public Property AllSectionStarts As New List(Of ADDR)
            Public Property AllSectionMarkers As New List(Of DataMarker)
            Public Property AllSectionDict As New Dictionary(Of ADDR, DataMarker)

            ''' <summary>
            ''' Maps each song start to the lowest sheet-table pointer found in its sequence, or to
            ''' &amp;HFFFF when the sequence had none.
            ''' </summary>
            Private Property LowestSheetForSong As New Dictionary(Of ADDR, ADDR)
            Private Property LowestRoutineForSong As New Dictionary(Of ADDR, ADDR)
            ''' <summary>
            ''' Filled together by GetSheetMarkers, these two dictionaries are inverse views of the
            ''' same sheet-to-song assignment.
            ''' </summary>
            Private Property SheetsForSongDict As New Dictionary(Of ADDR, List(Of ADDR))
            Private Property SongForSheetDict As New Dictionary(Of ADDR, ADDR)

            ''' <summary>
            ''' The stream and reader exist only while Init runs; before it and after it they are
            ''' Nothing, so StreamAddress and the passes that read from br need Init's live reader.
            ''' </summary>
            Private Property ms As IO.MemoryStream = Nothing
            Private Property br As IO.BinaryReader = Nothing
            Private Property IsInitted As Boolean = False

            ''' <summary>
            ''' Translates between SPC addresses and reader positions: the getter converts the
            ''' position with O2A and the setter converts with A2O. For a block at 22568, setting
            ''' 22572 puts the reader at offset 4.
            ''' </summary>
            Private Property StreamAddress As ADDR
                Get
                    Return O2A(ms.Position)
                End Get
                Set(value As ADDR)
                    ms.Position = A2O(value)
                End Set
            End Property

            Public Enum PjMarkerTypes As Byte
                Unknown
                Block
                SongTable
                SongPointers
                Sequence
                SequenceItem
                SheetTable
                Sheet
                Routine
                Subroutine
                Instruction
            End Enum

            ''' <summary>
            ''' The passes run in the order each later one needs: the song starts feed
            ''' ParseSequences, whose sheet starts feed GetSheetMarkers, whose per-song sheet lists
            ''' feed ParseSheets.
            ''' </summary>
            Public Sub Init()
                ' A repeat call returns at once, so the lists are never filled twice; the
                ' Dictionary.Add calls inside the passes would throw on the repeated keys.
                If IsInitted Then Exit Sub

                ms = New IO.MemoryStream(Block.Data)
                br = New IO.BinaryReader(ms)

                ' Offset 0 maps to the block's own SPC address, the place the song table is read
                ' from.
                SongTableStart = O2A(0)

                GetSongStarts()
                ParseSequences()
                GetSheetMarkers()
                ParseSheets()

                ' Closing the reader also closes the MemoryStream, and both fields are dropped, so
                ' the reading passes cannot be run again after Init.
                br.Close()
                br = Nothing
                ms = Nothing

                IsInitted = True
            End Sub

            ''' <summary>
            ''' Reads the song table as little-endian words from SongTableStart and keeps reading
            ''' while the read position is below the lowest pointer seen, so the table is taken to
            ''' end exactly where the first song begins. Example: at 22568 with words 22572 and
            ''' 22600, the first read leaves the position at 22570, below 22572, and the second
            ''' leaves it at 22572, which ends the loop with two songs.
            ''' </summary>
            Public Sub GetSongStarts()
                StreamAddress = SongTableStart
                Dim LowestStart As ADDR = &HFFFF
                ' LowestStart starts at &HFFFF, so the first word is always read.
                While StreamAddress < LowestStart
                    Dim SongStart As ADDR = br.ReadUInt16
                    SongStarts.Add(SongStart)

                    ' LowestStart is passed to SetLowest with each pointer, and the loop bound
                    ' comes from it.
                    SetLowest(LowestStart, SongStart)
                End While

                ' Sorting drops the table order; a pointer that appears twice stays twice, and
                ' ParseSequences then throws when it adds that song a second time to
                ' LowestSheetForSong.
                SongStarts.Sort()
            End Sub

            ''' <summary>
            ''' Walks each song's sequence from its start as a list of words, recording each item's
            ''' address and length and collecting every sheet-table pointer it meets. The sequence
            ''' is taken to run up to its lowest sheet-table pointer or to a zero word, whichever
            ''' comes first.
            ''' </summary>
            Public Sub ParseSequences()
                ' The loop walks SequenceStarts, which starts as a copy of the song starts; the
                ' list is only read inside the loop and sorted after it, so the enumeration isn't
                ' disturbed.
                SequenceStarts.AddRange(SongStarts)
                For Each Start In SequenceStarts
                    Dim Ptr As ADDR = Start
                    StreamAddress = Start
                    Dim ChannelStart As ADDR = &HFFFF
                    ' ChannelStart starts at &HFFFF and comes down as words above 255 are found,
                    ' so the walk stops when it reaches the nearest sheet table.
                    While StreamAddress < ChannelStart
                        Dim SequenceItemAddress As ADDR = StreamAddress
                        SequenceItemStarts.AddUnique(SequenceItemAddress)

                        Dim x As UInt16 = br.ReadUInt16
                        ' IsChannel is decided from the first word only. A first word from 1 to
                        ' 255 makes a four-byte item: its second word is read and replaces x, so
                        ' the zero test below checks that second word. Example: 00FF then 0000
                        ' consumes four bytes and ends the sequence, while 00FF then a nonzero
                        ' word goes on without counting as a channel.
                        Dim IsChannel As Boolean = x > 255
                        If x >= 1 And x <= 255 Then
                            x = br.ReadUInt16
                        End If
                        ' The item length is how far the reader moved: 2 for a single word, 4 for
                        ' a word from 1 to 255 plus its operand.
                        Dim mLength As ADDR = StreamAddress - SequenceItemAddress
                        Dim NewMarker As New DataMarker( _
                            SequenceItemAddress, _
                            mLength, _
                            PjMarkerTypes.SequenceItem)
                        SequenceItemMarkers.Add(NewMarker)

                        ' The terminating item was already recorded as a marker above, so the last
                        ' item marker of each sequence covers its closing word or words.
                        If x = 0 Then Exit While
                        If IsChannel Then
                            ' A sheet-table pointer both lowers the loop bound and is kept once in
                            ' SheetStarts.
                            SetLowest(ChannelStart, x)
                            SheetStarts.AddUnique(x)
                        End If
                    End While

                    ' A sequence that ends before any sheet pointer leaves ChannelStart at &HFFFF,
                    ' and that value is then recorded here as a sheet table start.
                    SheetTableStarts.AddUnique(ChannelStart)
                    ' Dictionary.Add throws if two song table entries point to the same sequence.
                    LowestSheetForSong.Add(Ptr, ChannelStart)

                    ' The sequence length runs from its start to the position after its last item,
                    ' terminator included.
                    Dim Length As ADDR = StreamAddress - Start
                    Dim NewSequenceMarker As New DataMarker(Start, Length, PjMarkerTypes.Sequence)
                    SequenceMarkers.Add(NewSequenceMarker)
                Next Start

                SequenceStarts.Sort()
                SequenceItemStarts.Sort()
                SheetTableStarts.Sort()
                SheetStarts.Sort()
            End Sub

            ''' <summary>Determines which sheets belong to which songs, and determines the bounds of each sheet table</summary>
            Public Sub GetSheetMarkers()
                'build the list of sheets-per-song
                For Each SongStart In SongStarts
                    ' Every song gets an empty list first so that the indexing by song start below
                    ' finds a key.
                    SheetsForSongDict.Add(SongStart, New List(Of ADDR))
                Next

                'build the song-per-sheet table
                For Each SheetStart In SheetStarts
                    ' Each sheet marker has a fixed length of 16 bytes, the same span that
                    ' DumpToPjText reads as one row of eight words.
                    Dim NewMarker As New DataMarker(SheetStart, &H10, PjMarkerTypes.Sheet)
                    SheetMarkers.Add(NewMarker)

                    ' The owning song is the value SongStarts.GetLowestAbove returns for the sheet
                    ' address; it has to be one of the song starts, or the SheetsForSongDict
                    ' lookup below throws KeyNotFoundException.
                    Dim SongStart = CType(SongStarts.GetLowestAbove(SheetStart), ADDR)
                    ' SheetStarts was built with AddUnique, so each sheet is added to this
                    ' dictionary only once.
                    SongForSheetDict.Add(SheetStart, SongStart)
                    SheetsForSongDict(SongStart).Add(SheetStart)
                Next
            End Sub

            Public Sub ParseSheets()
                For Each SongStart In SongStarts
                    Dim LowestSheet As ADDR = &HFFFF
                    For Each SheetStart In SheetsForSongDict(SongStart)

                    Next SheetStart
                Next SongStart
            End Sub

            Public Sub GetRoutineStarts()

            End Sub

            Public Sub GetSubroutineStarts()

            End Sub

            ''' <summary>
            ''' Merges the song table, sequence, sheet-table, routine and subroutine starts into
            ''' AllSectionStarts and sorts the result; an address found in more than one source list
            ''' appears more than once, and each call appends to what is already there.
            ''' </summary>
            Public Sub GetSectionStarts()
                Dim List = AllSectionStarts

                List.Add(SongTableStart)
                List.AddRange(SequenceStarts)
                List.AddRange(SheetTableStarts)
                List.AddRange(RoutineStarts)
                List.AddRange(SubroutineStarts)

                List.Sort()

                ' Clearing the local variable leaves AllSectionStarts itself untouched.
                List = Nothing
            End Sub

            Public Sub GetSongMarkers()

            End Sub

            Public Sub GetSheetTableMarkers()

            End Sub

            Public Sub GetRoutineMarkers()

            End Sub

            Public Sub GetSubroutineMarkers()

            End Sub

            Public Sub GetSectionMarkers()

            End Sub

            Public Sub GetSectionDict()

            End Sub

            ''' <summary>
            ''' Offsets count from the payload's first byte: with SpcAddress 22568, offset 10 is
            ''' address 22578 and address 22578 is offset 10. The arithmetic is in UInt16, so an
            ''' address below SpcAddress has no offset inside this block.
            ''' </summary>
            Public Function O2A(Offset As UInt16) As ADDR
                Return OffsetToAddress(Offset)
            End Function

            Public Function A2O(Address As ADDR) As UInt16
                Return AddressToOffset(Address)
            End Function

            Public Function OffsetToAddress(Offset As UInt16) As ADDR
                Return Offset + Block.MapEntry.SpcAddress
            End Function

            Public Function AddressToOffset(Address As ADDR) As UInt16
                Return Address - Block.MapEntry.SpcAddress
            End Function

        End Class

        ''' <summary>
        ''' Hex dump of the whole payload, 16 bytes per row; each row starts with the SPC address of
        ''' its first byte as "$" plus four hex digits, and the bytes are two hex digits joined by
        ''' commas. Example: at SpcAddress 4096 the second row begins "$1010 ".
        ''' </summary>
        Public Function DumpToText() As String
            Dim sb As New System.Text.StringBuilder
            For i = 0 To Me.MapEntry.PayloadLength - 1
                ' The test also succeeds at i = 0, so the text opens with an empty line before the
                ' first address.
                If i Mod 16 = 0 Then
                    sb.AppendLine()
                    sb.Append("$" & (Me.MapEntry.SpcAddress + i).ToString("X4") & " ")
                Else
                    sb.Append(",")
                End If
                sb.Append(Data(i).ToString("X2"))
            Next
            sb.AppendLine()
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Same byte format, but rows break only at the SPC addresses listed in Lines, so callers
        ''' can split the dump at section boundaries of their choosing.
        ''' </summary>
        Public Function DumpToText(Lines As UInt16()) As String
            Dim sb As New System.Text.StringBuilder
            For i = 0 To Me.MapEntry.PayloadLength - 1
                ' If the block's first address isn't listed, the text begins with a comma and no
                ' address prefix.
                If Lines.Contains(i + Me.MapEntry.SpcAddress) Then
                    sb.AppendLine()
                    sb.Append("$" & (Me.MapEntry.SpcAddress + i).ToString("X4") & " ")
                Else
                    sb.Append(",")
                End If
                sb.Append(Data(i).ToString("X2"))
            Next
            sb.AppendLine()
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Builds an assembly-style listing: a comment naming the block type, a dw line with the
        ''' ROM address, payload length and SPC address, then a body whose layout depends on
        ''' BlockType. NspcData is used only for sample data, to find sample boundaries, and
        ''' BytesPerRow only in the fallback hex layout.
        ''' </summary>
        Public Function DumpToPjText(Optional BytesPerRow As Integer = 16, Optional NspcData As NspcData = Nothing) As String
            Dim PART = 2
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine(String.Format("; {0}", GetBlockTypeString))
            sb.Append(String.Format("{0}          dw {1:X4}, {2:X4}", Snes.SnesRom.LoROMToPJString(Me.MapEntry.RomBlockAddress), Me.MapEntry.PayloadLength, Me.MapEntry.SpcAddress))

            ' SongData follows pointers through the payload and disassembles what it finds; every
            ' other case is a fixed-layout hex dump.
            Select Case Me.BlockType
                ' Entries of four bytes are printed as two words; a new line starts every 32
                ' bytes, so eight entries per line, and fewer than four trailing bytes are not
                ' printed.
                Case BlockTypes.SampleTable
                    Dim i As UInt16 = 0
                    While (True)
                        If i + 4 > Me.MapEntry.PayloadLength Then Exit While
                        If i Mod 32 = 0 Then
                            sb.AppendLine()
                            sb.Append("                     ")
                        Else
                            sb.Append(", ")
                        End If
                        Dim x = String.Format("{0},{1}", BytesToWordHexString(Me.Data(i + 0), Me.Data(i + 1)), BytesToWordHexString(Me.Data(i + 2), Me.Data(i + 3)))
                        sb.Append(x)
                        i += 4
                    End While
                    sb.AppendLine()
                ' Entries of six bytes are printed as a byte, a word and three bytes; a new line
                ' starts every 24 bytes, so four entries per line, and a tail shorter than six
                ' bytes is dropped.
                Case BlockTypes.InstrumentTable
                    Dim i As UInt16 = 0
                    While (True)
                        If i + 6 > Me.MapEntry.PayloadLength Then Exit While
                        If i Mod 24 = 0 Then
                            sb.AppendLine()
                            sb.Append("                     ")
                        Else
                            sb.Append(", ")
                        End If
                        sb.Append(String.Format("{0},{1},{2},{3},{4}", Me.Data(i).ToString("X2"), BytesToWordHexString(Me.Data(i + 1), Me.Data(i + 2)), Me.Data(i + 3).ToString("X2"), Me.Data(i + 4).ToString("X2"), Me.Data(i + 5).ToString("X2")))
                        i += 6
                    End While
                    sb.AppendLine()
                Case BlockTypes.NoteLengthTable
                    ' Any length other than 24 throws; the bytes print as one row of 8 followed by
                    ' one row of 16.
                    If Me.MapEntry.PayloadLength <> 24 Then Throw New Exception("NLT wrong length!")

                    For i = 0 To Me.MapEntry.PayloadLength - 1
                        If i = 0 Or i = 8 Then
                            sb.AppendLine()
                            sb.Append("                     ")
                        Else
                            sb.Append(",")
                        End If
                        sb.Append(Me.Data(i).ToString("X2"))
                    Next
                    sb.AppendLine()
                ' Sample data is split into rows at each sample start taken from the sample table,
                ' plus once more at an FF byte near the end of the payload; without that table it
                ' uses fixed rows.
                Case BlockTypes.SampleData
                    Dim SampleAddresses As New List(Of UInt16)
                    ' The sample table is looked up in NspcData at SPC address 28000, the address
                    ' BlockType maps to SampleTable.
                    If NspcData IsNot Nothing AndAlso NspcData(28000) IsNot Nothing Then
                        Dim SampleTableBlock = NspcData(28000)
                        ' Offset 0 always starts a row, and each table word, made relative to this
                        ' block by subtracting its SPC address, adds another row start, each kept
                        ' once.
                        SampleAddresses.Add(0)
                        ' The loop steps by 2 up to PayloadLength - 4, so it reads every word of
                        ' the table except the last. Example: a 12-byte table gives words at
                        ' offsets 0, 2, 4, 6 and 8.
                        For i = 0 To (SampleTableBlock.MapEntry.PayloadLength) - 4 Step 2
                            Dim ThisAddress As UInt16 = SMME.Globals.MakeWord(SampleTableBlock.Data(i), SampleTableBlock.Data(i + 1)) - Me.MapEntry.SpcAddress
                            If Not SampleAddresses.Contains(ThisAddress) Then SampleAddresses.Add(ThisAddress)
                        Next

                        ' PostEndMarkerHit flags the first FF byte lying in the last 16 bytes (i +
                        ' 16 > PayloadLength) and forces one extra row start there; EndMarkerHit
                        ' then stops the check for the rest of the payload.
                        Dim PostEndMarkerHit As Boolean = False
                        Dim EndMarkerHit As Boolean = False
                        For i = 0 To Me.MapEntry.PayloadLength - 1
                            If Not EndMarkerHit Then
                                If Me.Data(i) = &HFF Then
                                    If i + 16 > Me.MapEntry.PayloadLength Then
                                        PostEndMarkerHit = True
                                    End If
                                End If
                            End If

                            If SampleAddresses.Contains(i) OrElse PostEndMarkerHit Then
                                If PostEndMarkerHit Then
                                    PostEndMarkerHit = False
                                    EndMarkerHit = True
                                End If


                                sb.AppendLine()
                                sb.Append(String.Format("{0}/${1:X4}    db ", Snes.SnesRom.LoROMToPJString(Me.MapEntry.RomBlockAddress, i), Me.MapEntry.SpcAddress + i))
                            ElseIf i Mod 36 Mod 9 = 0 Then
                                sb.Append(", ")
                            Else
                                sb.Append(",")
                            End If


                            sb.Append(Me.Data(i).ToString("X2"))
                        Next
                    Else
                        ' Without the sample table the rows are a fixed 36 bytes, four groups of
                        ' nine.
                        For i = 0 To Me.MapEntry.PayloadLength - 1
                            If i Mod 36 = 0 Then
                                sb.AppendLine()
                                sb.Append(String.Format("{0}/${1:X4}    db ", Snes.SnesRom.LoROMToPJString(Me.MapEntry.RomBlockAddress, i), Me.MapEntry.SpcAddress + i))
                            ElseIf i Mod 36 Mod 9 = 0 Then
                                sb.Append(", ")
                            Else
                                sb.Append(",")
                            End If


                            sb.Append(Me.Data(i).ToString("X2"))
                        Next
                    End If

                    sb.AppendLine()
                ' The song pointer table is read first, then each song's sequence, sheet tables
                ' and channel data, and finally the EF routines gathered from all songs are
                ' printed after the last song.
                Case BlockTypes.SongData
                    ' The pointer table at offset 0 ends where the words' own addresses reach the
                    ' lowest pointer read so far.
                    Dim LowestSequenceStart As UInt16 = &HFFFF
                    Dim i As UInt16 = 0
                    Dim NumberOfSequencePointers As UInt16 = 0

                    Dim SequenceStarts2N As New List(Of UInt16)
                    Dim Routines As New List(Of UInt16)

                    Dim FirstSeq As Boolean = True
                    ' Example: at 22568 with words 22572 and 22600 at offsets 0 and 2, both are
                    ' added; at offset 4 the word's own address, 22572, reaches the lowest
                    ' pointer, so the loop stops with two pointers.
                    While (True)
                        If i >= Me.MapEntry.PayloadLength Then
                            ' FirstSeq is still True only for an empty payload, which ends
                            ' quietly; running off the end of a non-empty payload throws.
                            If FirstSeq Then
                                Exit While
                            Else
                                Throw New Exception("could not find tracker pointer list length")
                            End If
                        End If

                        FirstSeq = False

                        Dim SongStart2N As UInt16 = Me.MapEntry.SpcAddress + i
                        Dim AddrOfSequence As UInt16 = SMME.Globals.MakeWord(Me.Data(i), Me.Data(i + 1))
                        If LowestSequenceStart > AddrOfSequence Then
                            LowestSequenceStart = AddrOfSequence
                        End If
                        ' A pointer below the block's SPC address, such as a zero word, also ends
                        ' the table; the word that stops the loop is not added.
                        If SongStart2N >= LowestSequenceStart OrElse LowestSequenceStart < Me.MapEntry.SpcAddress Then
                            NumberOfSequencePointers = SequenceStarts2N.Count
                            Exit While
                        End If
                        i += 2
                        SequenceStarts2N.Add(AddrOfSequence)
                    End While


                    '------------------------------------------------------------------------------------------------------------------
                    'SONG POINTERS


                    i = 4
                    sb.AppendLine()
                    sb.AppendLine()

                    ' The song pointer line is written only when the payload is not empty.
                    If Not FirstSeq Then
                        sb.AppendLine("; Song pointers")
                        sb.Append(String.Format("{0}/${1:X4}    dw ", Snes.SnesRom.LoROMToPJString(Me.MapEntry.RomBlockAddress, i), Me.MapEntry.SpcAddress))
                    End If

                    ' X2 sets only a minimum width, so four-digit addresses still print in full;
                    ' the comma test uses the list count, which equals NumberOfSequencePointers
                    ' here.
                    For j = 0 To NumberOfSequencePointers - 1
                        sb.Append(SequenceStarts2N(j).ToString("X2"))
                        i += 2
                        If j < SequenceStarts2N.Count - 1 Then
                            sb.Append(", ")
                        End If
                    Next

                    '------------------------------------------------------------------------------------------------------------------
                    'SONG SEQUENCE

                    Dim LowestRoutine As UInt16 = &HFFFF
                    ' Each song runs the stages in order: its sequence words, its sheet tables,
                    ' the shortest channel of each sheet table, each channel's byte size, then the
                    ' disassembly of each channel; i is reused as the payload offset by every
                    ' stage.
                    For k = 0 To NumberOfSequencePointers - 1
                        ' The sequence pointer is made relative to this block; the sequence is
                        ' printed one word per line.
                        i = SequenceStarts2N(k) - Me.MapEntry.SpcAddress
                        sb.AppendLine()
                        sb.AppendLine()
                        sb.AppendLine(String.Format("; Song {0} sequence", k))
                        sb.Append(String.Format("{0}/${1:X4}    dw ", Snes.SnesRom.LoROMToPJString(Me.MapEntry.RomBlockAddress, i), Me.MapEntry.SpcAddress + i))


                        Dim SheetStarts2N As New List(Of UInt16)
                        Dim SeqLUT As New Dictionary(Of UInt16, UInt16())
                        ' A sequence is printed word by word until a 00FF word, which is followed
                        ' by a loop-target word and one closing word, or until a 0000 word (no loop).
                        While (True)
                            Dim SequenceWord As UInt16 = SMME.Globals.MakeWord(Me.Data(i), Me.Data(i + 1))
                            i += 2
                            If SequenceWord = &HFF Then
                                Dim LoopIndex2N = SMME.Globals.MakeWord(Me.Data(i), Me.Data(i + 1))
                                sb.AppendLine(String.Format("{0},{1},", SequenceWord.ToString("X4"), LoopIndex2N.ToString("X4")))
                                i += 2

                                SequenceWord = SMME.Globals.MakeWord(Me.Data(i), Me.Data(i + 1))
                                i += 2
                                sb.Append(String.Format("                     {0}", SequenceWord.ToString("X4")))
                                Exit While
                            ElseIf SequenceWord = 0 Then
                                sb.Append(SequenceWord.ToString("X4"))
                                Exit While
                            Else
                                sb.AppendLine(String.Format("{0}", SequenceWord.ToString("X4")))
                                sb.Append("                     ")
                            End If

                        End While

                        '------------------------------------------------------------------------------------------------------------------
                        'SHEET TABLE

                        sb.AppendLine()
                        sb.AppendLine()
                        sb.AppendLine(String.Format("; Song {0} sheets", k))

                        ' Sheet tables are taken to start right after the sequence's closing word,
                        ' and LowestSheet2N holds that address.
                        Dim LowestSheet As UInt16 = Me.MapEntry.SpcAddress + i
                        Dim LowestSheet2N As UInt16 = LowestSheet

                        ' LowestSequenceStart is reused here as the end of this song's sheet
                        ' tables: the lowest nonzero channel pointer above the first table.
                        LowestSequenceStart = &HFFFF

                        ' Rows of eight words are read while the current address is below that
                        ' end. Example: a table at 22600 whose smallest channel pointer is 22616
                        ' gives exactly one row, because after 16 bytes the address is 22616.
                        While Me.MapEntry.SpcAddress + i < LowestSequenceStart
                            sb.Append(String.Format("{0}/${1:X4}    dw ", Snes.SnesRom.LoROMToPJString(Me.MapEntry.RomBlockAddress, i), Me.MapEntry.SpcAddress + i))

                            Dim NewSeq2N = Me.MapEntry.SpcAddress + i
                            Dim Sheets(7) As UInt16
                            Dim Sheets2N As New List(Of String)
                            For SeqIndex = 0 To 7
                                Dim AddrOfSheet As UInt16 = SMME.Globals.MakeWord(Me.Data(i), Me.Data(i + 1))

                                Sheets(SeqIndex) = AddrOfSheet
                                If AddrOfSheet > 0 Then
                                    ' Zero pointers are skipped, so they never move the end.
                                    If (AddrOfSheet < LowestSequenceStart) AndAlso AddrOfSheet > LowestSheet2N Then
                                        LowestSequenceStart = AddrOfSheet
                                    End If
                                End If
                                Sheets2N.Add(AddrOfSheet.ToString("X4"))
                                i += 2
                            Next
                            sb.AppendLine(String.Join(", ", Sheets2N.ToArray))
                            ' The row's own address keys SeqLUT; later stages reach a channel's
                            ' table and channel index through it.
                            SheetStarts2N.Add(NewSeq2N)
                            SeqLUT.Add(NewSeq2N, Sheets)
                        End While

                        ' The offset just past the last sheet table is saved before i is reused.
                        Dim RoutineMarker2N = i
                        Dim SheetLength As New Dictionary(Of UInt16, Integer)

                        ' Finds the shortest channel of each sheet table in ticks: bytes 1 to 127
                        ' set the current duration, bytes 128 to 201 add that duration to the
                        ' channel's count, and a 0 byte ends the channel. Example: a channel with
                        ' duration 48 and then three notes ends at 144, and the next channel's
                        ' walk stops as soon as its own count reaches 144.
                        For Each sheet In SheetStarts2N 'Find the length of the sheet - 1
                            Dim ShortestTrackTicks As Integer = Integer.MaxValue
                            For Each j In SeqLUT(sheet)
                                If j = 0 Then Continue For

                                ' Each channel starts with a duration of 1, so notes before any
                                ' duration byte count one tick each.
                                Dim LoopLength As Byte = 1, LoopCounter As Integer = 0
                                i = j - Me.MapEntry.SpcAddress
                                While (True)
                                    Dim Instruction As Byte = Me.Data(i)

                                    Dim InstructionBytes As Integer
                                    ' A duration byte takes one byte when the next byte has its
                                    ' high bit set, otherwise two.
                                    If Instruction >= 1 AndAlso Instruction <= 127 Then
                                        LoopLength = Instruction
                                        If (Me.Data(i + 1) And &H80) > 0 Then
                                            InstructionBytes = 1
                                        Else
                                            InstructionBytes = 2
                                        End If
                                    Else
                                        InstructionBytes = NspcGlobals.GetNumInstructionBytes(Instruction)
                                        If InstructionBytes = -1 Then
                                            Throw New Exception("Could not determine length of instruction")
                                        End If
                                        If Instruction >= 128 AndAlso Instruction <= 201 Then
                                            LoopCounter += LoopLength
                                            ' Once a channel's count reaches the shortest total so
                                            ' far it cannot be shorter, so its walk stops.
                                            If LoopCounter >= ShortestTrackTicks Then
                                                Exit While
                                            End If
                                        End If
                                    End If

                                    ' A channel lowers the shortest total only when it reaches its
                                    ' 0 byte below that total; one that runs past the payload end
                                    ' without a 0 byte leaves the total unchanged.
                                    If Instruction = 0 Then
                                        If LoopCounter >= ShortestTrackTicks Then
                                            Exit While
                                        End If

                                        ShortestTrackTicks = LoopCounter
                                        Exit While
                                    End If

                                    i += InstructionBytes
                                    If i >= Me.MapEntry.PayloadLength Then Exit While
                                End While
                            Next
                            ' -1 marks a sheet table with no nonzero pointers or none of whose
                            ' channels reached a 0 byte inside the payload.
                            If ShortestTrackTicks = Integer.MaxValue Then ShortestTrackTicks = -1
                            SheetLength(sheet) = ShortestTrackTicks
                        Next

                        '------------------------------------------------------------------------------------------------------------------
                        'SHEET

                        Dim SheetMapFuzzyLookup As New Dictionary(Of UInt16, Integer)

                        ' PART is set to 2 at the top, so this stage always runs.
                        If PART = 2 Or PART = 3 Then
                            Dim Routines2N As New List(Of UInt16)
                            Dim Markers As New List(Of UInt16)
                            ' Markers gathers every known start: all song sequence starts, this
                            ' song's channel pointers and the block's end address. A channel's
                            ' scan may not cross the next marker after its start.
                            For Each item In SequenceStarts2N
                                Markers.AddUnique(item)
                            Next
                            For Each seq In SeqLUT.Keys.ToArray
                                For Each item In SeqLUT(seq)
                                    If item = 0 Then Continue For
                                    Markers.AddUnique(item)
                                    Routines2N.AddUnique(item)
                                Next
                            Next
                            ' The end address guarantees that even the highest channel has a next
                            ' marker.
                            Markers.AddUnique(Me.MapEntry.SpcAddress + Me.MapEntry.PayloadLength)
                            Markers.Sort()

                            For Each seq In Routines2N
                                'Declare section start boundaries
                                Dim SheetIndex As UInt16 = seq - Me.MapEntry.SpcAddress
                                i = SheetIndex
                                Dim EndByte2N As UInt16 = Me.MapEntry.SpcAddress + Me.MapEntry.PayloadLength
                                ' Limit2N is the smaller of the block end and the marker that
                                ' Markers.GetNextValue returns for this channel.
                                Dim Limit2N = Math.Min(EndByte2N, Markers.GetNextValue(seq))

                                While (True)
                                    Dim Byte2N = Me.MapEntry.SpcAddress + i
                                    If Byte2N >= Limit2N Then Exit While
                                    ' LowestRoutine keeps its value across songs, so a routine
                                    ' found while scanning an earlier song also bounds the
                                    ' channels of later songs.
                                    If Byte2N >= LowestRoutine Then Exit While

                                    Dim x = Me.Data(i)

                                    Dim InstructionLength As Integer = 1

                                    ' Length rules: 80 to DF take one byte; 01 to 7F take one byte
                                    ' when they are the last payload byte or the next byte has its
                                    ' high bit set, otherwise two; any other byte is sized by the
                                    ' NspcGlobals opcode sets, and a byte found in none of them
                                    ' throws.
                                    If Me.Data(i) >= &H80 And Me.Data(i) <= &HDF Then
                                        'Single byte (length included)
                                        InstructionLength = 1
                                    ElseIf Me.Data(i) >= 1 And Me.Data(i) <= &H7F Then
                                        'unmodified D8 length instruction
                                        If i >= Me.Data.Length - 1 OrElse (Me.Data(i + 1) And &H80) Then
                                            'algorithm incorrect for end of file, assume a single-byte note
                                            InstructionLength = 1
                                        Else
                                            InstructionLength = 2
                                        End If
                                    ElseIf NspcGlobals.OneByteOpcodes.Contains(Me.Data(i)) Then
                                        InstructionLength = 1
                                    ElseIf NspcGlobals.TwoByteOpcodes.Contains(Me.Data(i)) Then
                                        InstructionLength = 2
                                    ElseIf NspcGlobals.ThreeByteOpcodes.Contains(Me.Data(i)) Then
                                        InstructionLength = 3
                                    ElseIf NspcGlobals.FourByteOpcodes.Contains(Me.Data(i)) Then
                                        InstructionLength = 4
                                    Else
                                        Throw New Exception("looks like we missed an opcode")
                                    End If

                                    'Determine lowest routine address included in the song
                                    If x = &HEF Then
                                        ' An EF instruction carries a routine address in its next
                                        ' two bytes; it lowers LowestRoutine, is added to Routines
                                        ' once, and cuts this channel's limit when it lies above
                                        ' the channel start and below the current limit.
                                        Dim RoutineAddress = SMME.Globals.MakeWord(Me.Data(i + 1), Me.Data(i + 2))
                                        SMME.Globals.SetLowest(LowestRoutine, RoutineAddress)
                                        Dim data1 As UInt16 = RoutineAddress - Me.MapEntry.SpcAddress
                                        If Not Routines.Contains(RoutineAddress) Then Routines.Add(RoutineAddress)
                                        If RoutineAddress > seq AndAlso RoutineAddress < Limit2N Then
                                            Limit2N = RoutineAddress
                                        End If
                                    End If

                                    i += InstructionLength
                                End While

                                'Set the length and exit
                                Dim SheetSize As UInt16 = i - SheetIndex
                                ' The size counts whole instructions, so it can end a few bytes
                                ' past Limit2N; the disassembly stage reads exactly this many
                                ' bytes.
                                SheetMapFuzzyLookup.Add(seq, SheetSize)
                            Next
                        End If

                        '------------------------------------------------------------------------------------------------------------------
                        'ROUTINE AND SUBROUTINE
                        i = RoutineMarker2N

                        Dim SheetAddr2N As New Dictionary(Of UInt16, Integer)
                        Dim ItemAddr2N As New Dictionary(Of UInt16, Integer)
                        Dim AllItems2N As New List(Of UInt16)

                        ' Each nonzero channel pointer is mapped to its sheet table index j and
                        ' its channel index x for the header line.
                        For j = 0 To SheetStarts2N.Count - 1
                            For x = 0 To 7
                                Dim go2 = SeqLUT(SheetStarts2N(j))(x)

                                If go2 <> 0 Then
                                    ' Dictionary.Add throws ArgumentException if the same channel
                                    ' pointer appears twice in this song's sheet tables.
                                    SheetAddr2N.Add(go2, j)
                                    ItemAddr2N.Add(go2, x)
                                    AllItems2N.Add(go2)
                                End If
                            Next
                        Next

                        ' Channels are printed in address order, not in table order.
                        AllItems2N.Sort()

                        For Each at In AllItems2N
                            sb.AppendLine()
                            ' The byte count from SheetMapFuzzyLookup is printed twice, in decimal
                            ' and then in hex.
                            sb.AppendLine(String.Format("; Song {0}, Sheet ${1:X4}, Channel {2} commands - {3}({3:X}) bytes", k, SheetStarts2N(SheetAddr2N(at)), ItemAddr2N(at), SheetMapFuzzyLookup(at)))
                            sb.AppendLine("{")

                            i = at - Me.MapEntry.SpcAddress

                            ' Exactly the sized bytes are copied out for DisassembleNspcPattern;
                            ' its text is split on CR and LF with empty entries removed, so each
                            ' listing line becomes one element.
                            Dim x() As Byte = SubArray(Data, i, SheetMapFuzzyLookup(at))

                            Dim z = NspcGlobals.DisassembleNspcPattern(x, -1).Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            ' Only the first line carries the ROM and SPC address prefix; the
                            ' following lines are indented to follow it.
                            If z.Length > 0 Then
                                sb.Append(String.Format("{0}/${1:X4}    db ", Snes.SnesRom.LoROMToPJString(Me.MapEntry.RomBlockAddress, i), Me.MapEntry.SpcAddress + i))
                                sb.AppendLine(z(0))
                            End If
                            For l = 1 To z.Length - 1
                                sb.Append("                     ")
                                sb.AppendLine(z(l))
                            Next l

                            sb.AppendLine("}")
                        Next
                    Next k

                    ' Routines holds each EF target from all songs once; sorting prints them in
                    ' address order after the last song.
                    Routines.Sort()

                    Dim iSubLength As New Dictionary(Of UInt16, Integer)
                    For Each SubroutineAddress In Routines
                        Dim srAddress = SubroutineAddress - Me.MapEntry.SpcAddress
                        i = srAddress


                        ' A routine scan has no marker limit: it runs until it consumes an
                        ' instruction byte of 0, whose length is included. Example: for bytes 30,
                        ' A4, 00 the walk takes 30 as one byte because A4 has its high bit set, A4
                        ' as one byte, then adds the 0 byte's own length and stops.
                        While (True)
                            Dim Instruction As Byte = Me.Data(i)


                            Dim InstructionBytes As Integer = 1
                            ' The same length rules as the channel scan, including the throw for a
                            ' byte in none of the opcode sets.
                            If Me.Data(i) >= &H80 And Me.Data(i) <= &HDF Then
                                'Single byte (length included)
                                InstructionBytes = 1
                            ElseIf Me.Data(i) >= 1 And Me.Data(i) <= &H7F Then
                                'unmodified D8 length instruction
                                If i >= Me.Data.Length - 1 OrElse (Me.Data(i + 1) And &H80) Then
                                    'algorithm incorrect for end of file, assume a single-byte note
                                    InstructionBytes = 1
                                Else
                                    InstructionBytes = 2
                                End If
                            ElseIf NspcGlobals.OneByteOpcodes.Contains(Me.Data(i)) Then
                                InstructionBytes = 1
                            ElseIf NspcGlobals.TwoByteOpcodes.Contains(Me.Data(i)) Then
                                InstructionBytes = 2
                            ElseIf NspcGlobals.ThreeByteOpcodes.Contains(Me.Data(i)) Then
                                InstructionBytes = 3
                            ElseIf NspcGlobals.FourByteOpcodes.Contains(Me.Data(i)) Then
                                InstructionBytes = 4
                            Else
                                Throw New Exception("looks like we missed an opcode")
                            End If

                            i += InstructionBytes

                            If Instruction = 0 Then
                                Exit While
                            End If
                        End While
                        ' The length runs from the routine start up to and including the
                        ' terminating instruction.
                        Dim SubroutineLength As UInt16 = i - srAddress
                        iSubLength.Add(SubroutineAddress, SubroutineLength)
                    Next


                    For Each SubroutineAddress In Routines
                        Dim SubroutineLength As UInt16 = iSubLength(SubroutineAddress)
                        Dim SubroutineOffset As UInt16 = SubroutineAddress - Me.MapEntry.SpcAddress

                        ' The routine bytes are copied into an array of exactly that length before
                        ' disassembly, and printed in the same prefix-then-indent layout as the
                        ' channels.
                        Dim SubroutineBytes(SubroutineLength - 1) As Byte
                        Buffer.BlockCopy(Me.Data, SubroutineOffset, SubroutineBytes, 0, SubroutineLength)

                        sb.AppendLine()
                        sb.AppendLine(String.Format("; Subroutine ${0}", SubroutineAddress.ToString("X4")))
                        sb.AppendLine("{")
                        Dim z = NspcGlobals.DisassembleNspcPattern(SubroutineBytes, -1).Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        If z.Length > 0 Then
                            sb.Append(String.Format("{0}/${1:X4}    db ", Snes.SnesRom.LoROMToPJString(Me.MapEntry.RomBlockAddress, SubroutineOffset), SubroutineAddress))
                            sb.AppendLine(z(0))
                        End If
                        For l = 1 To z.Length - 1
                            sb.Append("                     ")
                            sb.AppendLine(z(l))
                        Next l
                        sb.AppendLine("}")
                    Next
                ' Every other type prints BytesPerRow bytes per row with an extra space after each
                ' eight bytes within a row; a BytesPerRow of 0 throws DivideByZeroException on the
                ' Mod. Example: with 16, a row reads eight bytes, a comma and space, then eight
                ' more.
                Case Else
                    For i = 0 To Me.MapEntry.PayloadLength - 1
                        If i Mod BytesPerRow = 0 Then
                            sb.AppendLine()
                            sb.Append(String.Format("{0}/${1:X4}    db ", Snes.SnesRom.LoROMToPJString(Me.MapEntry.RomBlockAddress, i), Me.MapEntry.SpcAddress + i))
                        ElseIf i Mod BytesPerRow Mod 8 = 0 Then
                            sb.Append(", ")
                        Else
                            sb.Append(",")
                        End If
                        sb.Append(Me.Data(i).ToString("X2"))
                    Next

                    sb.AppendLine()

            End Select

            Return sb.ToString

        End Function

        ''' <summary>
        ''' Writes the same two header lines as DumpToPjText, then appends the text returned by the
        ''' method chosen by BlockType; only the fallback uses BytesPerRow, and only the sample-data
        ''' methods receive NspcData.
        ''' </summary>
        Public Function DumpToPjText2(Optional BytesPerRow As Integer = 16, Optional NspcData As NspcData = Nothing) As String
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine(String.Format("; {0}", GetBlockTypeString))
            sb.Append(String.Format("{0}          dw {1:X4}, {2:X4}", Snes.SnesRom.LoROMToPJString(Me.MapEntry.RomBlockAddress), Me.MapEntry.PayloadLength, Me.MapEntry.SpcAddress))

            Select Case Me.BlockType
                Case BlockTypes.CommonEngine : sb.Append(Me.DumpToPjText2_CommonEngine)
                Case BlockTypes.CommonInstrumentTable : sb.Append(Me.DumpToPjText2_CommonInstrumentTable)
                Case BlockTypes.CommonSampleData : sb.Append(Me.DumpToPjText2_CommonSampleData(NspcData))
                Case BlockTypes.CommonSampleTable : sb.Append(Me.DumpToPjText2_CommonSampleTable)
                Case BlockTypes.CommonSongData : sb.Append(Me.DumpToPjText2_CommonSongData)
                Case BlockTypes.InstrumentTable : sb.Append(Me.DumpToPjText2_InstrumentTable)
                Case BlockTypes.NoteLengthTable : sb.Append(Me.DumpToPjText2_NoteLengthTable)
                Case BlockTypes.SampleData : sb.Append(Me.DumpToPjText2_SampleData(NspcData))
                Case BlockTypes.SampleTable : sb.Append(Me.DumpToPjText2_SampleTable)
                Case BlockTypes.SongData : sb.Append(Me.DumpToPjText2_SongData)

                Case Else : sb.Append(DumpToPjText2_Unknown(BytesPerRow))
            End Select

            Return sb.ToString

        End Function

        Public Function DumpToPjText2_CommonEngine() As String
            Return "not implemented"
        End Function

        Public Function DumpToPjText2_CommonInstrumentTable() As String
            Return "not implemented"

        End Function

        Public Function DumpToPjText2_CommonSampleData(Optional NspcData As NspcData = Nothing) As String
            Return "not implemented"

        End Function

        Public Function DumpToPjText2_CommonSampleTable() As String
            Return "not implemented"

        End Function

        Public Function DumpToPjText2_CommonSongData() As String
            Return "not implemented"

        End Function

        Public Function DumpToPjText2_InstrumentTable() As String
            Return "not implemented"

        End Function

        Public Function DumpToPjText2_NoteLengthTable() As String
            Return "not implemented"

        End Function

        Public Function DumpToPjText2_SampleData(Optional NspcData As NspcData = Nothing) As String
            Return "not implemented"

        End Function

        Public Function DumpToPjText2_SampleTable() As String
            Return "not implemented"

        End Function

        Public Function DumpToPjText2_SongData() As String
            Dim sb As New System.Text.StringBuilder
            Dim blockMarkers As New PjDumpSongMarkers(Me)
            ' Builds this block's song markers through Init.
            blockMarkers.Init()

            Return sb.ToString
        End Function

        ''' <summary>
        ''' Same layout as the fallback case of DumpToPjText: each row begins on a new line with the
        ''' row's ROM and SPC address, and a space follows every eighth byte within a row.
        ''' </summary>
        Public Function DumpToPjText2_Unknown(Optional BytesPerRow As Integer = 16) As String
            Dim sb As New System.Text.StringBuilder
            For i = 0 To Me.MapEntry.PayloadLength - 1
                If i Mod BytesPerRow = 0 Then
                    sb.AppendLine()
                    sb.Append(String.Format("{0}/${1:X4}    db ", Snes.SnesRom.LoROMToPJString(Me.MapEntry.RomBlockAddress, i), Me.MapEntry.SpcAddress + i))
                ElseIf i Mod BytesPerRow Mod 8 = 0 Then
                    sb.Append(", ")
                Else
                    sb.Append(",")
                End If
                sb.Append(Me.Data(i).ToString("X2"))
            Next
            sb.AppendLine()
            Return sb.ToString
        End Function

        Public Function GetBlockTypeString() As String
            ' Labels follow BlockType, so they match the dump branches; any value not listed also
            ' reads Unknown.
            Select Case BlockType
                Case BlockTypes.CommonEngine : Return "Common Engine"
                Case BlockTypes.CommonInstrumentTable : Return "Common Instrument Table"
                Case BlockTypes.CommonSampleData : Return "Common Sample Data"
                Case BlockTypes.CommonSampleTable : Return "Common Sample Table"
                Case BlockTypes.CommonSongData : Return "Common Song Data"
                Case BlockTypes.InstrumentTable : Return "Instrument Table"
                Case BlockTypes.NoteLengthTable : Return "Note Length Table"
                Case BlockTypes.SampleData : Return "Sample Data"
                Case BlockTypes.SampleTable : Return "Sample Table"
                Case BlockTypes.SongData : Return "Song Data"
                Case BlockTypes.Unknown : Return "Unknown"
                Case Else : Return "Unknown"
            End Select
        End Function

        ''' <summary>
        ''' Labels come from a separate table keyed on the SPC address rather than from BlockType,
        ''' so the label for a given address can differ from GetBlockTypeString, for example at
        ''' 28160. The result is the label and the payload length, such as "Sample Table (64)".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim x As String = ""
            Select Case Me.MapEntry.SpcAddress
                ' An empty block at the Common Engine address is reported as EOF instead of a
                ' label.
                Case 5376 : If Me.MapEntry.PayloadLength = 0 Then Return "EOF" Else x = "Common Engine"
                Case 27648 : x = "Common Instrument Table"
                Case 28160 : x = "Common Sample Data"
                Case 27904 : x = "Common Sample Table"
                Case 22560 : x = "Common Song Data"
                Case 27792 : x = "Instrument Table"
                Case 22528 : x = "Note Length Table"
                Case 46358 : x = "Sample Data"
                Case 28000 : x = "Sample Table"
                Case 22568 : x = "Song Data"
                Case Else
                    ' Unlisted addresses fall back to Object.ToString, which gives the full type
                    ' name.
                    Return MyBase.ToString
            End Select

            Return String.Format("{0} ({1})", x, Me.MapEntry.PayloadLength)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            ' An object of any other runtime type, or Nothing, is rejected first.
            If obj Is Nothing OrElse Not Me.[GetType]().Equals(obj.[GetType]()) Then
                Return False
            End If

            ' Object.Equals then compares references, so two separate blocks with equal data and
            ' address are still not equal.
            Return MyBase.Equals(obj)
        End Function

    End Class
End Namespace
