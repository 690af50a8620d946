' Encodes the F1h instruction as the opcode followed by Delay, Time and Steps bytes, in that
' order, with no validation on either path.
Imports System.IO

Namespace NSPC.Instructions
    Public Class SlideOut
        Inherits Instruction

        Public Property Delay As Byte
        Public Property Time As Byte
        Public Property Steps As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SlideOut
            End Get
        End Property

        Public Shared Function Read(s As Stream) As SlideOut
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SlideOut
            n.Delay = r.ReadByte
            n.Time = r.ReadByte
            n.Steps = r.ReadByte
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            ' Four bytes, matching CommandToByteLength for SlideOut; only the opcode tells it
            ' apart from SlideIn's F2h layout.
            Dim out(3) As Byte
            out(0) = &HF1
            out(1) = Me.Delay
            out(2) = Me.Time
            out(3) = Me.Steps
            Return out
        End Function
    End Class
End Namespace
