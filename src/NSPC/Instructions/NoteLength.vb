' Models the 01h–7Fh instruction. Its first byte gives a tick count, and it may be followed by one
' more byte below 80h that packs two indexes; Byte2 is Nothing when that byte was absent.
Imports System.IO

Namespace NSPC.Instructions
    Public Class NoteLength
        Inherits Instruction

        Public Sub New()

        End Sub

        Public Property Byte1 As Byte
        Public Property Byte2 As Byte?

        ''' <summary>
        ''' Byte1 = 85h, for example, yields 5, so only 00h–7Fh ever reaches the encoded output.
        ''' </summary>
        Public ReadOnly Property Ticks As Byte
            'get rid of bit 7 of the byte
            Get
                Return CByte(Me.Byte1 And &H7F)
            End Get
        End Property

        ''' <summary>
        ''' Example: Byte2 = 35h gives VolumeMultIndex 5 from the low nibble and RingLengthIndex 3
        ''' from bits 4–6; bit 7 is used by neither.
        ''' </summary>
        Public ReadOnly Property VolumeMultIndex As Byte?
            Get
                If Me.Byte2 IsNot Nothing Then
                    Return CByte(Me.Byte2.Value And &HF)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property RingLengthIndex As Byte?
            Get
                If Me.Byte2 IsNot Nothing Then
                    Return CByte((Me.Byte2.Value And &H70) >> 4)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.NoteLength
            End Get
        End Property

        Public Shared Function Read(s As Stream) As NoteLength
            Dim r As New BinaryReader(s)
            Dim n As New NoteLength
            n.Byte1 = r.ReadByte
            'If the second byte is available, get it.
            'the second byte is actually part of the instruction itself
            Dim b = PeekByte(r)
            ' Any next byte below 80h, 00h included, is taken as Byte2; 80h or above is left for
            ' the next instruction.
            If b < &H80 Then
                n.Byte2 = r.ReadByte
            End If
            Return n
        End Function

        Public Overrides Function ToByteArray() As Byte()
            ' Writes Ticks rather than Byte1 and omits the second byte when Byte2 is Nothing, so
            ' the output is one or two bytes long.
            If Me.Byte2 IsNot Nothing Then
                Dim out(1) As Byte
                out(0) = Me.Ticks
                out(1) = Me.Byte2.Value
                Return out
            Else
                Dim out(0) As Byte
                out(0) = Me.Ticks
                Return out
            End If
        End Function
    End Class
End Namespace
