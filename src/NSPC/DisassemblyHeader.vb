' Derives from DisassemblyComponent and declares no members of its own.
Namespace NSPC
Public Class DisassemblyHeader
    Inherits DisassemblyComponent

End Class
End Namespace
