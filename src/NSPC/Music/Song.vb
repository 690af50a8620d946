' Represents a song as an ordered array of sequence items, plus a ROM address and a length for
' that sequence. MakeCopy clones the items one by one.
Namespace NSPC.Music
    <DebuggerDisplay("Address:{SpcAddress} Sheets:{Sheets.Length} LoopIndex:{LoopIndex}")> _
    Public Class Song
        Inherits MusicObject

        Public Sub New()
        End Sub


        ''' <summary>
        ''' Specifies the playback sequence, in different <see cref="SequenceItem"/> objects
        ''' </summary>
        Public Property Sequence() As SequenceItem()

        Public Property SequenceRomAddress() As UInt32

        Public Property SequenceLength() As UInt16

        <Obsolete("not done")>
        Public Overrides Function ToBytes(ParamArray Params() As Object) As Byte()
            Dim s As New IO.MemoryStream()
            Dim w As New System.IO.BinaryWriter(s)
            Dim data As Byte()

            data = s.ToArray
            w.Close()

            Return data
        End Function

        Public Function MakeCopy() As Song

            Dim out As New Song

            With out
                ' Each item is copied through SequenceItem.MakeCopy, which also copies its Sheet,
                ' so the copy shares no items with the original. SequenceRomAddress and
                ' SequenceLength keep their defaults.
                If Sequence IsNot Nothing Then
                    ReDim .Sequence(Sequence.Length - 1)
                    For i = 0 To Sequence.Length - 1
                        .Sequence(i) = Sequence(i).MakeCopy
                    Next
                End If
            End With

            Return out
        End Function
    End Class
End Namespace
