' Keeps the layout constants, the default note volume and ring tables and the opcode length
' tables, and turns raw pattern bytes into a text listing. DisassembleNspcPattern walks a byte
' array and sizes each instruction from its first byte, using fixed value ranges plus the opcode
' tables. It writes one line per instruction: its hex bytes and, after a semicolon, the text built
' by GetInstructionComment. A signed transpose is carried across the walk; each EAh instruction
' sets it, and it shifts the names of all later notes in the same call. GetNumInstructionBytes
' answers a length from the same tables on its own.
Imports System.Text

Namespace NSPC
<HideModuleName()>
Public Module NspcGlobals

    Public Const NumNoteLengthBytes As Byte = 24

    Public Const NumSharedInstruments As Byte = 24
    ''' <summary>
    ''' MaxInstruments is the shared count plus the non-shared maximum, 24 + 15 = 39; the sample
    ''' constants below follow the same sum.
    ''' </summary>
    Public Const MaxInstruments As Byte = 39
    Public Const MaxNonSharedInstruments As Byte = 15
    Public Const NumSharedSamples As Byte = 24
    Public Const MaxSamples As Byte = 39
    Public Const MaxNonSharedSamples As Byte = 15

    Public Const NumChannels As Byte = 8

    Public Const SPCA_EOF As UShort = &H1500
    Public Const SPCA_CommonEngine As UShort = &H1500
    Public Const SPCA_CommonSongData As UShort = &H5820
    Public Const SPCA_CommonInstrumentTable As UShort = &H6C00
    Public Const SPCA_CommonSampleTable As UShort = &H6D00
    Public Const SPCA_CommonSampleData As UShort = &H6E00

    'they're usually different between engine revisions so ignore them
    Public Const SPCA_NoteLengthTable As UShort = &H5800
    Public Const SPCA_SongData As UShort = &H5828
    Public Const SPCA_InstrumentTable As UShort = &H6C90
    Public Const SPCA_SampleTable As UShort = &H6D60
    Public Const SPCA_SampleData As UShort = &HB516
    Public Const SPCA_SampleData_Death As UShort = &HB528

    Public Const MaxLength_NoteLengthTable As UShort = 24
    Public Const MaxLength_SongData As UShort = &H12FF
    Public Const MaxLength_InstrumentTable As UShort = 90
    Public Const MaxLength_SampleTable As UShort = 64
    Public Const MaxLength_SampleData As UShort = &H4AEA

    ''' <summary>
    ''' Sixteen entries, indexed by the low nibble of the byte that follows a note-length byte, so
    ''' any nibble 0–Fh lands in range; values are shown over 100h.
    ''' </summary>
    Public DefaultNoteVolumeTable() As Byte = New Byte() {
        &H19, &H32, &H4C, &H65, &H72, &H7F, &H8C, &H98, &HA5, &HB2, &HBF, &HCB, &HD8, &HE5, &HF2, &HFC}
    ''' <summary>
    ''' Eight entries, indexed by bits 4–6 of that same byte; masking with 70h and shifting right by
    ''' 4 yields 0–7.
    ''' </summary>
    Public DefaultNoteRingTable() As Byte = New Byte() {
        &H32, &H65, &H7F, &H98, &HB2, &HCB, &HE5, &HFC}

    ''' <summary>
    ''' The four tables list every value from E0h to FFh exactly once, plus 00h in the one-byte
    ''' table, and each count includes the opcode byte. Keep them in step with the ToByteArray
    ''' lengths of the instruction classes, because DisassembleNspcPattern sizes instructions from
    ''' them and throws on a byte found nowhere.
    ''' </summary>
    Public OneByteOpcodes() As Byte = New Byte() {&H0, &HE4, &HEC, &HF3, &HF6, &HFB, &HFC, &HFD, &HFE, &HFF}
    Public TwoByteOpcodes() As Byte = New Byte() {&HE0, &HE1, &HE5, &HE7, &HE9, &HEA, &HED, &HF0, &HF4, &HFA}
    Public ThreeByteOpcodes() As Byte = New Byte() {&HE2, &HE8, &HEE}
    Public FourByteOpcodes() As Byte = New Byte() {&HE3, &HE6, &HEB, &HEF, &HF1, &HF2, &HF5, &HF7, &HF8, &HF9}

    ''' <summary>
    ''' Returns the total byte count of an instruction from its first byte: 1 for 80h–C9h, otherwise
    ''' the size of the table it appears in. Every other value returns -1, which includes the
    ''' note-length bytes 01h–7Fh and CAh–DFh; the pattern walk sizes those itself.
    ''' </summary>
    Public Function GetNumInstructionBytes(Opcode As Byte) As Integer
        If Opcode >= &H80 And Opcode <= &HC9 Then
            Return 1
        ElseIf OneByteOpcodes.Contains(Opcode) Then
            Return 1
        ElseIf TwoByteOpcodes.Contains(Opcode) Then
            Return 2
        ElseIf ThreeByteOpcodes.Contains(Opcode) Then
            Return 3
        ElseIf FourByteOpcodes.Contains(Opcode) Then
            Return 4
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Twelve names starting at C; a note number modulo 12 indexes it directly.
    ''' </summary>
    Private NoteLetters() As String = {"C", "C#", "D", "D#", "E", "F", "F#", "G", "G#", "A", "A#", "B"}
    ''' <summary>
    ''' Builds the text shown after the semicolon for one instruction whose bytes are already sliced
    ''' out. Callers must pass every byte the opcode needs, because parameters are read by fixed
    ''' index and a short array throws. TransposeValue shifts only note names.
    ''' </summary>
    Private Function GetInstructionComment(Bytes() As Byte, Optional TransposeValue As SByte = 0) As String
        Dim sb As New StringBuilder

        ' An empty array yields Nothing; any array with at least one byte produces text, since the
        ' branches below cover all 256 first-byte values.
        If Bytes.Length < 1 Then Return Nothing

        If Bytes(0) >= 1 And Bytes(0) <= &H7F Then
            sb.Append("Note length = ")
            sb.Append(Bytes(0).ToString("X2"))
            sb.Append("h tics")

            ' The parameter byte is present only when the caller kept it; for example 3Ah gives
            ' volume index Ah (BFh) and ring index 3 (98h).
            If Bytes.Length > 1 Then
                sb.Append(", note volume multiplier = ")
                sb.Append(DefaultNoteVolumeTable(Bytes(1) And &HF).ToString("X2"))
                sb.Append("h / 100h, note ring multiplier = ")
                sb.Append(DefaultNoteRingTable((Bytes(1) And &H70) >> 4).ToString("X2"))
                sb.Append("h / 100h")
            End If
        ElseIf Bytes(0) >= &H80 And Bytes(0) <= &HC7 Then
            ' Raw note numbers start at 0 for 80h, and the transpose is added before naming, so
            ' the result can be negative.
            Dim sAbsNoteNumber As Int16 = (Bytes(0) - &H80) + TransposeValue
            ' The double modulo keeps the letter index in 0–11 for negative numbers, and Floor
            ' rounds the octave down. A3h untransposed is 35, giving B_3, while 80h with transpose
            ' -5 is -5, giving G_0.
            Dim NoteLetter As Integer = ((sAbsNoteNumber Mod 12) + 12) Mod 12, NoteOctave As Integer = Math.Floor(sAbsNoteNumber / 12) + 1

            sb.Append("Note ")
            sb.Append(NoteLetters(NoteLetter))
            sb.Append("_")
            sb.Append(NoteOctave.ToString)
        ElseIf Bytes(0) >= &HCA And Bytes(0) <= &HDF Then
            sb.Append("Percussion ")
            sb.Append((Bytes(0) - &HCA).ToString)
        Else
            ' C8h and C9h arrive here because the note range above stops at C7h, as do 00h and
            ' E0h–FFh.
            Select Case Bytes(0)
                Case &H0
                    sb.Append("Stop/Return")
                Case &HC8
                    sb.Append("Tie")
                Case &HC9
                    sb.Append("Rest")
                Case &HE0
                    sb.Append("Select instrument ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h")
                Case &HE1
                    ' The low five bits give the bias, bit 6 (40h) flags left inversion and bit 5
                    ' (20h) flags right; for example 5Ah gives bias 1Ah with left phase inversion.
                    Dim PanningBias As Byte = Bytes(1) And &H1F
                    Dim LeftPhaseInv As Boolean = Bytes(1) And &H40
                    Dim RightPhaseInv As Boolean = Bytes(1) And &H20
                    sb.Append("Panning bias = ")
                    sb.Append(PanningBias.ToString("X2"))
                    sb.Append("h / 14h with ")
                    If Not LeftPhaseInv And Not RightPhaseInv Then
                        sb.Append("no")
                    ElseIf LeftPhaseInv And Not RightPhaseInv Then
                        sb.Append("left")
                    ElseIf Not LeftPhaseInv And RightPhaseInv Then
                        sb.Append("right")
                    ElseIf LeftPhaseInv And RightPhaseInv Then
                        sb.Append("left and right")
                    End If
                    sb.Append(" phase inversion")
                Case &HE2
                    Dim TargetPanningBias As Byte = Bytes(2) And &H1F
                    sb.Append("Dynamic panning over ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h tics with target panning bias ")
                    sb.Append(TargetPanningBias.ToString("X2"))
                    sb.Append("h / 14h")
                Case &HE3
                    sb.Append("Static vibrato after ")
                    ' This delay prints in decimal with no h suffix, as do the F7h delay and
                    ' filter index, the F9h delay and the EFh repeat count, unlike the hex fields
                    ' beside them.
                    sb.Append(Bytes(1).ToString)
                    sb.Append(" tics at rate ")
                    sb.Append(Bytes(2).ToString("X2"))
                    sb.Append("h with extent ")
                    sb.Append(Bytes(3).ToString("X2"))
                    sb.Append("h")
                Case &HE4
                    sb.Append("End vibrato")
                Case &HE5
                    sb.Append("Music volume multiplier = ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h / 100h")
                Case &HE6
                    sb.Append("Dynamic music volume over ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h tics with target volume mulitiplier ")
                    sb.Append(Bytes(2).ToString("X2"))
                    sb.Append("h / 100h")
                Case &HE7
                    ' Tempo is the byte scaled by 1.953125, so 20h (32) shows 62.5.
                    Dim TempoInTics As Single = (1.953125 * Bytes(1))
                    sb.Append("Music tempo = ")
                    sb.Append(TempoInTics.ToString)
                    sb.Append(" tics per second")
                Case &HE8
                    Dim TargetTempoInTics As Single = (1.953125 * Bytes(2))
                    sb.Append("Dynamic music tempo over ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h tics with target tempo ")
                    sb.Append(TargetTempoInTics.ToString)
                    sb.Append(" tics per second")
                Case &HE9
                    sb.Append("Set music transpose of ")
                    ' The parameter is shown as a signed semitone count via ToSByte; only EAh, not
                    ' this command, changes the transpose that DisassembleNspcPattern applies to
                    ' notes.
                    sb.Append(ToSByte(Bytes(1)).ToString)
                    sb.Append(" semitones")
                Case &HEA
                    sb.Append("Set transpose of ")
                    sb.Append(ToSByte(Bytes(1)).ToString)
                    sb.Append(" semitones")
                Case &HEB
                    sb.Append("Tremolo after ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h tics at rate ")
                    sb.Append(Bytes(2).ToString("X2"))
                    sb.Append("h with extent ")
                    sb.Append(Bytes(3).ToString("X2"))
                    sb.Append("h")
                Case &HEC
                    sb.Append("End tremolo")
                Case &HED
                    sb.Append("Volume multiplier = ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h / 100h")
                Case &HEE
                    sb.Append("Dynamic volume over ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h tics with target volume multiplier ")
                    sb.Append(Bytes(2).ToString("X2"))
                    sb.Append("h / 100h")
                Case &HEF
                    sb.Append("Repeat subsection $")
                    ' Bytes 1 and 2 form the address; ExecSubroutine.ToByteArray stores the low
                    ' byte at index 1 and the high byte at index 2.
                    sb.Append(MakeWord(Bytes(1), Bytes(2)).ToString("X4"))
                    sb.Append(" ")
                    sb.Append(Bytes(3).ToString)
                    sb.Append(" time(s)")
                Case &HF0
                    sb.Append("Fade in vibrato over ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h tics")
                Case &HF1
                    sb.Append("Slide out after ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h tics for ")
                    sb.Append(Bytes(2).ToString("X2"))
                    sb.Append("h tics by ")
                    sb.Append(Bytes(3).ToString("X2"))
                    sb.Append("h semitones")
                Case &HF2
                    sb.Append("Slide in after ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h tics for ")
                    sb.Append(Bytes(2).ToString("X2"))
                    sb.Append("h tics by ")
                    sb.Append(Bytes(3).ToString("X2"))
                    sb.Append("h semitones")
                Case &HF3
                    sb.Append("Disable slide in/out")
                Case &HF4
                    sb.Append("Set subtranspose of ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h / 100h semitones")
                Case &HF5
                    Dim l As New List(Of String)

                    ' Each set bit n names voice n, so 05h lists voices 0/2 and 00h lists no
                    ' voices.
                    If (Bytes(1) And &H1) > 0 Then l.Add("0")
                    If (Bytes(1) And &H2) > 0 Then l.Add("1")
                    If (Bytes(1) And &H4) > 0 Then l.Add("2")
                    If (Bytes(1) And &H8) > 0 Then l.Add("3")
                    If (Bytes(1) And &H10) > 0 Then l.Add("4")
                    If (Bytes(1) And &H20) > 0 Then l.Add("5")
                    If (Bytes(1) And &H40) > 0 Then l.Add("6")
                    If (Bytes(1) And &H80) > 0 Then l.Add("7")

                    sb.Append("Static echo on ")
                    If l.Count = 0 Then
                        sb.Append("no voices")
                    Else
                        sb.Append("voices ")
                        sb.Append(String.Join("/", l.ToArray))
                    End If
                    sb.Append(" with echo volume left = ")
                    sb.Append(Bytes(2).ToString("X2"))
                    sb.Append("h and echo volume right = ")
                    sb.Append(Bytes(3).ToString("X2"))
                    sb.Append("h")
                Case &HF6
                    sb.Append("Disable echo on all channels")
                Case &HF7
                    sb.Append("Set echo parameters: echo delay = ")
                    sb.Append(Bytes(1).ToString())
                    sb.Append(", echo feedback volume = ")
                    sb.Append(Bytes(2).ToString("X2"))
                    sb.Append("h, echo FIR filter index = ")
                    sb.Append(Bytes(3).ToString)
                Case &HF8
                    sb.Append("Fade echo volume for ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h tics to left = ")
                    sb.Append(Bytes(2).ToString("X2"))
                    sb.Append("h, right = ")
                    sb.Append(Bytes(3).ToString("X2"))
                    sb.Append("h")
                Case &HF9
                    sb.Append("Pitch slide after ")
                    sb.Append(Bytes(1).ToString)
                    sb.Append(" tics over ")
                    sb.Append(Bytes(2).ToString("X2"))
                    sb.Append("h tics by ")
                    sb.Append(Bytes(3).ToString("X2"))
                    sb.Append("h semitones")
                Case &HFA
                    sb.Append("Percussion instruments base index = ")
                    sb.Append(Bytes(1).ToString("X2"))
                    sb.Append("h")
                Case &HFB
                    sb.Append("No operation")
                Case &HFC
                    sb.Append("Mute channel")
                Case &HFD
                    sb.Append("Fast forward on")
                Case &HFE
                    sb.Append("Fast forward off")
                Case &HFF
                    sb.Append("(INVALID COMMAND)")
            End Select
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Produces one text line per instruction in Data. When BaseAddress is not -1, each line starts
    ''' with BaseAddress plus the instruction's offset, in four hex digits. The listing consumes the
    ''' whole array, and a short final instruction is shown as truncated rather than dropped.
    ''' </summary>
    Public Function DisassembleNspcPattern(Data() As Byte, Optional BaseAddress As Integer = -1) As String
        Dim sb As New StringBuilder

        ' The transpose starts at zero on every call, so notes in a pattern that follows an EAh
        ' from another pattern are named untransposed.
        Dim i As Integer = 0, sbyteNextTranspose As SByte = 0
        While i < Data.Length
            Dim numAffectedBytes As Integer = 1

            ' Notes, tie, rest and percussion, 80h–DFh, are always a single byte.
            If Data(i) >= &H80 And Data(i) <= &HDF Then
                numAffectedBytes = 1
            ElseIf Data(i) >= 1 And Data(i) <= &H7F Then
                ' A length byte takes the next byte as its parameter only if that byte exists and
                ' has bit 7 clear; a following note or command (80h and up) stays separate.
                If i < Data.Length - 1 AndAlso (Data(i + 1) And &H80) = 0 Then
                    numAffectedBytes = 2
                Else
                    numAffectedBytes = 1
                End If
            ElseIf OneByteOpcodes.Contains(Data(i)) Then
                numAffectedBytes = 1
            ElseIf TwoByteOpcodes.Contains(Data(i)) Then
                numAffectedBytes = 2
            ElseIf ThreeByteOpcodes.Contains(Data(i)) Then
                numAffectedBytes = 3
            ElseIf FourByteOpcodes.Contains(Data(i)) Then
                numAffectedBytes = 4
            Else
                ' Together the ranges and the opcode tables cover 00h–FFh, so this is reached only
                ' if an entry is removed from a table.
                Throw New Exception("looks like we missed an opcode")
            End If

            If BaseAddress <> -1 Then
                Dim addr As UInt16 = CUShort(BaseAddress + i)
                sb.Append("$" & addr.ToString("X4") & "    ")
            End If

            ' An instruction whose declared length runs past the end is logged and printed with
            ' whatever bytes remain. It is flagged instead of commented, because
            ' GetInstructionComment would index past the slice.
            If numAffectedBytes + i > Data.Length Then
                DOCL("DisassembleNspcPattern(): instruction extends beyond array bounds", TraceCategories.Disassembly)

                Dim RemainingBytes() As Byte = SubArray(Data, i, Data.Length - i)
                For Each b As Byte In RemainingBytes
                    sb.Append(b.ToString("X2") & ",")
                Next
                ' Each byte prints as three characters (two hex digits and a comma), so padding to
                ' four byte slots keeps the semicolon column aligned.
                For fill As Integer = 1 To (4 - RemainingBytes.Length)
                    sb.Append("   ")
                Next
                sb.Append(" ; ")
                sb.Append("TRUNCATED DATA!")

                ' Consuming the remaining bytes ends the loop after this line.
                i += RemainingBytes.Length
            Else
                Dim ThisInstruction As Byte() = SubArray(Data, i, numAffectedBytes)

                For b = 0 To numAffectedBytes - 1
                    sb.Append(ThisInstruction(b).ToString("X2") & ",")
                Next

                ' The transpose is set before the comment is built, so it applies to the EAh line
                ' itself and every later note. The truncated branch above never reaches this, so
                ' Data(i + 1) exists.
                If Data(i) = &HEA Then
                    sbyteNextTranspose = ToSByte(Data(i + 1))
                End If
                Dim Comment As String = GetInstructionComment(ThisInstruction, sbyteNextTranspose)

                If Not String.IsNullOrEmpty(Comment) Then
                    ' For example, a two-byte E0h,05h line gets six spaces so its semicolon lines
                    ' up with four-byte lines.
                    For fill As Integer = 1 To (4 - numAffectedBytes)
                        sb.Append("   ")
                    Next
                    sb.Append(" ; ")
                    sb.Append(Comment)
                End If

                i += numAffectedBytes
            End If
            sb.AppendLine()
        End While

        Return sb.ToString
    End Function

End Module
End Namespace
