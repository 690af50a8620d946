' Represents the single-byte C8h instruction, which has no parameters.
Imports System.IO

Namespace NSPC.Instructions
    Public Class Tie
        Inherits Instruction

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.Tie
            End Get
        End Property

        Public Shared Function Read(s As Stream) As Tie
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New Tie
            Return n

        End Function

        Public Overrides Function ToByteArray() As Byte()
            Dim out(0) As Byte
            ' C8h must equal CommandToByte(Commands.Tie), so that ByteToCommand maps this output
            ' back to Tie.
            out(0) = &HC8
            Return out
        End Function
    End Class
End Namespace
