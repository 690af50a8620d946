' Encodes the F7h instruction as four bytes: the opcode, then Delay, Feedback and FIR, each stored
' exactly as read without validation.
Imports System.IO

Namespace NSPC.Instructions
    Public Class SetEchoParams
        Inherits Instruction

        Public Property Delay As Byte
        Public Property Feedback As Byte
        Public Property FIR As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SetEchoParams
            End Get
        End Property

        Public Shared Function Read(s As Stream) As SetEchoParams
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SetEchoParams
            n.Delay = r.ReadByte
            n.Feedback = r.ReadByte
            n.FIR = r.ReadByte
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            ' The field order here mirrors Read; changing one without the other breaks round trips
            ' through ReadInstruction and MakeCopy.
            Dim out(3) As Byte
            out(0) = &HF7
            out(1) = Me.Delay
            out(2) = Me.Feedback
            out(3) = Me.FIR
            Return out
        End Function
    End Class
End Namespace
