' Describes one step of a song's playback order and serializes each step type to a short byte
' record: a sheet address, a repeated sheet, a loop back to an address, or a fast-forward toggle.
' MakeCopy gives a deep copy that includes its own Sheet.
Namespace NSPC.Music
    Public Class SequenceItem
        Public Enum SequenceItemTypes As Byte
            Invalid = 0
            PlaySheet
            PlaySheetN
            [Loop]
            FastForwardOn
            FastForwardOff
        End Enum

        ''' <summary>
        ''' Sets the type of playback at this sequence item
        ''' </summary>
        Public Property Type As SequenceItemTypes = SequenceItemTypes.Invalid

        Public Property PlayTimes As Byte

        Public Property LoopIndex As UInt16

        Public Property TargetAddress As UInt16

        Public Property Sheet As Sheet

        Public Function ToBytes() As Byte()
            Dim s As New IO.MemoryStream()
            Dim w As New System.IO.BinaryWriter(s)
            Dim data As Byte()

            ' Only Type, PlayTimes and TargetAddress reach the output; LoopIndex and Sheet are not
            ' written. BinaryWriter stores TargetAddress little-endian, so PlaySheet with address
            ' &H1234 yields the bytes 34 12.
            Select Case Me.Type
                Case SequenceItemTypes.PlaySheet
                    w.Write(Me.TargetAddress)
                Case SequenceItemTypes.PlaySheetN
                    WriteByte(w, Me.PlayTimes)
                    WriteByte(w, &H0)
                    w.Write(Me.TargetAddress)
                Case SequenceItemTypes.Loop
                    WriteUInt16(w, &HFF00US)
                    w.Write(Me.TargetAddress)
                Case SequenceItemTypes.FastForwardOn
                    WriteUInt16(w, &H8000US)
                Case SequenceItemTypes.FastForwardOff
                    WriteUInt16(w, &H8100US)
                ' Invalid is the default Type and lands here, so a new item must have its Type set
                ' before it is serialized.
                Case Else
                    Throw New Exception("unexpected sequence item type")
            End Select

            data = s.ToArray
            w.Close()
            Return data
        End Function

        Public Function MakeCopy() As SequenceItem
            Dim out As New SequenceItem

            With out
                .Type = Me.Type
                .TargetAddress = Me.TargetAddress
                .PlayTimes = Me.PlayTimes
                .LoopIndex = Me.LoopIndex
                ' The sheet is copied too, so the original and the copy never share a Sheet.
                If Me.Sheet IsNot Nothing Then .Sheet = Me.Sheet.MakeCopy
            End With

            Return out
        End Function
    End Class
End Namespace
