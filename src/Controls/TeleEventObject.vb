' Provides an EventObject whose event type, tick, length, instrument and three parameters are kept
' in its own fields. Each override stores and returns its value unchanged, with no clamping and no
' change notification. The constructor fills these fields directly, while Channel goes through the
' inherited property.
Imports SMME.Project

Namespace Controls
    Public Class TeleEventObject
        Inherits EventObject

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Fields are assigned directly rather than through the overridden setters. Channel is set
        ''' through the property, so whatever the base class's Channel setter does applies here.
        ''' </summary>
        Public Sub New(EventType As EventTypes, Tick As Integer, Length As Integer, Channel As Integer, InstRef As Instrument, Param1 As Integer, Param2 As Integer, Param3 As Integer)
            MyBase.New()

            _EventType = EventType
            _Tick = Tick
            _Length = Length
            Me.Channel = Channel
            _InstRef = InstRef
            _Param1 = Param1
            _Param2 = Param2
            _Param3 = Param3
        End Sub


        Private _EventType As EventTypes
        Public Overrides Property EventType() As EventTypes
            Get
                Return _EventType
            End Get
            Set(value As EventTypes)
                _EventType = value
            End Set
        End Property

        Private _Tick As Integer
        Public Overrides Property Tick() As Integer
            Get
                Return _Tick
            End Get
            Set(value As Integer)
                _Tick = value
            End Set
        End Property

        Private _Length As Integer
        ''' <summary>
        ''' No lower bound is applied, so a Length of 0 or -2 is kept as given, unlike
        ''' NoteObject.Length, which raises it to 1.
        ''' </summary>
        Public Overrides Property Length() As Integer
            Get
                Return _Length
            End Get
            Set(value As Integer)
                _Length = value
            End Set
        End Property
        Private _InstRef As Instrument
        Public Overrides Property InstRef() As Instrument
            Get
                Return _InstRef
            End Get
            Set(value As Instrument)
                _InstRef = value
            End Set
        End Property

        Private _Param1 As Integer
        ''' <summary>
        ''' Param1, Param2 and Param3 store any integer unchanged.
        ''' </summary>
        Public Overrides Property Param1() As Integer
            Get
                Return _Param1
            End Get
            Set(value As Integer)
                _Param1 = value
            End Set
        End Property

        Private _Param2 As Integer
        Public Overrides Property Param2() As Integer
            Get
                Return _Param2
            End Get
            Set(value As Integer)
                _Param2 = value
            End Set
        End Property

        Private _Param3 As Integer
        Public Overrides Property Param3() As Integer
            Get
                Return _Param3
            End Get
            Set(value As Integer)
                _Param3 = value
            End Set
        End Property
    End Class
End Namespace
