' A serializable exception with the empty, message and message-plus-inner-exception constructors,
' and nothing added beyond them.
Namespace Exceptions
<Serializable> _
Public Class WorkFailedException : Inherits Exception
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
