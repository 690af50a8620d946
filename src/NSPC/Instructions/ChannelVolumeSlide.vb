' Reads and writes the three-byte EEh instruction laid out as opcode, Time, Volume. Read skips the
' opcode without checking it, and ToByteArray writes the same three bytes, so the two round-trip.
Namespace NSPC.Instructions
Public Class ChannelVolumeSlide
    Inherits Instruction

    Public Property Time As Byte
    Public Property Volume As Byte

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.ChannelVolumeSlide
        End Get
    End Property

    Public Shared Function Read(s As System.IO.Stream) As ChannelVolumeSlide
        Dim sr As New System.IO.BinaryReader(s)

        sr.ReadByte()

        Dim cvs As New ChannelVolumeSlide
        cvs.Time = sr.ReadByte()
        cvs.Volume = sr.ReadByte()

        Return cvs
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(2) As Byte
        bytes(0) = &HEE
        bytes(1) = Time
        bytes(2) = Volume

        Return bytes
    End Function
End Class
End Namespace
