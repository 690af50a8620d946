' Encodes the two-byte E7h instruction: the opcode followed by a Tempo byte kept as read.
Imports System.IO

Namespace NSPC.Instructions
    Public Class SongTempo
        Inherits Instruction

        Public Property Tempo As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SongTempo
            End Get
        End Property

        Public Shared Function Read(s As Stream) As SongTempo
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SongTempo
            n.Tempo = r.ReadByte
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            ' Two bytes, matching CommandToByteLength for SongTempo; the opcode must stay E7h for
            ' ByteToCommand to map it back.
            Dim out(1) As Byte
            out(0) = &HE7
            out(1) = Me.Tempo
            Return out
        End Function
    End Class
End Namespace
