' Pairs an action with its before and after states; ActionSystem calls Undo and Redo when moving
' it between stacks.
Namespace Project
    Public Class ActionRecord
        Public Property Action As Action
        Public Property PreState As ActionState
        Public Property PostState As ActionState

        Public Sub Undo()
        End Sub

        Public Sub Redo()
        End Sub
    End Class
End Namespace
