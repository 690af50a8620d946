' Holds four integer values for a note (channel, note value, tick and length) as plain read/write
' properties; nothing is validated or signalled on change, so any integer, negatives included, is
' stored as given.
Namespace Controls
Public Class GhostNote

    Private _Channel As Integer
    Public Property Channel() As Integer
        Get
            Return _Channel
        End Get
        Set(ByVal value As Integer)
            _Channel = value
        End Set
    End Property

    Private _NoteValue As Integer
    Public Property NoteValue() As Integer
        Get
            Return _NoteValue
        End Get
        Set(ByVal value As Integer)
            _NoteValue = value
        End Set
    End Property

    ''' <summary>
    ''' Tick and Length are independent; nothing here ties one to the other or requires Length to be
    ''' positive.
    ''' </summary>
    Private _Tick As Integer
    Public Property Tick() As Integer
        Get
            Return _Tick
        End Get
        Set(ByVal value As Integer)
            _Tick = value
        End Set
    End Property

    Private _Length As Integer
    Public Property Length() As Integer
        Get
            Return _Length
        End Get
        Set(ByVal value As Integer)
            _Length = value
        End Set
    End Property

End Class
End Namespace
