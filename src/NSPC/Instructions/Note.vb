Imports System.IO

Namespace NSPC.Instructions
    Public Class Note
        Inherits Instruction

        ''' <summary>
        ''' Note value, 0 (C) - 71 (B) (most games only use 0-59).
        ''' </summary>
        Public Property NoteValue As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.Note
            End Get
        End Property

        ''' <summary>
        ''' The note is decoded from the opcode itself: 0x80-0xC7 gives NoteValue 0-71, so 0xC7
        ''' gives 71.
        ''' </summary>
        Public Shared Function Read(s As Stream) As Note
            Dim r As New BinaryReader(s)
            Dim b = r.ReadByte
            If b >= &H80 AndAlso b <= &HC7 Then
                'Really need to check this before casting.  Casting to
                'byte will mask out some of the larger numbers such
                'that the test for a note actually passes
                Dim n As New Note
                n.NoteValue = CByte(b - &H80)
                Return n
            End If
            Throw New Exception("Invalid note value")
        End Function

        Public Overrides Function ToByteArray() As Byte()
            ' NoteValue 72 gives 0xC8, the Tie opcode. Values from 72 up therefore throw instead
            ' of serializing as another command.
            Dim b = CByte(Me.NoteValue + &H80)
            If b < &H80 OrElse b > &HC7 Then Throw New Exception("Invalid note value")
            Dim result(0) As Byte
            result(0) = b
            Return result
        End Function
    End Class
End Namespace
