' Represents the one-byte FEh instruction with no parameters: Read only consumes the opcode byte
' at the stream's position, and ToByteArray always returns the single byte FEh.
Namespace NSPC.Instructions
Public Class FastForwardOff
    Inherits Instruction

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.FastForwardOff
        End Get
    End Property

    Public Shared Function Read(s As System.IO.Stream) As FastForwardOff
        Dim sr As New System.IO.BinaryReader(s)

        sr.ReadByte()

        Dim fff As New FastForwardOff

        Return fff
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(0) As Byte
        bytes(0) = &HFE

        Return bytes
    End Function
End Class
End Namespace
