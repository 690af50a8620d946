' Represents one step of a playback sequence, usually playing a Sheet once or a set number of
' times. The constructor chosen sets Type, and Text reads Type to build a display label. The copy
' methods produce a new item with the same type, play count, sheet file index and ROM address.
Namespace Project
Public Class SequenceItem
    Public Property Type As SequenceItemTypes = SequenceItemTypes.Invalid
    Public Property PlayTimes As Byte
    Public Property Sheet As Sheet
    Public Property SheetFileIndex As Integer
    Public Property SheetRomAddress As UInt32
    ''' <summary>
    ''' Loop, the fast-forward types and Invalid all show the invalid label. Both play types need
    ''' Sheet to be set, or reading Sheet.Name fails.
    ''' </summary>
    Public ReadOnly Property Text As String
        Get
            Select Case Type
                Case SequenceItemTypes.PlaySheet
                    Return "Play " & Sheet.Name
                Case SequenceItemTypes.PlaySheetN
                    Return "Play " & Sheet.Name & " " & PlayTimes.ToString & " times"
                Case Else
                    Return "(invalid sequence item)"
            End Select
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal Sheet As Sheet)
        Me.Type = SequenceItemTypes.PlaySheet
        Me.Sheet = Sheet
    End Sub

    Public Sub New(ByVal Sheet As Sheet, ByVal Times As Integer)
        Me.Type = SequenceItemTypes.PlaySheetN
        Me.Sheet = Sheet
        ' CByte throws an OverflowException when Times is outside 0 to 255.
        Me.PlayTimes = CByte(Times)
    End Sub

    Public Function MakeCopy() As SequenceItem
        Dim Copy As New SequenceItem
        Copy.Type = Me.Type
        Copy.PlayTimes = Me.PlayTimes
        Copy.SheetFileIndex = Me.SheetFileIndex
        Copy.SheetRomAddress = Me.SheetRomAddress
        Return Copy
    End Function

    Public Overloads Function MakeDeepCopy2() As SequenceItem
        Dim Copy As New SequenceItem
        With Copy
            ._PlayTimes = Me._PlayTimes
            ._SheetFileIndex = Me._SheetFileIndex
            ._SheetRomAddress = Me._SheetRomAddress
            ._Type = Me._Type
        End With
        Return Copy
    End Function

    Public Enum SequenceItemTypes As Byte
        Invalid = 0
        PlaySheet = 1
        PlaySheetN = 2
        [Loop] = 3
        FastForwardOn = 4
        FastForwardOff = 5
    End Enum
End Class
End Namespace
