' Holds one instrument's sound settings as a project item: an ADSR or gain envelope, a two-byte
' pitch multiplier and a link to a sound file. The Make* functions pack these settings into an
' ADSR word, a gain byte and a pitch word. Editors change values through the Set* methods, which
' store through the plain properties and then raise a content change; the properties alone raise
' nothing. The SoundFile setter keeps the file's UsedBy list in step with the link, but the
' project file stores only the file's index, which ReadFromProjectFile leaves in
' SoundFileFileIndex. The copy methods move the envelope and pitch fields either through the
' setters or straight into fields for a given project and collection. InstrumentRef records an
' instrument's indexes and creation state as flags.
Imports SMME.Project

Namespace Project
<System.Diagnostics.DebuggerDisplay("{Name}")> _
Public Class Instrument
    Inherits ProjectItem

#Region "Constants"
    ''' <summary>
    ''' SetDefaults copies these into PitchMultMajor and PitchMultMinor.
    ''' </summary>
    Public Const MatchingPitchMajor As Byte = 3
    Public Const MatchingPitchMinor As Byte = 212
#End Region

#Region "Subtypes"
    ''' <summary>
    ''' Mode decides whether MakeAdsrWord sets the 0x8000 flag; in Gain mode that bit stays clear.
    ''' </summary>
    Public Enum Modes As Integer
        Gain = 0
        ADSR = 1
    End Enum
    ''' <summary>
    ''' Each value picks the high-bit prefix that MakeGainByte puts above the level. The values are
    ''' also saved and read as Int32 in the project file, so renumbering them would change how saved
    ''' files load.
    ''' </summary>
    Public Enum GainModes As Integer
        Direct = 0
        LinearIncrease = 1
        BentIncrease = 2
        LinearDecrease = 3
        ExponentialDecrease = 4
    End Enum
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property ItemType() As ProjectItemTypes
        Get
            Return ProjectItemTypes.Instrument
        End Get
    End Property
    Protected Overrides ReadOnly Property ValidCreationTypes() As ProjectItemCreationTypes()
        Get
            Return New ProjectItemCreationTypes() {ProjectItemCreationTypes.Deleted, _
                                                   ProjectItemCreationTypes.FromScratch, _
                                                   ProjectItemCreationTypes.Modified, _
                                                   ProjectItemCreationTypes.Unmodified}
        End Get
    End Property
    ''' <summary>
    ''' The owning collection works out the position on each read; it is not stored.
    ''' </summary>
    Public Overrides ReadOnly Property ItemIndex() As Integer
        Get
            Return Collection.GetInstrumentItemIndex(Me)
        End Get
    End Property

    Private _SoundFile As SoundFile
    Public Property SoundFile() As SoundFile
        Get
            Return _SoundFile
        End Get
        Set(ByVal value As SoundFile)
            ' Only on a real change does the instrument leave the old file's UsedBy list and join
            ' the new one's, so both files' back-references match the link. A side that is Nothing
            ' is skipped.
            If Diff(_SoundFile, value) Then
                If Not _SoundFile Is Nothing Then _SoundFile.UsedBy.Remove(Me)
                _SoundFile = value
                If Not _SoundFile Is Nothing Then _SoundFile.UsedBy.Add(Me)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns -1 when no sound file is linked; otherwise it returns the file's loop point, and
    ''' CShort throws if that value lies outside the Short range.
    ''' </summary>
    Public ReadOnly Property LoopPoint() As Short
        Get
            If _SoundFile Is Nothing Then Return -1
            Return CShort(_SoundFile.LoopPoint(True))
        End Get
    End Property
    Public ReadOnly Property IsLooped() As Boolean
        Get
            Return Not _SoundFile Is Nothing AndAlso _SoundFile.IsLooped
        End Get
    End Property

    Private _UsedBy As List(Of [Event])
    Public Property UsedBy() As List(Of [Event])
        Get
            Return _UsedBy
        End Get
        Set(ByVal value As List(Of [Event]))
            _UsedBy = value
        End Set
    End Property
    Private _Mode As Modes
    Public Property Mode() As Modes
        Get
            Return _Mode
        End Get
        Set(ByVal value As Modes)
            _Mode = value
        End Set
    End Property
    Private _GainMode As GainModes
    Public Property GainMode() As GainModes
        Get
            Return _GainMode
        End Get
        Set(ByVal value As GainModes)
            _GainMode = value
        End Set
    End Property
    Private _GainLevel As Byte
    Public Property GainLevel() As Byte
        Get
            Return _GainLevel
        End Get
        Set(ByVal value As Byte)
            _GainLevel = value
        End Set
    End Property

    Private _AdsrAttack As Byte
    Public Property AdsrAttack() As Byte
        Get
            Return _AdsrAttack
        End Get
        Set(ByVal value As Byte)
            _AdsrAttack = value
        End Set
    End Property
    Private _AdsrDecay As Byte
    Public Property AdsrDecay() As Byte
        Get
            Return _AdsrDecay
        End Get
        Set(ByVal value As Byte)
            _AdsrDecay = value
        End Set
    End Property
    Private _AdsrSustain As Byte
    Public Property AdsrSustain() As Byte
        Get
            Return _AdsrSustain
        End Get
        Set(ByVal value As Byte)
            _AdsrSustain = value
        End Set
    End Property
    Private _AdsrRelease As Byte
    Public Property AdsrRelease() As Byte
        Get
            Return _AdsrRelease
        End Get
        Set(ByVal value As Byte)
            _AdsrRelease = value
        End Set
    End Property

    Private _PitchMultMajor As Byte
    Public Property PitchMultMajor() As Byte
        Get
            Return _PitchMultMajor
        End Get
        Set(ByVal value As Byte)
            _PitchMultMajor = value
        End Set
    End Property
    Private _PitchMultMinor As Byte
    Public Property PitchMultMinor() As Byte
        Get
            Return _PitchMultMinor
        End Get
        Set(ByVal value As Byte)
            _PitchMultMinor = value
        End Set
    End Property

    Private _SoundFileFileIndex As Integer
    Public Property SoundFileFileIndex() As Integer
        Get
            Return _SoundFileFileIndex
        End Get
        Set(ByVal value As Integer)
            _SoundFileFileIndex = value
        End Set
    End Property
    Private _NspcIndex As Integer
    Public Property NspcIndex() As Integer
        Get
            Return _NspcIndex
        End Get
        Set(ByVal value As Integer)
            _NspcIndex = value
        End Set
    End Property

    Public ReadOnly Property HasSoundFile() As Boolean
        Get
            Return Not _SoundFile Is Nothing
        End Get
    End Property
    ''' <summary>
    ''' True only for common items with NspcIndex from 0 to 23; for example, 5 gives True, while 24
    ''' or the constructor's -1 gives False.
    ''' </summary>
    Public ReadOnly Property IsShared() As Boolean
        Get
            Return NspcIndex >= 0 AndAlso NspcIndex < 24 AndAlso IsCommonItem
        End Get
    End Property
    ''' <summary>
    ''' Tags any common item with " (shared)" whatever its NspcIndex, so this can disagree with
    ''' IsShared.
    ''' </summary>
    Public ReadOnly Property GlobalName() As String
        Get
            Return If(IsCommonItem, Name & " (shared)", Name)
        End Get
    End Property
    Private _InstrumentId As Integer
    Public Property InstrumentId() As Integer
        Get
            Return _InstrumentId
        End Get
        Set(ByVal value As Integer)
            _InstrumentId = value
        End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' With -1 here, IsShared stays False until a slot is set. UsedBy starts as an empty list, not
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        NspcIndex = -1
        InstrumentId = -1
        UsedBy = New List(Of [Event])
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' After the common header the order is InstrumentId, the sound file index (-1 when none),
    ''' NspcIndex, then Mode and GainMode as Int32, then the seven envelope and pitch bytes.
    ''' ReadFromProjectFile reads the same order, so the two must change together.
    ''' </summary>
    Public Overrides Sub WriteToProjectFile(ByVal bw As System.IO.BinaryWriter)
        CommonWriteToProjectFile(bw)

        WriteInt32(bw, InstrumentId)
        If SoundFile Is Nothing Then
            WriteInt32(bw, -1)
        Else
            bw.Write(SoundFile.FileIndex)
        End If
        bw.Write(NspcIndex)

        bw.Write(CInt(Mode))
        bw.Write(CInt(GainMode))
        bw.Write(GainLevel)
        bw.Write(AdsrAttack)
        bw.Write(AdsrDecay)
        bw.Write(AdsrSustain)
        bw.Write(AdsrRelease)
        bw.Write(PitchMultMajor)
        bw.Write(PitchMultMinor)
    End Sub

    ''' <summary>
    ''' Puts attack in bits 8-11, decay in 12-14, sustain in 5-7 and release in 0-4, masking off
    ''' extra bits, then adds 0x8000 in ADSR mode and swaps the bytes. With the defaults (F, 7, 7,
    ''' 0, ADSR) the word is 0x7FE0, then 0xFFE0 with the flag, then 0xE0FF after the swap.
    ''' </summary>
    Function MakeAdsrWord() As UInt16
        Dim res As UInt16 = (CUShort(AdsrAttack And &HF) << 8) _
                            Or (CUShort(AdsrDecay And &H7) << 12) _
                            Or (CUShort(AdsrSustain And &H7) << 5) _
                            Or (CUShort(AdsrRelease And &H1F) << 0)
        If Mode = Modes.ADSR Then res = res Or &H8000
        ' After the swap, the byte holding the flag, decay and attack is the low byte, and the
        ' sustain/release byte is the high byte.
        res = (res And &HFF) << 8 Or (res And &HFF00) >> 8
        Return res
    End Function
    ''' <summary>
    ''' Direct mode keeps seven level bits with bit 7 clear. The other modes put a fixed three-bit
    ''' prefix over five level bits; for example, LinearIncrease with level 0x25 gives 0xC0 Or 0x05
    ''' = 0xC5. A GainMode outside the enum, such as one read from a file, throws.
    ''' </summary>
    Function MakeGainByte() As Byte
        Select Case GainMode
            Case GainModes.Direct : Return GainLevel And &H7F
            Case GainModes.LinearIncrease : Return &HC0 Or (GainLevel And &H1F)
            Case GainModes.BentIncrease : Return &HE0 Or (GainLevel And &H1F)
            Case GainModes.LinearDecrease : Return &H80 Or (GainLevel And &H1F)
            Case GainModes.ExponentialDecrease : Return &HA0 Or (GainLevel And &H1F)
            Case Else : Throw New Exception("Invalid gain mode")
        End Select
    End Function
    ''' <summary>
    ''' Minor goes in the high byte and major in the low byte, so major 1 with minor 0x20 gives
    ''' 0x2001.
    ''' </summary>
    Function MakePitchWord() As UInt16
        Return (CUShort(PitchMultMinor) << 8) Or CUShort(PitchMultMajor)
    End Function

    ''' <summary>
    ''' Each Set* method stores through the plain property and then raises a content change; the
    ''' parameter has the property's name, hence Me.
    ''' </summary>
    Public Sub SetMode(ByVal Mode As Modes)
        Me.Mode = Mode
        RaiseContentChanged()
    End Sub
    Public Sub SetGainMode(ByVal GainMode As GainModes)
        Me.GainMode = GainMode
        RaiseContentChanged()
    End Sub

    Public Sub SetGainLevel(ByVal Level As Byte)
        Me.GainLevel = Level
        RaiseContentChanged()
    End Sub

    Public Sub SetAttack(ByVal Level As Byte)
        Me.AdsrAttack = Level
        RaiseContentChanged()
    End Sub
    Public Sub SetDecay(ByVal Level As Byte)
        Me.AdsrDecay = Level
        RaiseContentChanged()
    End Sub
    Public Sub SetSustain(ByVal Level As Byte)
        Me.AdsrSustain = Level
        RaiseContentChanged()
    End Sub
    Public Sub SetRelease(ByVal Level As Byte)
        Me.AdsrRelease = Level
        RaiseContentChanged()
    End Sub

    Public Sub SetPitchMajor(ByVal Value As Byte)
        Me.PitchMultMajor = Value
        RaiseContentChanged()
    End Sub
    Public Sub SetPitchMinor(ByVal Value As Byte)
        Me.PitchMultMinor = Value
        RaiseContentChanged()
    End Sub

    Public Sub SetSoundFile(ByVal sf As SoundFile)
        Me.SoundFile = sf
        RaiseContentChanged()
    End Sub


    ''' <summary>
    ''' Clearing goes through the SoundFile setter, so the instrument also leaves its previous
    ''' file's UsedBy list. NspcIndex and InstrumentId keep their values.
    ''' </summary>
    Public Overrides Sub SetDefaults()
        MyBase.SetDefaults()
        SoundFile = Nothing
        Mode = Modes.ADSR
        GainMode = GainModes.Direct
        GainLevel = &H7F
        AdsrAttack = &HF
        AdsrDecay = &H7
        AdsrSustain = &H7
        AdsrRelease = &H0
        PitchMultMajor = MatchingPitchMajor
        PitchMultMinor = MatchingPitchMinor
    End Sub

    <Obsolete("Unused?")> Public Function ToInstRef() As InstrumentRef
        Return New InstrumentRef(Me)
    End Function

<Obsolete("Old, but keep for now in case there are problems with new one")> _
    Public Overrides Sub RevertToBaseRom_Old()
        If Creation = ProjectItemCreationTypes.Deleted Then
            If Collection.NumAvailableInstrumentSlots < 1 Then
                MsgBox("Cannot undelete. There are too many instruments in the collection.", MsgBoxStyle.Critical, "Error")
                Exit Sub
            End If
        End If
        MyBase.RevertToBaseRom_Old()
    End Sub
    ''' <summary>
    ''' Undeleting needs a free instrument slot in the collection. Without one, the user sees an
    ''' error box and the base revert does not run. Other creation types go straight to the base.
    ''' </summary>
    Public Overrides Sub RevertToBaseRom()
        If Creation = ProjectItemCreationTypes.Deleted Then
            If Collection.NumAvailableInstrumentSlots < 1 Then
                MsgBox("Cannot undelete. There are too many instruments in the collection.", MsgBoxStyle.Critical, "Error")
                Exit Sub
            End If
        End If
        MyBase.RevertToBaseRom()
    End Sub

    ''' <summary>
    ''' Clearing through the setter also removes this instrument from the file's UsedBy list.
    ''' </summary>
    Public Sub UnlinkSoundFile()
        If Not HasSoundFile Then Exit Sub
        SoundFile = Nothing
    End Sub
    ''' <summary>
    ''' The result is the SPC data of a temporary song built for this instrument with the given note
    ''' value and volume.
    ''' </summary>
    Public Function ExportSpcData(ByVal NoteValue As Integer, ByVal Volume As Integer) As Byte()
        Dim TempSong As Song = Project.MakeTempProjectForInstrument(Me, NoteValue, Volume)
        Return TempSong.ExportSpcDataNoPreExport()
    End Function


#Region "Deep Copy"

    ''' <summary>
    ''' Base values come first, then this item's. The bag includes the derived LoopPoint, IsLooped
    ''' and ItemIndex, so changing the linked file's loop or moving the item within its collection
    ''' also changes the bag.
    ''' </summary>
    Protected Overrides Function GetPropBag() As Object()
        Dim lst As New List(Of Object)
        lst.AddRange(MyBase.GetPropBag())

        lst.Add(LoopPoint)
        lst.Add(IsLooped)

        lst.Add(Mode)
        lst.Add(GainMode)
        lst.Add(GainLevel)
        lst.Add(AdsrAttack)
        lst.Add(AdsrDecay)
        lst.Add(AdsrSustain)
        lst.Add(AdsrRelease)
        lst.Add(PitchMultMajor)
        lst.Add(PitchMultMinor)

        lst.Add(SoundFileFileIndex)
        lst.Add(NspcIndex)

        lst.Add(ItemIndex)
        Return lst.ToArray()
    End Function

    ''' <summary>
    ''' Copies through the setters. The sound file travels only as SoundFileFileIndex, so the copy
    ''' has no SoundFile link, and its InstrumentId stays -1 from the constructor.
    ''' </summary>
    Protected Friend Overrides Function MakeDeepCopy() As ProjectItem
        Dim c As New Instrument

        DeepCopyBasePropsTo(c)

        c.Mode = Mode
        c.GainMode = GainMode
        c.GainLevel = GainLevel
        c.AdsrAttack = AdsrAttack
        c.AdsrDecay = AdsrDecay
        c.AdsrSustain = AdsrSustain
        c.AdsrRelease = AdsrRelease
        c.PitchMultMajor = PitchMultMajor
        c.PitchMultMinor = PitchMultMinor
        c.SoundFileFileIndex = SoundFileFileIndex
        c.NspcIndex = NspcIndex
        Return c
    End Function
    Protected Friend Overrides Sub ShallowCopyFrom(ByVal Item As ProjectItem)
        ShallowCopyBasePropsFrom(Item)

        ' Item must be an Instrument; this implicit cast throws otherwise.
        Dim c As Instrument = Item
        Mode = c.Mode
        GainMode = c.GainMode
        GainLevel = c.GainLevel
        AdsrAttack = c.AdsrAttack
        AdsrDecay = c.AdsrDecay
        AdsrSustain = c.AdsrSustain
        AdsrRelease = c.AdsrRelease
        PitchMultMajor = c.PitchMultMajor
        PitchMultMinor = c.PitchMultMinor
        SoundFileFileIndex = c.SoundFileFileIndex
        NspcIndex = c.NspcIndex
        ' The base item's sound file belongs to the base project: the one in its place in this
        ' project is linked instead.
        If c.SoundFile IsNot Nothing AndAlso Project IsNot Nothing Then
            ' Looks in this project's collection at the source file's CollectionIndex for the
            ' first file with the same OriginalName. If none matches, the current link is kept.
            Dim sf = Project.Collections(c.SoundFile.Collection.CollectionIndex).SoundFiles.FirstOrDefault(Function(s) s.OriginalName = c.SoundFile.OriginalName)
            If sf IsNot Nothing Then SoundFile = sf
        End If
    End Sub

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, and places the copy in the given project
    ''' and collection, taking ParentFileIndex from that collection. Only the sound file index is
    ''' copied; no SoundFile is linked.
    ''' </summary>
    Public Function MakeDeepCopy2(ByVal Project As Project, ByVal Collection As Collection) As Instrument
        Dim c As New Instrument

        DeepCopyBasePropsTo2(c)

        With c
            .Project = Project
            .ParentItem = Collection
            .ParentFileIndex = Collection.ParentFileIndex
            ._AdsrAttack = _AdsrAttack
            ._AdsrDecay = _AdsrDecay
            ._AdsrRelease = _AdsrRelease
            ._AdsrSustain = _AdsrSustain
            ._GainLevel = _GainLevel
            ._GainMode = _GainMode
            ._Mode = _Mode
            ._NspcIndex = _NspcIndex
            ._PitchMultMajor = _PitchMultMajor
            ._PitchMultMinor = _PitchMultMinor
            ._SoundFileFileIndex = _SoundFileFileIndex
        End With
        Return c
    End Function
    ''' <summary>
    ''' Same field copy as MakeDeepCopy2 except for two things: the base properties come from
    ''' CopyForOtherCollectionTo, and SoundFileFileIndex is not copied, so it stays 0.
    ''' </summary>
    Public Function MakeCopyForOtherCollection(ByVal Project As Project, ByVal Collection As Collection) As Instrument
        Dim c As New Instrument

        CopyForOtherCollectionTo(c)

        With c
            .Project = Project
            .ParentItem = Collection
            .ParentFileIndex = Collection.ParentFileIndex
            ._AdsrAttack = _AdsrAttack
            ._AdsrDecay = _AdsrDecay
            ._AdsrRelease = _AdsrRelease
            ._AdsrSustain = _AdsrSustain
            ._GainLevel = _GainLevel
            ._GainMode = _GainMode
            ._Mode = _Mode
            ._NspcIndex = _NspcIndex
            ._PitchMultMajor = _PitchMultMajor
            ._PitchMultMinor = _PitchMultMinor
        End With
        Return c
    End Function

#End Region

#Region "IO"
    ''' <summary>
    ''' Reads in the order WriteToProjectFile writes. The sound file is known only by index here:
    ''' the index goes to SoundFileFileIndex and SoundFile stays unset. Mode and GainMode accept any
    ''' Int32 without a check.
    ''' </summary>
    Public Shared Function ReadFromProjectFile(ByVal br As System.IO.BinaryReader) As Instrument
        Dim res As New Instrument
        res.CommonReadFromProjectFile(br)

        res.InstrumentId = br.ReadInt32
        res.SoundFileFileIndex = br.ReadInt32
        res.NspcIndex = br.ReadInt32

        res.Mode = br.ReadInt32
        res.GainMode = br.ReadInt32
        res.GainLevel = br.ReadByte
        res.AdsrAttack = br.ReadByte
        res.AdsrDecay = br.ReadByte
        res.AdsrSustain = br.ReadByte
        res.AdsrRelease = br.ReadByte
        res.PitchMultMajor = br.ReadByte
        res.PitchMultMinor = br.ReadByte

        Return res
    End Function
#End Region
#End Region

End Class

<Obsolete("Unused?")> Public Class InstrumentRef
    Private _Instrument As Instrument
    Property Instrument() As Instrument
        Get
            Return _Instrument
        End Get
        Set(ByVal value As Instrument)
            _Instrument = value
        End Set
    End Property
    Private _IsCommon As Boolean
    Property IsCommon() As Boolean
        Get
            Return _IsCommon
        End Get
        Set(ByVal value As Boolean)
            _IsCommon = value
        End Set
    End Property
    Private _IsOriginal As Boolean
    Property IsOriginal() As Boolean
        Get
            Return _IsOriginal
        End Get
        Set(ByVal value As Boolean)
            _IsOriginal = value
        End Set
    End Property
    Private _IsFromOriginal As Boolean
    Property IsFromOriginal() As Boolean
        Get
            Return _IsFromOriginal
        End Get
        Set(ByVal value As Boolean)
            _IsFromOriginal = value
        End Set
    End Property
    Private _FileIndex As Integer
    Property FileIndex() As Integer
        Get
            Return _FileIndex
        End Get
        Set(ByVal value As Integer)
            _FileIndex = value
        End Set
    End Property
    Private _NspcIndex As Integer
    Property NspcIndex() As Integer
        Get
            Return _NspcIndex
        End Get
        Set(ByVal value As Integer)
            _NspcIndex = value
        End Set
    End Property
    Private _OriginalRomAddress As Integer
    Property OriginalRomAddress() As Integer
        Get
            Return _OriginalRomAddress
        End Get
        Set(ByVal value As Integer)
            _OriginalRomAddress = value
        End Set
    End Property

    Sub New()
        FileIndex = -1
        Instrument = Nothing
        IsCommon = False
        NspcIndex = -1
        OriginalRomAddress = -1
        IsOriginal = False
        IsFromOriginal = False
    End Sub
    ''' <summary>
    ''' Instrument must not be Nothing. Only Unmodified counts as original, and every creation type
    ''' except FromScratch counts as coming from the original; any other value throws.
    ''' </summary>
    Sub New(ByVal Instrument As Instrument)
        FileIndex = Instrument.FileIndex
        Me.Instrument = Instrument
        IsCommon = Instrument.IsCommonItem
        NspcIndex = Instrument.NspcIndex
        OriginalRomAddress = Instrument.OriginalRomAddress
        Select Case Instrument.Creation
            Case ProjectItemCreationTypes.Deleted
                IsOriginal = False
                IsFromOriginal = True
            Case ProjectItemCreationTypes.FromScratch
                IsOriginal = False
                IsFromOriginal = False
            Case ProjectItemCreationTypes.Modified
                IsOriginal = False
                IsFromOriginal = True
            Case ProjectItemCreationTypes.Unmodified
                IsOriginal = True
                IsFromOriginal = True
            Case Else
                Throw New Exception("Invalid creation value")
        End Select
    End Sub
End Class

End Namespace
