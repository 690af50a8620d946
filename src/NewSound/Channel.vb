' Declares the Channel class in the NewSound namespace; it has no members.
Namespace NewSound
Public Class Channel
End Class
End Namespace
