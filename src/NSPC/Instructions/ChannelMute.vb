' Represents the one-byte FCh instruction, which has no parameters: Read only advances the stream
' past the opcode byte, and ToByteArray always returns the single byte FCh.
Namespace NSPC.Instructions
Public Class ChannelMute
    Inherits Instruction

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.ChannelMute
        End Get
    End Property
    Public Shared Function Read(s As System.IO.Stream) As ChannelMute
        Dim sr As New System.IO.BinaryReader(s)

        sr.ReadByte()

        Dim cm As New ChannelMute

        Return cm
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(0) As Byte
        bytes(0) = &HFC

        Return bytes
    End Function
End Class
End Namespace
