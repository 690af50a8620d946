' Maps a contiguous block between a ROM file offset and an SPC RAM address, so that a list of such
' blocks can translate addresses in either direction. The shared lookups return the translation
' from the first block that contains the address, or Nothing when none does. The two-list
' overloads try the collection's own ranges first and fall back to the common ones.
Imports SMME.Snes

Namespace NSPC
    ''' <summary>Represents a range in SPC RAM to be dumped from ROM using a list of these as a ROM map</summary>
    <System.Diagnostics.DebuggerDisplay("ROM:{RomStart} SPC:{SpcStart} Length:{Length}")> _
    Public Class RomRange

        Public Property RomStart() As UInt32
            Get
                Return m_RomStart
            End Get
            Set(ByVal value As UInt32)
                m_RomStart = value
            End Set
        End Property
        Private m_RomStart As UInt32

        Public Property SpcStart() As UInt16
            Get
                Return m_SpcStart
            End Get
            Set(ByVal value As UInt16)
                m_SpcStart = value
            End Set
        End Property
        Private m_SpcStart As UInt16

        Public Property Length() As UInt16
            Get
                Return m_Length
            End Get
            Set(ByVal value As UInt16)
                m_Length = value
            End Set
        End Property
        Private m_Length As UInt16

        ''' <summary>
        ''' RomStart is a file offset; this converts it to a LoROM address for display.
        ''' </summary>
        Public ReadOnly Property LoROMStart() As UInt32
            Get
                Return SnesRom.OffsetToLoROM(m_RomStart)
            End Get
        End Property

        Public Sub New(ByVal RomStart As UInt32, ByVal SpcStart As UInt16, ByVal Length As UInt16)
            Globals.TraceMethodStart("RomRange.New")
            Me.RomStart = RomStart
            Me.SpcStart = SpcStart
            Me.Length = Length
            Globals.TraceMethodEnd()
        End Sub

        Public Shared Function SpcToRom(ByVal Ranges As List(Of RomRange), ByVal SpcAddress As UInt16) As UInt32?
            For Each Range As RomRange In Ranges
                If Range.ContainsSpcAddress(SpcAddress) Then Return Range.GetRomAddress(SpcAddress)
            Next
            Return Nothing
        End Function

        Public Shared Function SpcToRom(ByVal Ranges As List(Of RomRange), ByVal CommonRanges As List(Of RomRange), ByVal SpcAddress As UInt16) As UInt32?
            Dim a As UInt32? = SpcToRom(Ranges, SpcAddress)
            If a.HasValue Then Return a
            Return SpcToRom(CommonRanges, SpcAddress)
        End Function

        Public Shared Function RomToSpc(ByVal Ranges As List(Of RomRange), ByVal RomAddress As UInt32) As UInt16?
            For Each Range As RomRange In Ranges
                If Range.ContainsRomAddress(RomAddress) Then Return Range.GetSpcAddress(RomAddress)
            Next
            Return Nothing
        End Function

        Public Shared Function RomToSpc(ByVal Ranges As List(Of RomRange), ByVal CommonRanges As List(Of RomRange), ByVal RomAddress As UInt32) As UInt16?
            Dim a As UInt16? = RomToSpc(Ranges, RomAddress)
            If a.HasValue Then Return a
            Return RomToSpc(CommonRanges, RomAddress)
        End Function

        Public Function ContainsSpcAddress(ByVal SpcAddress As UInt16) As Boolean
            ' Bounds are inclusive; with Length 0 the end works out below the start in Integer
            ' arithmetic, so no address matches. Example: SpcStart 0x5800 and Length 0x100 contain
            ' 0x5800 through 0x58FF.
            Return (SpcAddress >= m_SpcStart) And (SpcAddress <= m_SpcStart + (m_Length - 1))
        End Function

        Public Function ContainsRomAddress(ByVal RomAddress As UInt32) As Boolean
            Return (RomAddress >= m_RomStart) And (RomAddress <= m_RomStart + (m_Length - 1))
        End Function

        Public Function GetSpcAddress(ByVal RomAddress As UInt32) As UInt16
            ' The same distance into the block is applied on both sides. Example: RomStart 0x8000,
            ' SpcStart 0x5800 and ROM address 0x8010 give 0x5810.
            Return CUShort(m_SpcStart + (RomAddress - m_RomStart))
        End Function

        Public Function GetRomAddress(ByVal SpcAddress As UInt16) As UInt32
            Return m_RomStart + (SpcAddress - m_SpcStart)
        End Function

        Public Overrides Function ToString() As String
            ' Both end values are start plus Length, one past the last byte of the block.
            Return LoROMStart.ToString("X6") & "-" & (LoROMStart + Length).ToString("X6") & " <=> " & m_SpcStart.ToString("X4") & "-" & (CUInt(m_SpcStart) + Length).ToString("X4") & " [" & Length.ToString & " bytes]"
        End Function

    End Class
End Namespace
