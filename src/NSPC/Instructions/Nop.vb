' Represents the single-byte FBh instruction, which has no parameters: Read consumes only the
' opcode and ToByteArray writes it back.
Namespace NSPC.Instructions
    Public Class Nop
        Inherits Instruction

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.Nop
            End Get
        End Property

        Public Shared Function Read(s As IO.Stream) As Nop
            Dim r As New IO.BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New Nop
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            Dim out(0) As Byte
            ' FBh must match CommandToByte(Commands.Nop) so the output parses back as Nop.
            out(0) = &HFB
            Return out
        End Function
    End Class
End Namespace
