' Reads and writes the two-byte E1h instruction: Read skips the opcode byte and keeps the next
' byte unchanged as PanValue, and ToByteArray writes E1h then PanValue, so the two round-trip.
Imports System.IO

Namespace NSPC.Instructions
Public Class ChannelPan
    Inherits Instruction

    Public Property PanValue As Byte

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.ChannelPan
        End Get
    End Property

    Public Shared Function Read(s As Stream) As ChannelPan
        Dim sr As New BinaryReader(s)

        sr.ReadByte()

        Dim cp As New ChannelPan
        cp.PanValue = sr.ReadByte()

        Return cp
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(1) As Byte
        bytes(0) = &HE1
        bytes(1) = PanValue

        Return bytes
    End Function
End Class
End Namespace
