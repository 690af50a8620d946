' Declares the SoundManager class in the NewSound namespace; it has no members.
Namespace NewSound
Public Class SoundManager
End Class
End Namespace
