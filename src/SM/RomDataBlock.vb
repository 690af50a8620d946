' Pairs a LoROM address with the bytes stored there.
Namespace SM
Public Class RomDataBlock

    Public Property LoROMAddress As UInteger
    Public Property Data As Byte()

End Class
End Namespace
