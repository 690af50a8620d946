' Tags an action with its kind; Nop is the only kind defined.
Namespace Project
    Public Class Action
        Public Property Type As ActionTypes


        '----------------- Enums -----------------
        Public Enum ActionTypes
            Nop
        End Enum
    End Class
End Namespace
