' TooManyObjectsException is the base for the instrument and sound-file limit exceptions, so one
' Catch covers both; all three have only a parameterless constructor.
Namespace Exceptions
<Serializable> _
Public Class TooManyObjectsException : Inherits Exception
    Public Sub New()
    End Sub

End Class
<Serializable> _
Public Class TooManyInstrumentsException : Inherits TooManyObjectsException
    Public Sub New()
    End Sub

End Class
<Serializable> _
Public Class TooManySoundFilesException : Inherits TooManyObjectsException
    Public Sub New()
    End Sub

End Class
End Namespace
