Namespace Project
''' <summary>Stores all items in a pattern that occur at the same tick.</summary>
Public Class TimeStepItems
    ''' <summary>
    ''' The tick at which the items in this time step occur.
    ''' </summary>
    Public Property Tick As Integer
    ''' <summary>
    ''' All intermediate items at this time point.
    ''' </summary>
    Public Property ImEvents As New List(Of IntermediateItem)
    ''' <summary>
    ''' If a note length occurs at this time step, this is it.
    ''' If there is no note length, the value is <c>Nothing</c> (<c>Null</c>).
    ''' </summary>
    Public Property ImNoteLength As IntermediateItem
    ''' <summary>
    ''' If a note occurs at this time step, this is it.
    ''' If there is no note, the value is <c>Nothing</c> (<c>Null</c>).
    ''' </summary>
    Public Property ImNote As IntermediateItem
    ''' <summary>
    ''' The amount of transposition that occurs at this time step.
    ''' </summary>
    Public Property Transpose As SByte = 0
    ''' <summary>
    ''' All final (complex) events at this time step.
    ''' </summary>
    Public Property Events As New List(Of [Event])
    ''' <summary>
    ''' Gets all items that exist at this time point.
    ''' </summary>
    Public ReadOnly Property AllItems As PatternItem()
        Get
            Dim tList As New List(Of PatternItem)
            tList.AddRange(Events)
            tList.AddRange(ImEvents)
            If ImNote IsNot Nothing Then tList.Add(ImNote)
            If ImNoteLength IsNot Nothing Then tList.Add(ImNoteLength)
            ' The comparer sets the final order, so the order in which the lists are added here
            ' does not matter.
            tList.Sort(New PatternItem.NspcOrderComparer)
            Return tList.ToArray
        End Get
    End Property
    ''' <summary>
    ''' The previous time step object. <c>Null</c> (<c>Nothing</c>) if this is the first.
    ''' </summary>
    Public Property PrevTSI As TimeStepItems
    ''' <summary>
    ''' The next time step object. <c>Null</c> (<c>Nothing</c>) if this is the last.
    ''' </summary>
    Public Property NextTSI As TimeStepItems
    ''' <summary>
    ''' Flags whether at least one intermediate item in this time step starts actual data here.
    ''' </summary>
    Public Property IsStartOfPattern As Boolean
    ''' <summary>
    ''' Flags whether at least one intermediate item in this time step ends actual data here.
    ''' </summary>
    Public Property IsEndOfPattern As Boolean
    ''' <summary>
    ''' Gets the length between this time step and the next.
    ''' </summary>
    ''' <remarks>If <see cref="NextTSI">NextTSI</see> is <c>Null</c> (no next time step exists), the value is -1.</remarks>
    Public ReadOnly Property Length As Integer
        Get
            ' -1 marks the last time step, and callers must test for it before using the value as
            ' a duration. Example: steps at ticks 48 and 72 give 24.
            If NextTSI Is Nothing Then Return -1
            Return NextTSI.Tick - Tick
        End Get
    End Property
    ''' <summary>
    ''' Gets the tick at which the previous time step occurs.
    ''' </summary>
    ''' <remarks>If <see cref="PrevTSI">PrevTSI</see> is <c>Null</c> (i.e. the current time step is the first time step occurring in the list), the value is -1.</remarks>
    Public ReadOnly Property PrevTick As Integer
        Get
            If PrevTSI Is Nothing Then Return -1
            Return PrevTSI.Tick
        End Get
    End Property
    ''' <summary>
    ''' Gets the tick at which the next time step occurs.
    ''' </summary>
    ''' <remarks>If <see cref="NextTSI">NextTSI</see> is <c>Null</c> (i.e. the current time step is the last time step occurring in the list), the value is -1.</remarks>
    Public ReadOnly Property NextTick As Integer
        Get
            If NextTSI Is Nothing Then Return -1
            Return NextTSI.Tick
        End Get
    End Property
    ''' <summary>
    ''' Gets the length between the previous time step and this one.
    ''' </summary>
    ''' <remarks>If <see cref="PrevTSI">PrevTSI</see> is <c>Null</c>, the value is -1.</remarks>
    Public ReadOnly Property PrevLength As Integer
        Get
            If PrevTSI Is Nothing Then Return -1
            ' This is the previous step's Length, the gap from PrevTSI up to this step. Example:
            ' ticks 24 and 48 give 24, the same as Tick minus PrevTick.
            Return PrevTSI.Length
        End Get
    End Property
    ''' <summary>
    ''' Gets the length between the next time step and this one.
    ''' </summary>
    ''' <remarks>If <see cref="NextTSI">NextTSI</see> is <c>Null</c>, the value is -1.</remarks>
    Public ReadOnly Property NextLength As Integer
        Get
            If NextTSI Is Nothing Then Return -1
            ' This is the next step's own Length, the gap from NextTSI to the step after it. It is
            ' also -1 when NextTSI is the last step.
            Return NextTSI.Length
        End Get
    End Property
    ''' <summary>
    ''' Returns True if a note occurs on this time step.
    ''' </summary>
    Public ReadOnly Property HasNote As Boolean
        Get
            Return ImNote IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' Returns True if a note length occurs on this time step.
    ''' </summary>
    Public ReadOnly Property HasNoteLength As Boolean
        Get
            Return ImNoteLength IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' Returns True if a direct event of the defined type occurs on this time step.
    ''' </summary>
    ''' <param name="Type">The type of event to check for.</param>
    Default Public ReadOnly Property HasEventType(Type As EventTypes) As Boolean
        Get
            ' Only the final Events list is searched; items in ImEvents, ImNote and ImNoteLength
            ' are not considered.
            For Each e As [Event] In Events
                If e.EventType = Type Then Return True
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Gets the first event of the defined type that occurs on this time step.
    ''' </summary>
    ''' <param name="Type">The type of event to get.</param>
    Public ReadOnly Property GetEventType(Type As EventTypes) As [Event]
        Get
            For Each e As [Event] In Events
                ' Returns the first match in list order; any further events of the same type on
                ' this tick are not returned.
                If e.EventType = Type Then Return e
            Next
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the minimum volume ring required for this Time Step point to play correctly.
    ''' This will be 0 to 7.
    ''' </summary>
    Public Property InherentVolRing As Byte
End Class
End Namespace
