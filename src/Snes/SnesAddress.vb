' Stores only a ROM file offset; Address converts to and from LoROM on each access, so address
' &H818000 becomes offset &H8000 and reads back as &H818000.
Namespace Snes
Public Class SnesAddress

    Public Property Offset As UInteger
    Public Property Address As UInteger
        Get
            Return SnesRom.OffsetToLoROM(Offset)
        End Get
        Set(value As UInteger)
            ' An invalid LoROM address stores offset 0.
            Offset = SnesRom.LoROMToOffset(value)
        End Set
    End Property

    Public Shared Function FromOffset(Offset As UInteger) As SnesAddress

        Dim sa = New SnesAddress
        sa.Offset = Offset
        Return sa

    End Function

    Public Shared Function FromAddress(Address As UInteger) As SnesAddress

        Dim sa = New SnesAddress
        sa.Address = Address
        Return sa

    End Function

End Class
End Namespace
