' Models a sheet within a song: a container of Pattern children plus timing data (length in ticks
' and ticks per measure) and N-SPC address fields. Patterns are found by filtering the item's
' children, and derived values such as Extent and the start-of-sheet global events are rebuilt
' from them on each call. Project-file I/O handles the length and ticks per measure only for
' sheets created from scratch or modified. Adding and deleting patterns goes through ChildDict and
' notifies the owning project when one is attached.
Namespace Project
<System.Diagnostics.DebuggerDisplay("{Name}")>
Public Class Sheet
    Inherits ProjectItem

    'Constants
    Private Const NewSheetLength As Integer = 192
    ''' <summary>
    ''' Default timing for a new sheet: 4 ticks per beat becomes 64 ticks per measure through
    ''' TicksPerBeat, so the 192-tick default length spans three measures.
    ''' </summary>
    Private Const NewSheetTPB As Integer = 4

    'Private fields
    Private _Length As UInt32
    Private _TicksPerMeasure As UInt32 = 16UI
    Private _GlobalEvents As List(Of [Event])
    Private _NspcAddress As UInt16
    Private _NspcIndex As UInt16

    'Public properties
    Public Overrides ReadOnly Property ItemType As ProjectItemTypes
        Get
            Return ProjectItemTypes.Sheet
        End Get
    End Property
    Public Overrides ReadOnly Property ItemIndex As Integer
        Get
            Return Song.GetSheetIndex(Me)
        End Get
    End Property
    Public ReadOnly Property Patterns As Pattern()
        Get
            ' Keeps only Pattern children, in the order Children yields them, so indexes from
            ' GetPatternIndex refer to this order.
            Dim Pats As New List(Of Pattern)

            For Each Child In Me.Children
                If Child.ItemType = ProjectItemTypes.Pattern Then
                    Pats.Add(Child)
                End If
            Next

            Return Pats.ToArray
        End Get
    End Property
    Public ReadOnly Property Song As Song
        Get
            If Me.ParentItem IsNot Nothing AndAlso Me.ParentItem.ItemType = ProjectItemTypes.Song Then
                Return Me.ParentItem
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Property Length(Optional ByVal RaiseChanged As Boolean = True) As UInt32
        Get
            Return _Length
        End Get
        Set(ByVal value As UInt32)
            ' ContentChanged is raised only when SetWithDiff returns True and RaiseChanged is set.
            ' ReadFromProjectFile passes False, so loading a length raises no change.
            If Globals.SetWithDiff(_Length, value) Then
                If RaiseChanged Then Me.RaiseContentChanged()
            End If
        End Set
    End Property
    Public Property TicksPerMeasure As Integer
        Get
            Return _TicksPerMeasure
        End Get
        Set(ByVal value As Integer)
            ' Checked before the value is stored.
            If value < 4 Then Throw New Exception("invalid ticks per measure")
            If Globals.SetWithDiff(_TicksPerMeasure, value) Then
                Me.RaiseContentChanged()
            End If
        End Set
    End Property
    Public Property TicksPerBeat As Integer
        Get
            ' The division is floating-point and the result is rounded to Integer. For example, 64
            ' ticks per measure gives 4, and 72 gives 4.5, which rounds to 4 (round-half-to-even).
            Return TicksPerMeasure / 16
        End Get
        Set(ByVal value As Integer)
            ' A value below 1 makes TicksPerMeasure below 4, so its setter throws.
            TicksPerMeasure = 16 * value
        End Set
    End Property
    Public ReadOnly Property Extent As Integer
        Get
            ' Takes the largest end tick (start plus length) of any note or event in any pattern.
            ' For example, a note at tick 180 lasting 24 gives 204. With no notes or events the
            ' result is 0.
            Dim MaxExtent As Integer = 0
            Dim NoteEnd As Integer
            Dim EventEnd As Integer
            For Each Pattern In Me.Patterns
                For Each Note In Pattern.Notes
                    NoteEnd = Note.Tick + Note.Length
                    If NoteEnd > MaxExtent Then MaxExtent = NoteEnd
                Next
                For Each [Event] In Pattern.Events
                    EventEnd = [Event].Tick + [Event].Length
                    If EventEnd > MaxExtent Then MaxExtent = EventEnd
                Next
            Next
            Return MaxExtent
        End Get
    End Property
    Public ReadOnly Property WorkingLength As Integer
        Get
            ' Lets content run past the nominal length: with Length 192 and Extent 204 this
            ' returns 204.
            Return Math.Max(Length(), Extent)
        End Get
    End Property
    <Obsolete("Planned for future")>
    Public Property GlobalEvents As List(Of [Event])
        Get
            Return _GlobalEvents
        End Get
        Set(ByVal value As List(Of [Event]))
            _GlobalEvents = value
        End Set
    End Property
    Public Property NspcAddress As UInt16
        Get
            Return _NspcAddress
        End Get
        Set(ByVal value As UInt16)
            _NspcAddress = value
        End Set
    End Property
    Public Property NspcIndex As UInt16
        Get
            Return _NspcIndex
        End Get
        Set(ByVal value As UInt16)
            _NspcIndex = value
        End Set
    End Property
    Protected Overrides ReadOnly Property ValidCreationTypes As ProjectItemCreationTypes()
        Get
            Return {ProjectItemCreationTypes.Deleted, ProjectItemCreationTypes.FromScratch, ProjectItemCreationTypes.Modified, ProjectItemCreationTypes.Unmodified}
        End Get
    End Property

    'Public methods
    Public Overrides Sub WriteToProjectFile(ByVal bw As System.IO.BinaryWriter)
        Call MyBase.CommonWriteToProjectFile(bw)
        ' Only new or modified sheets carry their own timing data; others write just the common
        ' part. Length and ticks per measure are each written as four bytes, in the order
        ' ReadFromProjectFile reads them back.
        Select Case Creation
            Case ProjectItemCreationTypes.FromScratch, ProjectItemCreationTypes.Modified
                bw.Write(Me.Length)
                bw.Write(Me.TicksPerMeasure)
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Guesses ticks per measure from the rhythm of the notes. It tallies note lengths and gaps
    ''' between note starts that divide the sheet length, picks the best-weighted candidate, and
    ''' scales it to a measure of 16 units.
    ''' </summary>
    Public Function DetectTicksPerMeasure() As Integer
        Dim LengthCounts As New Dictionary(Of Integer, Integer)
        Dim l As Integer
        Dim prevtick As Integer
        Dim tickdiff As Integer
        For Each Pat In Me.Patterns
            ' Gap measurement restarts for each pattern, so the first gap is measured from tick 0.
            ' Notes at tick 0 are skipped and do not move prevtick.
            prevtick = 0
            For Each Note In Pat.Notes
                If Globals.IsDivisible(Me.Length, Note.Length) Then
                    If LengthCounts.ContainsKey(Note.Length) Then
                        LengthCounts(Note.Length) += 1
                    Else
                        LengthCounts.Add(Note.Length, 1)
                    End If
                End If
                If Note.Tick > 0 Then
                    tickdiff = Note.Tick - prevtick
                    prevtick = Note.Tick
                    If Globals.IsDivisible(Me.Length, tickdiff) Then
                        If LengthCounts.ContainsKey(tickdiff) Then
                            LengthCounts(tickdiff) += 1
                        Else
                            LengthCounts.Add(tickdiff, 1)
                        End If
                    End If
                End If
            Next
        Next
        Dim bestlength As Integer = -1
        Dim bestcount As Integer = 0
        Dim l2 As Integer
        Dim c As Integer
        Dim Lengths As New List(Of Integer)(LengthCounts.Keys)
        For Each l In Lengths
            l2 = Me.Length / l
            c = LengthCounts(l)
            ' Candidates that split the sheet into a power-of-two number of parts get 50% more
            ' weight, and the Integer product is rounded. With Length 192, a count of 10 for
            ' length 12 (192/12 = 16) becomes 15, and a count of 3 becomes 4 (4.5 rounded to
            ' even).
            If Globals.IsPowerOfTwo(l2) Then c *= 1.5
            If bestlength = -1 OrElse c > bestcount Then
                bestlength = l
                bestcount = c
            End If
        Next
        If LengthCounts.Count = 0 Or bestlength = -1 Then
            Return Me.Length
        Else
            If Globals.IsDivisible(Me.Length, bestlength) Then
                ' Sixteen candidate units make a measure, capped at the sheet length. With Length
                ' 192, a best length of 12 gives 192, and a best length of 6 gives 96.
                Return Math.Min(bestlength * 16, Me.Length)
            Else
                Call Globals.DOCL("best length not divisible - " & Me.FullTreePath, TraceCategories.Uncategorized)
                Return Me.Length / 16.0F
            End If
        End If
    End Function
    ''' <summary>
    ''' The new pattern takes its defaults first so that SetDefaults does not overwrite the given
    ''' Channel.
    ''' </summary>
    Public Sub AddNewPattern(ByVal Name As String, ByVal Channel As SByte, Optional ByVal AutoEvents As Boolean = True)
        Dim Pattern As New Pattern
        With Pattern
            .Name = Name
            .OriginalName = Name
            .Creation = ProjectItemCreationTypes.FromScratch
            .ParentItem = Me
            .Project = Me.Project
            .SetDefaults()
            .Channel = Channel
            Me.ChildDict.Add(.Name, Pattern)
        End With
        If Me.Project IsNot Nothing Then Me.Project.RaiseItemAdded(Me, Pattern, True)
    End Sub
    Public Sub DeletePattern(ByVal pat As Pattern)
        If pat.Creation = ProjectItemCreationTypes.Deleted Then Exit Sub
        ' A pattern created from scratch is dropped from ChildDict outright. Any other is kept and
        ' marked Deleted instead of being removed, and a pattern already marked Deleted raises no
        ' second notice.
        If pat.Creation = ProjectItemCreationTypes.FromScratch Then
            Me.ChildDict.Remove(pat.Name)
        Else
            pat.Creation = ProjectItemCreationTypes.Deleted
        End If
        If Me.Project IsNot Nothing Then Me.Project.RaiseItemRemoved(Me, pat, True)
    End Sub
    Public Overrides Sub SetDefaults()
        MyBase.SetDefaults()
        Me._Length = Sheet.NewSheetLength
        ' Goes through TicksPerBeat, so 4 becomes 64 ticks per measure, and the property raises
        ' its usual change notice when the value differs.
        Me.TicksPerBeat = Sheet.NewSheetTPB
    End Sub
    Public Function GetGlobalStartEvents() As [Event]()
        ' Collects tempo, song volume, echo and percussion base events placed at tick 0 in any
        ' pattern. When several such events share a type, the last one met wins, so later patterns
        ' in Patterns order override earlier ones.
        Dim List As New List(Of [Event])
        Dim Tempo As [Event] = Nothing
        Dim SongVolume As [Event] = Nothing
        Dim EchoSources As [Event] = Nothing
        Dim EchoParams As [Event] = Nothing
        Dim PercussionBase As [Event] = Nothing
        For Each Pat In Me.Patterns
            For Each [Event] In Pat.GetEventsAtTick(0)
                Select Case [Event].EventType
                    Case EventTypes.EchoParams
                        EchoParams = [Event]
                    Case EventTypes.EchoSources
                        EchoSources = [Event]
                    Case EventTypes.PercussionBase
                        PercussionBase = [Event]
                    Case EventTypes.Tempo
                        Tempo = [Event]
                    Case EventTypes.SongVolume
                        SongVolume = [Event]
                End Select
            Next
        Next
        ' The result is always ordered song volume, tempo, echo sources, echo params, percussion
        ' base, skipping types not found.
        If SongVolume IsNot Nothing Then List.Add(SongVolume)
        If Tempo IsNot Nothing Then List.Add(Tempo)
        If EchoSources IsNot Nothing Then List.Add(EchoSources)
        If EchoParams IsNot Nothing Then List.Add(EchoParams)
        If PercussionBase IsNot Nothing Then List.Add(PercussionBase)
        Return List.ToArray
    End Function
    Public Function GetGlobalStartEventsForSongAndSheet() As [Event]()
        Dim List As New List(Of [Event])
        Dim Tempo As [Event] = Nothing
        Dim SongVolume As [Event] = Nothing
        Dim EchoSources As [Event] = Nothing
        Dim EchoParams As [Event] = Nothing
        Dim PercussionBase As [Event] = Nothing
        ' Song-level start events are applied first and this sheet's after them, so a sheet event
        ' replaces the song's event of the same type. A missing parent Song makes this call fail
        ' with a NullReferenceException.
        Dim SongEvents() As [Event] = Me.Song.GetGlobalStartEvents()
        Dim SheetEvents() As [Event] = Me.GetGlobalStartEvents()
        For Each [Event] In SongEvents
            Select Case [Event].EventType
                Case EventTypes.EchoParams
                    EchoParams = [Event]
                Case EventTypes.EchoSources
                    EchoSources = [Event]
                Case EventTypes.PercussionBase
                    PercussionBase = [Event]
                Case EventTypes.Tempo
                    Tempo = [Event]
                Case EventTypes.SongVolume
                    SongVolume = [Event]
            End Select
        Next
        For Each [Event] In SheetEvents
            Select Case [Event].EventType
                Case EventTypes.EchoParams
                    EchoParams = [Event]
                Case EventTypes.EchoSources
                    EchoSources = [Event]
                Case EventTypes.PercussionBase
                    PercussionBase = [Event]
                Case EventTypes.Tempo
                    Tempo = [Event]
                Case EventTypes.SongVolume
                    SongVolume = [Event]
            End Select
        Next
        If SongVolume IsNot Nothing Then List.Add(SongVolume)
        If Tempo IsNot Nothing Then List.Add(Tempo)
        If EchoSources IsNot Nothing Then List.Add(EchoSources)
        If EchoParams IsNot Nothing Then List.Add(EchoParams)
        If PercussionBase IsNot Nothing Then List.Add(PercussionBase)
        Return List.ToArray
    End Function
    Public Function GetPatternIndex(ByVal Pattern As Pattern) As Integer
        Dim Patterns() As Pattern = Me.Patterns
        For i As Integer = 0 To Patterns.Length - 1
            ' Matches by FullItemPath rather than by reference, so a different object with the
            ' same path also matches. A result of -1 means no pattern has that path.
            If Patterns(i).FullItemPath = Pattern.FullItemPath Then Return i
        Next
        Return -1
    End Function
    Protected Overrides Function GetPropBag() As Object()
        ' Sheet values follow the base values. Extent and ItemIndex are computed at call time, so
        ' ItemIndex needs a parent Song.
        Dim List As New List(Of Object)(MyBase.GetPropBag)
        List.Add(Me.Length)
        List.Add(Me.TicksPerMeasure)
        List.Add(Me.TicksPerBeat)
        List.Add(Me.Extent)
        List.Add(Me.NspcAddress)
        List.Add(Me.NspcIndex)
        List.Add(Me.ItemIndex)
        Return List.ToArray
    End Function
    Protected Friend Overrides Function MakeDeepCopy() As ProjectItem
        ' Copies only the sheet's own fields and the base properties. Patterns are not copied
        ' here, unlike MakeDeepCopy2.
        Dim Copy As New Sheet
        Me.DeepCopyBasePropsTo(Copy)
        With Copy
            ._Length = Me._Length
            ._TicksPerMeasure = Me._TicksPerMeasure
            .NspcAddress = Me.NspcAddress
            .NspcIndex = Me.NspcIndex
        End With
        Return Copy
    End Function
    Protected Friend Overrides Sub ShallowCopyFrom(ByVal Item As ProjectItem)
        Me.ShallowCopyBasePropsFrom(Item)
        ' Item must be a Sheet; any other type fails the conversion with an InvalidCastException.
        Dim i2 As Sheet = Item
        Me._Length = i2._Length
        Me._TicksPerMeasure = i2._TicksPerMeasure
        Me.NspcAddress = i2.NspcAddress
        Me.NspcIndex = i2.NspcIndex
    End Sub
    ''' <summary>
    ''' Builds a copy attached to the given project and song, deep-copying each pattern and
    ''' recording it in ChildDict and ChildFileIndices. Song must not be Nothing, since its
    ''' FileIndex is read.
    ''' </summary>
    Public Shadows Function MakeDeepCopy2(ByVal Project As project, ByVal Song As Song) As Sheet
        Dim Copy As New Sheet
        Me.DeepCopyBasePropsTo2(Copy)
        With Copy
            .Project = Project
            .ParentItem = Song
            .ParentFileIndex = Song.FileIndex
            ._Length = Me._Length
            ._NspcAddress = Me._NspcAddress
            ._NspcIndex = Me._NspcIndex
            ._TicksPerMeasure = Me._TicksPerMeasure
            For Each Pat In Me.Patterns
                Dim CopyPat As Pattern = Pat.MakeDeepCopy2(Project, Copy)
                .ChildDict.Add(CopyPat.Name, CopyPat)
                .ChildFileIndices.Add(CopyPat.FileIndex)
            Next
        End With
        Return Copy
    End Function
    Public Shared Function ReadFromProjectFile(ByVal br As System.IO.BinaryReader) As Sheet
        Dim pi As New Sheet
        pi.CommonReadFromProjectFile(br)
        Select Case pi.Creation
            Case ProjectItemCreationTypes.FromScratch, ProjectItemCreationTypes.Modified
                ' Length is read without raising a change notice. TicksPerMeasure goes through its
                ' setter, so a stored value below 4 throws and loading fails.
                pi.Length(False) = br.ReadInt32
                pi.TicksPerMeasure = br.ReadInt32
            Case Else
        End Select
        Return pi
    End Function
End Class
End Namespace
