' TextParsingException and its subclass SyntaxException are both marked Obsolete, so any use of
' them draws a warning. SyntaxException adds an Offset property, which its Offset-taking
' constructors set and its other constructors leave at 0. Catching TextParsingException also
' catches SyntaxException.
Namespace Exceptions
<Serializable, Obsolete("Unused")> _
Public Class TextParsingException : Inherits Exception
    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
<Serializable, Obsolete("Unused")> _
Public Class SyntaxException : Inherits TextParsingException
    Public Property Offset As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    ''' <summary>
    ''' Each Offset overload calls the matching base constructor first and then stores Offset.
    ''' </summary>
    Public Sub New(ByVal Offset As Integer)
        MyBase.New()
        Me.Offset = Offset
    End Sub

    Public Sub New(ByVal message As String, ByVal Offset As Integer)
        MyBase.New(message)
        Me.Offset = Offset
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception, ByVal Offset As Integer)
        MyBase.New(message, innerException)
        Me.Offset = Offset
    End Sub
End Class
End Namespace
