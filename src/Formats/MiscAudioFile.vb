' Declares the MiscAudioFile class in the Formats namespace; the class has no members.
Namespace Formats
Public Class MiscAudioFile
End Class
End Namespace
