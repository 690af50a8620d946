' Serves as the common base type that DisassemblyHeader and LineDisassembly derive from; it
' declares no members.
Namespace NSPC
Public Class DisassemblyComponent

End Class
End Namespace
