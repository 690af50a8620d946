' A family of exceptions under BaseRomException, so a single Catch of BaseRomException handles the
' incompatible, not-found and mismatch cases. Each has only a parameterless constructor, so none
' carries a custom message.
Namespace Exceptions
<Serializable> _
Public Class BaseRomException : Inherits Exception

    Public Sub New()
    End Sub

End Class
<Serializable> _
Public Class IncompatibleBaseRomException : Inherits BaseRomException

    Public Sub New()
    End Sub

End Class
<Serializable> _
Public Class BaseRomNotFoundException : Inherits BaseRomException

    Public Sub New()
    End Sub

End Class
<Serializable> _
Public Class BaseRomMismatchException : Inherits BaseRomException

    Public Sub New()
    End Sub

End Class
End Namespace
