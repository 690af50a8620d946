' Holds one sound sample as a project item. The sample comes from a ROM region, a BRR file or a
' WAV file, and it is loaded lazily and converted between BRR bytes and 16-bit wave samples on
' demand. Reading BrrData or WaveData calls LoadData, which dispatches on FileType, and then
' ConvertData, which runs the BRR decoder or encoder; four flag fields track which of the two
' arrays is currently valid. The setters of both arrays prepend a silent leading block, and
' CheckLoopMatch keeps the loop bit in every BRR block header in step with LoopPoint.
' WriteToProjectFile and ReadFromProjectFile must handle fields in exactly the same order, and
' ImportFromFile picks the type from the file's header or length.
Imports SMME.Formats
Imports System.IO
Imports SMME.Snes

Namespace Project
<DebuggerDisplay("{Name}")>
Public Class SoundFile
    Inherits ProjectItem

    ''' <summary>
    ''' Until this is True, the BrrData and WaveData getters return empty arrays and LoadData does
    ''' nothing; ReadFromProjectFile and the Import functions set it.
    ''' </summary>
    Private _IsInited As Boolean        'whether the sound file's properties are filled
    ''' <summary>
    ''' Refers to the native array only: _BrrData for RomBrr and FileBrr, _WaveData for FileWav.
    ''' </summary>
    Private _IsLoaded As Boolean        'whether we've read the filedata into memory (as brr or wave data)
    ''' <summary>
    ''' Refers to the non-native array, the one produced by ConvertData.
    ''' </summary>
    Private _IsConverted As Boolean     'whether the filedata is in the other format
    ''' <summary>
    ''' True only while ConvertBrrToWave or ConvertWaveToBrr is running.
    ''' </summary>
    Private _IsConverting As Boolean    'Whether the file has been told to start converting to another format
    Public Property IsInited As Boolean
        Get
            Return _IsInited
        End Get
        Set(value As Boolean)
            _IsInited = value

        End Set
    End Property
    Public Property IsLoaded As Boolean
        Get
            Return _IsLoaded
        End Get
        Set(value As Boolean)
            _IsLoaded = value
        End Set
    End Property

    Public Property IsConverted As Boolean
        Get
            Return _IsConverted

        End Get
        Set(value As Boolean)

            _IsConverted = value
        End Set
    End Property

    Public Property IsConverting As Boolean
        Get
            Return _IsConverting
        End Get
        Set(value As Boolean)
            _IsConverting = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the native/other flags onto BRR: for BRR types it is IsLoaded, for FileWav it is
    ''' IsConverted; the setter writes the same flag without checking IsInited.
    ''' </summary>
    Public Property IsBrrDataLoaded As Boolean
        Get
            If Not IsInited Then Return False
            If IsBRR() Then
                Return IsLoaded
            Else
                Return IsConverted
            End If
        End Get
        Set(value As Boolean)
            If IsBRR() Then
                IsLoaded = value
            Else
                IsConverted = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mirror of IsBrrDataLoaded: IsConverted for BRR types, IsLoaded for FileWav.
    ''' </summary>
    Public Property IsWaveDataLoaded As Boolean
        Get
            If Not IsInited Then Return False
            If IsBRR() Then
                Return IsConverted
            Else
                Return IsLoaded
            End If
        End Get
        Set(value As Boolean)
            If IsBRR() Then
                IsConverted = value
            Else
                IsLoaded = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored and read back as a single byte in the project file; GetSoundFileType returns
    ''' FileUnknown for anything it cannot recognise.
    ''' </summary>
    Public Enum SoundFileTypes As Byte
        FileUnknown = 0
        RomBrr
        FileBrr
        FileWav
    End Enum

    Private _FileType As SoundFileTypes
    Public Property FileType As SoundFileTypes
        Get
            Return _FileType
        End Get
        Set(value As SoundFileTypes)
            _FileType = value

        End Set
    End Property

    Private _Filename As String
    Public Property Filename As String
        Get
            Return _Filename

        End Get
        Set(value As String)
            _Filename = value

        End Set
    End Property
    ''' <summary>
    ''' Filename is relative to the project folder, so this is Nothing until the item belongs to a
    ''' project with a folder set.
    ''' </summary>
    Public ReadOnly Property FullFilePath As String
        Get
            If Project Is Nothing OrElse String.IsNullOrEmpty(Project.ProjectFolder) Then Return Nothing
            Return Path.Combine(Project.ProjectFolder, Filename)
        End Get
    End Property

    ''' <summary>Set to False when the underlying file is changed, making the cached waveform image invalid and in need of updating</summary>
    Private _IsWaveformCached As Boolean
    Public Property IsWaveformCached As Boolean
        Get
            Return _IsWaveformCached
        End Get
        Set(value As Boolean)
            _IsWaveformCached = value

        End Set
    End Property


    ''' <summary>
    ''' BRR bytes in 9-byte blocks, each a header byte followed by 8 data bytes; bit &amp;H2 of each
    ''' header is the loop flag this class maintains.
    ''' </summary>
    Private _BrrData() As Byte
    'Setting/getting this will automatically convert the underlying wave data, if necessary
    'Do not set it if IsConverting is already True
    Public Property BrrData As Byte()
        Get
            ' Before init an empty array is returned; after that the native data is loaded, WAV
            ' sources are encoded if needed, and the loop bits are synced, which may replace
            ' _BrrData with a new array.
            If Not IsInited Then Return {}
            If Not IsLoaded Then LoadData()

            If Not IsBRR() AndAlso Not IsConverted Then
                ConvertData()
            End If

            CheckLoopMatch()

            Return _BrrData

        End Get
        Set(value() As Byte)

            ' For FileWav this marks the BRR as converted, not loaded; ConvertWaveToBrr relies on
            ' that by assigning through this setter.
            _BrrData = CheckSilentBlockBrr(value)

            If IsBRR() Then
                IsLoaded = True
            Else
                IsConverted = True
            End If
            CheckLoopMatch()
        End Set
    End Property
    ''' <summary>
    ''' Reads the backing array directly without loading or converting, so read BrrData first or
    ''' this may hit Nothing.
    ''' </summary>
    Public Property BrrData(Index As Integer) As Byte
        Get
            Return _BrrData(Index)
        End Get
        <Obsolete("Don't set BrrData elements directly")>
        Set(value As Byte)
            Throw New Exception("Don't set BrrData elements directly.")
        End Set
    End Property


    ''' <summary>
    ''' Signed 16-bit samples; native for FileWav, produced by decoding for BRR types.
    ''' </summary>
    Private _WaveData() As Short
    'Setting/getting this will automatically convert the underlying wave data, if necessary
    'Do not set it if IsConverting is already True
    Public Property WaveData As Short()
        Get
            If Not IsInited Then Return {}
            If Not IsLoaded Then LoadData()

            ' Only BRR sources need decoding; for FileWav the loaded array is already the wave
            ' data.
            If IsBRR() AndAlso Not IsConverted Then
                ConvertData()
            End If

            Return _WaveData

        End Get
        Set(value() As Short)

            ' May return a longer array with 16 zero samples in front, so the stored length can
            ' differ from value's length.
            _WaveData = CheckSilentBlockWave(value)


            If IsBRR() Then
                IsConverted = True
            Else
                IsLoaded = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Like the BRR indexer, this bypasses loading and conversion.
    ''' </summary>
    Public Property WaveData(Index As Integer) As Short
        Get
            Return _WaveData(Index)
        End Get
        <Obsolete("Don't set WaveData elements directly")>
        Set(value As Short)
            Throw New Exception("Don't set WaveData elements directly")
        End Set
    End Property


    Public Overrides ReadOnly Property ItemType As SMME.Project.ProjectItemTypes
        Get
            Return ProjectItemTypes.SoundFile
        End Get
    End Property

    Private _RomPath As String
    Public Property RomPath As String
        Get
            Return _RomPath

        End Get
        Set(value As String)
            _RomPath = value

        End Set
    End Property

    Protected Overrides ReadOnly Property ValidCreationTypes As SMME.Project.ProjectItemCreationTypes()
        Get
            Return {SMME.Project.ProjectItemCreationTypes.Deleted, SMME.Project.ProjectItemCreationTypes.FromScratch, SMME.Project.ProjectItemCreationTypes.Modified, SMME.Project.ProjectItemCreationTypes.Unmodified}
        End Get
    End Property

    Private _OriginalDataRomOffset As Integer
    Public Property OriginalDataRomOffset As Integer
        Get
            Return _OriginalDataRomOffset

        End Get
        Set(value As Integer)
            _OriginalDataRomOffset = value

        End Set
    End Property
    ''' <summary>
    ''' Keeps -1 as the "no ROM data" value and converts any other file offset to its LoROM address.
    ''' </summary>
    ReadOnly Property OriginalDataRomAddress As Integer
        Get
            If _OriginalDataRomOffset = -1 Then Return -1
            Return SnesRom.OffsetToLoROM(_OriginalDataRomOffset)
        End Get
    End Property

    Private _OriginalDataRomLength As Integer
    Public Property OriginalDataRomLength As Integer
        Get
            Return _OriginalDataRomLength

        End Get
        Set(value As Integer)
            _OriginalDataRomLength = value

        End Set
    End Property

    Private _OriginalDataSpcAddress As Integer
    Public Property OriginalDataSpcAddress As Integer
        Get
            Return _OriginalDataSpcAddress

        End Get
        Set(value As Integer)
            _OriginalDataSpcAddress = value

        End Set
    End Property

    Private _OriginalDataSpcLength As Integer
    Public Property OriginalDataSpcLength As Integer
        Get
            Return _OriginalDataSpcLength

        End Get
        Set(value As Integer)
            _OriginalDataSpcLength = value

        End Set
    End Property

    Private _UsedBy As New List(Of Instrument)
    Public Property UsedBy As List(Of Instrument)
        Get
            Return _UsedBy

        End Get
        Set(value As List(Of Instrument))
            _UsedBy = value

        End Set
    End Property

    Private _LoadedHash As Object
    Public Property LoadedHash As Object
        Get
            Return _LoadedHash

        End Get
        Set(value As Object)
            _LoadedHash = value

        End Set
    End Property

    ''' <summary>
    ''' -1 until an index is assigned.
    ''' </summary>
    Private _NspcIndex As Integer = -1
    Public Property NspcIndex As Integer
        Get
            Return _NspcIndex

        End Get
        Set(value As Integer)
            _NspcIndex = value

        End Set
    End Property

    ''' <summary>
    ''' Position of this item as computed by its parent collection.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ItemIndex As Integer
        Get
            Return Collection.GetSoundFileItemIndex(Me)
        End Get
    End Property

    ''' <summary>
    ''' -1 means not looped; any value of 0 or more means looped.
    ''' </summary>
    Private _LoopPoint As Integer = -1
    Public Property LoopPoint(Optional ByVal RaiseChanged As Boolean = True) As Integer
        Get
            Return _LoopPoint
        End Get
        Set(ByVal value As Integer)
            ' Work happens only when SetWithDiff reports a change; the BRR header loop bits are
            ' then re-synced, and RaiseChanged = False lets copy and load paths set the value
            ' without raising a content change.
            If SetWithDiff(_LoopPoint, value) Then
                CheckLoopMatch()
                If RaiseChanged Then RaiseContentChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Setting True keeps an existing loop point and uses 0 only when none is set; setting False
    ''' always resets to -1.
    ''' </summary>
    Public Property IsLooped As Boolean
        Get
            Return LoopPoint >= 0
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                If LoopPoint = -1 Then
                    LoopPoint = 0
                End If
            Else
                LoopPoint = -1
            End If
        End Set
    End Property

    Public Sub New()

        IsInited = False
        IsLoaded = False
        IsConverted = False
        IsConverting = False

    End Sub

    ''' <summary>
    ''' An unrecognised FileType, including any out-of-range byte read from a project file, throws
    ''' here.
    ''' </summary>
    Public Sub LoadData()
        If Not IsInited Then Exit Sub
        Select Case FileType
            Case SoundFileTypes.FileBrr
                LoadBrrFromFile()
            Case SoundFileTypes.FileWav
                LoadWaveFromFile()
            Case SoundFileTypes.RomBrr
                LoadBrrFromRom()
            Case Else
                Throw New Exception("Unknown sound format")
        End Select

        ' The flag is recomputed from whether the native array exists, so a missing file that left
        ' it Nothing stays unloaded and is retried on the next access.
        IsLoaded = If(IsBRR(), _BrrData IsNot Nothing, _WaveData IsNot Nothing)
    End Sub
    ''' <summary>
    ''' Loads first if necessary and gives up silently when loading still fails, leaving IsConverted
    ''' unchanged.
    ''' </summary>
    Private Sub ConvertData()
        If Not IsInited Then Exit Sub
        If Not IsLoaded Then LoadData()
        If Not IsLoaded Then Exit Sub
        If IsBRR() Then
            ConvertBrrToWave()
        Else
            ConvertWaveToBrr()
        End If

        IsConverted = True
    End Sub

    ''' <summary>
    ''' ROM-sourced and file-sourced BRR are both native BRR; only FileWav is native wave.
    ''' </summary>
    Private Function IsBRR() As Boolean
        Return FileType = SoundFileTypes.FileBrr Or FileType = SoundFileTypes.RomBrr
    End Function

    ''' <summary>
    ''' Reads OriginalDataRomLength bytes starting at OriginalDataRomOffset in the file at RomPath;
    ''' FileShare.ReadWrite allows the ROM to be open elsewhere at the same time.
    ''' </summary>
    Private Sub LoadBrrFromRom()

        Dim fs As New FileStream(RomPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Dim br As New BinaryReader(fs)

        fs.Seek(OriginalDataRomOffset, SeekOrigin.Begin)

        ' Goes through the setter, but CheckSilentBlockBrr skips RomBrr, so the ROM bytes are kept
        ' exactly as read; if the file ends early, ReadBytes returns fewer bytes.
        BrrData = br.ReadBytes(OriginalDataRomLength)

        ' Closing the BinaryReader also closes the FileStream underneath it.
        br.Close()

        IsLoaded = True
        ' Clears IsConverted so any wave array decoded earlier is rebuilt from the freshly read
        ' bytes.
        IsConverted = False
    End Sub

    ''' <summary>
    ''' A missing file only shows a message box and leaves the current data and flags as they were.
    ''' </summary>
    Private Sub LoadBrrFromFile()

        If Not File.Exists(FullFilePath) Then
            MsgBox("BRR file doesn't exist", vbOKOnly, "ERROR")

            Exit Sub
        End If

        BrrData = File.ReadAllBytes(FullFilePath)

        IsLoaded = True
        IsConverted = False

    End Sub

    Private Sub LoadWaveFromFile()

        If Not IO.File.Exists(FullFilePath) Then
            MsgBox("WAV file doesn't exist", vbOKOnly, "ERROR")
            Exit Sub
        End If

        ' Samples come back as 16-bit values and pass through the WaveData setter, which may add
        ' the silent lead-in.
        Dim wr As New WaveReader2(FullFilePath)

        WaveData = wr.Get16BitSamples()

        IsLoaded = True
        IsConverted = False
    End Sub


    ''' <summary>
    ''' Reading BrrData here cannot recurse, because the data is already loaded and BRR types never
    ''' take the encode branch; the WaveData setter then marks the wave array as converted.
    ''' </summary>
    Private Sub ConvertBrrToWave()
        IsConverting = True

        Dim bf As New BrrFile(BrrData)
        WaveData = bf.Waveform

        IsConverting = False
        IsConverted = True
    End Sub
    ''' <summary>
    ''' Reading WaveData here cannot recurse, because FileWav never takes the decode branch; the
    ''' encoder receives IsLooped so the output matches the current loop state.
    ''' </summary>
    Private Sub ConvertWaveToBrr()
        IsConverting = True

        Dim be As New BrrEncoder(WaveData)

        BrrData = be.Convert(False, IsLooped)

        IsConverting = False
        IsConverted = True
    End Sub

    <Obsolete("not implemented")>
    Public Function ShouldBeReloaded() As Boolean
        'Returns True if we haven't loaded the data yet, or if the loaded data no longer matches what is on disk

        If Not IsLoaded Then Return True

        If FileType = SoundFileTypes.RomBrr Then Return False

        Return LoadedHash <> GetFileHash()

    End Function

    <Obsolete("not implemented")>
    Public Function GetFileHash() As Object
        Return GetDataHash(File.ReadAllBytes(FullFilePath))
    End Function

    <Obsolete("not implemented")>
    Public Function GetDataHash(ByVal Data() As Byte) As Object
        'Return a hash of the data provided

        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Field order here must match ReadFromProjectFile exactly: common fields, NspcIndex, FileType
    ''' as one byte, Filename, LoopPoint, then a block that depends on the type.
    ''' </summary>
    Public Overrides Sub WriteToProjectFile(ByVal bw As BinaryWriter)

        CommonWriteToProjectFile(bw)

        bw.Write(NspcIndex)

        bw.Write(FileType)

        ' BinaryWriter.Write(String) throws on Nothing, so a missing filename is stored as an
        ' empty string.
        If String.IsNullOrEmpty(Filename) Then
            bw.Write("")
        Else
            bw.Write(Filename)
        End If

        bw.Write(LoopPoint)

        ' ROM sources store their location and size; file sources store the filename a second
        ' time. RomPath is never written.
        If FileType = SoundFileTypes.RomBrr Then
            bw.Write(OriginalDataRomOffset)
            bw.Write(OriginalDataRomLength)
            bw.Write(OriginalDataSpcAddress)
            bw.Write(OriginalDataSpcLength)
        ElseIf FileType = SoundFileTypes.FileBrr Then
            bw.Write(Filename)
        ElseIf FileType = SoundFileTypes.FileWav Then
            bw.Write(Filename)
        End If

    End Sub

    <Obsolete("Old, but keep for now in case there are problems with new one")>
    Public Overrides Sub RevertToBaseRom_Old()
        'For sound/instrument data, we can't undelete it again if it's been deleted and we've made the maximum number of sound files
        If Creation = ProjectItemCreationTypes.Deleted AndAlso Collection.NumAvailableSampleSlots < 1 Then
            MsgBox("Cannot undelete. There are too many sound files in the collection.", MsgBoxStyle.Critical, "Error")
            Exit Sub
        End If

        MyBase.RevertToBaseRom_Old()
    End Sub
    ''' <summary>
    ''' Undeleting needs a free sample slot in the collection; without one, a message is shown and
    ''' the base revert is skipped.
    ''' </summary>
    Public Overrides Sub RevertToBaseRom()
        'For sound/instrument data, we can't undelete it again if it's been deleted and we've made the maximum number of sound files
        If Creation = ProjectItemCreationTypes.Deleted AndAlso Collection.NumAvailableSampleSlots < 1 Then
            MsgBox("Cannot undelete. There are too many sound files in the collection.", MsgBoxStyle.Critical, "Error")
            Exit Sub
        End If

        MyBase.RevertToBaseRom()
    End Sub


    ''' <summary>
    ''' Builds a new array in which bit &amp;H2 of every block header, meaning every index that is a
    ''' multiple of 9, is set or cleared to match IsLooped; all other bytes are copied unchanged.
    ''' For 27 bytes, indices 0, 9 and 18 change.
    ''' </summary>
    Public Sub UpdateLoopFlag()
        'Update the loop flag of the BRR data whether it is looped or not

        If _BrrData Is Nothing Then Exit Sub
        ' Data shorter than one 9-byte block has no complete header to update.
        If _BrrData.Length < 9 Then Exit Sub

        Dim NewBrrData(_BrrData.Length - 1) As Byte

        If IsLooped Then
            For i = 0 To NewBrrData.Length - 1
                If i Mod 9 = 0 Then
                    NewBrrData(i) = _BrrData(i) Or &H2
                Else
                    NewBrrData(i) = _BrrData(i)
                End If
            Next
        Else
            For i = 0 To NewBrrData.Length - 1
                If i Mod 9 = 0 Then
                    NewBrrData(i) = _BrrData(i) And Not &H2
                Else
                    NewBrrData(i) = _BrrData(i)
                End If
            Next
        End If

        ' The array reference is replaced, so arrays obtained earlier from BrrData keep their old
        ' flags.
        _BrrData = NewBrrData

    End Sub
    ''' <summary>
    ''' If any of the first 16 samples is nonzero, returns a new array with 16 zeros in front. For
    ''' example, 100 samples starting with 5 become 116 samples, with the 5 at index 16. Nothing,
    ''' arrays under 16 samples and RomBrr data pass through unchanged.
    ''' </summary>
    Private Function CheckSilentBlockWave(ByVal WaveData() As Short) As Short()
        If WaveData Is Nothing OrElse WaveData.Length < 16 OrElse FileType = SoundFileTypes.RomBrr Then Return WaveData

        Dim HasSound As Boolean = False
        For FirstSample As Integer = 0 To 15
            If WaveData(FirstSample) <> 0 Then
                HasSound = True
                Exit For
            End If
        Next
        If HasSound Then
            ' The upper bound is Length + 15, so the new array has exactly 16 more elements.
            Dim NewWaveData(WaveData.Length + 15) As Short

            For FirstSample As Integer = 0 To 15
                NewWaveData(FirstSample) = 0
            Next
            For i = 0 To WaveData.Length - 1
                NewWaveData(i + 16) = WaveData(i)
            Next

            Return NewWaveData
        End If

        Return WaveData

    End Function
    ''' <summary>
    ''' A first block counts as silent when its header is zero apart from the loop bit and its 8
    ''' data bytes are zero. Otherwise a 9-byte silent block is prepended whose header copies only
    ''' the loop bit: an 18-byte input with header &amp;H03 becomes 27 bytes, with NewBrr(0) =
    ''' &amp;H2 and the old block starting at index 9.
    ''' </summary>
    Private Function CheckSilentBlockBrr(ByVal BrrData() As Byte) As Byte()
        'If we load data without a silent first block, prepend a block of 16 samples of silence

        If BrrData Is Nothing OrElse BrrData.Length < 9 OrElse FileType = SoundFileTypes.RomBrr Then Return BrrData

        Dim HasSound As Boolean = False
        ' Masking with &HFD ignores the loop bit, so a silent block that is merely flagged as
        ' looped still counts as silent.
        If (BrrData(0) And &HFD) <> 0 Then
            HasSound = True
        Else
            For FirstSample = 1 To 8
                If BrrData(FirstSample) <> 0 Then
                    HasSound = True
                    Exit For
                End If
            Next
        End If

        If HasSound Then
            Dim LoopFlag As Boolean = Not ((BrrData(0) And &H2) = 0)
            ' The upper bound is Length + 8, so the new array has exactly one 9-byte block more.
            Dim NewBrr(BrrData.Length + 8) As Byte

            If LoopFlag Then
                NewBrr(0) = &H2
            Else
                NewBrr(0) = &H0
            End If
            For FirstSample = 1 To 8
                NewBrr(FirstSample) = 0
            Next
            For i = 0 To BrrData.Length - 1
                NewBrr(i + 9) = BrrData(i)
            Next

            Return NewBrr
        End If

        Return BrrData

    End Function

    ''' <summary>
    ''' Checks only the first header's loop bit; if it disagrees with IsLooped, every header is
    ''' rewritten. It runs on every BrrData get and set and on every LoopPoint change.
    ''' </summary>
    Public Sub CheckLoopMatch()
        If _BrrData Is Nothing Then Exit Sub
        If _BrrData.Length < 9 Then Exit Sub

        Dim DataLoopFlag As Boolean = ((_BrrData(0) And &H2) <> 0)

        If IsLooped <> DataLoopFlag Then
            UpdateLoopFlag()
        End If
    End Sub

    ''' <summary>
    ''' Appends this class's state after the base values; the sample arrays and IsConverting are not
    ''' part of it.
    ''' </summary>
    Protected Overrides Function GetPropBag() As Object()
        Dim Params As New List(Of Object)

        Params.AddRange(MyBase.GetPropBag())

        Params.Add(IsInited)
        Params.Add(IsLoaded)
        Params.Add(IsConverted)
        Params.Add(FileType)
        Params.Add(Filename)
        Params.Add(IsWaveformCached)
        Params.Add(RomPath)
        Params.Add(OriginalDataRomOffset)
        Params.Add(OriginalDataRomLength)
        Params.Add(OriginalDataSpcAddress)
        Params.Add(OriginalDataSpcLength)
        Params.Add(LoadedHash)
        Params.Add(NspcIndex)
        Params.Add(LoopPoint)

        Return Params.ToArray()
    End Function

    ''' <summary>
    ''' Flags and settings go through their properties, with LoopPoint(False) so the new item raises
    ''' no change event, and both arrays are copied with BufferCopy rather than shared. IsConverting
    ''' is left False.
    ''' </summary>
    Protected Friend Overrides Function MakeDeepCopy() As SMME.Project.ProjectItem
        Dim Result As New SoundFile
        DeepCopyBasePropsTo(Result)

        Result.IsInited = Me.IsInited
        Result.IsLoaded = Me.IsLoaded
        Result.IsConverted = Me.IsConverted
        Result.FileType = Me.FileType
        Result.Filename = Me.Filename
        Result.IsWaveformCached = Me.IsWaveformCached
        Result.RomPath = Me.RomPath
        Result.OriginalDataRomOffset = Me.OriginalDataRomOffset
        Result.OriginalDataRomLength = Me.OriginalDataRomLength
        Result.OriginalDataSpcAddress = Me.OriginalDataSpcAddress
        Result.OriginalDataSpcLength = Me.OriginalDataSpcLength
        Result.NspcIndex = Me.NspcIndex
        Result.LoopPoint(False) = Me.LoopPoint()
        Result.LoadedHash = Me.LoadedHash
        If Me._BrrData IsNot Nothing Then Result._BrrData = BufferCopy(Me._BrrData)
        If Me._WaveData IsNot Nothing Then Result._WaveData = BufferCopy(Me._WaveData)


        Return Result
    End Function
    ''' <summary>
    ''' Item must be a SoundFile or the DirectCast throws; a source array that is Nothing also
    ''' clears this item's array, so nothing stale remains.
    ''' </summary>
    Protected Friend Overrides Sub ShallowCopyFrom(Item As ProjectItem)
        ShallowCopyBasePropsFrom(Item)
        Dim SfItem As SoundFile = DirectCast(Item, SoundFile)

        Me.IsInited = SfItem.IsInited
        Me.IsLoaded = SfItem.IsLoaded
        Me.IsConverted = SfItem.IsConverted
        Me.FileType = SfItem.FileType
        Me.Filename = SfItem.Filename
        Me.IsWaveformCached = SfItem.IsWaveformCached
        Me.RomPath = SfItem.RomPath
        Me.OriginalDataRomOffset = SfItem.OriginalDataRomOffset
        Me.OriginalDataRomLength = SfItem.OriginalDataRomLength
        Me.OriginalDataSpcAddress = SfItem.OriginalDataSpcAddress
        Me.OriginalDataSpcLength = SfItem.OriginalDataSpcLength
        Me.NspcIndex = SfItem.NspcIndex
        Me.LoopPoint(False) = SfItem.LoopPoint()
        Me.LoadedHash = SfItem.LoadedHash
        If SfItem._BrrData IsNot Nothing Then Me._BrrData = BufferCopy(SfItem._BrrData) Else Me._BrrData = Nothing
        If SfItem._WaveData IsNot Nothing Then Me._WaveData = BufferCopy(SfItem._WaveData) Else Me._WaveData = Nothing

    End Sub

    ''' <summary>
    ''' Assigns backing fields directly, bypassing the setters, so no silent block is inserted, no
    ''' loop bits are rewritten and no change events fire; the copy is attached to the given project
    ''' and collection.
    ''' </summary>
    Public Function MakeDeepCopy2(ByVal Project As Project, ByVal Collection As Collection) As SoundFile
        Dim NewSong As New SoundFile()
        Me.DeepCopyBasePropsTo2(NewSong)
        With NewSong
            .Project = Project
            .ParentItem = Collection
            .ParentFileIndex = Collection.ParentFileIndex

            ._BrrData = BufferCopy(Me._BrrData)
            ._Filename = MakeCopy(Me._Filename)
            ._FileType = Me._FileType
            ._IsConverted = Me._IsConverted
            ._IsInited = Me._IsInited
            ._IsLoaded = Me._IsLoaded
            ._IsWaveformCached = Me._IsWaveformCached
            ._LoadedHash = Me._LoadedHash
            ._LoopPoint = Me._LoopPoint
            ._NspcIndex = Me._NspcIndex
            ._OriginalDataRomLength = Me._OriginalDataRomLength
            ._OriginalDataRomOffset = Me._OriginalDataRomOffset
            ._OriginalDataSpcAddress = Me._OriginalDataSpcAddress
            ._OriginalDataSpcLength = Me._OriginalDataSpcLength
            ._RomPath = Me._RomPath
            ._WaveData = BufferCopy(Me._WaveData)

        End With
        Return NewSong
    End Function

    ''' <summary>Creates a copy for a new collection.</summary>
    Public Function MakeCopyForOtherCollection(ByVal Project As Project, ByVal Collection As Collection) As SoundFile
        Dim NewSong As New SoundFile()
        Me.CopyForOtherCollectionTo(NewSong)
        With NewSong
            .Project = Project
            .ParentItem = Collection
            .ParentFileIndex = Collection.ParentFileIndex

            ._BrrData = BufferCopy(Me._BrrData)
            ._Filename = MakeCopy(Me._Filename)
            ._FileType = Me._FileType
            ._IsConverted = Me._IsConverted
            ._IsInited = Me._IsInited
            ._IsLoaded = Me._IsLoaded
            ._IsWaveformCached = Me._IsWaveformCached
            ._LoadedHash = Me._LoadedHash
            ._LoopPoint = Me._LoopPoint
            ._NspcIndex = Me._NspcIndex
            ._OriginalDataRomLength = Me._OriginalDataRomLength
            ._OriginalDataRomOffset = Me._OriginalDataRomOffset
            ._OriginalDataSpcAddress = Me._OriginalDataSpcAddress
            ._OriginalDataSpcLength = Me._OriginalDataSpcLength
            ._RomPath = Me._RomPath
            ._WaveData = BufferCopy(Me._WaveData)

        End With
        Return NewSong
    End Function

    ''' <summary>
    ''' Reads fields in the order WriteToProjectFile writes them. RomPath is not stored, so a RomBrr
    ''' item needs RomPath assigned before its data is accessed.
    ''' </summary>
    Public Shared Function ReadFromProjectFile(ByVal br As BinaryReader) As SoundFile
        Dim NewSoundFile As New SoundFile()

        NewSoundFile.CommonReadFromProjectFile(br)

        NewSoundFile.NspcIndex = br.ReadInt32()
        NewSoundFile.FileType = br.ReadByte()

        NewSoundFile.Filename = br.ReadString()

        NewSoundFile.LoopPoint(False) = br.ReadInt32()

        If NewSoundFile.FileType = SoundFileTypes.RomBrr Then
            NewSoundFile.OriginalDataRomOffset = br.ReadInt32()
            NewSoundFile.OriginalDataRomLength = br.ReadInt32()
            NewSoundFile.OriginalDataSpcAddress = br.ReadInt32()
            NewSoundFile.OriginalDataSpcLength = br.ReadInt32()
        ElseIf NewSoundFile.FileType = SoundFileTypes.FileBrr Then
            ' The second stored filename replaces the one read a few lines above.
            NewSoundFile.Filename = br.ReadString()
        ElseIf NewSoundFile.FileType = SoundFileTypes.FileWav Then
            NewSoundFile.Filename = br.ReadString()
        End If

        ' The item is marked ready but holds no data, so samples are loaded on the first BrrData
        ' or WaveData access.
        NewSoundFile.IsInited = True
        NewSoundFile.IsLoaded = False
        NewSoundFile.IsConverted = False

        Return NewSoundFile
    End Function

    ''' <summary>
    ''' Load the SoundFile information from any kind of file; return Nothing if this file is not convertible to a SoundFile
    ''' </summary>
    ''' <remarks>Imports a valid Brr or Wav file.</remarks>
    Public Shared Function ImportFromFile(ByVal FilePath As String) As SoundFile
        'Exit if file is not there
        If Not IO.File.Exists(FilePath) Then Return Nothing

        ' GetSoundFileType never reports RomBrr for a file; that case is listed only so that it
        ' also returns Nothing.
        Select Case GetSoundFileType(FilePath)
            Case SoundFileTypes.FileBrr
                Return ImportBrrFromFile(FilePath)
            Case SoundFileTypes.FileWav
                Return ImportWavFromFile(FilePath)
            Case SoundFileTypes.FileUnknown, SoundFileTypes.RomBrr
                Return Nothing
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Only the bare file name is kept, and FullFilePath resolves it against the project folder, so
    ''' the file must be in that folder when the data is first read. The BRR import starts out
    ''' unlooped and unloaded.
    ''' </summary>
    Public Shared Function ImportBrrFromFile(ByVal FilePath As String) As SoundFile

        Dim NewSong As New SoundFile()
        NewSong.Name = IO.Path.GetFileNameWithoutExtension(FilePath)
        NewSong.Filename = IO.Path.GetFileName(FilePath)
        NewSong.FileType = SoundFileTypes.FileBrr
        NewSong.IsLooped = False
        NewSong.IsConverted = False
        NewSong.IsLoaded = False
        NewSong.IsInited = True

        Return NewSong
    End Function
    ''' <summary>
    ''' Same as ImportBrrFromFile except for FileType; the samples are read from the WAV only on
    ''' first access.
    ''' </summary>
    Public Shared Function ImportWavFromFile(ByVal FilePath As String) As SoundFile

        Dim NewSong As New SoundFile()
        NewSong.Name = IO.Path.GetFileNameWithoutExtension(FilePath)
        NewSong.Filename = IO.Path.GetFileName(FilePath)
        NewSong.FileType = SoundFileTypes.FileWav
        NewSong.IsLooped = False
        NewSong.IsConverted = False
        NewSong.IsLoaded = False
        NewSong.IsInited = True


        Return NewSong
    End Function

    ''' <summary>
    ''' Any failure to open the file, such as a bad path or a denied access, maps to FileUnknown;
    ''' otherwise the stream overload decides and the stream is closed afterwards.
    ''' </summary>
    Public Shared Function GetSoundFileType(ByVal Path As String) As SoundFileTypes
        Dim fs As FileStream = Nothing
        Try
            ' The file is opened for reading only and shares access with other processes.
            fs = New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Catch ex As Exception
            Return SoundFileTypes.FileUnknown
        End Try

        GetSoundFileType = GetSoundFileType(fs)

        fs.Close()
    End Function
    ''' <summary>
    ''' The stream position is pushed before reading and popped in Finally, so it is restored on
    ''' every return path. The BinaryReader is not closed, which leaves fs open for the caller.
    ''' </summary>
    Public Shared Function GetSoundFileType(ByVal fs As FileStream) As SoundFileTypes
        fs.PushPosition()
        Try
            Dim br As New BinaryReader(fs)

            'check for RIFF header
            fs.Position = 0
            ' A file that starts with the four bytes "RIFF" is treated as WAV.
            Dim Header() As Byte = br.ReadBytes(4)
            If CheckSignature(Header, "RIFF") Then
                Return SoundFileTypes.FileWav
            End If

            'file size must be divisible by 9
            If fs.Length Mod 9 = 0 Then
                'no way to check for BRR from within, so just assume it is
                Return SoundFileTypes.FileBrr
            End If

        Catch ex As Exception
            'Unknown format
            Return SoundFileTypes.FileUnknown
        Finally
            fs.PopPosition()
        End Try

        ' A non-RIFF file whose length is a multiple of 9 is assumed to be BRR: 900 bytes gives
        ' FileBrr, while 901 bytes gives FileUnknown.
        Return SoundFileTypes.FileUnknown
    End Function

End Class
End Namespace
