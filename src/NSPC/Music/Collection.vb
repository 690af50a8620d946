' Gathers one music set: songs, track routines keyed by SPC address, instruments, samples and
' sample data keyed by SPC address. The Used properties filter the 39-slot instrument and sample
' arrays down to populated entries. ExpandAllRoutines finds every track routine through the songs'
' sheets, inlines subroutine calls via ExpandRoutine, and prunes the rest. MakeExpandedCopy runs
' that expansion on a deep copy from MakeCopy, leaving this instance unchanged.
Namespace NSPC.Music
<System.Diagnostics.DebuggerDisplay("Index:{CollectionIndex} Songs:{Songs.Length} Routines:{Routines.Count} Instruments:{Instruments.Length}({UsedInstruments.Length} used) Samples:{Samples.Length}({UsedSamples.Length} used)")> _
Public Class Collection
    Inherits MusicObject

    Public Property CollectionIndex As Integer
    Public Property IsCommon As Boolean

    Public Property NoteVolumes As Byte()
    Public Property NoteRings As Byte()

    Public Property Instruments As Instrument()
    Public Property Samples As Sample()
    Public Property SampleDict As Dictionary(Of UInt16, SampleData)
    Public Property Songs As Song()
    Public Property Routines As Dictionary(Of UInt16, Routine)

    Public ReadOnly Property UsedInstruments As Instrument()
        Get
            Dim l As New List(Of Instrument)
            ' Scans exactly indices 0 to 38, so Instruments must hold at least 39 entries; empty
            ' slots are dropped and the result keeps slot order.
            For i As Integer = 0 To 38
                If Instruments(i) IsNot Nothing Then l.Add(Instruments(i))
            Next
            Return l.ToArray
        End Get
    End Property
    Public ReadOnly Property UsedSamples As Sample()
        Get
            Dim l As New List(Of Sample)
            For i As Integer = 0 To 38
                If Samples(i) IsNot Nothing Then l.Add(Samples(i))
            Next
            Return l.ToArray
        End Get
    End Property
    Public ReadOnly Property UsedSampleDatas As UInt16()
        Get
            Dim l As New List(Of UInt16)
            Dim UsedSamples = Me.UsedSamples
            For i As Integer = 0 To 38
                ' UsedSamples is already compacted, so the length check covers fewer than 39 used
                ' samples. A sample counts only if its data address exists in SampleDict, and a
                ' shared address appears once per sample using it.
                If UsedSamples.Length > i AndAlso UsedSamples(i) IsNot Nothing AndAlso SampleDict.ContainsKey(UsedSamples(i).SampleDataSpcAddress) Then l.Add(UsedSamples(i).SampleDataSpcAddress)
            Next
            Return l.ToArray
        End Get
    End Property

    ''' <summary>
    ''' One byte for each of the 65536 possible 16-bit SPC addresses.
    ''' </summary>
    Public Property OwnerMap As Byte() = New Byte(&HFFFF) {}

    Public Sub New()
        MyBase.New()
        Call Globals.TraceMethodStart("NSPC.Music.MusicObject.New")
        Call Globals.TraceMethodEnd()
    End Sub

    <Obsolete("not done yet")>
    Public Overrides Function ToBytes(ParamArray Params() As Object) As Byte()
        Using s As New IO.MemoryStream
            Using w As New IO.BinaryWriter(s)
                Dim ret = s.ToArray
                Call w.Close()
                Return ret
            End Using
        End Using
    End Function

    Public Function MakeExpandedCopy() As Collection
        Dim r = MakeCopy()
        Call r.ExpandAllRoutines()
        Return r
    End Function
    Public Sub ExpandAllRoutines()
        Dim l As New List(Of UInt16)
        For SongIndex As Integer = 0 To Songs.Length - 1
            Dim Song = Songs(SongIndex)
            Dim l2 As New List(Of UInt16)
            For SeqIndex As Integer = 0 To Song.Sequence.Length - 1
                Dim Sheet = Song.Sequence(SeqIndex).Sheet
                If l2.Contains(Sheet.SpcAddress) Then Continue For
                For AddrIndex = 0 To Sheet.Tracks.Length - 1
                    Dim Addr = Sheet.Tracks(AddrIndex)
                    ' Track addresses 0 and &HFFFF are skipped, and each remaining address is
                    ' recorded once even when several songs share it.
                    If Addr = 0 Or Addr = &HFFFF Then Continue For
                    If Not l.Contains(Addr) Then l.Add(Addr)
                Next
            Next
        Next

        ' Subroutines are read from Routines during this pass, so pruning must wait until every
        ' track routine has been expanded.
        For Each Addr In l
            Dim r = ExpandRoutine(Addr)
            Routines(Addr) = r
        Next

        ' Keys are copied to an array first because removing entries while enumerating the
        ' dictionary would throw. Routines reached only as subroutines are dropped here, since
        ' their instructions now sit inline in the expanded tracks.
        For Each Addr In Routines.Keys.ToArray
            If l.Contains(Addr) Then Continue For
            Routines.Remove(Addr)
        Next
    End Sub
    ''' <summary>
    ''' Builds a new Routine with the same addresses, tick length and channel. Each ExecSubroutine
    ''' is replaced by the called routine's recursively expanded instructions, repeated Times times;
    ''' a call with Times = 3 to five instructions plus Stop adds fifteen. Other instructions are
    ''' added as the same objects, not copies.
    ''' </summary>
    Public Function ExpandRoutine(ByVal Address As UInt16) As Routine
        Dim r As New Routine
        Dim d = Routines(Address)
        Dim NewInsts As New List(Of Instructions.Instruction)

        With r
            .SpcAddress = Address
            .SpcLength = d.SpcLength
            .RomAddress = d.RomAddress
            .RomOffset = d.RomOffset
            .RomLength = d.RomLength

            .TickLength = d.TickLength
            .Channel = d.Channel

            For Each Inst In d.Instructions
                If Inst.Command = Instructions.Commands.ExecSubroutine Then
                    r.HadSubroutines = True
                    Dim subr = DirectCast(Inst, Instructions.ExecSubroutine)
                    Dim insts = ExpandRoutine(subr.Address).Instructions
                    Dim times = subr.Times
                    For i = 0 To times - 1
                        For Each DoInst In insts
                            ' Exit For leaves only this pass over the subroutine, so each
                            ' repetition stops at the Stop and the next repetition starts from the
                            ' beginning.
                            If DoInst.Command = Instructions.Commands.Stop Then Exit For
                            NewInsts.Add(DoInst)
                        Next
                    Next
                Else
                    NewInsts.Add(Inst)
                End If
            Next

            .Instructions = NewInsts.ToArray
        End With

        Return r
    End Function

    ''' <summary>
    ''' Positions the collection by a LoROM address and derives the file offset from it. Unlike the
    ''' base overload, which starts from an SPC address, it zeroes the SPC fields.
    ''' </summary>
    Public Overloads Sub SetAddresses(RomAddress As UInt32, Length As UInt32)
        Me.RomAddress = RomAddress
        Me.RomOffset = Snes.SnesRom.LoROMToOffset(RomAddress)
        Me.RomLength = Length
        Me.SpcAddress = &H0
        Me.SpcLength = &H0
    End Sub

    ''' <summary>
    ''' Null arrays and dictionaries stay null. Empty instrument and sample slots stay empty at the
    ''' same index, so SampleIndex lookups still line up, and each element is copied through its own
    ''' MakeCopy. Address fields, Root and Parent are not carried over, and the copy starts with a
    ''' fresh OwnerMap.
    ''' </summary>
    Public Function MakeCopy() As Collection
        Dim l As New Collection

        With l
            .CollectionIndex = Me.CollectionIndex
            .IsCommon = Me.IsCommon

            If Me.NoteVolumes IsNot Nothing Then .NoteVolumes = Globals.BufferCopy(Me.NoteVolumes)
            If Me.NoteRings IsNot Nothing Then .NoteRings = Globals.BufferCopy(Me.NoteRings)

            If Me.Instruments IsNot Nothing Then
                Dim ia(Me.Instruments.Length - 1) As Instrument
                .Instruments = ia
                For i As Integer = 0 To Me.Instruments.Length - 1
                    If Me.Instruments(i) Is Nothing Then Continue For
                    .Instruments(i) = Me.Instruments(i).MakeCopy
                Next
            End If

            If Me.Samples IsNot Nothing Then
                Dim sa(Me.Samples.Length - 1) As Sample
                .Samples = sa
                For i As Integer = 0 To Me.Samples.Length - 1
                    If Me.Samples(i) Is Nothing Then Continue For
                    .Samples(i) = Me.Samples(i).MakeCopy
                Next
            End If

            If Me.Songs IsNot Nothing Then
                Dim sa(Me.Songs.Length - 1) As Song
                .Songs = sa
                For i As Integer = 0 To Me.Songs.Length - 1
                    If Me Is Nothing Then Continue For
                    .Songs(i) = Me.Songs(i).MakeCopy
                Next
            End If

            If Me.SampleDict IsNot Nothing Then
                .SampleDict = New Dictionary(Of UInt16, SampleData)
                For Each kvp In Me.SampleDict.Keys
                    If Me Is Nothing Then Continue For
                    .SampleDict.Add(kvp, Me.SampleDict(kvp).MakeCopy)
                Next
            End If

            If Me.Routines IsNot Nothing Then
                .Routines = New Dictionary(Of UInt16, Routine)
                For Each kvp In Me.Routines.Keys
                    If Me Is Nothing Then Continue For
                    .Routines.Add(kvp, Me.Routines(kvp).MakeCopy)
                Next
            End If
        End With

        Return l
    End Function
End Class
End Namespace
