' Wraps one NSPC block for disassembly and, when constructed, builds an address map that links the
' block's ROM range to its SPC payload range. The constructor needs both a ROM address and an SPC
' address, and throws if either is missing. Disassemble moves the map pointer back to the start of
' ROM data and marks the block as done. ToString runs Disassemble first if needed, then returns an
' empty string.
Namespace NSPC
Public Class BlockDisassembly
    Private _Block As NspcBlock
    Property Block As NspcBlock
        Get
            Return _Block
        End Get
        Set(value As NspcBlock)
            _Block = value
        End Set
    End Property
    ReadOnly Property BlockType As NspcBlock.BlockTypes
        Get
            Return Block.BlockType
        End Get
    End Property

    Private _Map As SMME.Snes.MultiAddressMap
    Property Map As SMME.Snes.MultiAddressMap
        Get
            Return _Map
        End Get
        Set(value As SMME.Snes.MultiAddressMap)
            _Map = value
        End Set
    End Property

    Private _IsDisassembled As Boolean = False
    Property IsDisassembled As Boolean
        Get
            Return _IsDisassembled
        End Get
        Set(value As Boolean)
            _IsDisassembled = value
        End Set
    End Property

    Public Sub New(Block As NspcBlock)
        IsDisassembled = False
        Me.Block = Block

        Dim Map As New SMME.Snes.MultiAddressMap
        With Block.MapEntry
            ' A ROM address of zero counts as absent, so that block throws here and gets no map.
            If .RomBlockAddress > 0 Then
                Dim tAddr As New Snes.SnesAddress
                tAddr.Address = .RomBlockAddress
                Map.SetRomInfo(tAddr, .BlockLength, 0)
            Else
                Throw New Exception("No ROM data. SPC only. We need to support this in AddressMapEntry")
            End If

            If .SpcAddress > 0 Then
                ' The SPC side is sized by PayloadLength, not BlockLength, and gets the ROM
                ' payload offset as its third argument.
                Map.SetSpcInfo(.SpcAddress, .PayloadLength, CInt(.RomPayloadOffset))
            Else
                Throw New Exception("No SPC data. ROM only. We need to support this in AddressMapEntry")
            End If
        End With
        Me.Map = Map
    End Sub

    Public Sub Disassemble()
        Map.Pointer.SetToStartOfRomData()

        IsDisassembled = True
    End Sub

    Public Overrides Function ToString() As String
        If Not IsDisassembled Then Disassemble()

        Return ""
    End Function
End Class
End Namespace
