' Declares a class whose only member is an empty parameterless constructor.
Namespace NSPC
Public Class DebugCollectionData
    Public Sub New()
    End Sub
End Class
End Namespace
