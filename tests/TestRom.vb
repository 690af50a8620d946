' Builds the bytes of shared/make-test-rom: a small synthetic base ROM (3 MiB, LoROM, no copier
' header) that the music importer parses: a common collection (pointer 0) and one non-common
' collection that all 24 other pointers share. It holds no game data, so the engine-hash
' compatibility check refuses it, as it must.
Public Module TestRom
    Private Function W(ParamArray v As Integer()) As Byte()   ' little-endian u16 words
        Return v.SelectMany(Function(x) {CByte(x And &HFF), CByte(x >> 8 And &HFF)}).ToArray()
    End Function
    Private Function B(ParamArray v As Integer()) As Byte()
        Return v.Select(Function(x) CByte(x)).ToArray()
    End Function
    Private Function Z(words As Integer) As Byte()            ' zero words
        Return New Byte(2 * words - 1) {}
    End Function
    Private Function Cat(ParamArray parts As Byte()()) As Byte()
        Return parts.SelectMany(Function(p) p).ToArray()
    End Function
    Private Function Blk(spc As Integer, ParamArray parts As Byte()()) As Byte()
        Dim data = Cat(parts)
        Return Cat(W(data.Length, spc), data)
    End Function
    Private Function Pad(data As Byte(), n As Integer) As Byte()
        Return Cat(data, New Byte(n - data.Length - 1) {})
    End Function

    Public Function Build() As Byte()
        Dim [END] = W(0, &H1500)
        Dim NOTE = B(&H32, &H65, &H7F, &H98, &HB2, &HCB, &HE5, &HFC, &H19, &H32, &H4C, &H65,
                     &H72, &H7F, &H8C, &H98, &HA5, &HB2, &HBF, &HCB, &HD8, &HE5, &HF2, &HFC)
        Dim rom(&H2FFFFF) As Byte
        For i = 0 To 24                                   ' 24-bit LoROM pointers at 0x7E7E1
            Dim p = If(i = 0, &HCF8000, &HD08000)
            For k = 0 To 2 : rom(&H7E7E1 + 3 * i + k) = CByte(p >> 8 * k And &HFF) : Next
        Next

        ' song table @5820 -> song @5822: sheet 5828, end; sheet @5828: track 5838; track @5838
        Dim common = Cat(Blk(&H5800, NOTE),
            Blk(&H5820, W(&H5822, &H5828, 0, 0, &H5838), Z(7), B(&H18, &H7F, &HE0, 0, &HA4, &HC8, 0)),
            Blk(&H6C00, B(0, &H8F, &HE0, &H7F, 1, 0)),                  ' instrument 0
            Blk(&H6D00, W(&H6E00, &H6E00)),                              ' sample 0 (looped)
            Blk(&H6E00, B(&HB0, 1, 2, 3, 4, 5, 6, 7, 8, &HB3, 8, 7, 6, 5, 4, 3, 2, 1)),
            [END])
        common.CopyTo(rom, &H278000)

        Dim songs = Cat(W(&H582C, &H5834),                                ' song table @5828
            W(&H5840, &HFF, &H582C, 0),                                  ' song 0: sheet, loop to start
            W(2, &H5850), Z(4),                                          ' song 1: sheet twice, end, pad
            W(&H5860, &H5870), Z(6),                                     ' sheet @5840: tracks 1 and 2
            W(&H5880), Z(7),                                             ' sheet @5850: one track
            Pad(B(&H18, &H7F, &HE0, &H18, &HA4, &HC8, 0), 16),
            Pad(B(&H18, &HE0, 0, &H98, &HC9, 0), 16),
            B(&HC, &HE0, &H18, &HA0, &HA2, &HA4, &HA5, 0))
        Dim other = Cat(Blk(&H5800, NOTE), Blk(&H5828, songs),
            Blk(&H6C90, B(&H18, &H8F, &HE0, &H7F, 1, 0)),               ' instrument 24
            Blk(&H6D60, W(&HB516, &HB516)),                              ' sample 24
            Blk(&HB516, B(1, 1, 2, 3, 4, 5, 6, 7, 8)),
            [END])
        other.CopyTo(rom, &H280000)
        Return rom
    End Function

    Public Sub WriteTo(path As String)
        File.WriteAllBytes(path, Build())
    End Sub
End Module
