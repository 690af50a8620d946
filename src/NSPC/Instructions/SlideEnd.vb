' Represents the single-byte F3h instruction, which has no parameters.
Imports System.IO

Namespace NSPC.Instructions
    Public Class SlideEnd
        Inherits Instruction

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SlideEnd
            End Get
        End Property

        Public Shared Function Read(s As Stream) As SlideEnd
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SlideEnd
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            Dim out(0) As Byte
            ' F3h must match CommandToByte(Commands.SlideEnd) so ReadInstruction dispatches this
            ' output back to SlideEnd.Read.
            out(0) = &HF3
            Return out
        End Function
    End Class
End Namespace
