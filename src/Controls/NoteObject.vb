' Lets an editor control work with project notes. NoteObject wraps a Project.Note and reads and
' writes its value, tick, length, volume and ring straight through to that note, calling one
' registered listener when SetWithDiff reports a change. Channel and the selection and drag flags
' are kept on the wrapper itself. NoteObject can snapshot and restore itself through
' BackupNoteObject. NoteSelectionList is an IList of NoteObjects that rescans its tick, pitch and
' length bounds after every change and, if asked, keeps each note's IsSelected flag in step with
' membership.
Imports SMME.Project
Imports SMME.Interfaces

Namespace Controls

    <DebuggerDisplay("{Name} (Tick={Tick},Length={Length})")> _
    Public Class NoteObject
        Implements IChangeNotifier

        Public Enum NoteStates
            Normal
            Dragging
            Sizing
        End Enum

        Public Sub New()

        End Sub

        Public Sub New(ProjectPattern As Pattern, NoteValue As Integer, Tick As Integer, Length As Integer)
            Me.New(ProjectPattern, NoteValue, Tick, Length, 0)
        End Sub

        ''' <summary>
        ''' If ProjectPattern is Nothing, no note is created and ProjectNote stays Nothing. Volume
        ''' 15 and Ring 7 go through the property setters, but no listener can be registered yet, so
        ''' NotifyChange does nothing here.
        ''' </summary>
        Public Sub New(ProjectPattern As Pattern, NoteValue As Integer, Tick As Integer, Length As Integer, Channel As Integer)
            Me.New()

            If Not ProjectPattern Is Nothing Then
                Me.ProjectNote = ProjectPattern.AddNote(CShort(NoteValue), Tick, Length) 'Create the new ProjectNote
                Me.Volume = 15
                Me.Ring = 7
            End If

            ' The Channel setter clamps the value, so passing 12 stores 7.
            Me.Channel = Channel
        End Sub

        Public Sub New(ProjectNote As Project.Note)
            Me.New(ProjectNote, 0)
        End Sub

        ''' <summary>
        ''' Wraps an existing note without adding it to any pattern. MyClass.New always runs this
        ''' class's own parameterless constructor.
        ''' </summary>
        Public Sub New(ProjectNote As Project.Note, Channel As Integer)
            MyClass.New()
            Me.ProjectNote = ProjectNote
            Me.Channel = Channel
        End Sub

        ''' <summary>
        ''' Orders notes by start tick only, so notes with equal ticks compare as 0. List.Sort is
        ''' unstable, so their relative order is not kept.
        ''' </summary>
        Public Class TickComparer
            Implements IComparer(Of NoteObject)

            Public Function Compare(x As NoteObject, y As NoteObject) As Integer Implements IComparer(Of NoteObject).Compare
                Return x.Tick.CompareTo(y.Tick)
            End Function

        End Class

        ''' <summary>
        ''' Captures only NoteValue, Tick, Length and Channel; Volume, Ring, State and selection are
        ''' not part of the snapshot.
        ''' </summary>
        Public Function MakeBackupCopy() As BackupNoteObject
            Dim Out As New BackupNoteObject()

            With Out
                .NoteValue = Me.NoteValue
                .Tick = Me.Tick
                .Length = Me.Length
                .Channel = Me.Channel
            End With

            Return Out
        End Function

        ''' <summary>
        ''' Restores through the property setters, so each value that differs notifies the listener,
        ''' Length is raised to at least 1 and Channel is clamped to 0..7. Resetting State to Normal
        ''' ends any drag or resize in progress.
        ''' </summary>
        Public Sub MergeBackupState(NoteState As BackupNoteObject)
            With NoteState
                Me.NoteValue = .NoteValue
                Me.Tick = .Tick
                Me.Length = .Length
                Me.Channel = .Channel
                Me.State = NoteStates.Normal
            End With
        End Sub

        Private Sub NotifyChange()
            If ChangeListener Is Nothing Then Exit Sub

            ChangeListener.NotifyChange(Me)
        End Sub


        ''' <summary>
        ''' Both this method and AddToProjectPattern act on the pattern the note itself points to
        ''' and do nothing when there is no ProjectNote. The wrapper keeps its reference, so a
        ''' removed note can be added back.
        ''' </summary>
        Public Sub RemoveFromProjectPattern()
            If ProjectNote Is Nothing Then Exit Sub

            ProjectNote.Pattern.DeleteNote(ProjectNote)
        End Sub

        Public Sub AddToProjectPattern()
            If ProjectNote Is Nothing Then Exit Sub

            ProjectNote.Pattern.AddNote(ProjectNote)
        End Sub


        Public Property ProjectNote() As Project.Note

        Public Overridable ReadOnly Property IsBackupNote
            Get
                Return False
            End Get
        End Property

        Public Property State() As NoteStates = NoteStates.Normal

        Public Property IsInSelectRect As Boolean

        Public Property IsSelected As Boolean = False

        ''' <summary>
        ''' Holds one listener at most; registering another replaces the previous one.
        ''' </summary>
        Private Property ChangeListener As IChangeListener


        ' The name of the note based on the NoteValue to add the proper suffixes
        Public ReadOnly Property Name() As String
            Get
                Return GetNoteName(Me.ProjectNote.NoteValue)
            End Get
        End Property

        Public Overridable Property NoteValue() As Integer
            Get
                Return Me.ProjectNote.NoteValue
            End Get
            Set(value As Integer)
                ' The listener is called only when SetWithDiff returns True, so assigning the
                ' current value raises no notification.
                If SetWithDiff(Me.ProjectNote.NoteValue, value) Then NotifyChange()
            End Set
        End Property

        Public Overridable Property Tick() As Integer
            Get
                Return Me.ProjectNote.Tick
            End Get
            Set(value As Integer)
                If SetWithDiff(Me.ProjectNote.Tick, value) Then NotifyChange()
            End Set
        End Property

        Public Overridable Property Length() As Integer
            Get
                Return Me.ProjectNote.Length
            End Get
            Set(value As Integer)
                ' Zero or negative lengths become 1: a requested length of -3 is stored as 1.
                If value < 1 Then value = 1
                If SetWithDiff(Me.ProjectNote.Length, value) Then NotifyChange()
            End Set
        End Property

        Public Overridable Property Volume() As Integer
            Get
                Return Me.ProjectNote.VolMultIndex
            End Get
            Set(value As Integer)
                ' Volume is stored as the note's VolMultIndex, and Ring as its RingLengthIndex.
                If SetWithDiff(Me.ProjectNote.VolMultIndex, value) Then NotifyChange()
            End Set
        End Property

        Public Overridable Property Ring() As Integer
            Get
                Return Me.ProjectNote.RingLengthIndex
            End Get
            Set(value As Integer)
                If SetWithDiff(Me.ProjectNote.RingLengthIndex, value) Then NotifyChange()
            End Set
        End Property

        ''' <summary>
        ''' Channel lives on this wrapper, not on ProjectNote, so it is lost unless copied.
        ''' MakeBackupCopy copies it. Its setter never notifies the listener.
        ''' </summary>
        Private _Channel As Integer
        Public Overridable Property Channel() As Integer
            Get
                Return _Channel
            End Get
            Set(value As Integer)
                _Channel = Math.Max(0, Math.Min(7, value))
            End Set
        End Property

        ''' <summary>
        ''' Compares references, so two wrappers around the same ProjectNote are unequal. Equals is
        ''' not overridden, so List.Contains and IndexOf also use reference identity.
        ''' </summary>
        Public Shared Operator =(obj1 As NoteObject, obj2 As NoteObject) As Boolean
            Return obj1 Is obj2
        End Operator
        Public Shared Operator <>(obj1 As NoteObject, obj2 As NoteObject) As Boolean
            Return Not (obj1 = obj2)
        End Operator

        Public Sub RegisterForNotification(Listener As IChangeListener) Implements IChangeNotifier.RegisterForNotification
            ChangeListener = Listener
        End Sub

        ''' <summary>
        ''' Clears the listener whichever listener is passed in.
        ''' </summary>
        Public Sub UnregisterForNotification(Listener As IChangeListener) Implements IChangeNotifier.UnregisterForNotification
            ChangeListener = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Each mutating member calls OnChange, which rescans the whole list. Changing a contained
    ''' note's Tick or Length afterwards does not update the bounds until the list itself is next
    ''' changed.
    ''' </summary>
    <DebuggerDisplay("{Count} Notes")> _
    Public Class NoteSelectionList
        Implements IList(Of NoteObject)

        Private Property InnerList() As List(Of NoteObject)

        ''' <summary>
        ''' When SetNoteProperties is True, Add, Insert, Remove, RemoveAt, Clear and the indexer set
        ''' or clear each note's IsSelected to match membership.
        ''' </summary>
        Public Sub New(Optional SetNoteProperties As Boolean = False)
            Me.SetNoteProperties = SetNoteProperties
            InnerList = New List(Of NoteObject)()
            CalculateBoundaries()
        End Sub

        Public Sub New(capacity As Integer, Optional SetNoteProperties As Boolean = False)
            Me.SetNoteProperties = SetNoteProperties
            InnerList = New List(Of NoteObject)(capacity)
            CalculateBoundaries()
        End Sub

        ''' <summary>
        ''' Notes copied in from the collection keep their current IsSelected, even when
        ''' SetNoteProperties is True.
        ''' </summary>
        Public Sub New(collection As IEnumerable(Of NoteObject), Optional SetNoteProperties As Boolean = False)
            Me.SetNoteProperties = SetNoteProperties
            InnerList = New List(Of NoteObject)(collection)
            CalculateBoundaries()
        End Sub

        Private Sub ClearAllNoteProperties()
            For Each NoteObj In InnerList
                NoteObj.IsSelected = False
            Next
        End Sub

        Private Sub OnChange()
            CalculateBoundaries()
        End Sub

        ''' <summary>
        ''' MaxTicks is the latest end tick, Tick + Length. For notes (Tick 10, Length 5, Value 40)
        ''' and (Tick 20, Length 2, Value 36) the result is MinTicks 10, MaxTicks 22, MinNoteValue
        ''' 36, MaxNoteValue 40 and MinLength 2.
        ''' </summary>
        Private Sub CalculateBoundaries()
            If InnerList.Count = 0 Then
                MinTicks = 0
                MaxTicks = 0
                MinNoteValue = 0
                MaxNoteValue = 0
                MinLength = 0
            Else
                MinTicks = Integer.MaxValue
                MaxTicks = Integer.MinValue
                MinNoteValue = Integer.MaxValue
                MaxNoteValue = Integer.MinValue
                MinLength = Integer.MaxValue

                For Each NoteObj In InnerList
                    ' Nothing entries, which the indexer setter and Insert accept, are skipped.
                    If NoteObj Is Nothing Then Continue For

                    If NoteObj.Tick < MinTicks Then MinTicks = NoteObj.Tick
                    If NoteObj.Tick + NoteObj.Length > MaxTicks Then MaxTicks = NoteObj.Tick + NoteObj.Length
                    If NoteObj.NoteValue < MinNoteValue Then MinNoteValue = NoteObj.NoteValue
                    If NoteObj.NoteValue > MaxNoteValue Then MaxNoteValue = NoteObj.NoteValue
                    If NoteObj.Length < MinLength Then MinLength = NoteObj.Length
                Next

                ' If every entry was Nothing, the sentinels are still in place, and all bounds
                ' fall back to 0 as for an empty list.
                If MinTicks = Integer.MaxValue OrElse MaxTicks = Integer.MinValue OrElse MinNoteValue = Integer.MaxValue OrElse MaxNoteValue = Integer.MinValue OrElse MinLength = Integer.MaxValue Then
                    MinTicks = 0
                    MaxTicks = 0
                    MinNoteValue = 0
                    MaxNoteValue = 0
                    MinLength = 0
                End If

            End If

        End Sub

        Public Property SetNoteProperties() As Boolean

        Public Property MinTicks() As Integer
        Public Property MaxTicks() As Integer
        Public Property MinNoteValue() As Integer
        Public Property MaxNoteValue() As Integer
        Public Property MinLength() As Integer


        Public Sub Add(item As NoteObject) Implements ICollection(Of NoteObject).Add

            If SetNoteProperties Then
                item.IsSelected = True
            End If

            InnerList.Add(item)
            OnChange()
        End Sub

        Public Sub Clear() Implements ICollection(Of NoteObject).Clear

            ' Notes are deselected before the list is emptied, because afterwards there is nothing
            ' left to iterate.
            If SetNoteProperties Then
                ClearAllNoteProperties()
            End If

            InnerList.Clear()
            OnChange()
        End Sub

        Public Function Contains(item As NoteObject) As Boolean Implements ICollection(Of NoteObject).Contains
            Return InnerList.Contains(item)
        End Function

        Public Sub CopyTo(array As NoteObject(), arrayIndex As Integer) Implements ICollection(Of NoteObject).CopyTo
            InnerList.CopyTo(array, arrayIndex)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of NoteObject) Implements IEnumerable(Of NoteObject).GetEnumerator
            Return InnerList.GetEnumerator()
        End Function

        Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return InnerList.GetEnumerator()
        End Function

        Public Function IndexOf(item As NoteObject) As Integer Implements IList(Of NoteObject).IndexOf
            Return InnerList.IndexOf(item)
        End Function

        Public Sub Insert(index As Integer, item As NoteObject) Implements IList(Of NoteObject).Insert
            If SetNoteProperties Then
                item.IsSelected = True
            End If

            InnerList.Insert(index, item)
            OnChange()
        End Sub

        Public Function Remove(item As NoteObject) As Boolean Implements ICollection(Of NoteObject).Remove
            Dim Out As Boolean
            Out = InnerList.Remove(item)
            ' IsSelected is cleared only if the item was actually in the list. The bounds are
            ' recomputed either way.
            If SetNoteProperties Then
                If Out = True Then
                    item.IsSelected = False
                End If
            End If
            OnChange()
            Return Out
        End Function

        Public Sub RemoveAt(index As Integer) Implements IList(Of NoteObject).RemoveAt
            ' The flag is cleared before RemoveAt because the note can only be reached by index
            ' while it is still in the list.
            If SetNoteProperties Then
                InnerList(index).IsSelected = False
            End If
            InnerList.RemoveAt(index)
            OnChange()
        End Sub

        Default Public Property Item(index As Integer) As NoteObject Implements IList(Of NoteObject).Item
            Get
                Return InnerList(index)
            End Get
            Set(value As NoteObject)
                ' Deselects the outgoing note and selects the incoming one, allowing Nothing on
                ' either side.
                If SetNoteProperties Then
                    If InnerList(index) IsNot Nothing Then InnerList(index).IsSelected = False
                    If value IsNot Nothing Then value.IsSelected = True
                End If
                InnerList(index) = value
                OnChange()
            End Set
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection(Of NoteObject).Count
            Get
                Return InnerList.Count
            End Get
        End Property

        ''' <summary>
        ''' Private, but it still satisfies the interface, so it can only be reached through
        ''' ICollection.
        ''' </summary>
        Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of NoteObject).IsReadOnly
            Get
                Return False
            End Get
        End Property

    End Class
End Namespace
