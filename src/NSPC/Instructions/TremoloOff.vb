' Represents the single-byte ECh instruction, which has no parameters.
Imports System.IO

Namespace NSPC.Instructions
    Public Class TremoloOff
        Inherits Instruction

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.TremoloOff
            End Get
        End Property

        Public Shared Function Read(s As Stream) As TremoloOff
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New TremoloOff
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            Dim out(0) As Byte
            ' ECh must equal CommandToByte(Commands.TremoloOff); TremoloOn uses the neighbouring
            ' EBh.
            out(0) = &HEC
            Return out
        End Function
    End Class
End Namespace
