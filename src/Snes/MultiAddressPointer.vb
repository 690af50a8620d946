Namespace Snes

''' <summary>
''' A position in the map's shared data offset space that resolves to a rom offset, a LoROM address
''' and a sound-chip address.
''' </summary>
Public Class MultiAddressPointer


    ''' <summary>
    ''' each pointer object must refer to a principal map object to function
    ''' </summary>
    ''' <returns></returns>
    Public Property Map As MultiAddressMap

    Public Property DataOffset As Integer

    ''' <summary>
    ''' for those that don't like the normal name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Property ptr As Integer
        Get
            Return DataOffset
        End Get
        Set(value As Integer)
            DataOffset = value
        End Set
    End Property

    ''' <summary>
    ''' Example: base &amp;H20000, data offset &amp;H100 and pointer &amp;H180 give &amp;H20080.
    ''' </summary>
    Public ReadOnly Property RomOffset As Nullable(Of UInteger)
        Get
            If Map.RomDataOffset.HasValue Then
                ' it's basically just a constant value added between the rom base offset and
                ' the spc offset ex: rom addr = spc address + X: change X to define new base. 
                ' Internally it is represented as an offset diff value to calculate proper 
                ' pointer locations given a value which is an offset within a VIRTUAL 
                ' REFERENCE INSTANCE OF THE ROM (not the actual rom!!); Each real rom 
                ' ultimately defines it's own base reference rather than relying on a 
                ' constant value from within the source; Therefore this is effectively an
                ' 'offset of the offset' unit which is how the pointers are overidden via
                ' spc data; this is used as a reference since there's ultimately many different
                ' variations of the same data depending on version; the programmed variation
                ' is only artificially linked to the rom unless a base reference point is
                ' provided
                Dim result = Map.RomBaseOffset + (DataOffset - Map.RomDataOffset)
                ' Outside base through last inclusive gives Nothing; a map without RomLength also
                ' gives Nothing because a comparison with Nothing is not True.
                If result >= Map.RomBaseOffset AndAlso result <= Map.RomLastOffset Then
                    Return CUInt(result)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property RomAddress As Nullable(Of UInteger)
        Get
            If Map.RomDataOffset.HasValue Then
                Dim offset = RomOffset
                If offset.HasValue Then
                    Return SnesRom.OffsetToLoROM(offset)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property SpcAddress As Nullable(Of UInt16)
        Get
            If Map.SpcDataOffset.HasValue Then
                Dim result = Map.SpcBaseAddress + (DataOffset - Map.SpcDataOffset)
                ' Same bounds rule as RomOffset, so a position past the block end gives Nothing
                ' instead of wrapping at 16 bits.
                If result >= Map.SpcBaseAddress AndAlso result <= Map.SpcLastAddress Then
                    Return CUShort(result)
                End If
            End If
        End Get
    End Property

    Public Sub New(Map As MultiAddressMap)
        Me.Map = Map
        DataOffset = 0
    End Sub

    Public Sub SetToStartOfSpcData()
        ' Throws if the map has no SpcDataOffset, because a Nothing value can't be assigned to an
        ' Integer.
        DataOffset = Map.SpcDataOffset
    End Sub

    Public Sub SetToStartOfRomData()
        ' Same rule: the map must have a RomDataOffset or this throws.
        DataOffset = Map.RomDataOffset
    End Sub

    Public Sub MovePointer(value As Integer)
        DataOffset += value
    End Sub

    ''' <summary>
    ''' The copy shares the same map but moves independently of this pointer.
    ''' </summary>
    Public Function MakeCopy() As MultiAddressPointer
        Dim ptr = New MultiAddressPointer(Map)
        ptr.DataOffset = DataOffset
        Return ptr
    End Function

    Public Function GetMultiAddress() As MultiAddress
        Dim result = New MultiAddress
        ' Each getter recomputes from the map, so values that don't resolve are left as Nothing.
        If RomAddress.HasValue Then
            result.RomAddress = RomAddress
        End If
        If RomOffset.HasValue Then
            result.RomOffset = RomOffset
        End If
        If SpcAddress.HasValue Then
            result.SpcAddress = SpcAddress
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns a new pointer on the same map; unlike MovePointer, the original DataOffset is
    ''' unchanged.
    ''' </summary>
    Public Shared Operator +(obj1 As MultiAddressPointer, obj2 As Integer) As MultiAddressPointer
        Dim ptr = New MultiAddressPointer(obj1.Map)
        ptr.DataOffset = obj1.DataOffset + obj2
        Return ptr
    End Operator

    Public Shared Operator -(obj1 As MultiAddressPointer, obj2 As Integer) As MultiAddressPointer
        Dim ptr = New MultiAddressPointer(obj1.Map)
        ptr.DataOffset = obj1.DataOffset - obj2
        Return ptr
    End Operator

End Class

End Namespace
