' Reads and writes the two-byte EDh instruction. Read skips the opcode byte and stores the next
' byte as Volume, which the disassembler shows as a multiplier over 100h; ToByteArray writes EDh
' then Volume.
Namespace NSPC.Instructions
Public Class ChannelVolume
    Inherits Instruction

    Public Property Volume As Byte

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.ChannelVolume
        End Get
    End Property

    Public Shared Function Read(s As IO.Stream) As ChannelVolume
        Dim sr As New System.IO.BinaryReader(s)

        sr.ReadByte()

        Dim cv As New ChannelVolume
        cv.Volume = sr.ReadByte()

        Return cv
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(1) As Byte
        bytes(0) = &HED
        bytes(1) = Volume

        Return bytes
    End Function

End Class
End Namespace
