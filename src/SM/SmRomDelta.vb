' Holds a list of RomDataBlock entries, which the constructor starts empty.
Imports SMME.Snes
Imports SMME.Globals
Namespace SM
Public Class SmRomDelta

    Public Property DataBlocks As List(Of RomDataBlock)
    Public Sub New()
        DataBlocks = New List(Of RomDataBlock)
    End Sub

End Class
End Namespace
