' Event argument types, each carrying one value set by its constructor: a loop counter,
' PlaybackManager debug values, a status text, or a buffer index. AsyncWorker's Status and
' SubStatus build UpdateArgs for their Update and SubUpdate events.
Imports SMME.Sound

Public Class LoopCounterArgs : Inherits EventArgs
    Public Property Counter As Integer
    Public Sub New(ByVal Counter As Integer)
        Me.Counter = Counter
    End Sub
End Class

Public Class DebugInfoArgs : Inherits EventArgs
    Public Property Info As PlaybackManager.DebugValues
    Public Sub New(ByVal Info As PlaybackManager.DebugValues)
        Me.Info = Info
    End Sub
End Class

Public Class UpdateArgs : Inherits EventArgs
    Public Property Text As String
    Public Sub New(ByVal Text As String)
        Me.Text = Text
    End Sub
End Class

Public Class BufferHitArgs : Inherits EventArgs
    Public Property Index As Integer
    Public Sub New(ByVal Index As Integer)
        Me.Index = Index
    End Sub
End Class
