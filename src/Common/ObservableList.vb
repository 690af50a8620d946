' Wraps an ObservableCollection(Of T) as an IList(Of T) and republishes its changes as one
' CollectionChanged event carrying ObservableListChangedEventArgs. When T implements
' IChangeNotifier, the inner change handler registers this list with items as they arrive and
' unregisters it as they leave. An item that reports itself through NotifyChange then raises a
' Change event with its index. AddRange, the inner handler and NotifyChange share the
' SuspendEvents flag, which lets AddRange add items one at a time and then send one Add event for
' the whole batch.
Imports System.Collections.ObjectModel
Imports SMME.Interfaces

Namespace Common
Public Class ObservableList(Of T)
    Implements IList(Of T), IChangeListener

    Public Event CollectionChanged(sender As Object, e As ObservableListChangedEventArgs)

    Dim WithEvents InnerCollection As ObservableCollection(Of T)
    ''' <summary>
    ''' Set once in the constructor from T; it guards the casts to IChangeNotifier in
    ''' RegisterWithItems and UnregisterWithItems.
    ''' </summary>
    Private Property IsNotifyingType As Boolean
    Private Property SuspendEvents As Boolean

    Public Sub New()
        Me.SuspendEvents = False
        If GetType(IChangeNotifier).IsAssignableFrom(GetType(T)) Then
            Me.IsNotifyingType = True
        Else
            Me.IsNotifyingType = False
        End If
        Me.InnerCollection = New ObservableCollection(Of T)
    End Sub

    Private Sub RegisterWithItems(ByVal Items As System.Collections.IList)
        ' Null items are skipped because there is nothing to register with.
        For Each thisItem As T In Items
            If thisItem IsNot Nothing Then
                CType(thisItem, IChangeNotifier).RegisterForNotification(Me)
            End If
        Next
    End Sub
    Private Sub UnregisterWithItems(ByVal Items As System.Collections.IList)
        For Each thisItem As T In Items
            If thisItem IsNot Nothing Then
                CType(thisItem, IChangeNotifier).UnregisterForNotification(Me)
            End If
        Next
    End Sub
    Public Sub AddRange(ByVal Items As IEnumerable(Of T))
        ' Keeps the caller's suspend state so that it is restored afterwards rather than forced
        ' back to False.
        Dim suspend As Boolean = Me.SuspendEvents
        Me.SuspendEvents = True
        ' This is the count before adding: with 3 items present and 2 added, NewStartingIndex is
        ' 3.
        Dim startIndex As Integer = Me.Count
        For Each Item As T In Items
            ' Each Add still passes through the inner handler, which registers the item even while
            ' events are suspended.
            Me.Add(Item)
        Next
        Me.SuspendEvents = suspend
        Dim ea As New ObservableListChangedEventArgs(ObservableListChangedActions.Add)
        ea.ChangedIndex = -1
        ea.NewItems = Items
        ea.NewStartingIndex = startIndex
        ea.OldItems = Nothing
        ea.OldStartingIndex = -1
        ' If events were already suspended when AddRange began, no batch event is raised either.
        If Not Me.SuspendEvents Then
            RaiseEvent CollectionChanged(Me, ea)
        End If
    End Sub

    ''' <summary>
    ''' Runs for every change to the inner collection, including each single add made inside
    ''' AddRange.
    ''' </summary>
    Private Sub InnerCollection_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles InnerCollection.CollectionChanged
        If Me.IsNotifyingType = True Then
            Select Case e.Action
                Case Specialized.NotifyCollectionChangedAction.Add
                    If e.NewItems IsNot Nothing Then
                        RegisterWithItems(e.NewItems)
                    End If
                Case Specialized.NotifyCollectionChangedAction.Remove
                    If e.OldItems IsNot Nothing Then
                        UnregisterWithItems(e.OldItems)
                    End If
                Case Specialized.NotifyCollectionChangedAction.Replace
                    If e.OldItems IsNot Nothing Then
                        UnregisterWithItems(e.OldItems)
                    End If
                    If e.NewItems IsNot Nothing Then
                        RegisterWithItems(e.NewItems)
                    End If
            End Select
        End If
        ' Move and Reset change no registrations and are only forwarded; ChangedIndex is left at
        ' its default here.
        Dim ea As New ObservableListChangedEventArgs(e.Action)
        ea.NewItems = e.NewItems
        ea.NewStartingIndex = e.NewStartingIndex
        ea.OldItems = e.OldItems
        ea.OldStartingIndex = e.OldStartingIndex
        If Not Me.SuspendEvents Then
            RaiseEvent CollectionChanged(Me, ea)
        End If
    End Sub

#Region "IList"

    Default Public Property Item(ByVal index As Integer) As T Implements System.Collections.Generic.IList(Of T).Item
        Get
            Return Me.InnerCollection.Item(index)
        End Get
        Set(ByVal value As T)
            ' Assigning by index makes the inner collection report Replace, so the old item is
            ' unregistered and the new one registered.
            Me.InnerCollection.Item(index) = value
        End Set
    End Property

#End Region

#Region "ICollection"

    Public ReadOnly Property Count As Integer Implements System.Collections.Generic.ICollection(Of T).Count
        Get
            Return Me.InnerCollection.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Sub Add(item As T) Implements System.Collections.Generic.ICollection(Of T).Add
        Me.InnerCollection.Add(item)
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of T).Clear
        ' Unregisters first because ObservableCollection reports Clear as Reset, and the handler
        ' does nothing about registrations for Reset.
        If Me.IsNotifyingType Then
            Me.UnregisterWithItems(Me.InnerCollection)
        End If
        Me.InnerCollection.Clear()
    End Sub

    Public Function Contains(item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Contains
        Return Me.InnerCollection.Contains(item)
    End Function

    Public Sub CopyTo(array() As T, arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo
        Me.InnerCollection.CopyTo(array, arrayIndex)
    End Sub

#End Region

#Region "IEnumerable"

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
        Return Me.InnerCollection.GetEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.InnerCollection.GetEnumerator
    End Function

#End Region

    Public Function IndexOf(item As T) As Integer Implements System.Collections.Generic.IList(Of T).IndexOf
        Return Me.InnerCollection.IndexOf(item)
    End Function

    Public Sub Insert(index As Integer, item As T) Implements System.Collections.Generic.IList(Of T).Insert
        Me.InnerCollection.Insert(index, item)
    End Sub

    Public Function Remove(item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Remove
        Return Me.InnerCollection.Remove(item)
    End Function

    Public Sub RemoveAt(index As Integer) Implements System.Collections.Generic.IList(Of T).RemoveAt
        Me.InnerCollection.RemoveAt(index)
    End Sub

    Public Sub NotifyChange(sender As IChangeNotifier) Implements IChangeListener.NotifyChange
        Dim ea As New ObservableListChangedEventArgs(ObservableListChangedActions.Change)
        ' Reports the first position of the sender, so an item stored twice always reports its
        ' earlier index; an item no longer in the list gives -1.
        If Me.InnerCollection.Contains(sender) Then
            ea.ChangedIndex = Me.InnerCollection.IndexOf(sender)
        Else
            ea.ChangedIndex = -1
        End If
        ' Even while suspended, the change notification is still received but not passed on.
        If Not Me.SuspendEvents Then
            RaiseEvent CollectionChanged(Me, ea)
        End If
    End Sub

End Class
End Namespace
