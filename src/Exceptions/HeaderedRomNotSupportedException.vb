' Derives from NotSupportedException, so any handler for NotSupportedException also catches it; it
' offers a parameterless constructor only.
Namespace Exceptions
<Serializable> _
Public Class HeaderedRomNotSupportedException : Inherits NotSupportedException

    Public Sub New()
    End Sub


End Class
End Namespace
