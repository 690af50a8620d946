' Carries the details of an ObservableList change: the action, the added and removed items with
' their starting indexes, and for Change events the position of the item that reported itself. One
' constructor translates the framework NotifyCollectionChangedAction into
' ObservableListChangedActions case by case.
Imports System.Collections.Specialized

Namespace Common
Public Class ObservableListChangedEventArgs
    Inherits EventArgs

    Public Property Action As ObservableListChangedActions
    Public Property NewItems As System.Collections.IList
    Public Property NewStartingIndex As Integer
    Public Property OldItems As System.Collections.IList
    Public Property OldStartingIndex As Integer
    ''' <summary>
    ''' Set by NotifyChange and to -1 by AddRange; events forwarded from the inner collection leave
    ''' it at 0.
    ''' </summary>
    Public Property ChangedIndex As Integer

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(Action As ObservableListChangedActions)
        Me.New()
        Me.Action = Action
    End Sub
    Public Sub New(Action As NotifyCollectionChangedAction)
        Me.New()
        Select Case Action
            Case NotifyCollectionChangedAction.Add
                Me.Action = ObservableListChangedActions.Add
            Case NotifyCollectionChangedAction.Move
                Me.Action = ObservableListChangedActions.Move
            Case NotifyCollectionChangedAction.Remove
                Me.Action = ObservableListChangedActions.Remove
            Case NotifyCollectionChangedAction.Replace
                Me.Action = ObservableListChangedActions.Replace
            Case NotifyCollectionChangedAction.Reset
                Me.Action = ObservableListChangedActions.Reset
            ' Any other value is assigned through its underlying number.
            Case Else
                Me.Action = Action
        End Select
    End Sub

End Class
End Namespace
