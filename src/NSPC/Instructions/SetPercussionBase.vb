' Encodes the two-byte FAh instruction: the opcode followed by one Index byte, which is not
' validated.
Imports System.IO

Namespace NSPC.Instructions
    Public Class SetPercussionBase
        Inherits Instruction

        ''' <summary>
        ''' Base index to be used with succeeding percussion instructions
        ''' </summary>
        Public Property Index As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SetPercussionBase
            End Get
        End Property

        Public Shared Function Read(s As Stream) As SetPercussionBase
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SetPercussionBase
            n.Index = r.ReadByte
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            Dim out(1) As Byte
            ' FAh is the byte ByteToCommand maps to SetPercussionBase, and CommandToByteLength
            ' gives 2 to match this two-element array.
            out(0) = &HFA
            out(1) = Me.Index
            Return out
        End Function
    End Class
End Namespace
