' Reads and writes the two-byte F4h instruction. Read skips the opcode byte at the stream's
' current position without checking it and stores the next byte as PitchOffset; ToByteArray emits
' F4h followed by PitchOffset.
Imports System.IO

Namespace NSPC.Instructions
Public Class ChannelFineTune
    Inherits Instruction

    Public Property PitchOffset As Byte

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.ChannelFineTune
        End Get
    End Property

    Public Shared Function Read(s As Stream) As ChannelFineTune
        Dim sr As New BinaryReader(s)

        sr.ReadByte()

        Dim c As New ChannelFineTune
        c.PitchOffset = sr.ReadByte()

        Return c
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(1) As Byte
        bytes(0) = &HF4
        bytes(1) = PitchOffset

        Return bytes
    End Function
End Class
End Namespace
