Imports SMME.Controls.NoteObject

Namespace Controls
    ''' <summary>
    ''' The debugger shows each note as its Name followed by its start tick and length, for example
    ''' "&lt;Name&gt; (Start=960,Length=240)".
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("{Name} (Start={Tick},Length={Length})")> _
    Public Class BackupNoteObject
        Inherits NoteObject

        ''' <summary>
        ''' Always returns True, boxed as an Object.
        ''' </summary>
        <Obsolete("Unused")>
        Public Overrides ReadOnly Property IsBackupNote As Object
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Tick and Length keep whatever integer they are given, negative values included, with no
        ''' range check.
        ''' </summary>
        Public Overrides Property Tick() As Integer
            Set(ByVal value As Integer)
                Me._Tick = value
            End Set
            Get
                Return Me._Tick
            End Get
        End Property
        Private Dim _Tick As Integer
        Public Overrides Property Length() As Integer
            Set(ByVal value As Integer)
                Me._Length = value
            End Set
            Get
                Return Me._Length
            End Get
        End Property
        Private Dim _Length As Integer
        Public Overrides Property Channel() As Integer
            Set(ByVal value As Integer)
                ' Clamped to 0-7; for example, 12 becomes 7 and -3 becomes 0.
                Me._Channel = Math.Max(0, Math.Min(7, value))
            End Set
            Get
                Return Me._Channel
            End Get
        End Property
        Private Dim _Channel As Integer
        ''' <summary>
        ''' Unlike Channel, NoteValue has no limit, so values such as 200 or -5 are kept as given.
        ''' </summary>
        Public Overrides Property NoteValue() As Integer
            Set(ByVal value As Integer)
                Me._NoteValue = value
            End Set
            Get
                Return Me._NoteValue
            End Get
        End Property
        ''' <summary>
        ''' These fields start at 0, so a new note reports Tick, Length, Channel and NoteValue as 0
        ''' until they are set; 0 already lies within Channel's clamp range.
        ''' </summary>
        Private Dim _NoteValue As Integer

    End Class
End Namespace
