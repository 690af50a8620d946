' Represents the one-byte F6h instruction with no parameters: Read just consumes the opcode byte
' from the stream, and ToByteArray always returns the single byte F6h.
Namespace NSPC.Instructions
Public Class EchoOff
    Inherits Instruction

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.EchoOff
        End Get
    End Property

    Public Shared Function Read(s As System.IO.Stream) As EchoOff
        Dim sr As New System.IO.BinaryReader(s)

        sr.ReadByte()

        Dim e As New EchoOff

        Return e
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(0) As Byte
        bytes(0) = &HF6

        Return bytes
    End Function
End Class
End Namespace
