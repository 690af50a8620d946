' Encodes the two-byte E5h instruction: the opcode followed by a Volume byte kept as read.
Imports System.IO

Namespace NSPC.Instructions
    Public Class SongVolume
        Inherits Instruction

        Public Property Volume As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SongVolume
            End Get
        End Property

        Public Shared Function Read(s As Stream) As SongVolume
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SongVolume
            n.Volume = r.ReadByte
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            ' Two bytes, matching CommandToByteLength for SongVolume; the opcode must stay E5h for
            ' ByteToCommand to map it back.
            Dim out(1) As Byte
            out(0) = &HE5
            out(1) = Me.Volume
            Return out
        End Function
    End Class
End Namespace
