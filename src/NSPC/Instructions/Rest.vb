' Represents the single-byte C9h instruction, which has no parameters.
Imports System.IO

Namespace NSPC.Instructions
    Public Class Rest
        Inherits Instruction

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.Rest
            End Get
        End Property

        Public Shared Function Read(s As Stream) As Rest
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New Rest
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            Dim out(0) As Byte
            ' C9h must equal CommandToByte(Commands.Rest), so that ByteToCommand maps this output
            ' back to Rest.
            out(0) = &HC9
            Return out
        End Function

    End Class
End Namespace
