' Encodes the F9h instruction as the opcode followed by three parameter bytes, Delay, Time and
' NoteValue in that order, with no range checks when reading or writing.
Imports System.IO

Namespace NSPC.Instructions
    Public Class PitchSlide
        Inherits Instruction

        Public Property Delay As Byte
        Public Property Time As Byte
        Public Property NoteValue As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.PitchSlide
            End Get
        End Property

        Public Shared Function Read(s As Stream) As PitchSlide
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New PitchSlide
            n.Delay = r.ReadByte
            n.Time = r.ReadByte
            n.NoteValue = r.ReadByte
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            ' The byte order here must match Read, since ReadInstruction and MakeCopy rely on the
            ' two agreeing.
            Dim out(3) As Byte
            out(0) = &HF9
            out(1) = Me.Delay
            out(2) = Me.Time
            out(3) = Me.NoteValue
            Return out
        End Function
    End Class
End Namespace
