' Keeps the undo and redo history of the current project and tracks whether the project differs
' from its last saved state. DoAction, Undo and Redo move ActionRecords between two stacks, then
' CheckDirty copies IsDirty onto the project. IsDirty compares the undo depth with CleanOffset.
' Only one instance may exist, and it is published as MainAS.
Namespace Project
    Public Class ActionSystem
        Private _Project As Project
        Public Property Project As Project
            Get
                Return _Project
            End Get
            Set(value As Project)
                If Globals.SetWithDiff(_Project, value) Then
                    Clear()
                End If
            End Set
        End Property

        Public Property UndoStack As Stack(Of ActionRecord)
        Public Property RedoStack As Stack(Of ActionRecord)

        ''' <summary>
        ''' Undo stack depth that matches the saved project, or -1 once a new action makes that
        ''' point unreachable, which keeps IsDirty true until the next save or load.
        ''' </summary>
        Public Property CleanOffset As Long

        Public Shared Property MainAS As ActionSystem = Nothing

        Public Sub New()
            ' A second construction throws instead of replacing the shared instance.
            If ActionSystem.MainAS IsNot Nothing Then Throw New Exception("An instance of ActionSystem already exists")
            ActionSystem.MainAS = Me

            UndoStack = New Stack(Of ActionRecord)()
            RedoStack = New Stack(Of ActionRecord)()
            CleanOffset = 0
        End Sub

        Public Sub DoAction(Action As Action)
            If Project Is Nothing Then Return

            ' If the saved state sits in the redo history, the new action makes it unreachable.
            If UndoStack.Count < CleanOffset Then CleanOffset = -1
            Dim actRec As New ActionRecord() With {.Action = Action}
            UndoStack.Push(actRec)
            ' A new action makes the undone records unreachable, so they are dropped.
            ClearRedo()
            CheckDirty()
        End Sub

        Public Sub Undo()
            If Project Is Nothing Then Return
            If UndoStack.Count = 0 Then Return

            Dim actRec = UndoStack.Pop()
            actRec.Undo()
            RedoStack.Push(actRec)
            CheckDirty()
        End Sub

        Public Sub Redo()
            If Project Is Nothing Then Return
            If RedoStack.Count = 0 Then Return

            Dim actRec = RedoStack.Pop()
            actRec.Redo()
            UndoStack.Push(actRec)
            CheckDirty()
        End Sub

        Public Sub Clear()
            UndoStack.Clear()
            RedoStack.Clear()
        End Sub

        Public Sub ClearRedo()
            RedoStack.Clear()
        End Sub

        Public Sub CheckDirty()
            With Project
                Globals.SetWithDiff(.IsDirty, IsDirty)
            End With
        End Sub

        ''' <summary>
        ''' Example: saved at depth 3, one Undo leaves 2, so the project is dirty; Redo returns the
        ''' depth to 3, so it is clean again.
        ''' </summary>
        Public Function IsDirty() As Boolean
            Return CleanOffset <> UndoStack.Count
        End Function

        Public Sub NotifySaveProject()
            CleanOffset = UndoStack.Count
        End Sub

        Public Sub NotifyLoadProject()
            Clear()
            CleanOffset = 0
        End Sub

    End Class
End Namespace
