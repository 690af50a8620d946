' Declares the InstFile class in the Formats namespace; the class has no members.
Namespace Formats
Public Class InstFile

End Class
End Namespace
