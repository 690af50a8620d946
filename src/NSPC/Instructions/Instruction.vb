' Base type for NSPC sequence instructions, plus the tables that classify their opcode bytes.
' ReadInstruction peeks the next byte and maps it to a Commands value through ByteToCommand. It
' then hands the stream to the matching subclass's Read, which consumes the opcode and its
' parameter bytes, and each subclass's ToByteArray writes the same layout back. CommandToByte
' inverts ByteToCommand, while CommandToNumParams and CommandToByteLength give each command's
' size. MakeCopy chains ToByteArray and ReadInstruction to duplicate an instruction.
Imports System.IO

Namespace NSPC.Instructions
    Public MustInherit Class Instruction
        ''' <summary>
        ''' Each subclass returns a fixed Commands value, and CommandToByte of that value is the
        ''' opcode its ToByteArray writes first; for Note and Percussion it is the first byte of the
        ''' range.
        ''' </summary>
        Public MustOverride ReadOnly Property Command As Commands

        ''' <summary>
        ''' Returns the full encoding, opcode included, in the layout the subclass's Read parses, so
        ''' ReadInstruction over this output yields an equivalent instruction; MakeCopy depends on
        ''' that.
        ''' </summary>
        Public MustOverride Function ToByteArray() As Byte()

        <Obsolete("this is never set")>
        Public Property Tick As Integer

        ''' <summary>
        ''' Copies by encoding and parsing again, so the copy is a new object but keeps only what
        ''' ToByteArray encodes; for example a NoteLength with Byte1 = 85h comes back with Byte1 =
        ''' 05h, because only Ticks is written.
        ''' </summary>
        Public Function MakeCopy() As Instruction
            Dim a = ToByteArray()
            Dim s As New MemoryStream(a)
            Dim CopyInstr = ReadInstruction(s)
            s.Close()
            Return CopyInstr
        End Function

        ''' <summary>
        ''' Reads one instruction at the stream's current position and leaves the stream just past
        ''' its last byte, so repeated calls walk a track in order. The opcode is only peeked here
        ''' because every subclass Read consumes it itself, either skipping it or decoding a value
        ''' packed into it.
        ''' </summary>
        Public Shared Function ReadInstruction(s As Stream) As Instruction
            ' r is not disposed, since disposing a BinaryReader would also close s, which the
            ' subclass Read still reads from.
            Dim r As New BinaryReader(s)
            Dim b = PeekByte(r)
            ' Example: a peeked B0h lies in 80h–C7h and goes to Note.Read, while a peeked E7h goes
            ' to SongTempo.Read, which consumes two bytes.
            Select Case ByteToCommand(b)
                Case Commands.ChannelMute
                    Return ChannelMute.Read(s)
                Case Commands.ChannelPan
                    Return ChannelPan.Read(s)
                Case Commands.ChannelPanSlide
                    Return ChannelPanSlide.Read(s)
                Case Commands.ChannelTranspose
                    Return ChannelTranspose.Read(s)
                Case Commands.ChannelFineTune
                    Return ChannelFineTune.Read(s)
                Case Commands.ChannelVolume
                    Return ChannelVolume.Read(s)
                Case Commands.ChannelVolumeSlide
                    Return ChannelVolumeSlide.Read(s)
                Case Commands.EchoOff
                    Return EchoOff.Read(s)
                Case Commands.EchoVolumeSlide
                    Return EchoVolumeSlide.Read(s)
                Case Commands.ExecSubroutine
                    Return ExecSubroutine.Read(s)
                Case Commands.FastForwardOff
                    Return FastForwardOff.Read(s)
                Case Commands.FastForwardOn
                    Return FastForwardOn.Read(s)
                Case Commands.SetInstrument
                    Return SetInstrument.Read(s)
                ' FFh maps to Invalid and is rejected here instead of being parsed as an
                ' instruction.
                Case Commands.Invalid
                    Throw New InvalidDataException
                Case Commands.Nop
                    Return Nop.Read(s)
                Case Commands.Note
                    Return Note.Read(s)
                Case Commands.NoteLength
                    Return NoteLength.Read(s)
                Case Commands.PitchSlide
                    Return PitchSlide.Read(s)
                Case Commands.Rest
                    Return Rest.Read(s)
                Case Commands.SetEchoParams
                    Return SetEchoParams.Read(s)
                Case Commands.SetEchoSources
                    Return SetEchoSources.Read(s)
                Case Commands.SetPercussionBase
                    Return SetPercussionBase.Read(s)
                Case Commands.SlideEnd
                    Return SlideEnd.Read(s)
                Case Commands.SlideIn
                    Return SlideIn.Read(s)
                Case Commands.SlideOut
                    Return SlideOut.Read(s)
                Case Commands.SongTempo
                    Return SongTempo.Read(s)
                Case Commands.SongTempoSlide
                    Return SongTempoSlide.Read(s)
                Case Commands.SongTranspose
                    Return SongTranspose.Read(s)
                Case Commands.SongVolume
                    Return SongVolume.Read(s)
                Case Commands.SongVolumeSlide
                    Return SongVolumeSlide.Read(s)
                Case Commands.Percussion
                    Return Percussion.Read(s)
                Case Commands.Stop
                    Return [Stop].Read(s)
                Case Commands.Tie
                    Return Tie.Read(s)
                Case Commands.TremoloOff
                    Return TremoloOff.Read(s)
                Case Commands.TremoloOn
                    Return TremoloOn.Read(s)
                Case Commands.VibratoOff
                    Return VibratoOff.Read(s)
                Case Commands.VibratoOn
                    Return VibratoOn.Read(s)
                Case Commands.VibratoSlide
                    Return VibratoSlide.Read(s)
            End Select
            Throw New Exception("Invalid instruction")
        End Function

        ''' <summary>
        ''' Counts the parameter bytes after the opcode. For every command except NoteLength this is
        ''' one less than CommandToByteLength, so the two tables must be edited together.
        ''' </summary>
        Public Shared Function CommandToNumParams(Cmd As Commands) As SByte
            Select Case Cmd
                Case Commands.Stop,
                    Commands.Note,
                    Commands.Tie,
                    Commands.Rest,
                    Commands.Percussion,
                    Commands.VibratoOff,
                    Commands.TremoloOff,
                    Commands.SlideEnd,
                    Commands.EchoOff
                    ' Opcode-only commands: nothing follows the byte, and for Note and Percussion
                    ' the value is packed into the opcode byte itself.
                    Return 0
                Case Commands.SetInstrument,
                    Commands.ChannelPan,
                    Commands.SongVolume,
                    Commands.SongTempo,
                    Commands.SongTranspose,
                    Commands.ChannelTranspose,
                    Commands.ChannelVolume,
                    Commands.VibratoSlide,
                    Commands.ChannelFineTune,
                    Commands.SetPercussionBase
                    ' One parameter byte, such as SongTempo's Tempo or SetPercussionBase's Index.
                    Return 1
                Case Commands.ChannelPanSlide,
                    Commands.SongVolumeSlide,
                    Commands.SongTempoSlide,
                    Commands.ChannelVolumeSlide
                    Return 2
                Case Commands.VibratoOn,
                    Commands.TremoloOn,
                    Commands.ExecSubroutine,
                    Commands.SlideOut,
                    Commands.SlideIn,
                    Commands.SetEchoSources,
                    Commands.SetEchoParams,
                    Commands.EchoVolumeSlide,
                    Commands.PitchSlide
                    ' Three parameter bytes, such as SlideIn's Delay, Time and Steps.
                    Return 3
                ' NoteLength has no fixed size, so -1 is returned; NoteLength.Read takes a second
                ' byte only when the following byte is below 80h.
                Case Commands.NoteLength
                    Return -1
                ' These give the same 0 as the first group but are listed separately; merging the
                ' groups would not change any result.
                Case Commands.Nop,
                    Commands.ChannelMute,
                    Commands.FastForwardOff,
                    Commands.FastForwardOn,
                    Commands.Invalid
                    Return 0
                ' Any Commands value not listed above throws instead of getting a default size.
                Case Else
                    Throw New ArgumentOutOfRangeException
            End Select
        End Function

        ''' <summary>
        ''' Total encoded size including the opcode. Each value matches the array built by the
        ''' command's ToByteArray, for example 4 for PitchSlide (opcode, Delay, Time, NoteValue) and
        ''' 3 for SongTempoSlide (opcode, Time, Tempo).
        ''' </summary>
        Public Shared Function CommandToByteLength(Cmd As Commands) As SByte
            Select Case Cmd
                Case Commands.Stop,
                    Commands.Note,
                    Commands.Tie,
                    Commands.Rest,
                    Commands.Percussion,
                    Commands.VibratoOff,
                    Commands.TremoloOff,
                    Commands.SlideEnd,
                    Commands.EchoOff
                    Return 1
                Case Commands.SetInstrument,
                    Commands.ChannelPan,
                    Commands.SongVolume,
                    Commands.SongTempo,
                    Commands.SongTranspose,
                    Commands.ChannelTranspose,
                    Commands.ChannelVolume,
                    Commands.VibratoSlide,
                    Commands.ChannelFineTune,
                    Commands.SetPercussionBase
                    Return 2
                Case Commands.ChannelPanSlide,
                    Commands.SongVolumeSlide,
                    Commands.SongTempoSlide,
                    Commands.ChannelVolumeSlide
                    Return 3
                Case Commands.VibratoOn,
                    Commands.TremoloOn,
                    Commands.ExecSubroutine,
                    Commands.SlideOut,
                    Commands.SlideIn,
                    Commands.SetEchoSources,
                    Commands.SetEchoParams,
                    Commands.EchoVolumeSlide,
                    Commands.PitchSlide
                    Return 4
                ' NoteLength encodes as 1 or 2 bytes, so no single length applies.
                Case Commands.NoteLength
                    Return -1
                Case Commands.Nop,
                    Commands.ChannelMute,
                    Commands.FastForwardOff,
                    Commands.FastForwardOn,
                    Commands.Invalid
                    Return 1
                Case Else
                    Throw New ArgumentOutOfRangeException
            End Select
        End Function

        ''' <summary>
        ''' Covers every byte value. 0 is Stop; 1–127, 128–199 and 202–223 are ranges whose byte
        ''' also carries a value, for NoteLength, Note and Percussion. 200, 201 and each value from
        ''' 224 to 255 name one command. Examples: 5 gives NoteLength, 130 gives Note, 210 gives
        ''' Percussion and 231 gives SongTempo.
        ''' </summary>
        Public Shared Function ByteToCommand(Data As Byte) As Commands
            Dim Command As Commands
            If Data = 0 Then
                Command = Commands.Stop
            ElseIf Data <= 127 AndAlso Data >= 1 Then
                Command = Commands.NoteLength
            ElseIf Data <= 199 AndAlso Data >= 128 Then
                Command = Commands.Note
            ElseIf Data = 200 Then
                Command = Commands.Tie
            ElseIf Data = 201 Then
                Command = Commands.Rest
            ElseIf Data <= 223 AndAlso Data >= 202 Then
                Command = Commands.Percussion
            ElseIf Data = 224 Then
                Command = Commands.SetInstrument
            ElseIf Data = 225 Then
                Command = Commands.ChannelPan
            ElseIf Data = 226 Then
                Command = Commands.ChannelPanSlide
            ElseIf Data = 227 Then
                Command = Commands.VibratoOn
            ElseIf Data = 228 Then
                Command = Commands.VibratoOff
            ElseIf Data = 229 Then
                Command = Commands.SongVolume
            ElseIf Data = 230 Then
                Command = Commands.SongVolumeSlide
            ElseIf Data = 231 Then
                Command = Commands.SongTempo
            ElseIf Data = 232 Then
                Command = Commands.SongTempoSlide
            ElseIf Data = 233 Then
                Command = Commands.SongTranspose
            ElseIf Data = 234 Then
                Command = Commands.ChannelTranspose
            ElseIf Data = 235 Then
                Command = Commands.TremoloOn
            ElseIf Data = 236 Then
                Command = Commands.TremoloOff
            ElseIf Data = 237 Then
                Command = Commands.ChannelVolume
            ElseIf Data = 238 Then
                Command = Commands.ChannelVolumeSlide
            ElseIf Data = 239 Then
                Command = Commands.ExecSubroutine
            ElseIf Data = 240 Then
                Command = Commands.VibratoSlide
            ElseIf Data = 241 Then
                Command = Commands.SlideOut
            ElseIf Data = 242 Then
                Command = Commands.SlideIn
            ElseIf Data = 243 Then
                Command = Commands.SlideEnd
            ElseIf Data = 244 Then
                Command = Commands.ChannelFineTune
            ElseIf Data = 245 Then
                Command = Commands.SetEchoSources
            ElseIf Data = 246 Then
                Command = Commands.EchoOff
            ElseIf Data = 247 Then
                Command = Commands.SetEchoParams
            ElseIf Data = 248 Then
                Command = Commands.EchoVolumeSlide
            ElseIf Data = 249 Then
                Command = Commands.PitchSlide
            ElseIf Data = 250 Then
                Command = Commands.SetPercussionBase
            ElseIf Data = 251 Then
                Command = Commands.Nop
            ElseIf Data = 252 Then
                Command = Commands.ChannelMute
            ElseIf Data = 253 Then
                Command = Commands.FastForwardOn
            ElseIf Data = 254 Then
                Command = Commands.FastForwardOff
            ElseIf Data = 255 Then
                Command = Commands.Invalid
            Else
                Throw New ArgumentOutOfRangeException
            End If
            Return Command
        End Function

        ''' <summary>
        ''' Encoder-side inverse of ByteToCommand, since each byte returned maps back to the same
        ''' command there. For ranged commands only the range start is returned (80h, 01h, CAh), so
        ''' the encoded byte must add its value, as Note and Percussion do in ToByteArray.
        ''' </summary>
        Public Shared Function CommandToByte(Command As Commands) As Byte
            Select Case Command
                Case Commands.ChannelFineTune
                    Return &HF4
                Case Commands.ChannelMute
                    Return &HFC
                Case Commands.ChannelPan
                    Return &HE1
                Case Commands.ChannelPanSlide
                    Return &HE2
                Case Commands.ChannelTranspose
                    Return &HEA
                Case Commands.ChannelVolume
                    Return &HED
                Case Commands.ChannelVolumeSlide
                    Return &HEE
                Case Commands.EchoOff
                    Return &HF6
                Case Commands.EchoVolumeSlide
                    Return &HF8
                Case Commands.ExecSubroutine
                    Return &HEF
                Case Commands.FastForwardOff
                    Return &HFE
                Case Commands.FastForwardOn
                    Return &HFD
                Case Commands.Invalid
                    Return &HFF
                Case Commands.Nop
                    Return &HFB
                Case Commands.Note
                    Return &H80
                Case Commands.NoteLength
                    Return &H1
                Case Commands.Percussion
                    Return &HCA
                Case Commands.PitchSlide
                    Return &HF9
                Case Commands.Rest
                    Return &HC9
                Case Commands.SetEchoParams
                    Return &HF7
                Case Commands.SetEchoSources
                    Return &HF5
                Case Commands.SetInstrument
                    Return &HE0
                Case Commands.SetPercussionBase
                    Return &HFA
                Case Commands.SlideEnd
                    Return &HF3
                Case Commands.SlideIn
                    Return &HF2
                Case Commands.SlideOut
                    Return &HF1
                Case Commands.SongTempo
                    Return &HE7
                Case Commands.SongTempoSlide
                    Return &HE8
                Case Commands.SongTranspose
                    Return &HE9
                Case Commands.SongVolume
                    Return &HE5
                Case Commands.SongVolumeSlide
                    Return &HE6
                Case Commands.Stop
                    Return &H0
                Case Commands.Tie
                    Return &HC8
                Case Commands.TremoloOff
                    Return &HEC
                Case Commands.TremoloOn
                    Return &HEB
                Case Commands.VibratoOff
                    Return &HE4
                Case Commands.VibratoOn
                    Return &HE3
                Case Commands.VibratoSlide
                    Return &HF0
                ' Unlisted Commands values get a plain Exception here, not the
                ' ArgumentOutOfRangeException used by the size tables.
                Case Else
                    Throw New Exception("invalid NSPC command")
            End Select
        End Function
    End Class
End Namespace
