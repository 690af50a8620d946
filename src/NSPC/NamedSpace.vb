' Maps blocks of SPC address space to the ROM locations they are loaded from, and translates
' addresses both ways. AddressMap keeps every entry in a list and also indexes each one by its
' exact SPC start address and its LoROM block address; Add and Remove keep these three collections
' in step. The Calc functions scan the list for the payload range that holds an address,
' preferring entries not marked FromCommonData. Each entry stores only SpcAddress, RomBlockOffset,
' BlockLength and FromCommonData. Its other properties derive from these, with a 4-byte header
' between the block start and the payload.
Imports SMME.Snes.SnesRom

Namespace NSPC
<System.Diagnostics.DebuggerDisplay("Entries:{AddressList.Count}")> _
Public Class AddressMap
    ''' <summary>
    ''' List order decides which entry wins when ranges overlap in the Calc functions; the
    ''' dictionaries match only exact start addresses.
    ''' </summary>
    Private Property AddressList As New List(Of AddressMapEntry)
    Private Property AddressesBySpc As New Dictionary(Of UInt16, AddressMapEntry)
    Private Property AddressesByRomBlock As New Dictionary(Of UInt32, AddressMapEntry)

    ''' <summary>
    ''' Default property: map(spc) returns only an entry that starts exactly at spc, or Nothing;
    ''' addresses inside a block need CalcRomOffset.
    ''' </summary>
    Default Public ReadOnly Property EntryBySpcAddress(ByVal SpcAddress As UInt16) As AddressMapEntry
        Get
            If AddressesBySpc.ContainsKey(SpcAddress) Then Return AddressesBySpc(SpcAddress)
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' RomAddress must be the LoROM address of the block start (header), not of the payload.
    ''' </summary>
    Public ReadOnly Property EntryByRomAddress(ByVal RomAddress As UInt32) As AddressMapEntry
        Get
            If AddressesByRomBlock.ContainsKey(RomAddress) Then Return AddressesByRomBlock(RomAddress)
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Ranges are half-open, and the first match wins, checking non-common entries before common
    ''' ones; 0 means no match. Example: SpcAddress &amp;H500, PayloadLength &amp;H100,
    ''' RomBlockOffset &amp;H20000 gives payload &amp;H20004, so &amp;H520 maps to &amp;H20004 +
    ''' &amp;H20 = &amp;H20024.
    ''' </summary>
    Public Function CalcRomOffset(ByVal SpcAddress As UInt16) As UInt32
        Dim NonCommonEntries As New List(Of AddressMapEntry)
        Dim CommonEntries As New List(Of AddressMapEntry)

        For Each a In AddressList
            If a.FromCommonData Then CommonEntries.Add(a) Else NonCommonEntries.Add(a)
        Next

        For Each entry In NonCommonEntries
            ' CInt widens the end so SpcAddress + PayloadLength past &HFFFF is compared without
            ' UInt16 arithmetic.
            If SpcAddress >= entry.SpcAddress And SpcAddress < (CInt(entry.SpcAddress) + entry.PayloadLength) Then
                Dim offset = CUShort(SpcAddress - entry.SpcAddress)
                Return entry.RomPayloadOffset + offset
            End If
        Next

        For Each entry In CommonEntries
            If SpcAddress >= entry.SpcAddress And SpcAddress < (CInt(entry.SpcAddress) + entry.PayloadLength) Then
                Dim offset = CUShort(SpcAddress - entry.SpcAddress)
                Return entry.RomPayloadOffset + offset
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Reverse of CalcRomOffset with the same group order and a 0 result for no match. Example:
    ''' with the entry above, &amp;H20024 - &amp;H20004 = &amp;H20, giving &amp;H500 + &amp;H20 =
    ''' &amp;H520.
    ''' </summary>
    Public Function CalcSpcAddress(ByVal RomOffset As UInt32) As UInt16
        Dim ApuRam As New List(Of AddressMapEntry)
        Dim CmnRam As New List(Of AddressMapEntry)

        For Each a In AddressList
            If a.FromCommonData Then CmnRam.Add(a) Else ApuRam.Add(a)
        Next

        For Each ar In ApuRam
            If RomOffset >= ar.RomPayloadOffset And RomOffset < (ar.RomPayloadOffset + ar.PayloadLength) Then
                Dim cr = CInt(RomOffset - ar.RomPayloadOffset)
                Return ar.SpcAddress + cr
            End If
        Next

        For Each cr In CmnRam
            If RomOffset >= cr.RomPayloadOffset And RomOffset < (cr.RomPayloadOffset + cr.PayloadLength) Then
                Dim ar = CInt(RomOffset - cr.RomPayloadOffset)
                Return cr.SpcAddress + ar
            End If
        Next

        Return 0
    End Function

    Public Sub Add(ByVal Entry As AddressMapEntry)
        ' An entry whose SpcAddress or RomBlockAddress is 0 is ignored without notice.
        If Entry.SpcAddress > 0 And Entry.RomBlockAddress > 0 Then
            ' An entry already at the same SPC address is replaced and removed from all three
            ' collections first.
            If AddressesBySpc.ContainsKey(Entry.SpcAddress) Then
                Dim m = AddressesBySpc(Entry.SpcAddress)
                Remove(m)
            End If
            If Not AddressList.Contains(Entry) Then AddressList.Add(Entry)
            If Not AddressesBySpc.ContainsKey(Entry.SpcAddress) Then AddressesBySpc.Add(Entry.SpcAddress, Entry)
            ' If another entry already holds this ROM block key, it keeps it, and the new entry
            ' gets no ROM index.
            If Not AddressesByRomBlock.ContainsKey(Entry.RomBlockAddress) Then AddressesByRomBlock.Add(Entry.RomBlockAddress, Entry)
        End If
    End Sub
    Public Sub Remove(ByVal Entry As AddressMapEntry)
        If AddressesBySpc.ContainsKey(Entry.SpcAddress) Then AddressesBySpc.Remove(Entry.SpcAddress)
        ' The ROM key is removed only when it points to this very entry, since Add may leave it
        ' owned by another entry.
        If AddressesByRomBlock.ContainsKey(Entry.RomBlockAddress) AndAlso AddressesByRomBlock(Entry.RomBlockAddress) Is Entry Then AddressesByRomBlock.Remove(Entry.RomBlockAddress)
        If AddressList.Contains(Entry) Then AddressList.Remove(Entry)
    End Sub
    Public Sub RemoveBySPC(ByVal SpcAddress As UInt16)
        If AddressesBySpc.ContainsKey(SpcAddress) Then Remove(AddressesBySpc(SpcAddress))
    End Sub
    Public Sub RemoveByROM(ByVal RomAddress As UInt32)
        If AddressesByRomBlock.ContainsKey(RomAddress) Then Remove(AddressesByRomBlock(RomAddress))
    End Sub

    Public Sub Clear()
        AddressList.Clear()
        AddressesBySpc.Clear()
        AddressesByRomBlock.Clear()
    End Sub

    ''' <summary>
    ''' Each entry is copied and passed through Add, so the indexes are rebuilt and Add's zero
    ''' filter and replacement apply again.
    ''' </summary>
    Public Function MakeCopy() As AddressMap
        Dim n As New AddressMap
        For Each a In AddressList
            n.Add(a.MakeCopy)
        Next
        Return n
    End Function

End Class
<System.Diagnostics.DebuggerDisplay("SpcAddress:{SpcAddress} SpcLength:{SpcLength} RomAddress:{RomAddress} RomLength:{RomLength} FromCommonData:{FromCommonData}")> _
Public Class AddressMapEntry
    Public Property SpcAddress As UInt16
    ''' <summary>
    ''' RomBlockOffset is the file offset of the block start and the only stored ROM position; the
    ''' three ROM properties below all read and write it.
    ''' </summary>
    Public Property RomBlockOffset As UInt32
    Public Property RomBlockAddress As UInt32
        Get
            Return OffsetToLoROM(RomBlockOffset)
        End Get
        Set(ByVal v As UInt32)
            RomBlockOffset = LoROMToOffset(v)
        End Set
    End Property
    ''' <summary>
    ''' The payload starts 4 bytes after the block start, so setting &amp;H20004 stores a block
    ''' offset of &amp;H20000.
    ''' </summary>
    Public Property RomPayloadOffset As UInt32
        Get
            Return RomBlockOffset + 4
        End Get
        Set(ByVal v As UInt32)
            RomBlockOffset = v - 4
        End Set
    End Property
    ''' <summary>
    ''' The LoROM address is converted to a file offset before the 4 is subtracted.
    ''' </summary>
    Public Property RomPayloadAddress As UInt32
        Get
            Return OffsetToLoROM(RomBlockOffset + 4)
        End Get
        Set(ByVal v As UInt32)
            RomBlockOffset = LoROMToOffset(v) - 4
        End Set
    End Property
    Public Property BlockLength As UInt16
    ''' <summary>
    ''' Derived from BlockLength: a payload of &amp;H100 stores a BlockLength of &amp;H104.
    ''' </summary>
    Public Property PayloadLength As UInt16
        Get
            Return BlockLength - 4
        End Get
        Set(ByVal v As UInt16)
            BlockLength = v + 4
        End Set
    End Property
    Public Property FromCommonData As Boolean

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Takes the block offset but the payload length; the PayloadLength setter adds the 4 header
    ''' bytes.
    ''' </summary>
    Public Sub New(ByVal SpcAddress As UInt16, ByVal RomBlockOffset As UInt32, ByVal PayloadLength As UInt16, ByVal FromCommonData As Boolean)
        Me.SpcAddress = SpcAddress
        Me.RomBlockOffset = RomBlockOffset
        Me.PayloadLength = PayloadLength
        Me.FromCommonData = FromCommonData
    End Sub

    ''' <summary>
    ''' RomBlockAddress round-trips through LoROM conversion; PayloadLength then rewrites the same
    ''' BlockLength.
    ''' </summary>
    Public Function MakeCopy() As AddressMapEntry
        Dim e As New AddressMapEntry
        With e
            .SpcAddress = SpcAddress
            .RomBlockAddress = RomBlockAddress
            .BlockLength = BlockLength
            .PayloadLength = PayloadLength
            .FromCommonData = FromCommonData
        End With
        Return e
    End Function
End Class
''' <summary>
''' Same layout and rules as AddressMapEntry; its MakeCopy returns an AddressMapEntry, which
''' AddressMap.Add accepts.
''' </summary>
Public Class AddressMapEntry2
    Public Property SpcAddress As UInt16
    Public Property RomBlockOffset As UInt32
    Public Property RomBlockAddress As UInt32
        Get
            Return OffsetToLoROM(RomBlockOffset)
        End Get
        Set(ByVal v As UInt32)
            RomBlockOffset = LoROMToOffset(v)
        End Set
    End Property
    Public Property RomPayloadOffset As UInt32
        Get
            Return RomBlockOffset + 4
        End Get
        Set(ByVal v As UInt32)
            RomBlockOffset = v - 4
        End Set
    End Property
    Public Property RomPayloadAddress As UInt32
        Get
            Return OffsetToLoROM(RomBlockOffset + 4)
        End Get
        Set(ByVal v As UInt32)
            RomBlockOffset = LoROMToOffset(v) - 4
        End Set
    End Property
    Public Property BlockLength As UInt16
    Public Property PayloadLength As UInt16
        Get
            Return BlockLength - 4
        End Get
        Set(ByVal v As UInt16)
            BlockLength = v + 4
        End Set
    End Property
    Public Property FromCommonData As Boolean

    Public Sub New()
    End Sub
    Public Sub New(ByVal SpcAddress As UInt16, ByVal RomBlockOffset As UInt32, ByVal PayloadLength As UInt16, ByVal FromCommonData As Boolean)
        Me.SpcAddress = SpcAddress
        Me.RomBlockOffset = RomBlockOffset
        Me.PayloadLength = PayloadLength
        Me.FromCommonData = FromCommonData
    End Sub

    Public Function MakeCopy() As AddressMapEntry
        Dim e As New AddressMapEntry
        With e
            .SpcAddress = SpcAddress
            .RomBlockAddress = RomBlockAddress
            .BlockLength = BlockLength
            .PayloadLength = PayloadLength
            .FromCommonData = FromCommonData
        End With
        Return e
    End Function

End Class
End Namespace
