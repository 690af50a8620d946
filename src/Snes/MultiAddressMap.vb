' Describes where one block of data sits both in the ROM and in SPC memory, each side by a base
' location, a length and the data offset that maps onto that base. Its Pointer reads these values
' live to turn a data offset into ROM and SPC positions. The ROM base is stored only as a file
' offset and exposed as a LoROM address by conversion. The Set and Reset methods fill or clear one
' side's three values together.
Namespace Snes

Public Class MultiAddressMap


#Region "Main Properties"


    Public Property RomDataOffset As Nullable(Of Integer)

    Public Property RomBaseOffset As Nullable(Of Integer)

    Public ReadOnly Property RomLastOffset As Nullable(Of Integer)
        Get
            If _RomBaseOffset.HasValue Then
                ' Nullable arithmetic makes the result Nothing when RomLength is unset; base
                ' &H10000 with length &H200 gives last offset &H101FF.
                Dim end1 = _RomBaseOffset.Value + _RomLength
                If end1.HasValue Then
                    Return end1 - 1
                End If
            End If
        End Get
    End Property

    Public Property RomBaseAddress As Nullable(Of Integer)
        Get
            If _RomBaseOffset.HasValue Then
                Return SnesRom.OffsetToLoROM(CUInt(_RomBaseOffset))
            End If
        End Get
        Set(value As Nullable(Of Integer))
            If value.HasValue Then
                ' LoROMToOffset returns 0 for an address below &H808000 or below &H8000 within its
                ' bank, so such input sets the base to offset 0.
                _RomBaseOffset = SnesRom.LoROMToOffset(CUInt(value))
            Else
                _RomBaseOffset = Nothing
            End If
        End Set
    End Property

    Public ReadOnly Property RomLastAddress As Nullable(Of Integer)
        Get
            If RomLastOffset.HasValue Then

                Return SnesRom.OffsetToLoROM(CUInt(RomLastOffset))
            End If
        End Get
    End Property

    Public Property RomLength As Nullable(Of Integer)

    Public Property SpcDataOffset As Nullable(Of Integer)

    Public Property SpcBaseAddress As Nullable(Of Integer)

    Public ReadOnly Property SpcLastAddress As Nullable(Of Integer)
        Get
            If _SpcBaseAddress.HasValue Then
                Dim end1 = _SpcBaseAddress.Value + _SpcLength
                If end1.HasValue Then
                    Return end1 - 1
                End If
            End If
        End Get
    End Property

    Public Property SpcLength As Nullable(Of Integer)

    Public Property Pointer As MultiAddressPointer


#End Region


#Region "Methods"


    Public Sub New()
        ' The pointer keeps a reference to this map, so later Set and Reset calls change what it
        ' computes.
        Pointer = New MultiAddressPointer(Me)
    End Sub

    Public Sub SetRomInfo(RomAddress As SnesAddress, RomLength As Integer, Optional RomDataOffset As Integer = 0)
        _RomDataOffset = RomDataOffset
        _RomBaseOffset = RomAddress.Offset
        _RomLength = RomLength
    End Sub

    Public Sub ResetRomInfo()
        _RomDataOffset = Nothing
        _RomBaseOffset = Nothing
        _RomLength = Nothing
    End Sub

    Public Sub SetSpcInfo(SpcAddress As UInt16, SpcLength As Integer, Optional SpcDataOffset As Integer = 0)
        _SpcDataOffset = SpcDataOffset
        _SpcBaseAddress = SpcAddress
        _SpcLength = SpcLength
    End Sub

    Public Sub ResetSpcInfo()
        _SpcDataOffset = Nothing
        _SpcBaseAddress = Nothing
        _SpcLength = Nothing
    End Sub


#End Region


End Class

End Namespace
