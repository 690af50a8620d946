' Declares the Instrument class in the NewSound namespace; it has no members.
Namespace NewSound
Public Class Instrument

End Class
End Namespace
