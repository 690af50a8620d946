' Exercises parts of the program and holds one-off developer tools: round trips of project save
' and open, string and byte extensions, stream position push and pop, BRR encoding and decoding,
' and ROM sample dumps, plus routines that rebuild non-common music data into an IPS patch and
' generate naming source code from a project. The routines are independent and hold no mutable
' module state. ROM-based ones take an open ROM or project from the caller, while others read
' paths from GlobalConfig or the main form. The IPS export has two steps: a project routine lays
' out each collection's NSPC data at consecutive offsets and checks the count. It then hands the
' array to a writer that emits a 3-byte pointer table, the concatenated data and a 0xFF fill of
' the remaining free space. The _SkipTitle pair follows the same path but starts one collection
' later and uses its own offset and count constants.
#Region "Imports"

Imports System.IO
Imports SM = SMME.SM.Globals
Imports SPC = SMME.SPC.Globals
Imports SMME.NSPC.INsNamedObject

#End Region

Namespace Test
Public Module TestingModule
#Region "Constants"

  Private Const SkipTitleCollectionForIpsExport As Boolean = True

#End Region

#Region "Testing Subs"

  ''' <summary>
  ''' Sets Debug output indentation to two spaces per level before anything else is logged, then
  ''' runs the log-base check.
  ''' </summary>
  Sub TestAlwaysFirst()
    Debug.IndentSize = 2
    TestLogs()
  End Sub

  Sub TestCollectionComparer(ByVal col As Object)
    Dim x As Integer

    Const collection As Integer = 8
    ' The base ROM is opened only long enough to extract collection index 8 as an NSPC collection
    ' and is closed before the comparison, so the comparer works on extracted data rather than on
    ' the open file.
    Dim SMROM As New SM.SmRom(GlobalConfig.BaseRomPath)
    Dim BaseCol = Formats.Converter.ToNspcCollectionByIndex(SMROM, collection)
    SMROM.Close()

    ' The caller's collection is compared against the one just read from the base ROM, and the
    ' comparer then writes disassembly files.
    Dim CC = New NSPC.Music.Utilities.CollectionComparer(col, BaseCol)
    CC.DumpDisasmFiles()

    x = 1
  End Sub


  Sub TestLogs()
    Dim x1 As Double = 32
    Dim x2 As Double = 16
    Dim x3 As Double = 24

    Dim r1 = Math.Log(x1, 2)    '5 [not OK in net 3.5]

    ' Computes base-2 logarithms by change of base, ln(x)/ln(2): for 16 this gives 4, and for 24
    ' it gives about 4.585, a non-integer that shows rounding behaviour next to the exact 32 -> 5
    ' case above.
    Dim r2 = Math.Log(x2) / Math.Log(2)
    Dim r3 = Math.Log(x3) / Math.Log(2)

    Dim i = 1
  End Sub

  Sub TestProjSys()
    GlobalConfig.Load()

    DOCL("=== CREATING NEW PROJECT ===", TraceCategories.Testing)
    DOCL("", TraceCategories.Testing)
    ' Builds a project from the base ROM, saves it, then reopens it from the same file name. A
    ' failure in either step shows up between the logged section headers.
    Dim Proj As Project.Project = Project.Project.NewProject(GlobalConfig.BaseRomPath)
    DOCL("", TraceCategories.Testing)

    DOCL("=== SAVING PROJECT ===", TraceCategories.Testing)
    DOCL("", TraceCategories.Testing)
    Proj.SaveProject("TestProj.SmmeProj")
    DOCL("", TraceCategories.Testing)

    DOCL("=== OPENING PROJECT ===", TraceCategories.Testing)
    DOCL("", TraceCategories.Testing)
    ' Reopening uses the exact file name just saved, so this reads back what SaveProject wrote.
    Dim Proj2 As Project.Project = Project.Project.OpenProject("TestProj.SmmeProj")
    DOCL("", TraceCategories.Testing)

    DOCL("=== DONE ===", TraceCategories.Testing)
    Dim x = 1
  End Sub

  Sub TestStringExts()
    Dim orig = "hello my name is ROBIN"
    ' Calls the culture-sensitive and invariant forms of each casing extension on the same
    ' mixed-case input, leaving the six results in locals side by side.
    Dim proper = orig.ToProper()
    Dim capital = orig.ToCapital()
    Dim camel = orig.ToCamel()

    Dim properInv = orig.ToProperInvariant()
    Dim capitalInv = orig.ToCapitalInvariant()
    Dim camelInv = orig.ToCamelInvariant()

    Dim x = 1
  End Sub

  Sub TestBrrEncoding()
    Dim wavfn = "C:\Users\DevUser\Desktop\TestSawtooth.wav"
    ' Round trip: wave samples are encoded to BRR and written out. The encoded bytes are then
    ' decoded through BrrFile into a new wave file, so the two wave files can be compared
    ' directly.
    Dim raw = Formats.WaveReader.ReadAllSamples(wavfn)

    Dim encoder = New Formats.BrrEncoder(raw)
    ' Both encoder flags are passed as False here; the decoded wave file reflects that setting.
    Dim encoded = encoder.Convert(False, False)
    File.WriteAllBytes("testbrr.brr", encoded)

    Dim back = New Formats.BrrFile(encoded)
    back.ToWaveFile("testbrr.wav", -1)
  End Sub

  Sub TestExtensions()
    Dim shortvar As UShort = &H1234US
    Dim shortvar2 As UShort = &H4321US

    Dim hibyte = (shortvar).GetHiByte()
    Dim lobyte = (shortvar).GetLoByte()

    shortvar.SetHiByte(&H56)
    shortvar2.SetLoByte(&H78)

    Dim baseArray(9) As Byte
    ' Fills the array with 0x0A through 0x13 (index 0 -> 10, index 9 -> 19), so every byte
    ' overwritten by MemSet stands out from its neighbours.
    For i = 0 To 9
      baseArray(i) = i + &HA
    Next

    Dim minusOne As SByte = -1
    ' The same -1 value is passed once converted to Byte and once as SByte, so both MemSet
    ' overloads run on separate ranges of the array.
    baseArray.MemSet(2, minusOne.ToByte(), 3)
    baseArray.MemSet(7, minusOne, 2)

    ' The bytes tried cover the two's-complement boundaries: 0x7F, 0x80, 0xFF, 0x00, 0x01 and 0xCC
    ' read as signed 127, -128, -1, 0, 1 and -52.
    Dim b1 As Byte = &H7F
    Dim bt1 = b1.ToSByte()

    Dim b2 As Byte = &H80
    Dim bt2 = b2.ToSByte()

    Dim b3 As Byte = &HFF
    Dim bt3 = b3.ToSByte()

    Dim b4 As Byte = &H0
    Dim bt4 = b4.ToSByte()

    Dim b5 As Byte = &H1
    Dim bt5 = b5.ToSByte()

    Dim b6 As Byte = &HCC
    Dim bt6 = b6.ToSByte()
  End Sub

  Sub TestStreamExtensions()
    Dim mem1 As New MemoryStream(1000)
    Dim mem2 As New MemoryStream(1000)

    ' Two pushes followed by two pops on the same stream test nested saved positions. Each push
    ' and pop is logged with the current position.
    mem1.Seek(50, SeekOrigin.Begin)
    DOCL("Pos(1): " & mem1.Position, TraceCategories.Testing)
    DOCL("Pushing position(1)...", TraceCategories.Testing)
    mem1.PushPosition()

    mem1.Seek(100, SeekOrigin.Begin)
    DOCL("Pos(1): " & mem1.Position, TraceCategories.Testing)
    DOCL("Pushing position(1)...", TraceCategories.Testing)
    mem1.PushPosition()

    mem1.Seek(150, SeekOrigin.Begin)
    DOCL("Pos(1): " & mem1.Position, TraceCategories.Testing)
    DOCL("Popping position(1)...", TraceCategories.Testing)
    mem1.PopPosition()

    DOCL("Pos(1): " & mem1.Position, TraceCategories.Testing)
    DOCL("Popping position(1)...", TraceCategories.Testing)
    mem1.PopPosition()

    DOCL("Pos(1): " & mem1.Position, TraceCategories.Testing)
    mem1.Seek(200, SeekOrigin.Begin)
    DOCL("Pos(1): " & mem1.Position, TraceCategories.Testing)
    DOCL("Pushing position(1)...", TraceCategories.Testing)
    mem1.PushPosition()

    mem1.Seek(250, SeekOrigin.Begin)
    DOCL("Pos(1): " & mem1.Position, TraceCategories.Testing)

    ' A push on a second stream sits between mem1's push and pop, to check that saved positions
    ' are kept per stream and not in one shared store.
    mem2.Seek(300, SeekOrigin.Begin)
    DOCL("Pos(2): " & mem2.Position, TraceCategories.Testing)
    DOCL("Pushing position(2)...", TraceCategories.Testing)
    mem2.PushPosition()

    DOCL("Popping position(1)...", TraceCategories.Testing)
    mem1.PopPosition()
    DOCL("Pos(1): " & mem1.Position, TraceCategories.Testing)

    DOCL("Popping position(2)...", TraceCategories.Testing)
    mem2.PopPosition()
    DOCL("Pos(2): " & mem2.Position, TraceCategories.Testing)

    DOCL("", TraceCategories.Testing)
  End Sub

  <Obsolete("Unused")>
  Sub TestSound(ByVal ROM As Snes.SnesRom, ByVal Samples As SM.SampleIndex)
    Dim SampleStart As Integer
    Dim SampleLength As Integer
    Dim SampleData() As Byte
    Dim BRR As Formats.BrrFile
    Dim WAV As String

    ' For each sample entry, converts its LoROM address to a file offset and reads Length bytes
    ' from there. It wraps them as BRR and writes a wave file named by the address in uppercase
    ' hex.
    For Each Sample In Samples.Entries
      SampleStart = CInt(Snes.SnesRom.LoROMToOffset(Sample.Address))
      SampleLength = CInt(Sample.Length)
      SampleData = ROM.GetBytes(SampleStart, SampleLength)
      BRR = New Formats.BrrFile(SampleData)
      WAV = Hex(Sample.Address) & ".wav"
      BRR.ToWaveFile(WAV, -1)
    Next
  End Sub

  <Obsolete>
  Private Sub TestGetSongSamples(ByVal ROM As Snes.SnesRom, ByVal MusicIndex As Integer)
    Dim SmmeCollection As NSPC.Music.Collection
    ' Assigning the SnesRom to an SmRom variable is a narrowing conversion, so the ROM passed in
    ' must actually be an SmRom or the cast fails at run time.
    Dim ROM2 As SM.SmRom = ROM
    Dim nState = Formats.Converter.ToNspcState(ROM2, MusicIndex, False, False)
    SmmeCollection = Formats.Converter.ToNspcCollection(nState)

    ' Each sample's data is looked up in SampleDict by its SPC data address, so samples that share
    ' one data address resolve to the same data entry.
    For i = 0 To SmmeCollection.Samples.Length - 1
      Dim SmInfo = SmmeCollection.Samples(i)
      Dim SmData = SmmeCollection.SampleDict(SmInfo.SampleDataSpcAddress)

      Dim loops = SmData.IsLooped
      Dim loopPointer = SmInfo.LoopPointer
    Next

  End Sub

  <Obsolete>
  Sub TestSamples(ByVal ROM As Snes.SnesRom)
    ' Runs the sample lookup for every music pointer index, from 0 to NumMusicPointers - 1.
    For i = 0 To SM.NumMusicPointers - 1
      TestGetSongSamples(ROM, i)
    Next
  End Sub

  <Obsolete>
  Function TestNSPC3(ByVal ROM As Snes.SnesRom, ByVal MusicIndex As Integer) As NSPC.NspcState
    ' The ROM's current offset is saved before the conversion and restored after it, so the
    ' caller's read position is unchanged when this returns.
    ROM.SaveOffset()
    Dim ROM2 As SM.SmRom = ROM
    TestNSPC3 = Formats.Converter.ToNspcState(ROM2, MusicIndex)
    ROM.RestoreOffset()
  End Function

  <Obsolete>
  Function TestNSPC4(ByVal ROM As Snes.SnesRom, ByVal MusicIndex As Integer) As NSPC.Music.Collection
    ' Chains the two conversions: ROM -> NSPC state (with the offset preserved) -> music
    ' collection.
    Return Formats.Converter.ToNspcCollection(TestNSPC3(ROM, MusicIndex))
  End Function

  Sub TestBrr(ByVal ROM As Snes.SnesRom)
    ' Each dump starts at one address and takes the gap to the next address in the list as its
    ' length. The last dump takes a fixed 306 bytes. Output files are named after their start
    ' addresses.
    File.WriteAllBytes("D4F468.brr", ROM.GetBytes(Snes.SnesRom.LoROMToOffset(&HD4F468UI), CInt(&HD4FAF2UI) - CInt(&HD4F468UI)))
    File.WriteAllBytes("D4FAF2.brr", ROM.GetBytes(Snes.SnesRom.LoROMToOffset(&HD4FAF2UI), CInt(&HD4FD95UI) - CInt(&HD4FAF2UI)))
    File.WriteAllBytes("D4FD95.brr", ROM.GetBytes(Snes.SnesRom.LoROMToOffset(&HD4FD95UI), CInt(Snes.SnesRom.LoROMToOffset(&HD59118UI)) - CInt(Snes.SnesRom.LoROMToOffset(&HD4FD95UI))))
    File.WriteAllBytes("D59118.brr", ROM.GetBytes(Snes.SnesRom.LoROMToOffset(&HD59118UI), CInt(&HD5A5DFUI) - CInt(&HD59118UI)))
    File.WriteAllBytes("D5A5DF.brr", ROM.GetBytes(Snes.SnesRom.LoROMToOffset(&HD5A5DFUI), CInt(&HD5B008UI) - CInt(&HD5A5DFUI)))
    File.WriteAllBytes("D5B008.brr", ROM.GetBytes(Snes.SnesRom.LoROMToOffset(&HD5B008UI), 306))
    File.WriteAllBytes("D5B30E.brr", ROM.GetBytes(Snes.SnesRom.LoROMToOffset(&HD5B30EUI), CInt(&HD5BCB9UI) - CInt(&HD5B30EUI)))
    File.WriteAllBytes("D5BCB9.brr", ROM.GetBytes(Snes.SnesRom.LoROMToOffset(&HD5BCB9UI), CInt(&HD5BCD4UI) - CInt(&HD5BCB9UI)))
  End Sub

  Sub TestObList()
    Dim OLT As New OlTest
    ' The same six strings are added twice, so the list holds 12 entries and every value appears
    ' exactly twice before DoTest runs.
    OLT.OL.AddRange({"1", "2", "3", "4", "5", "6"})
    OLT.OL.AddRange({"1", "2", "3", "4", "5", "6"})
    OLT.DoTest()
  End Sub

  Sub NonCommonProjectToIpsFile(ByVal Project As Project.Project, ByVal IpsPath As String)
    Dim NSPCList As New List(Of NSPC.NspcData)
    ' Collections are laid out back to back: each starts where the previous one ended, at its
    ' offset plus CalcedRomLength. With lengths 100 and 200, the second starts at first offset +
    ' 100 and the third at first offset + 300.
    Dim CurrentOffset As UInteger = SM.NonCommonData_FirstOffset

    ' Starts at index 1, so collection 0 is left out of the export.
    For i As Integer = 1 To Project.Collections.Length - 1
      Dim Col As Project.Collection = Project.Collections(i)
      Dim NSPC As NSPC.NspcData = Col.ToNspcData(CurrentOffset, -1, False, Nothing)
      NSPCList.Add(NSPC)
      CurrentOffset += NSPC.CalcedRomLength
    Next

    ' The count must match the number of non-common music pointers, since the writer emits one
    ' 3-byte pointer per item. A mismatch is rejected before any patch is built.
    If NSPCList.Count <> SM.NumNonCommonMusicPointers Then
      Throw New Exception("Wrong number of collections")
    End If

    NonCommonNspcDataToIpsFile(NSPCList.ToArray(), IpsPath)
  End Sub

  Sub NonCommonProjectToIpsFile_SkipTitle(ByVal Project As Project.Project, ByVal IpsPath As String)
    Dim NSPCList As New List(Of NSPC.NspcData)
    ' Same layout as the full export, but collections 0 and 1 are left out and numbering starts
    ' from the skip-title base offset.
    Dim CurrentOffset As UInteger = SM.NonCommonData_FirstOffset_SkipTitle

    For i As Integer = 2 To Project.Collections.Length - 1
      Dim Col As Project.Collection = Project.Collections(i)
      Dim NSPC As NSPC.NspcData = Col.ToNspcData(CurrentOffset, -1, False, Nothing)
      NSPCList.Add(NSPC)
      CurrentOffset += NSPC.CalcedRomLength
    Next

    ' Compared against the skip-title pointer count, which covers one collection fewer than the
    ' full export.
    If NSPCList.Count <> SM.NumNonCommonMusicPointers_SkipTitle Then
      Throw New Exception("Wrong number of collections")
    End If

    NonCommonNspcDataToIpsFile_SkipTitle(NSPCList.ToArray(), IpsPath)
  End Sub

  Sub NonCommonNspcDataToIpsFile(ByVal Datas() As NSPC.NspcData, ByVal IpsPath As String)
    ' Two separate in-memory streams build the pointer table and the data block, so each can be
    ' placed at its own ROM location in the patch.
    Dim PointersStream As New IO.MemoryStream
    Dim PointersWriter As New IO.BinaryWriter(PointersStream)
    Dim PointersBytes() As Byte

    Dim DataStream As New IO.MemoryStream
    Dim DataWriter As New IO.BinaryWriter(DataStream)
    Dim DataBytes() As Byte

    For Each dat In Datas
      ' Write each address into the pointer stream
      WriteUInt24(PointersWriter, dat.RomAddress)

      ' Write each nspcdata into the data stream
      DataWriter.Write(dat.ToRomBytes)
    Next

    ' Both buffers are taken out with ToArray before the writers close.
    PointersBytes = PointersStream.ToArray()
    DataBytes = DataStream.ToArray()
    PointersWriter.Close()
    DataWriter.Close()

    ' The pointer table replaces the non-common music address table. Entry n points to Datas(n),
    ' so the order of the array decides which music slot gets which data.
    Dim PointersOffset As UInteger = Snes.SnesRom.LoROMToOffset(SM.NonCommonMusicAddresses)
    Dim DataOffset As UInteger = SM.Usable_FirstOffset

    ' The free range is inclusive at both ends. Data ending at offset 1000 with
    ' FreeSpace_LastOffset at 1099 gives 1099 - 1000 + 1 = 100 bytes to fill. Under VB's default
    ' overflow checking, data running past the last free offset makes this unsigned subtraction
    ' throw.
    Dim UnusedSpaceOffset As UInteger = DataOffset + DataBytes.Length
    Dim UnusedSpaceByteCount As UInteger = (SM.FreeSpace_LastOffset - UnusedSpaceOffset) + 1

    ' Records go in as pointer table, then data, then one RLE record that fills the rest of the
    ' free space with 0xFF, so stale bytes from the original ROM do not stay behind the new data.
    Dim ips As New Formats.IpsFile()
    ips.AddData(PointersOffset, PointersBytes)
    ips.AddData(DataOffset, DataBytes)
    ips.AddRLE(UnusedSpaceOffset, 255, UnusedSpaceByteCount)
    ips.Save(IpsPath)
  End Sub

  Sub NonCommonNspcDataToIpsFile_SkipTitle(ByVal Datas() As NSPC.NspcData, ByVal IpsPath As String)
    Dim PointersStream As New IO.MemoryStream
    Dim PointersWriter As New IO.BinaryWriter(PointersStream)
    Dim PointersBytes() As Byte

    Dim DataStream As New IO.MemoryStream
    Dim DataWriter As New IO.BinaryWriter(DataStream)
    Dim DataBytes() As Byte

    For Each dat In Datas
      ' Write each address into the pointer stream
      WriteUInt24(PointersWriter, dat.RomAddress)

      ' Write each nspcdata into the data stream
      DataWriter.Write(dat.ToRomBytes)
    Next

    PointersBytes = PointersStream.ToArray()
    DataBytes = DataStream.ToArray()
    PointersWriter.Close()
    DataWriter.Close()

    ' Identical to the full writer except that the pointer table and the data block start at their
    ' skip-title locations. The fill still ends at the same FreeSpace_LastOffset.
    Dim PointersOffset As UInteger = Snes.SnesRom.LoROMToOffset(SM.NonCommonMusicAddresses_SkipTitle)
    Dim DataOffset As UInteger = SM.Usable_FirstOffset_SkipTitle

    Dim UnusedSpaceOffset As UInteger = DataOffset + DataBytes.Length
    Dim UnusedSpaceByteCount As UInteger = (SM.FreeSpace_LastOffset - UnusedSpaceOffset) + 1

    Dim ips As New Formats.IpsFile()
    ips.AddData(PointersOffset, PointersBytes)
    ips.AddData(DataOffset, DataBytes)
    ips.AddRLE(UnusedSpaceOffset, 255, UnusedSpaceByteCount)
    ips.Save(IpsPath)
  End Sub

  Sub TestMiscFunctions()
  End Sub

  Sub TestNewDisasm()
    Dim smmeCol = Globals.MainSmmeForm.GetActiveCollection()
    ' The collection's original ROM address is converted to a file offset and passed as its
    ' placement, so the disassembly uses the same addresses the collection had in the ROM.
    Dim nspcData = smmeCol.ToNspcData(Snes.SnesRom.LoROMToOffset(CUInt(smmeCol.OriginalRomAddress)), -1, False, Nothing)

    Dim Disasm = New NSPC.DataDisassembly(nspcData)
    Dim DisasmStr = Disasm.ToString()

    ' The disassembly text is both copied to the clipboard and shown in a message box.
    Clipboard.SetText(DisasmStr)
    MsgBox(DisasmStr)
  End Sub

  Sub TestReindexing(ByVal Project As Project.Project)
    Project.ReindexAllItems()
  End Sub

  Sub TestProjectDeepCopy(ByVal Project As Project.Project)
    ' The deep copy is saved as a separate project file; the source project is left as it was.
    Dim NewProj = Project.MakeDeepCopy2()
    NewProj.SaveProject("C:\Users\DevUser\My SMME Projects\copytest.SmmeProj")
  End Sub

  Sub MakeNamingCode(ByVal prj As Project.Project)
    Dim ColNames As New List(Of String)
    Dim ColAddrs As New List(Of UInteger)

    Dim SndNames As New List(Of String)
    Dim SndAddrs As New List(Of UInteger)
    Dim SndColIdxs As New List(Of Integer)
    Dim SndIdxs As New List(Of Integer)

    Dim InsNames As New List(Of String)
    Dim InsAddrs As New List(Of UInteger)
    Dim InsColIdxs As New List(Of Integer)
    Dim InsIdxs As New List(Of Integer)

    Dim SngNames As New List(Of String)
    Dim SngAddrs As New List(Of UInteger)
    Dim SngColIdxs As New List(Of Integer)
    Dim SngIdxs As New List(Of Integer)

    ' Flattens the project into parallel lists. For each sound file, instrument and song, the
    ' owning collection's index and the item's own index are stored at the same list position as
    ' its name and address.
    For i As Integer = 0 To prj.Collections.Length - 1
      Dim col = prj.Collections(i)
      ColNames.Add(col.Name)
      ColAddrs.Add(CUInt(col.OriginalRomAddress))

      For j As Integer = 0 To col.SoundFiles.Length - 1
        Dim snd = col.SoundFiles(j)
        SndNames.Add(snd.Name)
        SndAddrs.Add(CUInt(snd.OriginalRomAddress))
        SndColIdxs.Add(i)
        SndIdxs.Add(j)
      Next

      For j As Integer = 0 To col.Instruments.Length - 1
        Dim ins = col.Instruments(j)
        InsNames.Add(ins.Name)
        InsAddrs.Add(CUInt(ins.OriginalRomAddress))
        InsColIdxs.Add(i)
        InsIdxs.Add(j)
      Next

      For j As Integer = 0 To col.Songs.Length - 1
        Dim sng = col.Songs(j)
        SngNames.Add(sng.Name)
        SngAddrs.Add(CUInt(sng.OriginalRomAddress))
        SngColIdxs.Add(i)
        SngIdxs.Add(j)
      Next
    Next

    Const colPfx As String = "COLNAME"
    Const sndPfx As String = "SNDNAME"
    Const insPfx As String = "INSNAME"
    Const sngPfx As String = "SNGNAME"

    Dim Code = New Text.StringBuilder()

    Code.AppendLine("#Region ""Collection Names""")
    For i As Integer = 0 To ColNames.Count - 1
      ' Constant names are built from 1-based indices: the first collection becomes COLNAME_1. The
      ' name text goes into the string literal as it stands.
      Code.AppendFormat("Private Const {0}_{1} As String = ""{2}""", colPfx, i + 1, ColNames(i))
      Code.AppendLine()
    Next
    Code.AppendLine("#End Region")

    Code.AppendLine("#Region ""Collection Addresses""")
    ' Emits a dictionary initializer from original ROM address (as an &H hex literal) to the
    ' matching constant. The comma is left off after the last entry so the generated code
    ' compiles.
    Code.AppendLine("Private RomAddressCollectionNamesDict As New Dictionary(Of UInt32, String) From {")
    For i As Integer = 0 To ColNames.Count - 1
      Code.Append("{")
      Code.AppendFormat("&H{0}, {1}_{2}", ColAddrs(i).ToString("X"), colPfx, i + 1)
      Code.Append("}")
      If i <> ColNames.Count - 1 Then
        Code.Append(",")
      End If
      Code.AppendLine()
    Next
    Code.AppendLine("}")
    Code.AppendLine("#End Region")

    Code.AppendLine("#Region ""Song Names""")
    For i As Integer = 0 To SngNames.Count - 1
      ' Default song names are blanked so only custom names carry text into the generated
      ' constants. This changes the local list only, not the project.
      If SngNames(i).StartsWith("Song ") Then
        SngNames(i) = ""
      End If
      ' Song constants carry both indices: the third song of the second collection becomes
      ' SNGNAME_2_3.
      Code.AppendFormat("Private Const {0}_{1}_{2} As String = ""{3}""", sngPfx, SngColIdxs(i) + 1, SngIdxs(i) + 1, SngNames(i))
      Code.AppendLine()
    Next
    Code.AppendLine("#End Region")

    Code.AppendLine("#Region ""Song Addresses""")
    Code.AppendLine("Private RomAddressSongNamesDict As New Dictionary(Of UInt32, String) From {")
    For i As Integer = 0 To SngNames.Count - 1
      Code.Append("{")
      Code.AppendFormat("&H{0}, {1}_{2}_{3}", SngAddrs(i).ToString("X"), sngPfx, SngColIdxs(i) + 1, SngIdxs(i) + 1)
      Code.Append("}")
      If i <> SngNames.Count - 1 Then
        Code.Append(",")
      End If
      Code.AppendLine()
    Next
    Code.AppendLine("}")
    Code.AppendLine("#End Region")

    Code.AppendLine("#Region ""Instrument Names""")
    For i As Integer = 0 To InsNames.Count - 1
      ' Default instrument names (the Unnamed Instrument prefix) are emptied in the same way
      ' before the instrument constants are written.
      If InsNames(i).StartsWith("Unnamed Instrument ") Then
        InsNames(i) = ""
      End If
      Code.AppendFormat("Private Const {0}_{1}_{2} As String = ""{3}""", insPfx, InsColIdxs(i) + 1, InsIdxs(i) + 1, InsNames(i))
      Code.AppendLine()
    Next
    Code.AppendLine("#End Region")

    Code.AppendLine("#Region ""Instrument Addresses""")
    Code.AppendLine("Private RomAddressInstrumentNamesDict As New Dictionary(Of UInt32, String) From {")
    For i As Integer = 0 To InsNames.Count - 1
      Code.Append("{")
      Code.AppendFormat("&H{0}, {1}_{2}_{3}", InsAddrs(i).ToString("X"), insPfx, InsColIdxs(i) + 1, InsIdxs(i) + 1)
      Code.Append("}")
      If i <> InsNames.Count - 1 Then
        Code.Append(",")
      End If
      Code.AppendLine()
    Next
    Code.AppendLine("}")
    Code.AppendLine("#End Region")

    Code.AppendLine("#Region ""Sound File Names""")
    For i As Integer = 0 To SndNames.Count - 1
      ' Default sample names are emptied in the same way.
      If SndNames(i).StartsWith("Sample ") Then
        SndNames(i) = ""
      End If
      Code.AppendFormat("Private Const {0}_{1}_{2} As String = ""{3}""", sndPfx, SndColIdxs(i) + 1, SndIdxs(i) + 1, SndNames(i))
      Code.AppendLine()
    Next
    Code.AppendLine("#End Region")

    Code.AppendLine("#Region ""Sound File Addresses""")
    Code.AppendLine("Private RomAddressSampleNamesDict As New Dictionary(Of UInt32, String) From {")
    For i As Integer = 0 To SndNames.Count - 1
      Code.Append("{")
      Code.AppendFormat("&H{0}, {1}_{2}_{3}", SndAddrs(i).ToString("X"), sndPfx, SndColIdxs(i) + 1, SndIdxs(i) + 1)
      Code.Append("}")
      If i <> SndNames.Count - 1 Then
        Code.Append(",")
      End If
      Code.AppendLine()
    Next
    Code.AppendLine("}")
    Code.AppendLine("#End Region")

    ' The whole generated source goes to the clipboard. The order is collections, songs,
    ' instruments, sound files, each in its own region.
    Dim NamingCode = Code.ToString()
    Clipboard.SetText(NamingCode)
  End Sub

  ''' <summary>
  ''' Same gathering as MakeNamingCode, but the output has no regions and no collection section. It
  ''' emits sound file, instrument and song constants, then the three address dictionaries in that
  ''' order, separated by blank lines.
  ''' </summary>
  Sub MakeNamingCode_Old(ByVal prj As Project.Project)
    Dim ColNames As New List(Of String)
    Dim ColAddrs As New List(Of UInteger)

    Dim SndNames As New List(Of String)
    Dim SndAddrs As New List(Of UInteger)
    Dim SndColIdxs As New List(Of Integer)
    Dim SndIdxs As New List(Of Integer)

    Dim InsNames As New List(Of String)
    Dim InsAddrs As New List(Of UInteger)
    Dim InsColIdxs As New List(Of Integer)
    Dim InsIdxs As New List(Of Integer)

    Dim SngNames As New List(Of String)
    Dim SngAddrs As New List(Of UInteger)
    Dim SngColIdxs As New List(Of Integer)
    Dim SngIdxs As New List(Of Integer)

    For i As Integer = 0 To prj.Collections.Length - 1
      Dim col = prj.Collections(i)
      ColNames.Add(col.Name)
      ColAddrs.Add(CUInt(col.OriginalRomAddress))

      For j As Integer = 0 To col.SoundFiles.Length - 1
        Dim snd = col.SoundFiles(j)
        SndNames.Add(snd.Name)
        SndAddrs.Add(CUInt(snd.OriginalRomAddress))
        SndColIdxs.Add(i)
        SndIdxs.Add(j)
      Next

      For j As Integer = 0 To col.Instruments.Length - 1
        Dim ins = col.Instruments(j)
        InsNames.Add(ins.Name)
        InsAddrs.Add(CUInt(ins.OriginalRomAddress))
        InsColIdxs.Add(i)
        InsIdxs.Add(j)
      Next

      For j As Integer = 0 To col.Songs.Length - 1
        Dim sng = col.Songs(j)
        SngNames.Add(sng.Name)
        SngAddrs.Add(CUInt(sng.OriginalRomAddress))
        SngColIdxs.Add(i)
        SngIdxs.Add(j)
      Next
    Next

    Const colPfx As String = "COLNAME"
    Const sndPfx As String = "SNDNAME"
    Const insPfx As String = "INSNAME"
    Const sngPfx As String = "SNGNAME"

    Dim Code = New Text.StringBuilder()

    For i As Integer = 0 To SndNames.Count - 1
      If SndNames(i).StartsWith("Sample ") Then
        SndNames(i) = ""
      End If
      Code.AppendFormat("Private Const {0}_{1}_{2} As String = ""{3}""", sndPfx, SndColIdxs(i) + 1, SndIdxs(i) + 1, SndNames(i))
      Code.AppendLine()
    Next
    Code.AppendLine()

    For i As Integer = 0 To InsNames.Count - 1
      If InsNames(i).StartsWith("Unnamed Instrument ") Then
        InsNames(i) = ""
      End If
      Code.AppendFormat("Private Const {0}_{1}_{2} As String = ""{3}""", insPfx, InsColIdxs(i) + 1, InsIdxs(i) + 1, InsNames(i))
      Code.AppendLine()
    Next
    Code.AppendLine()

    For i As Integer = 0 To SngNames.Count - 1
      If SngNames(i).StartsWith("Song ") Then
        SngNames(i) = ""
      End If
      Code.AppendFormat("Private Const {0}_{1}_{2} As String = ""{3}""", sngPfx, SngColIdxs(i) + 1, SngIdxs(i) + 1, SngNames(i))
      Code.AppendLine()
    Next
    Code.AppendLine()

    Code.AppendLine("Private RomAddressSampleNamesDict As New Dictionary(Of UInt32, String) From {")
    For i As Integer = 0 To SndNames.Count - 1
      Code.Append("{")
      Code.AppendFormat("&H{0}, {1}_{2}_{3}", SndAddrs(i).ToString("X"), sndPfx, SndColIdxs(i) + 1, SndIdxs(i) + 1)
      Code.Append("}")
      If i <> SndNames.Count - 1 Then
        Code.Append(",")
      End If
      Code.AppendLine()
    Next
    Code.AppendLine("}")
    Code.AppendLine()

    Code.AppendLine("Private RomAddressInstrumentNamesDict As New Dictionary(Of UInt32, String) From {")
    For i As Integer = 0 To InsNames.Count - 1
      Code.Append("{")
      Code.AppendFormat("&H{0}, {1}_{2}_{3}", InsAddrs(i).ToString("X"), insPfx, InsColIdxs(i) + 1, InsIdxs(i) + 1)
      Code.Append("}")
      If i <> InsNames.Count - 1 Then
        Code.Append(",")
      End If
      Code.AppendLine()
    Next
    Code.AppendLine("}")
    Code.AppendLine()

    Code.AppendLine("Private RomAddressSongNamesDict As New Dictionary(Of UInt32, String) From {")
    For i As Integer = 0 To SngNames.Count - 1
      Code.Append("{")
      Code.AppendFormat("&H{0}, {1}_{2}_{3}", SngAddrs(i).ToString("X"), sngPfx, SngColIdxs(i) + 1, SngIdxs(i) + 1)
      Code.Append("}")
      If i <> SngNames.Count - 1 Then
        Code.Append(",")
      End If
      Code.AppendLine()
    Next
    Code.AppendLine("}")
    Code.AppendLine()

    Dim NamingCode = Code.ToString()
    Clipboard.SetText(NamingCode)
  End Sub

  Sub MakeInstrumentNames(ByVal prj As Project.Project)
    Dim DupeDict As Dictionary(Of String, Integer)
    Dim UniqueDict As Dictionary(Of String, Project.Instrument)
    Dim BaseName As String
    ' Runs per collection: both dictionaries are recreated for each collection, so duplicate
    ' numbering starts again in every collection.
    For Each col In prj.Collections
      DupeDict = New Dictionary(Of String, Integer)
      UniqueDict = New Dictionary(Of String, Project.Instrument)
      For Each ins In col.Instruments
        ' Instruments without a sound file are skipped and keep their current names.
        If Not ins.HasSoundFile Then
          Continue For
        End If
        ' The instrument's new base name is its sound file's name with any " [sound]" tag removed.
        BaseName = ins.SoundFile.Name.Replace(" [sound]", "")  'new, to address the renaming of sound file items
        ' The first instrument using a base name takes it unnumbered. If that name is already
        ' taken, it falls back to "Base 1". It is remembered in UniqueDict so it can be numbered
        ' later.
        If Not DupeDict.ContainsKey(BaseName) Then
          UniqueDict.Add(BaseName, ins)
          Try
            ins.Rename(BaseName, False)
          Catch ex As Exceptions.NamingConflictException
            ins.Rename(BaseName + " 1", False)
          End Try
          DupeDict.Add(BaseName, 1)
        Else
          ' On the second use of a base name, the first instrument is renamed to "Base 1" unless
          ' it already ends in " 1". Each further instrument then gets the next count. Three
          ' instruments on one sound file called Piano end up as Piano 1, Piano 2 and Piano 3.
          If DupeDict(BaseName) = 1 AndAlso Not UniqueDict(BaseName).Name.EndsWith(" 1") Then
            UniqueDict(BaseName).Rename(BaseName + " 1")
          End If
          DupeDict(BaseName) += 1
          ins.Rename(BaseName & " " & DupeDict(BaseName))
        End If
      Next
    Next
  End Sub

  Sub TestSPCNet()
  End Sub

#End Region

End Module
End Namespace
