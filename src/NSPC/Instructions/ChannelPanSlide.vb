' Reads and writes the three-byte E2h instruction in the order opcode, Time, PanValue. Read
' assumes the stream sits on the opcode and skips it unchecked, and ToByteArray writes the same
' order back.
Namespace NSPC.Instructions
Public Class ChannelPanSlide
    Inherits Instruction

    Public Property Time As Byte
    Public Property PanValue As Byte

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.ChannelPanSlide
        End Get
    End Property

    Public Shared Function Read(s As IO.Stream) As ChannelPanSlide
        Dim sr As New System.IO.BinaryReader(s)

        sr.ReadByte()

        Dim cps As New ChannelPanSlide
        cps.Time = sr.ReadByte()
        cps.PanValue = sr.ReadByte()

        Return cps
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(2) As Byte
        bytes(0) = &HE2
        bytes(1) = Time
        bytes(2) = PanValue

        Return bytes
    End Function
End Class
End Namespace
