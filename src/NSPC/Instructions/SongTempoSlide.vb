' Encodes the three-byte E8h instruction: the opcode, then Time, then Tempo, each a raw
' unvalidated byte.
Imports System.IO
Namespace NSPC.Instructions
    Public Class SongTempoSlide
        Inherits Instruction

        Public Property Time As Byte
        Public Property Tempo As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SongTempoSlide
            End Get
        End Property

        Public Shared Function Read(s As Stream) As SongTempoSlide
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SongTempoSlide
            n.Time = r.ReadByte
            n.Tempo = r.ReadByte
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            ' The layout is opcode, Time, Tempo, the same order Read uses, giving the three bytes
            ' CommandToByteLength expects.
            Dim out(2) As Byte
            out(0) = &HE8
            out(1) = Me.Time
            out(2) = Me.Tempo
            Return out
        End Function
    End Class
End Namespace
