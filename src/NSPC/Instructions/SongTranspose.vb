' Encodes the two-byte E9h instruction, whose parameter is a signed step count.
Imports System.IO

Namespace NSPC.Instructions
    Public Class SongTranspose
        Inherits Instruction

        Public Property Steps As SByte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SongTranspose
            End Get
        End Property

        Public Shared Function Read(s As Stream) As SongTranspose
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SongTranspose
            ' The byte is read as signed, so FEh becomes -2 and 05h becomes 5; ToByteArray turns
            ' it back into a byte with ToByte.
            n.Steps = r.ReadSByte
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            Dim out(1) As Byte
            out(0) = &HE9
            out(1) = ToByte(Me.Steps)
            Return out
        End Function
    End Class
End Namespace
