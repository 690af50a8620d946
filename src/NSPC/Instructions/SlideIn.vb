' Encodes the F2h instruction as the opcode followed by Delay, Time and Steps bytes, in that
' order, with no validation on either path.
Imports System.IO

Namespace NSPC.Instructions
    Public Class SlideIn
        Inherits Instruction

        Public Property Delay As Byte
        Public Property Time As Byte
        Public Property Steps As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SlideIn
            End Get
        End Property

        Public Shared Function Read(s As Stream) As SlideIn
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SlideIn
            n.Delay = r.ReadByte
            n.Time = r.ReadByte
            n.Steps = r.ReadByte
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            ' Four bytes, matching CommandToByteLength for SlideIn; SlideOut uses the same layout
            ' under F1h.
            Dim out(3) As Byte
            out(0) = &HF2
            out(1) = Me.Delay
            out(2) = Me.Time
            out(3) = Me.Steps
            Return out
        End Function
    End Class
End Namespace
