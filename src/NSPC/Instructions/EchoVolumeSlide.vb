' Reads and writes the four-byte F8h instruction laid out as opcode, Time, LeftVol, RightVol. Read
' assumes the stream is positioned on the opcode and skips it unchecked. ToByteArray writes the
' bytes back in that same order, so the two round-trip.
Imports System.IO

Namespace NSPC.Instructions
Public Class EchoVolumeSlide
    Inherits Instruction

    Public Property Time As Byte
    Public Property LeftVol As Byte
    Public Property RightVol As Byte

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.EchoVolumeSlide
        End Get
    End Property

    Public Shared Function Read(s As Stream) As EchoVolumeSlide
        Dim sr As New BinaryReader(s)

        sr.ReadByte()

        Dim evs As New EchoVolumeSlide
        evs.Time = sr.ReadByte()
        evs.LeftVol = sr.ReadByte()
        evs.RightVol = sr.ReadByte()

        Return evs
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(3) As Byte
        bytes(0) = &HF8
        bytes(1) = Time
        bytes(2) = LeftVol
        bytes(3) = RightVol

        Return bytes
    End Function
End Class
End Namespace
