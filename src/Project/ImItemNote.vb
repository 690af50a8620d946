' Represents one note as an intermediate item whose output is a single byte derived from
' NoteValue; the absolute and transpose values are stored alongside but are not used in that byte.
Namespace Project
Public Class ImItemNote
    Inherits IntermediateItem

#Region "Props"
    Private _NoteValue As Byte
    Private _AbsoluteNoteValue As Short
    Private _TransposeValue As SByte
#End Region


#Region "Interface"

#Region "Custom Props Updated for this PatternItem"
    Public Overrides ReadOnly Property Type() As PatternItemTypes
        Get
            Return PatternItemTypes.ImItemNote
        End Get
    End Property
#End Region

    Public Property NoteValue() As Byte
        Get
            Return Me._NoteValue
        End Get
        Set(ByVal value As Byte)
            Me._NoteValue = value
        End Set
    End Property

    Public Property AbsoluteNoteValue() As Short
        Get
            Return Me._AbsoluteNoteValue
        End Get
        Set(ByVal value As Short)
            Me._AbsoluteNoteValue = value
        End Set
    End Property

    Public Property TransposeValue() As SByte
        Get
            Return Me._TransposeValue
        End Get
        Set(ByVal value As SByte)
            Me._TransposeValue = value
        End Set
    End Property


    Public Overrides ReadOnly Property NspcOpcode() As Byte
        Get
            ' The byte is NoteValue plus &H80, so NoteValue 5 gives &H85, and only NoteValue 0 to
            ' &H47 is accepted, giving &H80 to &HC7. The sum is computed as an Integer before
            ' CByte narrows it, and every larger NoteValue is rejected.
            Dim a As Byte = CByte(Me.NoteValue + &H80)
            If ((a < &H80) Or (a > &HC7)) Then Throw New NotSupportedException("invalid note value")
            Return a
        End Get
    End Property

#End Region


#Region "Constructor / Init"
    Public Sub New(ByVal Pattern As Pattern)
        MyBase.New(Pattern)
    End Sub
#End Region


    Public Overrides Function ToNspcBytes() As Byte()
        Dim arr(0) As Byte
        arr(0) = Me.NspcOpcode
        Return arr
    End Function

End Class
End Namespace
