' Encodes the F5h instruction as the opcode followed by the Channels flag byte and the LeftVol and
' RightVol bytes, four bytes in total, read and written in the same order.
Imports System.IO

Namespace NSPC.Instructions
    Public Class SetEchoSources
        Inherits Instruction

        ''' <summary>
        '''     8 flags, each representing the echo ON status of a channel
        ''' </summary>
        Public Property Channels As Byte

        Public Property LeftVol As Byte
        Public Property RightVol As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SetEchoSources
            End Get
        End Property

        Public Shared Function Read(s As Stream) As SetEchoSources
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SetEchoSources
            ' The flag byte is kept whole, not split into separate flags; for example 05h has bits
            ' 0 and 2 set.
            n.Channels = r.ReadByte
            n.LeftVol = r.ReadByte
            n.RightVol = r.ReadByte
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            Dim out(3) As Byte
            out(0) = &HF5
            out(1) = Me.Channels
            out(2) = Me.LeftVol
            out(3) = Me.RightVol
            Return out

        End Function
    End Class
End Namespace
