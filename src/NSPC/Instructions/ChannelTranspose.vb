' Reads and writes the two-byte EAh instruction, whose parameter is a signed semitone count. Read
' takes it with ReadSByte after skipping the opcode, and ToByteArray converts Steps back to a raw
' byte with ToByte.
Namespace NSPC.Instructions
Public Class ChannelTranspose
    Inherits Instruction

    Public Property Steps As SByte

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.ChannelTranspose
        End Get
    End Property

    Public Shared Function Read(s As System.IO.Stream) As ChannelTranspose
        Dim sr As New System.IO.BinaryReader(s)

        sr.ReadByte()

        Dim ct As New ChannelTranspose
        ct.Steps = sr.ReadSByte()

        Return ct
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(1) As Byte
        bytes(0) = &HEA
        bytes(1) = ToByte(Steps)

        Return bytes
    End Function

End Class
End Namespace
