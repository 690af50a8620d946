' Disassembles one channel's music pattern byte stream into annotated instructions and records the
' tick at which each one starts, so parsing can stop after a requested number of ticks. Each
' public constructor loads a byte buffer (raw bytes, a whole ROM stream, or an SPC dump file) and
' hands it to ParsePatternData. ParsePatternData walks the opcodes, builds DebugInstruction
' records and trims Data to the bytes it consumed. Subroutine calls (EF) are parsed once into
' DebugSubroutine objects, cached in Subroutines by SPC address, whose TotalTicks result lets the
' caller advance its tick count without walking the body again. Disassembly then renders the
' stored instructions as text.
Option Strict On

Imports SMME.NSPC
Imports System.Text

Namespace NSPC
    ''' <summary>
    ''' Holds the result of the latest ParsePatternData call. Data, PatternAddress and Instructions
    ''' are replaced at the end of each call, while Subroutines only grows, so a second parse on the
    ''' same instance reuses subroutines cached by the first.
    ''' </summary>
    Public Class DebugPatternData
        Private Const OffsetNotAddress As Boolean = False

        ''' <summary>
        ''' After parsing, holds only the consumed bytes, from the pattern start through the last
        ''' kept instruction, including the 00 terminator when one was reached.
        ''' </summary>
        Public Property Data As Byte()
        Public Property PatternAddress As UShort
        ''' <summary>
        ''' Filled in stream order. The Index of each element equals its position here, because the
        ''' one instruction that is never added (the one cut by the tick limit) is the last one
        ''' numbered.
        ''' </summary>
        Public Property Instructions As DebugInstruction()
        ''' <summary>
        ''' Keyed by the 16-bit address taken from an EF operand, so repeated calls to the same
        ''' subroutine share one parse.
        ''' </summary>
        Public Property Subroutines As New Dictionary(Of UShort, DebugSubroutine)


        Public ReadOnly Property Disassembly As String
            Get
                ' The local list shadows the property, which is why the loop reads
                ' Me.Instructions. Only top-level instructions are joined; subroutine bodies in
                ' Subroutines are not expanded.
                Dim Instructions As New List(Of String)
                For Each Instruction As DebugInstruction In Me.Instructions
                    Instructions.Add(Instruction.Disassembly)
                Next
                Return String.Join(vbNewLine, Instructions.ToArray)
            End Get
        End Property

        ''' <summary>
        ''' Reached only through Me.New() chaining, so every instance is built by a public
        ''' constructor that runs a parse.
        ''' </summary>
        Private Sub New()
            'do nothing
        End Sub

        ''' <summary>
        ''' Data must start at the pattern's first byte, so Data index 0 corresponds to
        ''' PatternAddress. A subroutine at address A is then looked up at Data index A -
        ''' PatternAddress, which has to fall inside Data.
        ''' </summary>
        Public Sub New(Data As Byte(), PatternAddress As UShort, NumTicks As Integer)
            Me.New()

            ' Overwritten by the trimmed copy at the end of ParsePatternData.
            Me.Data = Data
            Me.PatternAddress = PatternAddress

            ParsePatternData(Data, 0, NumTicks, PatternAddress)
        End Sub

        ''' <summary>
        ''' RomOffset is a position in the ROM stream and SpcAddress is the address reported for it.
        ''' Subroutine targets are found with the same RomOffset - SpcAddress difference, so they
        ''' must be stored with that same mapping. SpcAddress must fit in 16 bits for the CUShort
        ''' conversion.
        ''' </summary>
        Public Sub New(ByVal Rom As SM.SmRom, RomOffset As UInt32, NumTicks As Integer, SpcAddress As UInt32)
            Me.New()

            ' The whole stream is read from position 0, between PushPosition and PopPosition on
            ' Globals, so RomOffset can index the buffer directly.
            Globals.PushPosition(Rom.Stream)
            Rom.Stream.Position = 0
            Dim Data As Byte() = Rom.Reader.ReadBytes(CInt(Rom.Stream.Length))
            Globals.PopPosition(Rom.Stream)

            ParsePatternData(Data, RomOffset, NumTicks, CUShort(SpcAddress))
        End Sub

        ''' <summary>
        ''' Treats the file as an SPC dump: a 256-byte header followed by the RAM image, so RAM
        ''' address A sits at file offset A + 256. For example, SpcAddress &amp;H3000 is parsed from
        ''' file offset &amp;H3100, and DiffSpcAddrOffset becomes 256, which gives subroutine
        ''' addresses the same shift.
        ''' </summary>
        Public Sub New(SpcPath As String, NumTicks As Integer, SpcAddress As UShort)
            Me.New()

            Dim Data As Byte() = System.IO.File.ReadAllBytes(SpcPath)
            PatternAddress = SpcAddress
            ParsePatternData(Data, CUInt(SpcAddress + 256), NumTicks, SpcAddress)
        End Sub

        ''' <summary>
        ''' Finds the pattern through the song tables in RAM instead of taking an address: song
        ''' pointer, then sheet list, then one of eight channel pointers.
        ''' </summary>
        Public Sub New(SpcPath As String, SongIndex As Integer, SheetIndex As Integer, PatternChannel As Integer, NumTicks As Integer)
            Me.New()

            Dim SpcData As Byte() = System.IO.File.ReadAllBytes(SpcPath)
            ' Copies exactly &H10000 bytes from after the 256-byte header into a 65536-element
            ' buffer, so indices equal RAM addresses. The file must hold at least &H10100 bytes,
            ' or BlockCopy throws.
            Dim NewSpcData(65535) As Byte
            Buffer.BlockCopy(SpcData, &H100, NewSpcData, 0, &H10000)
            SpcData = NewSpcData

            Dim Address As UInt16

            'First, following the pattern table, walk forwards to the patterntable terminator
            Dim PatternTableLoc As UInt16 = CUShort(&H5828 + 2 * SongIndex)
            ' Each song has a two-byte little-endian pointer in a table at &H5828. Song 3, for
            ' example, reads its pointer from &H582E.
            Address = CUShort(PatternTableLoc)
            Dim SheetPointer = CUShort(SpcData(Address) + (CUShort(SpcData(Address + 1)) << 8))
            Address = SheetPointer

            ' The sheet list is a run of two-byte entries ended by a 0000 word. Only the
            ' terminator's position matters here, because the per-sheet channel pointers follow
            ' it.
            Do
                If SpcData(Address) = 0 AndAlso SpcData(Address + 1) = 0 Then Exit Do
                Address += CUShort(2)
            Loop

            ' Steps over the 0000 terminator itself.
            Address += CUShort(2)

            ' Each sheet is 16 bytes, holding eight little-endian channel pointers, so SheetIndex
            ' 2 starts 32 bytes past the terminator.
            Address = CUShort(Address + 16 * SheetIndex)

            ' Stays 0 when PatternChannel is outside 0 to 7, in which case parsing starts at RAM
            ' address 0.
            Dim FinalPatternAddress As Integer = 0
            For i = 0 To 7
                Dim PatternAddress As UShort = CUShort(SpcData(Address + i * 2) + (CUShort(SpcData(Address + i * 2 + 1)) << 8))
                If i = PatternChannel Then
                    FinalPatternAddress = PatternAddress
                    Exit For
                End If
            Next

            ' Offset equals the SPC address here, so DiffSpcAddrOffset is 0 and subroutine
            ' addresses index the buffer directly.
            ParsePatternData(SpcData, CUInt(FinalPatternAddress), NumTicks, CUShort(FinalPatternAddress))
        End Sub

        ''' <summary>
        ''' Offset is the Data index of the first pattern byte and SpcAddress is the address
        ''' reported for it. Parsing ends at a 00 byte, which is kept as a STOP instruction and
        ''' counted in FinalOffset. It also ends at the first instruction that starts once
        ''' CurrentTick has reached NumTicks; that instruction is neither added nor counted. The 00
        ''' check runs first, so a terminator sitting exactly at the tick limit is still recorded.
        ''' </summary>
        Public Sub ParsePatternData(Data As Byte(), Offset As UInt32, NumTicks As Integer, SpcAddress As UInt16)
            Dim Instructions As New List(Of DebugInstruction)

            Dim CurrentOffset As UInt32 = Offset
            Dim CurrentIndex As Integer = 0
            Dim FinalOffset As UInt32
            Dim CurrentTick As Integer = 0
            ' Starts at 1, so notes that come before any length byte each advance one tick.
            Dim CurrentLength As Integer = 1
            ' Maps SPC addresses to Data indices for subroutine lookups: index = address +
            ' DiffSpcAddrOffset.
            Dim DiffSpcAddrOffset As Integer = CInt(Offset) - CInt(SpcAddress)

            Dim OffsetOffset As Integer = 0 - DiffSpcAddrOffset

            Do
                Dim NewInstruction As New DebugInstruction
                ' Offset and Address are both relative to the pattern start. Tick is the count
                ' before this instruction takes effect.
                NewInstruction.Offset = CurrentOffset - Offset
                NewInstruction.Address = SpcAddress + CurrentOffset - Offset
                NewInstruction.Tick = CurrentTick
                NewInstruction.Index = CurrentIndex
                CurrentIndex += 1

                If Data(CInt(CurrentOffset)) = 0 Then
                    FinalOffset = CUInt(CurrentOffset + 1 - Offset)
                    NewInstruction.Data = New Byte() {&H0}
                    NewInstruction.Annotation = "STOP"
                    Instructions.Add(NewInstruction)
                    Exit Do
                End If

                If CurrentTick >= NumTicks Then
                    ' Past the tick budget, an EC byte is still decoded and consumed; any other
                    ' byte ends the pattern here without being kept.
                    If Not {&HEC}.Contains(CInt(Data(CInt(CurrentOffset)))) Then
                        FinalOffset = CUInt(CurrentOffset - Offset)
                        Exit Do
                    End If
                End If

                ' A length byte sets the duration of the following timed events without advancing
                ' time itself. A second byte is taken only when it is also at most 127. For
                ' example, 18 7F 80 is a two-byte length of 24 followed by a note that advances 24
                ' ticks, while 18 80 is a one-byte length followed by the note.
                If Data(CInt(CurrentOffset)) >= 1 AndAlso Data(CInt(CurrentOffset)) <= 127 Then
                    CurrentLength = Data(CInt(CurrentOffset))
                    NewInstruction.Annotation = "Note Length"
                    If Data(CInt(CurrentOffset + 1)) <= 127 Then
                        NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1))}
                    Else
                        NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                    End If
                ElseIf Data(CInt(CurrentOffset)) >= 128 AndAlso Data(CInt(CurrentOffset)) <= 199 Then
                    NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                    NewInstruction.Annotation = "Note"
                    CurrentTick += CurrentLength
                ElseIf Data(CInt(CurrentOffset)) >= 202 AndAlso Data(CInt(CurrentOffset)) <= 223 Then
                    NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                    NewInstruction.Annotation = "Percussion"
                    CurrentTick += CurrentLength
                Else
                    ' The remaining opcodes have fixed operand counts. The length of Data is what
                    ' advances CurrentOffset, so each case must copy exactly the opcode plus its
                    ' operands.
                    Select Case Data(CInt(CurrentOffset))
                        ' Ties and rests take time exactly like notes, using the length currently
                        ' in force.
                        Case &HC8
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                            NewInstruction.Annotation = "Tie"
                            CurrentTick += CurrentLength
                        Case &HC9
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                            NewInstruction.Annotation = "Rest"
                            CurrentTick += CurrentLength
                        Case &HE0
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1))}
                            NewInstruction.Annotation = "Instrument"
                        Case &HE1
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1))}
                            NewInstruction.Annotation = "Pan"
                        Case &HE2
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2))}
                            NewInstruction.Annotation = "Slide Pan"
                        Case &HE3
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2)), Data(CInt(CurrentOffset + 3))}
                            NewInstruction.Annotation = "Vibrato On"
                        Case &HE4
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                            NewInstruction.Annotation = "Vibrato Off"
                        Case &HE5
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1))}
                            NewInstruction.Annotation = "Song Volume"
                        Case &HE6
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2))}
                            NewInstruction.Annotation = "Song Slide Volume"
                        Case &HE7
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1))}
                            NewInstruction.Annotation = "Tempo"
                        Case &HE8
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2))}
                            NewInstruction.Annotation = "Slide Tempo"
                        Case &HE9
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1))}
                            NewInstruction.Annotation = "Song Transpose"
                        Case &HEA
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1))}
                            NewInstruction.Annotation = "Transpose"
                        Case &HEB
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2)), Data(CInt(CurrentOffset + 3))}
                            NewInstruction.Annotation = "Tremolo On"
                        Case &HEC
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                            NewInstruction.Annotation = "Tremolo Off"
                        Case &HED
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1))}
                            NewInstruction.Annotation = "Volume"
                        Case &HEE
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2))}
                            NewInstruction.Annotation = "Slide Volume"
                        Case &HEF
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2)), Data(CInt(CurrentOffset + 3))}
                            ' The operand bytes are address low, address high and repeat count.
                            ' For example, EF 00 24 03 calls &H2400 three times.
                            Dim SubroutineAddress As UInt32 = CUInt(CInt(Data(CInt(CurrentOffset + 1))) Or (CInt(Data(CInt(CurrentOffset + 2))) << 8))
                            ' The body is parsed only on first sight. With the SPC-file
                            ' constructor, address &H2400 is read from Data index &H2500.
                            If Not Subroutines.ContainsKey(CUShort(SubroutineAddress)) Then
                                Subroutines.Add(CUShort(SubroutineAddress), New DebugSubroutine(Data, CUInt(DiffSpcAddrOffset + SubroutineAddress), SubroutineAddress))
                            End If
                            Dim Subroutine As DebugSubroutine = Subroutines(CUShort(SubroutineAddress))
                            ' TotalTicks is the default indexed property. It is given the length
                            ' in force at the call, which applies to the subroutine's leading
                            ' events on the first pass.
                            Dim SubroutineExecutionLength As Integer = Subroutine.TotalTicks(CurrentLength, Data(CInt(CurrentOffset + 3)))
                            CurrentTick += SubroutineExecutionLength
                            ' Only a call that actually runs can leave a new length behind. With a
                            ' count of 0, the caller's length carries on unchanged.
                            If Data(CInt(CurrentOffset + 3)) > 0 Then
                                If Subroutine.SetsNoteLength Then
                                    CurrentLength = Subroutine.EndingNoteLength
                                End If
                            End If
                            NewInstruction.Annotation = "Exec Subroutine (Add=" & SubroutineAddress.ToString("X4") & " Tck=" & SubroutineExecutionLength & " Tms=" & Data(CInt(CurrentOffset + 3)) & ")"
                        Case &HF0
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1))}
                            NewInstruction.Annotation = "Vibrato Fade In"
                        Case &HF1
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2)), Data(CInt(CurrentOffset + 3))}
                            NewInstruction.Annotation = "Note Pitch Envelope To"
                        Case &HF2
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2)), Data(CInt(CurrentOffset + 3))}
                            NewInstruction.Annotation = "Note Pitch Envelope From"
                        Case &HF3
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                            NewInstruction.Annotation = "Note Pitch Envelope Off"
                        Case &HF4
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1))}
                            NewInstruction.Annotation = "Fine Tune"
                        Case &HF5
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2)), Data(CInt(CurrentOffset + 3))}
                            NewInstruction.Annotation = "Echo Sources"
                        Case &HF6
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                            NewInstruction.Annotation = "Echo Off"
                        Case &HF7
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2)), Data(CInt(CurrentOffset + 3))}
                            NewInstruction.Annotation = "Echo Parameters"
                        Case &HF8
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2)), Data(CInt(CurrentOffset + 3))}
                            NewInstruction.Annotation = "Slide Echo Volume"
                        Case &HF9
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1)), Data(CInt(CurrentOffset + 2)), Data(CInt(CurrentOffset + 3))}
                            NewInstruction.Annotation = "Pitch Slide to Note"
                        Case &HFA
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset)), Data(CInt(CurrentOffset + 1))}
                            NewInstruction.Annotation = "Percussion Base"
                        Case &HFB
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                            NewInstruction.Annotation = "NOP"
                        Case &HFC
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                            NewInstruction.Annotation = "Channel Mute"
                        Case &HFD
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                            NewInstruction.Annotation = "Fast Forward On"
                        Case &HFE
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                            NewInstruction.Annotation = "Fast Forward Off"
                        ' Given the ranges and cases above, only &HFF reaches here. It is kept as
                        ' a one-byte instruction so parsing continues.
                        Case Else
                            NewInstruction.Data = New Byte() {Data(CInt(CurrentOffset))}
                            NewInstruction.Annotation = "INVALID"
                    End Select
                End If

                Instructions.Add(NewInstruction)
                ' Max(1, ...) keeps the cursor moving even if an instruction's Data were empty.
                CurrentOffset += CUInt(Math.Max(1, NewInstruction.Data.Length))
            Loop

            ' Keeps FinalOffset bytes; the bound is FinalOffset - 1 because VB array bounds are
            ' inclusive.
            Dim NewData(CInt(FinalOffset - 1)) As Byte
            Buffer.BlockCopy(Data, CInt(Offset), NewData, 0, CInt(FinalOffset))

            Me.Data = NewData
            Me.PatternAddress = SpcAddress
            Me.Instructions = Instructions.ToArray
        End Sub

        ''' <summary>
        ''' Summarises a called sequence so that its duration can be computed from the note length
        ''' in force at the call. Timed events before the subroutine's first length byte use the
        ''' caller's length; events after it use lengths set inside the subroutine.
        ''' </summary>
        Public Class DebugSubroutine
            Public Property Address As UInt32
            ''' <summary>
            ''' The first pass uses StartingNoteLength for the leading events. Each later pass uses
            ''' EndingNoteLength, because the previous pass left that length in force. Example: the
            ''' body 80 10 81 82 00 gives multiplier 1, own ticks 32 and ending length 16. Called
            ''' with length 8 three times, it yields 3*32 + 8*1 + 16*1*2 = 136, which is 40 for the
            ''' first pass and then 48 and 48.
            ''' </summary>
            Default Public ReadOnly Property TotalTicks(ByVal StartingNoteLength As Integer, TimesToRun As Integer) As Integer
                Get
                    If TimesToRun = 0 Then Return 0
                    If SetsNoteLength Then
                        Return CInt((TimesToRun * OwnLengthTicks) + (StartingNoteLength * StartingLengthMultiplier) + (EndingNoteLength * StartingLengthMultiplier * (TimesToRun - 1)))
                    Else
                        ' With no length byte inside, every event on every pass uses the caller's
                        ' length. For example, two notes called twice at length 12 give 48.
                        Return CInt(TimesToRun * StartingNoteLength * StartingLengthMultiplier)
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Count of timed events (notes, percussion, ties, rests) that occur before the first
            ''' length byte in the body.
            ''' </summary>
            Public Property StartingLengthMultiplier As UInt32
            ''' <summary>
            ''' Sum of ticks of timed events after the first length byte, each using the most recent
            ''' length set inside the body.
            ''' </summary>
            Public Property OwnLengthTicks As UInt32
            Public Property Data As Byte()
            Public Property Instructions As DebugInstruction()
            Public Property SetsNoteLength As Boolean = False
            ''' <summary>
            ''' Value of the last length byte in the body, which stays in force after the subroutine
            ''' returns.
            ''' </summary>
            Public Property EndingNoteLength As Integer

            Public ReadOnly Property Disassembly As String
                Get
                    Dim Sb As New StringBuilder
                    Return Sb.ToString
                End Get
            End Property

            ''' <summary>
            ''' Offset is the Data index of the first body byte and SpcAddress is its address. Walks
            ''' the same opcode table as the pattern parser but with no tick limit, ending only at
            ''' 00. That terminator is counted in FinalOffset but is not added to Instructions. An
            ''' EF in the body throws, and the exception passes out through ParsePatternData and the
            ''' constructor that called it.
            ''' </summary>
            Public Sub New(ByVal Data As Byte(), ByVal Offset As UInt32, ByVal SpcAddress As UInt32)
                Me.Address = SpcAddress

                Dim Instructions As New List(Of DebugInstruction)

                Dim I As Integer = CInt(Offset)
                Dim InstructionNum As Integer = 0
                Dim FinalOffset As UInt32 = 0
                Dim FinalNoteLength As Integer = 0

                Dim SetNoteLength As Boolean = False

                Dim Ticks As Integer = 0
                Dim Iterations As Integer = 0

                Do
                    Dim RelativeOffset = I - CInt(Offset)
                    Dim InstrucD As New DebugInstruction
                    InstrucD.Offset = CUInt(RelativeOffset)
                    ' Tick is never set here, so instructions inside a subroutine all report tick
                    ' 0.
                    InstrucD.Address = CUInt(SpcAddress + RelativeOffset)
                    InstrucD.Index = InstructionNum
                    InstructionNum += 1

                    If Data(I) = 0 Then
                        FinalOffset = CUInt(I + 1 - Offset)
                        Exit Do
                    End If

                    ' FinalNoteLength always tracks the latest length byte, so with several length
                    ' bytes, later events and EndingNoteLength use the last one.
                    If Data(I) >= 1 AndAlso Data(I) <= 127 Then
                        FinalNoteLength = Data(I)
                        SetNoteLength = True
                        InstrucD.Annotation = "Note Length"
                        Me.SetsNoteLength = True
                        If Data(I + 1) <= 127 Then
                            InstrucD.Data = {Data(I), Data(I + 1)}
                        Else
                            InstrucD.Data = {Data(I)}
                        End If
                    ElseIf Data(I) >= &H80 AndAlso Data(I) <= &HC7 Then
                        InstrucD.Data = {Data(I)}
                        InstrucD.Annotation = "Note"
                        ' Before the first length byte the duration depends on the caller, so the
                        ' event is counted as a multiplier rather than as ticks.
                        If SetNoteLength Then
                            Ticks += FinalNoteLength
                        Else
                            Iterations += 1
                        End If
                    ElseIf Data(I) >= &HCA AndAlso Data(I) <= &HDF Then
                        InstrucD.Data = {Data(I)}
                        InstrucD.Annotation = "Percussion"
                        If SetNoteLength Then
                            Ticks += FinalNoteLength
                        Else
                            Iterations += 1
                        End If
                    Else
                        Select Case Data(I)
                            Case &HC8
                                InstrucD.Data = {Data(I)}
                                InstrucD.Annotation = "Tie"
                                If SetNoteLength Then
                                    Ticks += FinalNoteLength
                                Else
                                    Iterations += 1
                                End If
                            Case &HC9
                                InstrucD.Data = {Data(I)}
                                InstrucD.Annotation = "Rest"
                                If SetNoteLength Then
                                    Ticks += FinalNoteLength
                                Else
                                    Iterations += 1
                                End If
                            Case &HE0
                                InstrucD.Data = {Data(I), Data(I + 1)}
                                InstrucD.Annotation = "Instrument"
                            Case &HE1
                                InstrucD.Data = {Data(I), Data(I + 1)}
                                InstrucD.Annotation = "Pan"
                            Case &HE2
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2)}
                                InstrucD.Annotation = "Slide Pan"
                            Case &HE3
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2), Data(I + 3)}
                                InstrucD.Annotation = "Vibrato On"
                            Case &HE4
                                InstrucD.Data = {Data(I)}
                                InstrucD.Annotation = "Vibrato Off"
                            Case &HE5
                                InstrucD.Data = {Data(I), Data(I + 1)}
                                InstrucD.Annotation = "Song Volume"
                            Case &HE6
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2)}
                                InstrucD.Annotation = "Song Slide Volume"
                            Case &HE7
                                InstrucD.Data = {Data(I), Data(I + 1)}
                                InstrucD.Annotation = "Tempo"
                            Case &HE8
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2)}
                                InstrucD.Annotation = "Slide Tempo"
                            Case &HE9
                                InstrucD.Data = {Data(I), Data(I + 1)}
                                InstrucD.Annotation = "Song Transpose"
                            Case &HEA
                                InstrucD.Data = {Data(I), Data(I + 1)}
                                InstrucD.Annotation = "Transpose"
                            Case &HEB
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2), Data(I + 3)}
                                InstrucD.Annotation = "Tremolo On"
                            Case &HEC
                                InstrucD.Data = {Data(I)}
                                InstrucD.Annotation = "Tremolo Off"
                            Case &HED
                                InstrucD.Data = {Data(I), Data(I + 1)}
                                InstrucD.Annotation = "Volume"
                            Case &HEE
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2)}
                                InstrucD.Annotation = "Slide Volume"
                            Case &HEF
                                Throw New Exception("Cannot have nested subroutines")
                            Case &HF0
                                InstrucD.Data = {Data(I), Data(I + 1)}
                                InstrucD.Annotation = "Vibrato Fade In"
                            Case &HF1
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2), Data(I + 3)}
                                InstrucD.Annotation = "Note Pitch Envelope To"
                            Case &HF2
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2), Data(I + 3)}
                                InstrucD.Annotation = "Note Pitch Envelope From"
                            Case &HF3
                                InstrucD.Data = {Data(I)}
                                InstrucD.Annotation = "Note Pitch Envelope Off"
                            Case &HF4
                                InstrucD.Data = {Data(I), Data(I + 1)}
                                InstrucD.Annotation = "Fine Tune"
                            Case &HF5
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2), Data(I + 3)}
                                InstrucD.Annotation = "Echo Sources"
                            Case &HF6
                                InstrucD.Data = {Data(I)}
                                InstrucD.Annotation = "Echo Off"
                            Case &HF7
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2), Data(I + 3)}
                                InstrucD.Annotation = "Echo Parameters"
                            Case &HF8
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2), Data(I + 3)}
                                InstrucD.Annotation = "Slide Echo Volume"
                            Case &HF9
                                InstrucD.Data = {Data(I), Data(I + 1), Data(I + 2), Data(I + 3)}
                                InstrucD.Annotation = "Pitch Slide to Note"
                            Case &HFA
                                InstrucD.Data = {Data(I), Data(I + 1)}
                                InstrucD.Annotation = "Percussion Base"
                            Case &HFB
                                InstrucD.Data = {Data(I)}
                                InstrucD.Annotation = "NOP"
                            Case &HFC
                                InstrucD.Data = {Data(I)}
                                InstrucD.Annotation = "Channel Mute"
                            Case &HFD
                                InstrucD.Data = {Data(I)}
                                InstrucD.Annotation = "Fast Forward On"
                            Case &HFE
                                InstrucD.Data = {Data(I)}
                                InstrucD.Annotation = "Fast Forward Off"
                            Case Else
                                InstrucD.Data = {Data(I)}
                                InstrucD.Annotation = "INVALID"
                        End Select
                    End If

                    Instructions.Add(InstrucD)
                    ' Steps over the opcode and its operands.
                    I += Math.Max(1, InstrucD.Data.Length)
                Loop

                ' These four values are exactly what TotalTicks combines.
                Me.EndingNoteLength = FinalNoteLength
                Me.SetsNoteLength = SetNoteLength
                Me.StartingLengthMultiplier = CUInt(Iterations)
                Me.OwnLengthTicks = CUInt(Ticks)

                ' Keeps FinalOffset bytes, the terminator included.
                Dim NewData(CInt(FinalOffset - 1)) As Byte
                Buffer.BlockCopy(Data, CInt(Offset), NewData, 0, CInt(FinalOffset))

                Me.Data = NewData
                Me.Instructions = Instructions.ToArray
            End Sub
        End Class

        ''' <summary>
        ''' One decoded instruction: its position, address, offset from the pattern start, raw
        ''' bytes, text label and start tick.
        ''' </summary>
        Public Class DebugInstruction
            Public Property Index As Integer
            Public Property Address As UInt32
            Public Property Offset As UInt32
            Public Property Data As Byte()
            Public Property Annotation As String
            Public Property Tick As Integer

            Public ReadOnly Property Disassembly As String
                Get
                    ' Builds one fixed-width line: index, address as four hex digits, tick, raw
                    ' bytes in hex, then the annotation. For example, Index 5, Address &H1A2B,
                    ' Tick 48 and Data E0 05 give "5", five spaces, "1A2B", two spaces, "48", six
                    ' spaces, "E0 05 ", eight spaces, then "Instrument".
                    Dim Sb As New StringBuilder
                    Sb.Append(Index.ToString)
                    Sb.Append("  ")
                    ' Pads Index to four characters, so "5" gets three extra spaces. Values longer
                    ' than four characters get no padding.
                    For i = 0 To 3 - Index.ToString.Length
                        Sb.Append(" ")
                    Next
                    Sb.Append(Address.ToString("X4"))
                    Sb.Append("  ")
                    Sb.Append(Tick.ToString)
                    Sb.Append("  ")
                    ' Pads Tick to six characters in the same way.
                    For i = 0 To 5 - Tick.ToString.Length
                        Sb.Append(" ")
                    Next
                    For Each B In Data
                        Sb.Append(B.ToString("X2"))
                        Sb.Append(" ")
                    Next
                    Sb.Append("  ")
                    ' Adds three spaces for each byte short of four. No opcode decoded here
                    ' exceeds four bytes, so the annotations line up.
                    For i = 0 To 3 - Data.Length
                        Sb.Append("   ")
                    Next
                    Sb.Append(Annotation)
                    Return Sb.ToString
                End Get
            End Property

            <Obsolete("Not done yet")>
            Public ReadOnly Property SubroutineDisassembly As String
                Get
                    Dim Sb As New StringBuilder


                    Return Sb.ToString
                End Get
            End Property
        End Class
    End Class
End Namespace
