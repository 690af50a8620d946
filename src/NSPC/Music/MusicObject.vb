' Base class for music objects. It carries each object's links to its owning tree and its location
' both in ROM and in SPC memory.
Namespace NSPC.Music
Public MustInherit Class MusicObject
    Implements Interfaces.IDualIdentifiable

    Public Property Root As MusicObject
    Public Property Parent As MusicObject
    Public Property RomAddress As UInt32
    Public Property RomOffset As UInt32
    Public Property RomLength As UInt32
    Public Property SpcAddress As UInt16
    Public Property SpcLength As UInt16

    Public MustOverride Function ToBytes(ByVal ParamArray Params As Object()) As Byte()

    ''' <summary>
    ''' Derives the ROM file offset from the SPC address through the map, then converts that offset
    ''' to a LoROM address. Length sets both the SPC and ROM lengths.
    ''' </summary>
    Public Overridable Sub SetAddresses(ByVal SpcAddress As UInt16, ByVal Length As UInt32, ByVal Map As AddressMap)
        Me.SpcAddress = SpcAddress
        Me.SpcLength = Length
        Me.RomLength = Length
        Me.RomOffset = Map.CalcRomOffset(SpcAddress)
        Me.RomAddress = Snes.SnesRom.OffsetToLoROM(Me.RomOffset)
    End Sub

    Private Property _DualIdentifier As Integer = 0
    Public Property DualIdentifier As Integer Implements Interfaces.IDualIdentifiable.DualIdentifier
        Get
            Return _DualIdentifier
        End Get
        Set(value As Integer)
            _DualIdentifier = value
        End Set
    End Property

    ''' <summary>
    ''' Serializes the object again on every read, calling ToBytes with no parameters.
    ''' </summary>
    Public ReadOnly Property NewByteLength As UInt16
        Get
            Return Me.ToBytes.Length
        End Get
    End Property

    Public Property WrittenFromCommon As Boolean
End Class
End Namespace
