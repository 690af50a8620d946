' A serializable exception with the usual three constructors (none, message only, message with
' inner exception) and no members of its own.
Namespace Exceptions
<Serializable> _
Public Class DataTooLongException : Inherits Exception
    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
End Namespace
