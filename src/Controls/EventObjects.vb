' Wraps a project Event for the editor and keeps UI-only state (drag or size state, selection
' flags, display length, channel) beside it. Reads and writes pass straight through to the wrapped
' event, and the single registered listener is notified only when SetWithDiff reports that a
' stored value changed. MakeBackupCopy snapshots the editable fields and MergeBackupState writes
' them back through the same setters, so a restore raises the usual change notifications.
' EventSelectionList is a list of these wrappers that, when SetEventProperties is on, keeps each
' member's IsSelected flag in step with adds, inserts, removals and clears.
Imports SMME.Project

Namespace Controls
    ''' <summary>
    ''' The debugger shows each wrapper as its description with its start tick and length, so an
    ''' event can be identified without expanding it.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("{Description} (Start={Tick},Length={Length})")> _
    Public Class EventObject
        Implements SMME.Interfaces.IChangeNotifier

        ''' <summary>
        ''' Tick, Length, the three params and InstRef dereference this without a null check, so it
        ''' must be set before any of them is used; only EventType tolerates Nothing.
        ''' </summary>
        Public Property ProjectEvent As [Event]

        ''' <summary>
        ''' Marks an event that is being dragged or resized; MergeBackupState sets it back to
        ''' Normal.
        ''' </summary>
        Public Property State As EventStates = EventStates.Normal
        Public Enum EventStates
            Normal
            Dragging
            Sizing
        End Enum

        ''' <summary>
        ''' Set and cleared by an EventSelectionList whose SetEventProperties is True; nothing else
        ''' in this file changes it.
        ''' </summary>
        Public Property IsSelected As Boolean = False
        Public Property IsInSelectRect As Boolean

        ''' <summary>
        ''' Holds one listener at a time, so a second registration replaces the first.
        ''' </summary>
        Private Property ChangeListener As SMME.Interfaces.IChangeListener

#Region " Project Event Properties "
        ''' <summary>
        ''' With no ProjectEvent the setter does nothing and the getter reports Unknown instead of
        ''' failing.
        ''' </summary>
        Public Overridable Property EventType As EventTypes
            Set(value As EventTypes)
                If ProjectEvent IsNot Nothing AndAlso SetWithDiff(ProjectEvent.EventType, value) Then
                    NotifyChange()
                End If
            End Set
            Get
                If ProjectEvent Is Nothing Then
                    Return EventTypes.Unknown
                Else
                    Return ProjectEvent.EventType
                End If
            End Get
        End Property
        Public Overridable Property Tick() As Integer
            Set(value As Integer)
                ' NotifyChange runs only when SetWithDiff returns True, so writing the current
                ' value again sends no notification.
                If SetWithDiff(ProjectEvent.Tick, value) Then
                    NotifyChange()
                End If
            End Set
            Get
                Return ProjectEvent.Tick
            End Get
        End Property
        Public Overridable Property Length() As Integer
            Set(value As Integer)
                ' Negative lengths are stored as zero, e.g. -5 becomes 0, before the comparison,
                ' so clamping to an unchanged 0 does not notify.
                If value < 0 Then value = 0
                If SetWithDiff(ProjectEvent.Length, value) Then
                    NotifyChange()
                End If
            End Set
            Get
                Return ProjectEvent.Length
            End Get
        End Property
        ''' <summary>
        ''' Optional display-only length; while it is empty, UiLength falls back to the event's real
        ''' length.
        ''' </summary>
        Private _UiLength As Integer?
        ''' <summary>
        ''' The setter touches neither ProjectEvent nor the listener. Once a value is set it always
        ''' wins, because the setter takes an Integer and cannot return the field to empty.
        ''' </summary>
        Public Overridable Property UiLength As Integer
            Set(value As Integer)
                _UiLength = value
            End Set
            Get
                If _UiLength.HasValue Then
                    Return _UiLength
                Else
                    ' Without an override, a positive Length is shown as is; a length of 0 is
                    ' drawn 24 units wide, so zero-length events stay visible.
                    If Length > 0 Then
                        Return Length
                    End If
                    Return 24
                End If
            End Get
        End Property
        Public Overridable Property Param1() As Integer
            Set(value As Integer)
                If SetWithDiff(ProjectEvent.Param1, value) Then
                    NotifyChange()
                End If
            End Set
            Get
                Return ProjectEvent.Param1
            End Get
        End Property
        Public Overridable Property Param2() As Integer
            Set(value As Integer)
                If SetWithDiff(ProjectEvent.Param2, value) Then
                    NotifyChange()
                End If
            End Set
            Get
                Return ProjectEvent.Param2
            End Get
        End Property
        Public Overridable Property Param3() As Integer
            Set(value As Integer)
                If SetWithDiff(ProjectEvent.Param3, value) Then
                    NotifyChange()
                End If
            End Set
            Get
                Return ProjectEvent.Param3
            End Get
        End Property
        Public Overridable Property InstRef() As Instrument
            Set(value As Instrument)
                If SetWithDiff(ProjectEvent.InstRef, value) Then
                    NotifyChange()
                End If
            End Set
            Get
                Return ProjectEvent.InstRef
            End Get
        End Property

#End Region

        ''' <summary>
        ''' The channel lives only in the wrapper and is never written to ProjectEvent, and it is
        ''' left out of change notifications.
        ''' </summary>
        Private _Channel As Integer
        Public Overridable Property Channel() As Integer
            Set(value As Integer)
                ' Clamped to 0 through 7: 9 becomes 7 and -2 becomes 0.
                _Channel = Math.Max(0, Math.Min(7, value))
            End Set
            Get
                Return _Channel
            End Get
        End Property

        ''' <summary>
        ''' True only for the song-wide event types listed; every other type, Unknown included,
        ''' reads as False.
        ''' </summary>
        Public ReadOnly Property IsGlobalEvent() As Boolean
            Get
                Select Case EventType
                    Case EventTypes.SongVolume, _
                         EventTypes.SongSlideVolume, _
                         EventTypes.Tempo, _
                         EventTypes.SongSlideTempo, _
                         EventTypes.SongTranspose, _
                         EventTypes.EchoSources, _
                         EventTypes.EchoOff, _
                         EventTypes.EchoParams, _
                         EventTypes.SlideEchoVolume, _
                         EventTypes.PercussionBase, _
                         EventTypes.FastForwardOn, _
                         EventTypes.FastForwardOff
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Feeds the DebuggerDisplay text through GetDescription.
        ''' </summary>
        Public ReadOnly Property Description As String
            Get
                Return GetDescription()
            End Get
        End Property

#Region " Create / Delete "
        ''' <summary>
        ''' Leaves ProjectEvent as Nothing and Channel as 0; the other constructors build on it.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Convenience overloads forward to the full constructor with no instrument and channel 0
        ''' by default.
        ''' </summary>
        Public Sub New(ByVal ProjectPattern As Project.Pattern, ByVal Tick As Integer, ByVal Length As Integer, ByVal EventType As SMME.Project.EventTypes, ByVal Params() As Integer)
            Me.New(ProjectPattern, Tick, Length, EventType, Nothing, 0, Params)
        End Sub
        Public Sub New(ByVal ProjectPattern As Project.Pattern, ByVal Tick As Integer, ByVal Length As Integer, ByVal EventType As SMME.Project.EventTypes, ByVal Channel As Integer, ByVal Params() As Integer)
            Me.New(ProjectPattern, Tick, Length, EventType, Nothing, Channel, Params)
        End Sub
        Public Sub New(ByVal ProjectPattern As Project.Pattern, ByVal Tick As Integer, ByVal Length As Integer, ByVal EventType As SMME.Project.EventTypes, ByVal Inst As SMME.Project.Instrument, ByVal Params() As Integer)
            Me.New(ProjectPattern, Tick, Length, EventType, Inst, 0, Params)
        End Sub
        ''' <summary>
        ''' Creates a new event inside ProjectPattern and wraps it. If ProjectPattern is Nothing, no
        ''' event is created and only the channel is set.
        ''' </summary>
        Public Sub New(ByVal ProjectPattern As Project.Pattern, ByVal Tick As Integer, ByVal Length As Integer, ByVal EventType As SMME.Project.EventTypes, ByVal Inst As SMME.Project.Instrument, ByVal Channel As Integer, ByVal Params() As Integer)
            Me.New()
            If ProjectPattern IsNot Nothing Then
                ' Three slots (indices 0 to 2) that default to 0, so short or missing Params are
                ' padded: Params {5} gives 5, 0, 0, and values beyond the third are ignored.
                Dim p(2) As Integer
                If Params IsNot Nothing Then
                    If Params.Length >= 1 Then p(0) = Params(0)
                    If Params.Length >= 2 Then p(1) = Params(1)
                    If Params.Length >= 3 Then p(2) = Params(2)
                End If
                ' CByte raises an OverflowException for any parameter outside 0 to 255, so callers
                ' must keep params in byte range.
                Me.ProjectEvent = ProjectPattern.AddEvent(Tick, Length, EventType, Inst, CByte(p(0)), CByte(p(1)), CByte(p(2)))
            End If
            ' Goes through the Channel setter, so the 0 to 7 clamp also applies at construction.
            Me.Channel = Channel
        End Sub
        Public Sub New(ByVal ProjectEvent As [Event])
            Me.New(ProjectEvent, 0)
        End Sub
        ''' <summary>
        ''' Wraps an event that already exists without adding it to any pattern.
        ''' </summary>
        Public Sub New(ByVal ProjectEvent As [Event], ByVal Channel As Integer)
            Me.New()
            Me.ProjectEvent = ProjectEvent
            Me.Channel = Channel
        End Sub


#Region " Operators "
        ''' <summary>
        ''' Compares the programming Object references for an equal value
        ''' </summary>
        Public Shared Operator =(ByVal obj1 As EventObject, ByVal obj2 As EventObject) As Boolean
            ' Identity comparison: two wrappers around the same Event are unequal, while two
            ' Nothing references are equal.
            Return Object.ReferenceEquals(obj1, obj2)
        End Operator
        ''' <summary>
        ''' Compares the programming Object references for unequality
        ''' </summary>
        Public Shared Operator <>(ByVal obj1 As EventObject, ByVal obj2 As EventObject) As Boolean
            Return Not (obj1 = obj2)
        End Operator
#End Region

#Region " Properties "
        ''' <summary>
        ''' Returns the abbreviation drawn for the event type.
        ''' </summary>
        Public Function GetShortName() As String
            Select Case EventType
                Case EventTypes.ChannelPan : Return "P"
                Case EventTypes.ChannelSlidePan : Return "SP"
                Case EventTypes.ChannelSlideVolume : Return "SVO"
                Case EventTypes.ChannelVolume : Return "V"
                Case EventTypes.EchoOff : Return "EO"
                Case EventTypes.EchoParams : Return "EP"
                Case EventTypes.EchoSources : Return "ES"
                Case EventTypes.EndSlide : Return "ESL"
                Case EventTypes.FineTune : Return "FT"
                Case EventTypes.SetInstrument : Return "SI"
                Case EventTypes.SlideOut : Return "SO"
                Case EventTypes.SlidePitch : Return "SPI"
                Case EventTypes.SlideVibrato : Return "SVI"
                Case EventTypes.SongSlideTempo : Return "SST"
                Case EventTypes.SongSlideVolume : Return "SSV"
                Case EventTypes.Tempo : Return "ST"
                Case EventTypes.SongTranspose : Return "STP"
                Case EventTypes.SongVolume : Return "SV"
                Case EventTypes.Tremolo : Return "TR"
                Case EventTypes.Vibrato : Return "VI"
                Case EventTypes.ChannelTranspose : Return "TP"
                Case EventTypes.NoteLength : Return "NL"
                Case EventTypes.Percussion : Return "PE"
                Case EventTypes.PercussionBase : Return "PB"
                Case EventTypes.Stop : Return "STO"
                ' The empty Unknown case, like Case Else, leaves the Select and ends at the "???"
                ' fallback.
                Case EventTypes.Unknown
                Case Else
            End Select
            Return "???"
        End Function
        ''' <summary>
        ''' Returns the long, readable name of the event type, and "(Unknown Event Type)" for
        ''' Unknown or any type not listed.
        ''' </summary>
        Public Function GetDescription() As String
            Select Case EventType
                Case EventTypes.ChannelPan : Return "Pan (Channel)"
                Case EventTypes.ChannelSlidePan : Return "Slide Pan (Channel)"
                Case EventTypes.ChannelSlideVolume : Return "Slide Volume (Channel)"
                Case EventTypes.ChannelVolume : Return "Set Volume (Channel)"
                Case EventTypes.EchoOff : Return "Turn Echo Off"
                Case EventTypes.EchoParams : Return "Set Echo Parameters"
                Case EventTypes.EchoSources : Return "Set Echo Sources"
                Case EventTypes.EndSlide : Return "End Slide"
                Case EventTypes.FineTune : Return "Fine Tune"
                Case EventTypes.SetInstrument : Return "Set Instrument"
                Case EventTypes.SlideOut : Return "Slide Out"
                Case EventTypes.SlidePitch : Return "Slide Pitch"
                Case EventTypes.SlideVibrato : Return "Slide Vibrato"
                Case EventTypes.SongSlideTempo : Return "Slide Tempo (Song)"
                Case EventTypes.SongSlideVolume : Return "Slide Volume (Song)"
                Case EventTypes.Tempo : Return "Set Tempo (Song)"
                Case EventTypes.SongTranspose : Return "Transpose (Song)"
                Case EventTypes.SongVolume : Return "Set Volume (Song)"
                Case EventTypes.Tremolo : Return "Tremolo"
                Case EventTypes.Vibrato : Return "Vibrato"
                Case EventTypes.ChannelTranspose : Return "Transpose (Channel)"
                Case EventTypes.NoteLength : Return "Set NoteLength"
                Case EventTypes.Percussion : Return "Percussion"
                Case EventTypes.PercussionBase : Return "Set Percussion Base Instrument"
                Case EventTypes.Stop : Return "STOP"
                Case EventTypes.Unknown
                Case Else
            End Select
            Return "(Unknown Event Type)"
        End Function
#End Region

        ''' <summary>
        ''' Snapshot of the editable values only; InstRef, State and the selection flags are not
        ''' included, so a later merge leaves them as they are.
        ''' </summary>
        Public Function MakeBackupCopy() As BackupEventObject
            Dim be As New BackupEventObject
            With be
                .Tick = Me.Tick
                .Length = Me.Length
                .Channel = Me.Channel
                .EventType = Me.EventType
                .Param1 = Me.Param1
                .Param2 = Me.Param2
                .Param3 = Me.Param3
            End With
            Return be
        End Function

        ''' <summary>
        ''' Writes back through the public setters, so each field that differs raises its own
        ''' notification, while Channel is restored silently. ProjectEvent must be set, because the
        ''' Tick setter dereferences it.
        ''' </summary>
        Public Sub MergeBackupState(ByVal EventState As BackupEventObject)
            With EventState
                Me.Tick = .Tick
                Me.Length = .Length
                Me.Channel = .Channel
                Me.EventType = .EventType
                Me.Param1 = .Param1
                Me.Param2 = .Param2
                Me.Param3 = .Param3
                ' Restoring ends any drag or resize that was in progress.
                Me.State = EventStates.Normal
            End With
        End Sub

        ''' <summary>
        ''' Does nothing when no listener is registered.
        ''' </summary>
        Private Sub NotifyChange()
            If ChangeListener IsNot Nothing Then
                ChangeListener.NotifyChange(Me)
            End If
        End Sub
        ''' <summary>
        ''' Deletes the event from its owning pattern but keeps the ProjectEvent reference, so
        ''' AddToProjectPattern can put the same event back later.
        ''' </summary>
        Public Sub RemoveFromProjectPattern()
            If ProjectEvent IsNot Nothing Then
                ProjectEvent.Pattern.DeleteEvent(ProjectEvent)
            End If
        End Sub
        Public Sub AddToProjectPattern()
            If ProjectEvent IsNot Nothing Then
                ProjectEvent.Pattern.AddEvent(ProjectEvent)
            End If
        End Sub

#End Region

#Region " Change Notifications "
        ''' <summary>
        ''' Registering replaces any earlier listener, since only one is stored.
        ''' </summary>
        Public Sub RegisterForNotification(Listener As SMME.Interfaces.IChangeListener) Implements SMME.Interfaces.IChangeNotifier.RegisterForNotification
            Me.ChangeListener = Listener
        End Sub
        ''' <summary>
        ''' The argument is ignored: whichever listener is current is cleared, even if another one
        ''' is passed.
        ''' </summary>
        Public Sub UnregisterForNotification(Listener As SMME.Interfaces.IChangeListener) Implements SMME.Interfaces.IChangeNotifier.UnregisterForNotification
            Me.ChangeListener = Nothing
        End Sub
#End Region

#Region " Sort "
        ''' <summary>
        ''' Orders events by ascending Tick, and equal ticks compare as 0. Both arguments must be
        ''' non-null, since Tick is read from each.
        ''' </summary>
        Public Class TickComparer
            Implements IComparer(Of EventObject)
            Public Function Compare(x As EventObject, y As EventObject) As Integer Implements System.Collections.Generic.IComparer(Of EventObject).Compare
                Return x.Tick.CompareTo(y.Tick)
            End Function
        End Class
#End Region

    End Class

    ''' <summary>
    ''' The EventSelectionList holds selected events and offers a selection-based property for IsSelected
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("{Count} Events")> _
    Public Class EventSelectionList
        Implements ICollection(Of EventObject)
        Implements IEnumerable(Of EventObject)
        Implements IList(Of EventObject)

#Region " Constructors "
        ''' <summary>
        ''' SetEventProperties defaults to False, so the list behaves as a plain list unless
        ''' selection syncing is requested.
        ''' </summary>
        Sub New(Optional ByVal SetEventProperties As Boolean = False)
            Me.SetEventProperties = SetEventProperties
            Me.InnerList = New List(Of EventObject)
        End Sub
        Sub New(ByVal capacity As Integer, Optional ByVal SetEventProperties As Boolean = False)
            Me.SetEventProperties = SetEventProperties
            Me.InnerList = New List(Of EventObject)(capacity)
        End Sub
        ''' <summary>
        ''' Items copied from the collection are not marked selected, even when SetEventProperties
        ''' is True.
        ''' </summary>
        Sub New(ByVal collection As IEnumerable(Of EventObject), Optional ByVal SetEventProperties As Boolean = False)
            Me.SetEventProperties = SetEventProperties
            Me.InnerList = New List(Of EventObject)(collection)
        End Sub
        Private Property InnerList() As List(Of EventObject)
        ''' <summary>
        ''' Changing this later does not update items already in the list; only later Add, Insert,
        ''' Remove, RemoveAt and Clear calls use it.
        ''' </summary>
        Public Property SetEventProperties As Boolean
#End Region

#Region " List Implementation "
        ' IList
        Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of EventObject).Count
            Get
                Return InnerList.Count
            End Get
        End Property
        ''' <summary>
        ''' Always False, and private, so it is reachable only through the ICollection interface.
        ''' </summary>
        Private ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of EventObject).IsReadOnly
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Replacing an item by index leaves the IsSelected flags of both the old and the new item
        ''' unchanged.
        ''' </summary>
        Public Property Item(ByVal index As Integer) As EventObject Implements System.Collections.Generic.IList(Of EventObject).Item
            Get
                Return Me.InnerList(index)
            End Get
            Set(ByVal value As EventObject)
                Me.InnerList(index) = value
            End Set
        End Property

        Private Sub ClearAllEventProperties()
            For Each e In Me.InnerList
                e.IsSelected = False
            Next
        End Sub

        ''' <summary>
        ''' Duplicates are allowed, so the same event can appear twice; removing one copy clears its
        ''' flag even though the other copy stays.
        ''' </summary>
        Public Sub Add(ByVal item As EventObject) Implements System.Collections.Generic.ICollection(Of EventObject).Add
            If SetEventProperties Then item.IsSelected = True
            Me.InnerList.Add(item)
        End Sub
        Public Sub Clear() Implements System.Collections.Generic.ICollection(Of EventObject).Clear
            ' Flags are cleared before the list is emptied, because afterwards there would be no
            ' items left to reach.
            If SetEventProperties Then Me.ClearAllEventProperties()
            Me.InnerList.Clear()
        End Sub
        Public Function Contains(ByVal item As EventObject) As Boolean Implements System.Collections.Generic.ICollection(Of EventObject).Contains
            Return Me.InnerList.Contains(item)
        End Function
        Public Sub CopyTo(ByVal array() As EventObject, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of EventObject).CopyTo
            Me.InnerList.CopyTo(array, arrayIndex)
        End Sub
        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of EventObject) Implements System.Collections.Generic.IEnumerable(Of EventObject).GetEnumerator
            Return Me.InnerList.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.InnerList.GetEnumerator()
        End Function
        Public Function IndexOf(ByVal item As EventObject) As Integer Implements System.Collections.Generic.IList(Of EventObject).IndexOf
            Return Me.InnerList.IndexOf(item)
        End Function
        Public Sub Insert(ByVal index As Integer, ByVal item As EventObject) Implements System.Collections.Generic.IList(Of EventObject).Insert
            If SetEventProperties Then item.IsSelected = True
            Me.InnerList.Insert(index, item)
        End Sub
        Public Function Remove(ByVal item As EventObject) As Boolean Implements System.Collections.Generic.ICollection(Of EventObject).Remove
            Dim RemoveResult As Boolean = Me.InnerList.Remove(item)
            If SetEventProperties Then
                ' The flag is cleared only when an item was actually removed, so removing an event
                ' that is not in the list leaves its flag alone.
                If RemoveResult Then item.IsSelected = False
            End If
            Return RemoveResult
        End Function
        Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of EventObject).RemoveAt
            ' The flag is cleared while the item can still be reached by index; an out-of-range
            ' index throws here, before anything is removed.
            If SetEventProperties Then Me.InnerList(index).IsSelected = False
            Me.InnerList.RemoveAt(index)
        End Sub
#End Region

    End Class

End Namespace
