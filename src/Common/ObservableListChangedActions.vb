Imports System.Collections.Specialized

Namespace Common
    ''' <summary>
    ''' The first five take the values of NotifyCollectionChangedAction.
    ''' </summary>
    Public Enum ObservableListChangedActions
        Add = NotifyCollectionChangedAction.Add
        Remove = NotifyCollectionChangedAction.Remove
        Replace = NotifyCollectionChangedAction.Replace
        Move = NotifyCollectionChangedAction.Move
        Reset = NotifyCollectionChangedAction.Reset
        Change
    End Enum
End Namespace
