' Represents the one-byte FDh instruction with no parameters: Read only consumes the opcode byte
' at the stream's position, and ToByteArray always returns the single byte FDh.
Namespace NSPC.Instructions
Public Class FastForwardOn
    Inherits Instruction

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.FastForwardOn
        End Get
    End Property

    Public Shared Function Read(s As System.IO.Stream) As FastForwardOn
        Dim sr As New System.IO.BinaryReader(s)

        sr.ReadByte()

        Dim ffn As New FastForwardOn

        Return ffn
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(0) As Byte
        bytes(0) = &HFD

        Return bytes
    End Function

End Class
End Namespace
