' Holds fixed locations for a music engine's data: a table of 25 three-byte song pointers, a
' common data region, a non-common region, and a free-space region, each as an address with a file
' offset and an inclusive length derived from it. Three parallel 25-entry tables give each data
' collection's address, offset and length. GetMusicAddress reads one pointer from the song table,
' seeking and reading between PushPosition and PopPosition calls on the ROM's stream.
Imports System
Imports System.IO
Imports SMME.SM
Imports SMME.SM.SmRom
Imports System.Windows.Forms

Namespace SM
''' <summary>
''' HideModuleName only hides the module name from IntelliSense, so callers can use these members
''' without a Globals prefix.
''' </summary>
<HideModuleName()> _
Public Module Globals
#Region "Constants"
    ' Data offsets
    Public ReadOnly MusicAddresses As UInt32 = &H8FE7E1  'The 25 pointers in the engine will be stored here.
    ''' <summary>
    ''' The pointers are three bytes each, so skipping one pointer adds 3 (E7E1 to E7E4) and
    ''' skipping two adds 6 (E7E7).
    ''' </summary>
    Public ReadOnly NonCommonMusicAddresses As UInt32 = &H8FE7E4  '24 pointers. Skips the title music.
    Public ReadOnly NonCommonMusicAddresses_SkipTitle As UInt32 = &H8FE7E7  '23 pointers. Skips the title music and the Verdant Vale pointer.
    Public ReadOnly MusicAddressesOffset As UInt32 = &H7E7E1  'The 25 pointers in the engine will be stored here.
    Public ReadOnly NonCommonMusicAddressesOffset As UInt32 = &H7E7E4  '24 pointers. Skips the title music.
    Public ReadOnly NonCommonMusicAddresses_SkipTitleOffset As UInt32 = &H7E7E7  '23 pointers. Skips the title music and the Verdant Vale pointer.
    ''' <summary>
    ''' These three counts go with the three pointer-table starts above, dropping one entry per
    ''' skipped pointer.
    ''' </summary>
    Public ReadOnly NumMusicPointers As Byte = 25
    Public ReadOnly NumNonCommonMusicPointers As Byte = 24
    Public ReadOnly NumNonCommonMusicPointers_SkipTitle As Byte = 23 'Used for the texts.
    Public ReadOnly CommonData_FirstAddress As UInt32 = &HCF8000 'This section is only necessary for the few pointers that point to privilaged space. (The first 14.4kb of bank 0xCF)
    Public ReadOnly CommonData_LastAddress As UInt32 = &HD0E20C
    ''' <summary>
    ''' Offsets are derived through LoROMToOffset, so these fields depend on Snes.SnesRom being
    ''' initialised first.
    ''' </summary>
    Public ReadOnly CommonData_FirstOffset As UInt32 = Snes.SnesRom.LoROMToOffset(CommonData_FirstAddress)
    Public ReadOnly CommonData_LastOffset As UInt32 = Snes.SnesRom.LoROMToOffset(CommonData_LastAddress)
    ''' <summary>
    ''' Bounds are inclusive, hence the +1: under the LoROM mapping (bank low 7 bits times 8000h
    ''' plus address low 15 bits), CF8000 maps to 278000 and D0E20C to 28620C, giving E20D, the
    ''' first CollectionLengths entry.
    ''' </summary>
    Public ReadOnly CommonData_Length As UInt32 = CommonData_LastOffset - CommonData_FirstOffset + 1
    Public ReadOnly CommonEngine_SpcAddress As UInt16 = &H1500
    ''' <summary>
    ''' The engine occupies SPC addresses 1500 up to 56E1, since 1500 + 41E2 = 56E2.
    ''' </summary>
    Public ReadOnly CommonEngine_SpcLength As UInt16 = &H41E2
    ''' <summary>
    ''' Starts one byte after CommonData_LastAddress, and equals the second CollectionAddresses
    ''' entry.
    ''' </summary>
    Public ReadOnly NonCommonData_FirstAddress As UInt32 = &HD0E20D 'This DOES skip the title music, if you don't, use NonCommonData_FirstAddres_SkipTitle instead.
    ''' <summary>
    ''' Equals the third CollectionAddresses entry, so it begins one collection later than
    ''' NonCommonData_FirstAddress.
    ''' </summary>
    Public ReadOnly NonCommonData_FirstAddress_SkipTitle As UInt32 = &HD1B62A  'This skips the title music.
    Public ReadOnly NonCommonData_LastAddress As UInt32 = &HDED1BF
    Public ReadOnly NonCommonData_FirstOffset As UInt32 = Snes.SnesRom.LoROMToOffset(NonCommonData_FirstAddress)
    Public ReadOnly NonCommonData_FirstOffset_SkipTitle As UInt32 = Snes.SnesRom.LoROMToOffset(NonCommonData_FirstAddress_SkipTitle)
    Public ReadOnly NonCommonData_LastOffset As UInt32 = Snes.SnesRom.LoROMToOffset(NonCommonData_LastAddress)
    Public ReadOnly NonCommonData_Length As UInt32 = NonCommonData_LastOffset - NonCommonData_FirstOffset + 1
    Public ReadOnly NonCommonData_Length_SkipTitle As UInt32 = NonCommonData_LastOffset - NonCommonData_FirstOffset_SkipTitle + 1
    ''' <summary>
    ''' Starts one byte after NonCommonData_LastAddress, so common, non-common and free space form
    ''' one contiguous run.
    ''' </summary>
    Public ReadOnly FreeSpace_FirstAddress As UInt32 = &HDED1C0
    Public ReadOnly FreeSpace_LastAddress As UInt32 = &HDEFFFF
    Public ReadOnly FreeSpace_FirstOffset As UInt32 = Snes.SnesRom.LoROMToOffset(FreeSpace_FirstAddress)
    Public ReadOnly FreeSpace_LastOffset As UInt32 = Snes.SnesRom.LoROMToOffset(FreeSpace_LastAddress)
    Public ReadOnly FreeSpace_Length As UInt32 = FreeSpace_LastOffset - FreeSpace_FirstOffset + 1
    ''' <summary>
    ''' All-data spans from the common region through the end of free space.
    ''' </summary>
    Public ReadOnly AllData_FirstAddress As UInt32 = CommonData_FirstAddress
    Public ReadOnly AllData_LastAddress As UInt32 = FreeSpace_LastAddress
    Public ReadOnly AllData_FirstOffset As UInt32 = Snes.SnesRom.LoROMToOffset(AllData_FirstAddress)
    Public ReadOnly AllData_LastOffset As UInt32 = Snes.SnesRom.LoROMToOffset(AllData_LastAddress)
    Public ReadOnly AllData_Length As UInt32 = AllData_LastOffset - AllData_FirstOffset + 1
    ''' <summary>
    ''' Usable space runs from the non-common region through the end of free space and leaves out
    ''' the common region.
    ''' </summary>
    Public ReadOnly Usable_FirstAddress As UInt32 = NonCommonData_FirstAddress 'This DOES skip the title music! If you don't, this is the wrong variable to use!
    Public ReadOnly Usable_FirstAddress_SkipTitle As UInt32 = NonCommonData_FirstAddress_SkipTitle
    Public ReadOnly Usable_LastAddress As UInt32 = FreeSpace_LastAddress
    Public ReadOnly Usable_FirstOffset As UInt32 = Snes.SnesRom.LoROMToOffset(Usable_FirstAddress)
    Public ReadOnly Usable_FirstOffset_SkipTitle As UInt32 = Snes.SnesRom.LoROMToOffset(Usable_FirstAddress_SkipTitle)
    Public ReadOnly Usable_LastOffset As UInt32 = Snes.SnesRom.LoROMToOffset(Usable_LastAddress)
    Public ReadOnly Usable_Length As UInt32 = Usable_LastOffset - Usable_FirstOffset + 1
    Public ReadOnly Usable_Length_SkipTitle As UInt32 = Usable_LastOffset - Usable_FirstOffset_SkipTitle + 1
    Public ReadOnly EngineHash As Byte() = {&HBB, &HC0, &H41, &H14, &HF0, &HAB, &HFD, &H54, _
                                            &H24, &H3F, &HDC, &H14, &H36, &H86, &HB0, &HF2, _
                                            &H48, &H31, &HE9, &HA}
    ''' <summary>
    ''' Each of the 25 entries starts where the previous collection ends: for the last one, DE81C1
    ''' maps to 2F01C1, and adding its length 4FFF ends at 2F51BF, the offset of
    ''' NonCommonData_LastAddress.
    ''' </summary>
    Public ReadOnly CollectionAddresses As UInt32() = {&HCF8000, &HD0E20D, &HD1B62A, &HD288CA, &HD2D9B6, &HD3933C, &HD3E812, &HD4B86C, _
                                                       &HD4F420, &HD5C844, &HD698B7, &HD6EF9D, &HD7BF73, &HD899B2, &HD8EA8B, &HD9B67B, _
                                                       &HD9F5DD, &HDAB650, &HDAD63B, &HDBA40F, &HDBDF4F, &HDCAF6C, &HDCFAC7, &HDDB104, _
                                                       &HDE81C1}
    ''' <summary>
    ''' Each entry is the LoROM offset of the same-index entry in CollectionAddresses.
    ''' </summary>
    Public ReadOnly CollectionOffsets As UInt32() = {&H278000, &H28620D, &H28B62A, &H2908CA, &H2959B6, &H29933C, &H29E812, &H2A386C, _
                                                     &H2A7420, &H2AC844, &H2B18B7, &H2B6F9D, &H2BBF73, &H2C19B2, &H2C6A8B, &H2CB67B, _
                                                     &H2CF5DD, &H2D3650, &H2D563B, &H2DA40F, &H2DDF4F, &H2E2F6C, &H2E7AC7, &H2EB104, _
                                                     &H2F01C1}

    ''' <summary>
    ''' Each length is the next collection's offset minus this one's; for example 28B62A - 28620D =
    ''' 541D.
    ''' </summary>
    Public ReadOnly CollectionLengths As UInt32() = {&HE20D, &H541D, &H52A0, &H50EC, &H3986, &H54D6, &H505A, &H3BB4, &H5424, &H5073, &H56E6, &H4FD6, _
                                                     &H5A3F, &H50D9, &H4BF0, &H3F62, &H4073, &H1FEB, &H4DD4, &H3B40, &H501D, &H4B5B, &H363D, &H50BD, _
                                                     &H4FFF}
#End Region
#Region "Methods"
    ''' <summary>
    ''' The entry for MusicIndex is at MusicAddresses + 3 * MusicIndex; index 2 gives 8FE7E7, the
    ''' same as NonCommonMusicAddresses_SkipTitle.
    ''' </summary>
    Public Function GetMusicAddress(ByVal ROM As SmRom, ByVal MusicIndex As Integer) As Integer
        ' An index of 25 or more throws before the stream is touched, so no position is pushed
        ' without a matching pop.
        If MusicIndex >= NumMusicPointers Then Throw New IndexOutOfRangeException
        SMME.Globals.PushPosition(ROM.Stream)
        ROM.Stream.Seek(Snes.SnesRom.LoROMToOffset(MusicAddresses + (MusicIndex * 3)), SeekOrigin.Begin)
        ' The result is read and assigned before PopPosition runs, so the read happens at the
        ' sought position.
        GetMusicAddress = SMME.Globals.ReadUInt24(ROM.Reader)
        SMME.Globals.PopPosition(ROM.Stream)
    End Function
#End Region
End Module
End Namespace
