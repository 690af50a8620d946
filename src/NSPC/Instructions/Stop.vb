' Represents opcode 00h, a single byte with no parameters; ByteToCommand treats only 0 as Stop.
Imports System.IO
Namespace NSPC.Instructions
    ''' <summary>
    ''' The name is bracketed because Stop is a Visual Basic keyword.
    ''' </summary>
    Public Class [Stop]
        Inherits Instruction

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.Stop
            End Get
        End Property

        Public Shared Function Read(s As Stream) As [Stop]
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New [Stop]
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            Dim out(0) As Byte
            out(0) = &H0
            Return out
        End Function
    End Class
End Namespace
