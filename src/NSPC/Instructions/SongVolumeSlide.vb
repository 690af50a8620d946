' Encodes the three-byte E6h instruction: the opcode, then Time, then Volume, each a raw
' unvalidated byte.
Imports System.IO

Namespace NSPC.Instructions
    Public Class SongVolumeSlide
        Inherits Instruction

        Public Property Time As Byte
        Public Property Volume As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SongVolumeSlide
            End Get
        End Property

        Public Shared Function Read(s As Stream) As SongVolumeSlide
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SongVolumeSlide
            n.Time = r.ReadByte
            n.Volume = r.ReadByte
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            ' The layout is opcode, Time, Volume, the same order Read uses, giving the three bytes
            ' CommandToByteLength expects.
            Dim out(2) As Byte
            out(0) = &HE6
            out(1) = Me.Time
            out(2) = Me.Volume
            Return out
        End Function
    End Class
End Namespace
