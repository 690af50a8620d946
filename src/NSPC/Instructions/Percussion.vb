' Models the CAh–DFh instruction, which packs a percussion index from 0 to 21 into the opcode byte
' itself, with no parameter bytes.
Imports System.IO

Namespace NSPC.Instructions
    Public Class Percussion
        Inherits Instruction

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Percussion instrument index, relative to the base set with FAh
        ''' </summary>
        Public Property Index As Byte

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.Percussion
            End Get
        End Property

        Public Shared Function Read(s As Stream) As Percussion
            Dim r As New BinaryReader(s)
            Dim b = r.ReadByte
            ' Example: CFh gives Index 5. Bytes outside the range throw here, although
            ' ReadInstruction only sends bytes inside it.
            If b >= &HCA AndAlso b <= &HDF Then
                Dim p As New Percussion
                p.Index = CByte(b - &HCA)
                Return p
            End If
            Throw New Exception("Invalid percussion value")
        End Function

        Public Overrides Function ToByteArray() As Byte()
            Dim b = CByte(Me.Index + &HCA)
            ' Index 22 would encode as E0h, which reads back as SetInstrument, so any index above
            ' 21 is rejected.
            If b < &HCA OrElse b > &HDF Then Throw New Exception("Invalid percussion value")
            Dim result(0) As Byte
            result(0) = b
            Return result
        End Function
    End Class
End Namespace
