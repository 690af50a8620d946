Imports SMME.Controls.EventObject
Imports SMME.Project

Namespace Controls
    ''' <summary>
    ''' The debugger shows each instance as its Description followed by its start tick and length,
    ''' for example "&lt;Description&gt; (Start=480,Length=96)" when Tick is 480 and Length is 96.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("{Description} (Start={Tick},Length={Length})")> _
    Public Class BackupEventObject
        Inherits EventObject

        ''' <summary>
        ''' Stores the tick in this object's own field, with no range check, so any integer,
        ''' negative included, is kept as given.
        ''' </summary>
        Public Overrides Property Tick() As Integer
            Set(ByVal value As Integer)
                Me._Tick = value
            End Set
            Get
                Return Me._Tick
            End Get
        End Property
        ''' <summary>
        ''' Each override reads and writes its own private field, so these values are held here
        ''' rather than in the base implementation.
        ''' </summary>
        Private Dim _Tick As Integer
        Public Overrides Property Length() As Integer
            Set(ByVal value As Integer)
                ' Unlike the base setter, this keeps negative lengths and sends no notification.
                Me._Length = value
            End Set
            Get
                Return Me._Length
            End Get
        End Property
        Private Dim _Length As Integer
        Public Overrides Property Channel() As Integer
            Set(ByVal value As Integer)
                ' Clamped to 0-7; for example, 9 becomes 7 and -1 becomes 0.
                Me._Channel = Math.Max(0, Math.Min(7, value))
            End Set
            Get
                Return Me._Channel
            End Get
        End Property
        Private Dim _Channel As Integer
        ''' <summary>
        ''' Any EventTypes value is stored unchanged, including a value outside the enum's named
        ''' members.
        ''' </summary>
        Public Overrides Property EventType As EventTypes
            Set(value As EventTypes)
                _EventType = value
            End Set
            Get
                Return _EventType
            End Get
        End Property
        ''' <summary>
        ''' Until it is set, this holds the enum's zero value.
        ''' </summary>
        Private _EventType As EventTypes

        ''' <summary>
        ''' Param1, Param2 and Param3 accept any integer unchanged; only Channel is clamped.
        ''' </summary>
        Public Overrides Property Param1 As Integer
            Set(value As Integer)
                Me._Param1 = value
            End Set
            Get
                Return _Param1
            End Get
        End Property
        Private Dim _Param1 As Integer
        Public Overrides Property Param2 As Integer
            Set(value As Integer)
                Me._Param2 = value
            End Set
            Get
                Return _Param2
            End Get
        End Property
        Private Dim _Param2 As Integer
        Public Overrides Property Param3 As Integer
            Set(value As Integer)
                Me._Param3 = value
            End Set
            Get
                Return _Param3
            End Get
        End Property
        Private Dim _Param3 As Integer

    End Class
End Namespace
