' Collects warnings about a project's non-deleted, non-common songs, sheets and patterns and
' presents them for display. Check walks each collection, song, sheet and pattern in turn. It
' records sheet-level flags across all of a sheet's patterns and pattern-level flags per pattern,
' then stores the result in Items and sets Checked. HasWarnings and ToListViewItems call Check on
' first use, so Items is filled before they read it. Checking is not read-only: the note-overlap
' pass removes notes that share a start tick and shortens notes in pattern lists.
Namespace Project
''' <summary>Provides a container for warnings that can be set on the Project.</summary>
Public Class Warnings
    ''' <summary>
    ''' Because this is True, HasWarnings and ToListViewItems ignore warnings whose item reports
    ''' IsCompletelyUnmodified. Check still records those warnings in Items.
    ''' </summary>
    Const SkipUnmodified As Boolean = True
    ''' <summary>All warnings found when the project was checked.</summary>
    Public Property Items As Warning()
    ''' <summary>Returns whether there are un-unacknowledged warnings on the Project.</summary>
    Public ReadOnly Property HasWarnings As Boolean
        Get
            ' Items is only set by Check, so Check is run first if it has not run yet.
            If Not Checked Then Check()
            ' Returns True at the first warning whose item is modified, so the answer is False
            ' both when Items is empty and when every warning belongs to an unmodified item.
            For Each w As Warning In Items
                If w.ProjectItem.IsCompletelyUnmodified AndAlso SkipUnmodified Then Continue For
                Return True
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' The project whose Collections are walked by Check; set once by the constructor.
    ''' </summary>
    Private Property Project As Project
    ''' <summary>Gets or sets whether these warnings have been checked.</summary>
    Public Property Checked As Boolean = False
    ''' <summary>Instantiates an empty set of project warnings.</summary>
    ''' <param name="Project">The owner project.</param>
    Sub New(Project As Project)
        Me.Project = Project
    End Sub
    ''' <summary>Checks the project for all warnings.</summary>
    Public Sub Check()
        Dim tList As New List(Of Warning)
        For Each coll As Collection In Project.Collections
            ' Common collections are never checked, so none of their songs, sheets or patterns can
            ' produce warnings.
            If coll.IsCommon Then Continue For
            For Each song As Song In coll.Songs
                If song.Creation = ProjectItemCreationTypes.Deleted Then Continue For
                For Each sheet As Sheet In song.Sheets
                    If sheet.Creation = ProjectItemCreationTypes.Deleted Then Continue For
                    ' These four flags are reset per sheet and accumulate over all of its
                    ' patterns, so a tick-0 event in any one pattern satisfies the sheet.
                    Dim ShSongVol, ShEchoSrc, ShEchoParam, ShTempo As Boolean
                    ShSongVol = False : ShEchoSrc = False : ShEchoParam = False : ShTempo = False
                    ' Eight slots, indexed 0 to 7 by pattern channel; a Channel outside that range
                    ' throws IndexOutOfRangeException.
                    Dim ShChansUsed(7) As Boolean
                    For Each pat As Pattern In sheet.Patterns
                        ' Sorting happens before the deleted check, so deleted patterns are sorted
                        ' too even though they are then skipped.
                        pat.SortItems()
                        If pat.Creation = ProjectItemCreationTypes.Deleted Then Continue For
                        Dim PaChanPan, PaChanVol, PaChanFin As Boolean
                        ' A channel counts as used as soon as any non-deleted pattern on it
                        ' exists, even one with no notes or events.
                        ShChansUsed(pat.Channel) = True
                        ' -1 means no note or instrument event has been found; the loops below
                        ' keep the smallest tick seen.
                        Dim PatternFirstNote As Integer = -1 'Tick of first note
                        Dim PatternFirstInst As Integer = -1 'Tick of first set instrument
                        PaChanVol = False : PaChanPan = False : PaChanFin = False
                        For Each n As Note In pat.Notes
                            If PatternFirstNote = -1 OrElse n.Tick < PatternFirstNote Then PatternFirstNote = n.Tick
                        Next
                        For Each e As [Event] In pat.Events
                            ' Only events exactly at tick 0 satisfy the start-of-pattern and
                            ' start-of-sheet requirements; the same event later in the pattern
                            ' does not count.
                            If e.Tick = 0 Then
                                Select Case e.EventType
                                    Case EventTypes.ChannelPan
                                        PaChanPan = True
                                    Case EventTypes.ChannelVolume
                                        PaChanVol = True
                                    Case EventTypes.EchoParams
                                        ShEchoParam = True
                                    Case EventTypes.EchoSources
                                        ShEchoSrc = True
                                    Case EventTypes.FineTune
                                        PaChanFin = True
                                    Case EventTypes.Tempo
                                        ShTempo = True
                                    Case EventTypes.SongVolume
                                        ShSongVol = True
                                End Select
                            End If
                            ' Instrument events are tracked at any tick, unlike the tick-0 checks
                            ' above.
                            If e.EventType = EventTypes.SetInstrument Then
                                If PatternFirstInst = -1 OrElse e.Tick < PatternFirstInst Then PatternFirstInst = e.Tick
                            End If
                        Next
                        ' A pattern with no notes never gets the instrument warning. Example:
                        ' first note at 12 and first SetInstrument at 24 gives a warning.
                        ' SetInstrument at 12 gives none, since equal ticks pass, and no
                        ' SetInstrument at all always warns.
                        If PatternFirstNote <> -1 Then
                            If PatternFirstInst = -1 OrElse PatternFirstInst > PatternFirstNote Then _
                                tList.Add(New Warning(pat, WarningTypes.PatternInstrument))
                        End If
                        ' Called for its side effect as well as its result: the pattern's notes
                        ' may be changed here.
                        If CheckPatternForNoteOverlaps(pat) Then _
                            tList.Add(New Warning(pat, WarningTypes.NoteOverlap))
                        If CheckPatternForEventOverlaps(pat) Then _
                            tList.Add(New Warning(pat, WarningTypes.EventOverlap))
                        If Not PaChanVol Then tList.Add(New Warning(pat, WarningTypes.PatternChannelVolume))
                        If Not PaChanPan Then tList.Add(New Warning(pat, WarningTypes.PatternChannelPan))
                        If Not PaChanFin Then tList.Add(New Warning(pat, WarningTypes.PatternChannelFineTune))
                    Next
                    Dim AllChansUsed As Boolean = False
                    ' AllChansUsed becomes True if any slot is unused, so the SheetAllChannels
                    ' warning is added only when all eight channels have a pattern.
                    For idx As Integer = 0 To 7
                        If Not ShChansUsed(idx) Then AllChansUsed = True
                    Next
                    If Not AllChansUsed Then tList.Add(New Warning(sheet, WarningTypes.SheetAllChannels))
                    If Not ShSongVol Then tList.Add(New Warning(sheet, WarningTypes.SheetSongVolume))
                    If Not ShTempo Then tList.Add(New Warning(sheet, WarningTypes.SheetTempo))
                    If Not ShEchoSrc Then tList.Add(New Warning(sheet, WarningTypes.SheetEchoSources))
                    If Not ShEchoParam Then tList.Add(New Warning(sheet, WarningTypes.SheetEchoParams))
                Next
            Next
        Next
        ' Items is replaced wholesale, so calling Check again rebuilds the list from the current
        ' project state rather than appending.
        Items = tList.ToArray
        ' Set last, so HasWarnings and ToListViewItems will not run Check again until something
        ' resets Checked.
        Checked = True
    End Sub
    ''' <summary>Checks a pattern for note overlaps.</summary>
    ''' <param name="pat">The pattern to check.</param>
    ''' <returns>True if overlaps were found and fixed.</returns>
    Private Function CheckPatternForNoteOverlaps(pat As Pattern) As Boolean
        Dim BugFound As Boolean = False
        Dim ticks As New List(Of Integer)
        Dim PrevTick As Integer = -1
        For Each n As Note In pat.Notes
            Globals.AddUnique(ticks, n.Tick)
        Next
        ' For each start tick gathered from the notes, every note starting there is found. Ticks
        ' with fewer than two notes are left alone.
        For Each t As Integer In ticks.ToArray
            Dim NotesToDelete As Note() = FindNoteStartsAtTick(pat, t)
            If NotesToDelete.Length < 2 Then Continue For
            BugFound = True
            Dim MaxLengthIdx As Integer = 0, MaxLength As Integer = 0
            For idx2 As Integer = 0 To NotesToDelete.Length - 1
                ' Strict less-than means a later note of equal length replaces the current choice.
                ' Example: lengths 24, 48, 48 at one tick keep index 2 and remove the other two.
                If NotesToDelete(idx2).Length < MaxLength Then Continue For
                MaxLength = NotesToDelete(idx2).Length
                MaxLengthIdx = idx2
            Next
            For idx2 As Integer = 0 To NotesToDelete.Length - 1
                If idx2 = MaxLengthIdx Then Continue For 'Leave one in.
                pat.Notes.Remove(NotesToDelete(idx2))
            Next
        Next
        ' Compares each note only with the one after it in list order, so the truncation is
        ' correct only when pat.Notes is ordered by tick.
        For idx As Integer = 0 To pat.Notes.Count - 2
            Dim NoteA As Note = pat.Notes(idx)
            Dim NoteB As Note = pat.Notes(idx + 1)
            ' Example: NoteA at tick 0 with length 48 and NoteB at tick 24 gives NoteA a length of
            ' 24. A note ending exactly where the next starts is not changed.
            If NoteA.Tick + NoteA.Length > NoteB.Tick Then
                BugFound = True
                NoteA.Length = NoteB.Tick - NoteA.Tick
            End If
        Next
        Return BugFound
    End Function
    ''' <summary>Checks a pattern for event overlaps.</summary>
    ''' <param name="pat">The pattern to check.</param>
    ''' <returns>True if overlaps were found and fixed.</returns>
    Private Function CheckPatternForEventOverlaps(pat As Pattern) As Boolean
        Dim BugFound As Boolean = False
        DOCL("Event overlap checking not implemented yet", TraceCategories.Export)
        Return BugFound
    End Function

    ''' <summary>
    ''' Returns the notes in pat whose Tick equals Tick, in list order, or an empty array if none
    ''' do.
    ''' </summary>
    Private Function FindNoteStartsAtTick(pat As Pattern, Tick As Integer) As Note()
        Dim tList As New List(Of Note)
        For Each n As Note In pat.Notes
            If n.Tick <> Tick Then Continue For
            tList.Add(n)
        Next
        Return tList.ToArray
    End Function
    Private Function FindEventStartsAtTick(pat As Pattern, Tick As Integer) As [Event]()
        Dim tList As New List(Of [Event])
        For Each n As [Event] In pat.Events
            If n.Tick <> Tick Then Continue For
            tList.Add(n)
        Next
        Return tList.ToArray
    End Function
    Private Function FindEventTypeStartsAtTick(pat As Pattern, Tick As Integer, EventType As EventTypes) As [Event]()
        Dim tList As New List(Of [Event])
        For Each n As [Event] In pat.Events
            If n.Tick <> Tick Then Continue For
            If n.EventType <> EventType Then Continue For
            tList.Add(n)
        Next
        Return tList.ToArray
    End Function

    ''' <summary>Returns all warnings as ListViewItems.</summary>
    Public Function ToListViewItems() As ListViewItem()
        ' Runs Check first if needed so that Items is populated.
        If Not Checked Then Check()
        Dim tList As New List(Of ListViewItem)
        For Each w As Warning In Items
            If w.ProjectItem.IsCompletelyUnmodified AndAlso SkipUnmodified Then Continue For
            Dim litm As New ListViewItem
            Dim WarningString As String = w.ToWarningString
            Dim ItemString As String = w.ToItemString
            ' Name and Text both hold the warning text, and the single subitem holds the item's
            ' tree path.
            litm.Name = WarningString : litm.Text = WarningString : litm.SubItems.Add(ItemString)
            ' The tag keeps a reference to the flagged item, so a selected row can be mapped back
            ' to the project item.
            litm.Tag = w.ProjectItem
            tList.Add(litm)
        Next
        Return tList.ToArray
    End Function
End Class
''' <summary>A warning about a ProjectItem.</summary>
Public Class Warning
    ''' <summary>The project item to which this warning applies.</summary>
    Public Property ProjectItem As ProjectItem
    ''' <summary>The type of warning.</summary>
    Public Property Type As WarningTypes
    ''' <summary>Instantiates a warning.</summary>
    ''' <param name="Item">The warning's ProjectItem.</param>
    ''' <param name="Type">The warning's Type.</param>
    Public Sub New(Item As ProjectItem, Type As WarningTypes)
        ' Stores the item and type as given; no null check is made on Item, so ToItemString would
        ' fail later for a null item.
        ProjectItem = Item
        Me.Type = Type
    End Sub
    ''' <summary>Returns the warning type as a user-friendly string.</summary>
    Public Function ToWarningString() As String
        Return WarningTypeToString(Type)
    End Function
    ''' <summary>Returns the ProjectItem ParentsString as a string.</summary>
    Public Function ToItemString() As String
        ' Reads FullTreePath from the project item.
        Return ProjectItem.FullTreePath
    End Function
    Public Overrides Function ToString() As String
        ' Produces "warning text: item path", combining the two strings shown in the list view.
        Return String.Format("{0}: {1}", ToWarningString, ToItemString)
    End Function
    Private Shared Function WarningTypeToString(Type As WarningTypes)
        Select Case Type
            Case WarningTypes.SheetTempo : Return "Tempo not set at start of any channel"
            Case WarningTypes.SheetEchoSources : Return "Echo sources not set at start of any channel"
            Case WarningTypes.SheetEchoParams : Return "Echo parameters not set at start of any channel"
            Case WarningTypes.SheetSongVolume : Return "Song volume not set at start of any channel"
            Case WarningTypes.SheetAllChannels : Return "All channels in use"

            Case WarningTypes.PatternChannelVolume : Return "Channel volume not set at start of pattern"
            Case WarningTypes.PatternChannelPan : Return "Channel pan not set at start of pattern"
            Case WarningTypes.PatternChannelFineTune : Return "Fine tune not set at start of pattern"
            Case WarningTypes.PatternInstrument : Return "Instrument not set before first note of pattern"
            Case WarningTypes.NoteOverlap : Return "Overlapping notes exist and will be truncated"
            Case WarningTypes.EventOverlap : Return "Overlapping events exist and will be truncated"

            ' Any type not listed above, including values added to the type enumeration later
            ' without a case here, shows this fallback text.
            Case Else : Return "UNKNOWN WARNING TYPE"
        End Select
    End Function
End Class
End Namespace
