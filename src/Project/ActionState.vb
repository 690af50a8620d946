' Describes a project state that ActionRecord stores from before and after an action.
Namespace Project
    Public Class ActionState
        Public Sub Apply()
        End Sub
    End Class
End Namespace
