' Keeps one channel's notes and events inside a sheet, and turns that content into a byte stream
' of time steps. Pattern edits its Notes and Events lists and raises a content-changed
' notification after each add or delete. It writes itself to and reads itself from the project
' file in a matching layout, and copies itself in several ways. Each copy gives its notes and
' events a reference back to the new pattern. PatternByTimeStep.BuildFromPattern works on a
' truncated, sorted copy of a pattern. It splits that copy into time steps that carry note, rest,
' tie, length, transpose and volume-ring items, and ToBytes then emits them in step order. ToBytes
' reads TimeStepList and TSIDict, so it needs a built instance.
Imports System.IO

Namespace Project
''' <summary>
''' A pattern item whose tick-positioned notes and events belong to the sheet that is its parent
''' item; most sheet-derived values come from that parent.
''' </summary>
<Diagnostics.DebuggerDisplay("{Name}")>
Public Class Pattern
    Inherits ProjectItem

    Public Overrides ReadOnly Property ItemType As ProjectItemTypes
        Get
            Return ProjectItemTypes.Pattern
        End Get
    End Property
    ''' <summary>
    ''' Patterns accept all four of these creation states; only FromScratch and Modified carry a
    ''' body in the project file.
    ''' </summary>
    Protected Overrides ReadOnly Property ValidCreationTypes As ProjectItemCreationTypes()
        Get
            Return {ProjectItemCreationTypes.Deleted, ProjectItemCreationTypes.FromScratch, ProjectItemCreationTypes.Modified, ProjectItemCreationTypes.Unmodified}
        End Get
    End Property

    ''' <summary>
    ''' Delegates to the parent sheet, so a parent sheet is needed; with no sheet, Sheet is Nothing
    ''' and the call fails.
    ''' </summary>
    Public Overrides ReadOnly Property ItemIndex As Integer
        Get
            Return Sheet.GetPatternIndex(Me)
        End Get
    End Property

    ''' <summary>
    ''' -1 means no channel chosen; ShallowCopyFrom leaves its own Channel alone when the source
    ''' still holds -1.
    ''' </summary>
    Public Property Channel As SByte = -1

    ''' <summary>
    ''' Returns Nothing both when there is no parent and when the parent is some other kind of item.
    ''' </summary>
    Public ReadOnly Property Sheet As Sheet
        Get
            If ParentItem Is Nothing OrElse ParentItem.ItemType <> ProjectItemTypes.Sheet Then
                Return Nothing
            End If
            Return DirectCast(ParentItem, Sheet)
        End Get
    End Property
    ''' <summary>
    ''' On a pattern attached to a sheet, reads and writes go straight to the sheet's Length. Only a
    ''' detached pattern uses its own _SheetLength.
    ''' </summary>
    Public Property SheetLength As Integer
        Get
            If Sheet Is Nothing Then Return _SheetLength
            Return Sheet.Length
        End Get
        Set(ByVal value As Integer)
            If Sheet Is Nothing Then
                _SheetLength = value
            Else
                Sheet.Length = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike SheetLength this has no detached fallback, so it needs a parent sheet.
    ''' </summary>
    Public ReadOnly Property SheetExtent As Integer
        Get
            Return Sheet.Extent
        End Get
    End Property
    ''' <summary>
    ''' Detached patterns get a NotSupportedException here rather than a null reference.
    ''' </summary>
    Public ReadOnly Property SheetTicksPerMeasure As Integer
        Get
            If Sheet Is Nothing Then Throw New NotSupportedException("invalid parent project item.")
            Return Sheet.TicksPerMeasure
        End Get
    End Property
    ''' <summary>
    ''' Backing store used only while the pattern has no parent sheet, such as copies made by
    ''' MakeCopy.
    ''' </summary>
    Private _SheetLength As Integer = 0

    ''' <summary>
    ''' Lists keep insertion order; SortItems must be called before anything that relies on tick
    ''' order. ShallowCopyFrom can set either list to Nothing.
    ''' </summary>
    Public Property Notes As New List(Of Note)
    Public Property Events As New List(Of [Event])

    ''' <summary>
    ''' The new note is appended unsorted, gets this pattern as its owner, and the change is
    ''' announced before the note is returned.
    ''' </summary>
    Public Function AddNote(ByVal Value As Short, ByVal Tick As Integer, ByVal Length As Integer) As Note
        Dim item As New Note(Me) With {.NoteValue = Value, .Tick = Tick, .Length = Length}
        Notes.Add(item)
        RaiseContentChanged()
        Return item
    End Function
    ''' <summary>
    ''' Adds the given note as is; its owner reference is not changed here.
    ''' </summary>
    Public Sub AddNote(ByVal Note As Note)
        Notes.Add(Note)
        RaiseContentChanged()
    End Sub
    ''' <summary>
    ''' Removing a note that is not in the list changes nothing, but still raises the
    ''' content-changed notification.
    ''' </summary>
    Public Sub DeleteNote(ByVal Note As Note)
        Notes.Remove(Note)
        RaiseContentChanged()
    End Sub
    ''' <summary>
    ''' Each parameter left as Nothing keeps the Event's own default for that slot instead of
    ''' writing zero.
    ''' </summary>
    Public Function AddEvent(ByVal Tick As Integer, ByVal Length As Integer, ByVal Type As EventTypes, Optional ByVal Param1? As Byte = Nothing, Optional ByVal Param2? As Byte = Nothing, Optional ByVal Param3? As Byte = Nothing) As [Event]
        Dim item As New [Event](Me) With {.EventType = Type, .Tick = Tick, .Length = Length}
        If Param1.HasValue Then item.Param1 = Param1.Value
        If Param2.HasValue Then item.Param2 = Param2.Value
        If Param3.HasValue Then item.Param3 = Param3.Value
        Events.Add(item)
        RaiseContentChanged()
        Return item
    End Function
    ''' <summary>
    ''' Same as the overload above, but also links the event to an instrument through InstRef.
    ''' </summary>
    Public Function AddEvent(ByVal Tick As Integer, ByVal Length As Integer, ByVal Type As EventTypes, ByVal Inst As Instrument, Optional ByVal Param1? As Byte = Nothing, Optional ByVal Param2? As Byte = Nothing, Optional ByVal Param3? As Byte = Nothing) As [Event]
        Dim item As New [Event](Me) With {.EventType = Type, .Tick = Tick, .Length = Length, .InstRef = Inst}
        If Param1.HasValue Then item.Param1 = Param1.Value
        If Param2.HasValue Then item.Param2 = Param2.Value
        If Param3.HasValue Then item.Param3 = Param3.Value
        Events.Add(item)
        RaiseContentChanged()
        Return item
    End Function
    Public Sub AddEvent(ByVal NewEvent As [Event])
        Events.Add(NewEvent)
        RaiseContentChanged()
    End Sub
    ''' <summary>
    ''' As with DeleteNote, the notification is raised whether or not the event was found.
    ''' </summary>
    Public Sub DeleteEvent(ByVal [Event] As [Event])
        Events.Remove([Event])
        RaiseContentChanged()
    End Sub

    ''' <summary>
    ''' Layout after the common header: one signed byte for the channel, an Int32 note count and the
    ''' notes, then an Int32 event count and the events. Other creation states write only the
    ''' header, and ReadFromProjectFile must branch on the same states.
    ''' </summary>
    Public Overrides Sub WriteToProjectFile(ByVal bw As BinaryWriter)
        CommonWriteToProjectFile(bw)
        Select Case Creation
            Case ProjectItemCreationTypes.FromScratch, ProjectItemCreationTypes.Modified
                bw.Write(Channel)
                bw.Write(Notes.Count)
                For i As Integer = 0 To Notes.Count - 1
                    Notes(i).Serialize(bw)
                Next
                bw.Write(Events.Count)
                For i As Integer = 0 To Events.Count - 1
                    Events(i).Serialize(bw)
                Next
        End Select
    End Sub

    Public Sub New()
    End Sub

#Region "editing functions"
    ''' <summary>
    ''' The same comparer orders both lists. BuildFromPattern depends on this order for its early
    ''' exits and gap detection.
    ''' </summary>
    Public Sub SortItems()
        Dim comp As New PatternItem.TickComparer
        Notes.Sort(comp)
        Events.Sort(comp)
    End Sub
    ''' <summary>
    ''' Loops over array snapshots so that Remove does not break the enumeration. Example with
    ''' SheetLength 96: a note at 90 of length 12 becomes length 6, and a note at 96 is removed. No
    ''' notification is raised.
    ''' </summary>
    Public Sub Truncate()
        For Each t As Note In Notes.ToArray
            If t.Tick >= SheetLength Then
                Notes.Remove(t)
            ElseIf t.Tick + t.Length > SheetLength Then
                t.Length = SheetLength - t.Tick
            End If
        Next
        For Each t As [Event] In Events.ToArray
            If t.Tick >= SheetLength Then
                Events.Remove(t)
            ElseIf t.Tick + t.Length > SheetLength Then
                t.Length = SheetLength - t.Tick
            End If
        Next
    End Sub
    ''' <summary>
    ''' Exact-tick linear scan; an event that starts earlier and is still running at Tick is not
    ''' returned.
    ''' </summary>
    Public Function GetEventsAtTick(ByVal Tick As Integer) As [Event]()
        Dim ret As New List(Of [Event])
        For Each item In Events
            If item.Tick = Tick Then ret.Add(item)
        Next
        Return ret.ToArray
    End Function
    ''' <summary>
    ''' When several notes share a tick, the first one in list order wins, so the result depends on
    ''' the current sort.
    ''' </summary>
    Public Function GetNoteAtTick(ByVal Tick As Integer) As Note
        Dim items = GetNotesAtTick(Tick)
        If items.Length = 0 Then Return Nothing
        Return items(0)
    End Function
    Public Function GetNotesAtTick(ByVal Tick As Integer) As Note()
        Dim ret As New List(Of Note)
        For Each item In Notes
            If item.Tick = Tick Then ret.Add(item)
        Next
        Return ret.ToArray
    End Function
#End Region 'editing functions

#Region "orphaned"
    ''' <summary>
    ''' Only passes the call to the base class.
    ''' </summary>
    <Obsolete("Old, but keep for now in case there are problems with new one")>
    Public Overrides Sub RevertToBaseRom_Old()
        MyBase.RevertToBaseRom_Old()
    End Sub

#Region "playback"
    ''' <summary>
    ''' Builds a temporary song that holds just this pattern through Project.MakeTempProjectForItem,
    ''' and lets that song do the export.
    ''' </summary>
    Public Sub ExportSpcFile(ByVal Path As String)
        Dim tmpsong As Song = Project.MakeTempProjectForItem(Me)
        tmpsong.ExportSpcFile(Path)
    End Sub
    Public Function ExportSpcData() As Byte()
        Dim tmpsong As Song = Project.MakeTempProjectForItem(Me)
        Return tmpsong.ExportSpcData()
    End Function
#End Region 'playback

#End Region 'orphaned

#Region "copy stuff"

    ''' <summary>
    ''' The copy has no parent, so assigning SheetLength stores the source's effective length (from
    ''' its sheet, if attached) into the copy's own _SheetLength. Notes and events are copied with
    ''' the new pattern as their owner.
    ''' </summary>
    Public Function MakeCopy() As Pattern
        Dim ret As New Pattern
        With ret
            ._Name = _Name
            ._Creation = _Creation
            ._Channel = _Channel
            .SheetLength = SheetLength
            For Each t In Notes
                .Notes.Add(t.MakeCopy(ret))
            Next
            For Each t In Events
                .Events.Add(t.MakeCopy(ret))
            Next
        End With
        Return ret
    End Function

#Region "trackview stuff"
    ''' <summary>
    ''' Appends four values to the base property bag. SheetExtent and SheetTicksPerMeasure need a
    ''' parent sheet, so a detached pattern fails here.
    ''' </summary>
    Protected Overrides Function GetPropBag() As Object()
        Dim bag = New List(Of Object)(MyBase.GetPropBag)
        bag.Add(Channel)
        bag.Add(SheetLength)
        bag.Add(SheetExtent)
        bag.Add(SheetTicksPerMeasure)
        Return bag.ToArray
    End Function

    ''' <summary>
    ''' Unlike MakeCopy, this copies the raw _SheetLength field, which stays 0 for a pattern whose
    ''' length lives in its sheet.
    ''' </summary>
    Protected Friend Overrides Function MakeDeepCopy() As ProjectItem
        Dim ret As New Pattern
        DeepCopyBasePropsTo(ret)
        ret.Channel = Channel
        ret._SheetLength = _SheetLength
        If Notes IsNot Nothing Then
            Dim tmpList As New List(Of Note)
            For Each item In Notes
                tmpList.Add(item.MakeCopy(ret))
            Next
            ret.Notes = tmpList
        End If
        If Events IsNot Nothing Then
            Dim tmpList As New List(Of [Event])
            For Each item In Events
                tmpList.Add(item.MakeCopy(ret))
            Next
            ret.Events = tmpList
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Item must be a Pattern or DirectCast throws. Notes and events are re-created with this
    ''' pattern as owner, and a Nothing list on the source becomes Nothing here.
    ''' </summary>
    Protected Friend Overrides Sub ShallowCopyFrom(ByVal Item As ProjectItem)
        ShallowCopyBasePropsFrom(Item)
        Dim pat As Pattern = DirectCast(Item, Pattern)
        If pat.Channel <> -1 Then
            Me.Channel = pat.Channel
        End If
        _SheetLength = pat._SheetLength
        If pat.Notes IsNot Nothing Then
            Dim newlist As New List(Of Note)
            For Each noteitem As Note In pat.Notes
                newlist.Add(noteitem.MakeCopy(Me))
            Next
            Notes = newlist
        Else
            Notes = Nothing
        End If
        If pat.Events IsNot Nothing Then
            Dim newlist As New List(Of [Event])
            For Each eventitem As [Event] In pat.Events
                newlist.Add(eventitem.MakeCopy(Me))
            Next
            Events = newlist
        Else
            Events = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Attaches the copy to the given project and sheet and takes ParentFileIndex from that sheet,
    ''' so Sheet must not be Nothing. No sheet length is copied, because the attached copy reads it
    ''' from the sheet.
    ''' </summary>
    Public Function MakeDeepCopy2(ByVal Project As Project, ByVal Sheet As Sheet) As Pattern
        Dim ret As New Pattern
        DeepCopyBasePropsTo2(ret)
        With ret
            .Project = Project
            .ParentItem = Sheet
            .ParentFileIndex = Sheet.ParentFileIndex
            ._Channel = _Channel
            For Each evt In _Events
                Dim eventcopy = evt.MakeDeepCopy2(ret)
                ._Events.Add(eventcopy)
            Next
            For Each srcnote In _Notes
                Dim Notecopy As Note = srcnote.MakeDeepCopy2(ret)
                ._Notes.Add(Notecopy)
            Next
        End With
        Return ret
    End Function

    ''' <summary>
    ''' Same shape as MakeDeepCopy2, but each event and note is copied with its
    ''' MakeDeepCopyForItemExport method.
    ''' </summary>
    Public Function MakeDeepCopyForItemExport(ByVal Project As Project, ByVal Sheet As Sheet) As Pattern
        Dim ret As New Pattern
        DeepCopyBasePropsTo2(ret)
        With ret
            .Project = Project
            .ParentItem = Sheet
            .ParentFileIndex = Sheet.ParentFileIndex
            ._Channel = _Channel
            For Each evt In _Events
                Dim eventcopy = evt.MakeDeepCopyForItemExport(ret)
                ._Events.Add(eventcopy)
            Next
            For Each srcnote In _Notes
                Dim Notecopy As Note = srcnote.MakeDeepCopyForItemExport(ret)
                ._Notes.Add(Notecopy)
            Next
        End With
        Return ret
    End Function
#End Region 'trackview stuff

#End Region 'copy stuff

#Region "file reading/writing"
    ''' <summary>
    ''' Mirrors WriteToProjectFile: the creation state read in the common header decides whether
    ''' channel, notes and events follow, so both sides must agree on the branch.
    ''' </summary>
    Public Shared Function ReadFromProjectFile(ByVal br As BinaryReader) As Pattern
        Dim Pattern As New Pattern
        Dim firstindex As Integer = br.BaseStream.Position
        Pattern.CommonReadFromProjectFile(br) 'read *before* setting channel

        Select Case Pattern.Creation
            Case ProjectItemCreationTypes.FromScratch, ProjectItemCreationTypes.Modified
                Pattern._Channel = br.ReadSByte
                Dim noteslen As Integer = br.ReadInt32
                Pattern.Notes.Clear()
                For i As Integer = 0 To noteslen - 1
                    Dim newnote As New Note(Pattern)
                    newnote.Deserialize(br)
                    Pattern.Notes.Add(newnote)
                Next
                Dim eventslen = br.ReadInt32
                Pattern.Events.Clear()
                For i As Integer = 0 To eventslen - 1
                    Dim newevent As New [Event](Pattern)
                    newevent.Deserialize(br)
                    Pattern.Events.Add(newevent)
                Next
        End Select

        Return Pattern
    End Function
#End Region 'file reading/writing

End Class


''' <summary>
''' Holds a pattern as an ordered list of time-step ticks, each mapped to a TimeStepItems entry.
''' </summary>
Public Class PatternByTimeStep
    '  needs to exist because on a real tracker, it is only possible to modify/record
    '  one physical "track"/channel at once. Its' not possible to write a "pattern" to
    '  a track at any arbitrary point in the sheet, like traditional DAWs. Instead, it
    '  is only possible to edit patterns monophonically (meaning one voice at a time),
    '  if you then play it back with all tracks, it'll sound polyphonic from the speakers.

    '  and it also has the tracks as physical hardware tracks interleaved on a tick
    '  by tick basis, along with much more complicated notewise slides


    Public Property TimeStepList As New List(Of Integer)
    ''' <summary>
    ''' One entry per tick in TimeStepList, linked to its neighbours through PrevTSI and NextTSI.
    ''' </summary>
    Public Property TSIDict As New Dictionary(Of Integer, TimeStepItems)
    Public Property Pattern As Pattern

    ''' <summary>
    ''' TimeStep should be in the list and not be its last entry; the last entry throws
    ''' ArgumentOutOfRangeException. A missing tick gives IndexOf -1, so the first entry is
    ''' returned.
    ''' </summary>
    Public Function GetNextTimeStep(ByVal TimeStep As Integer) As Integer
        Return TimeStepList(TimeStepList.IndexOf(TimeStep) + 1)
    End Function

    ''' <summary>
    ''' For each step in list order, gathers its events, immediate events, note or rest or tie, and
    ''' length item, then orders them with NspcOrderComparer before writing their bytes. One zero
    ''' byte closes the whole stream.
    ''' </summary>
    Public Function ToBytes() As Byte()
        Dim ms As New IO.MemoryStream
        Dim bw As New BinaryWriter(ms)
        Dim comp As New PatternItem.NspcOrderComparer
        For Each key In TimeStepList
            Dim ts As TimeStepItems = TSIDict(key)
            Dim items As New List(Of PatternItem)
            For Each evt In ts.Events
                items.Add(DirectCast(evt, PatternItem))
            Next
            For Each item In ts.ImEvents
                items.Add(DirectCast(item, PatternItem))
            Next
            If ts.ImNote IsNot Nothing Then
                items.Add(DirectCast(ts.ImNote, PatternItem))
            End If
            If ts.ImNoteLength IsNot Nothing Then
                items.Add(DirectCast(ts.ImNoteLength, PatternItem))
            End If

            items.Sort(comp)

            For Each item In items
                bw.Write(item.ToNspcBytes)
            Next
        Next
        bw.Write(CByte(0))
        Dim bytes = ms.ToArray
        bw.Close()
        Return bytes
    End Function

    ''' <summary>
    ''' Copies, truncates and sorts the pattern, then marks every note, rest and event boundary as a
    ''' step. It splits anything longer than 127 ticks or crossing a step into ties or extra rests.
    ''' Finally it links the steps, assigns note, transpose and length items, and marks the
    ''' volume-ring changes.
    ''' </summary>
    Public Shared Function BuildFromPattern(ByVal Pattern As Pattern) As PatternByTimeStep

        Dim ret As New PatternByTimeStep
        With ret
            ' Working on a copy keeps the source's notes untouched when their lengths are cut
            ' below.
            .Pattern = Pattern.MakeCopy
            .Pattern.Truncate()
            .Pattern.SortItems()

            ' Tick 0 and the end tick are always steps. If SheetLength is 0 both are 0, and the
            ' later TSIDict.Add throws on the duplicate key.
            .TimeStepList.Add(0)
            .TimeStepList.Add(.Pattern.SheetLength)

            Dim tickloc As Integer = 0
            Dim prevnotetick As Integer = -1
            Dim notestartticks As New List(Of Integer)
            Dim noteendticks As New List(Of Integer)
            Dim viblist As New List(Of Integer)
            Dim tremlist As New List(Of Integer)
            Dim slidelist As New List(Of Integer)

            Dim restitems As New List(Of ImItemRest)

            ' Each note adds its start and end as steps and opens a rest for any gap before it.
            ' Example with SheetLength 192, notes at 0 and 96, each 48 long: steps 0, 48, 96, 144,
            ' 192 and rests at 48 and 144 of length 48. An overlap moves tickloc past the next
            ' start, so no rest is made there.
            For Each tempnote In .Pattern.Notes
                If tempnote.Tick >= .Pattern.SheetLength Then Exit For
                If tempnote.Tick + tempnote.Length > .Pattern.SheetLength Then
                    Throw New Exception("note extends beyond end of pattern?!?")
                End If
                notestartticks.Add(tempnote.Tick)
                noteendticks.Add(tempnote.Length)
                If Not .TimeStepList.Contains(tempnote.Tick) Then .TimeStepList.Add(tempnote.Tick)
                If Not .TimeStepList.Contains(tempnote.Tick + tempnote.Length) Then .TimeStepList.Add(tempnote.Tick + tempnote.Length)

                If tickloc < tempnote.Tick Then
                    Dim temprest As New ImItemRest(.Pattern)
                    temprest.Tick = tickloc
                    temprest.Length = tempnote.Tick - tickloc
                    restitems.Add(temprest)
                End If

                prevnotetick = tempnote.Tick
                tickloc = tempnote.Tick + tempnote.Length
            Next
            ' Fills the space after the last note up to the end of the pattern with a rest.
            If tickloc < .Pattern.SheetLength Then
                Dim temprest As New ImItemRest(.Pattern)
                temprest.Tick = tickloc
                temprest.Length = .Pattern.SheetLength - tickloc
                restitems.Add(temprest)
            End If

            ' Only event start ticks become steps, so a note spanning an event is split at that
            ' tick further down.
            For Each tempevent In .Pattern.Events
                If tempevent.Tick > .Pattern.SheetLength Then Exit For
                If tempevent.Tick + tempevent.Length > .Pattern.SheetLength Then
                    Throw New Exception("event extends beyond end of pattern?!?")
                End If
                If Not .TimeStepList.Contains(tempevent.Tick) Then .TimeStepList.Add(tempevent.Tick)
                If tempevent.Length > 0 Then
                    If Not .TimeStepList.Contains(tempevent.Tick) Then .TimeStepList.Add(tempevent.Tick)
                    If tempevent.EventType = EventTypes.Vibrato Or tempevent.EventType = EventTypes.SlideVibrato Then
                        viblist.Add(tempevent.Tick + tempevent.Length)
                    ElseIf tempevent.EventType = EventTypes.Tremolo Then
                        tremlist.Add(tempevent.Tick + tempevent.Length)
                    ElseIf tempevent.EventType = EventTypes.SlideIn Or tempevent.EventType = EventTypes.SlideOut Then
                        slidelist.Add(tempevent.Tick + tempevent.Length)
                    End If
                End If
            Next

            ' GetNextTimeStep and the inserts below need ascending order.
            .TimeStepList.Sort()

            Dim tieitems As New List(Of ImItemTie)


            ' A note segment must end at the next step and be at most 127 ticks long; the rest
            ' becomes ties. Example: a note at 0 of length 300 with the next step at 300 gives a
            ' note 0–127 and ties at 127 (127) and 254 (46), with steps inserted at 127 and 254.
            ' Inserting at IndexOf+1 keeps the list sorted, because the new tick lies before the
            ' next step.
            For Each curnote As Note In .Pattern.Notes.ToArray
                Dim nexttimestep As Integer = .GetNextTimeStep(curnote.Tick)
                Dim nx As Integer = nexttimestep - curnote.Tick
                If curnote.Length > 127 OrElse curnote.Length > nx Then 'modify/add tieitem
                    Dim keeplen As Integer = curnote.Length
                    Dim keeptick As Integer = curnote.Tick
                    Dim addedtime As Integer = 0

                    If nx > 127 Then 'create a new timestep!
                        curnote.Length = 127
                        .TimeStepList.Insert(.TimeStepList.IndexOf(curnote.Tick) + 1, curnote.Tick + 127)
                    Else
                        curnote.Length = nx
                    End If
                    addedtime = curnote.Length
                    Do While addedtime < keeplen
                        Dim curtickloc As Integer = curnote.Tick + addedtime
                        nexttimestep = .GetNextTimeStep(curtickloc)
                        nx = nexttimestep - curtickloc
                        Dim addedticklen As Integer
                        If nx > 127 Then
                            addedticklen = 127
                            .TimeStepList.Insert(.TimeStepList.IndexOf(curtickloc) + 1, curtickloc + 127)
                        Else
                            addedticklen = nx
                        End If
                        Dim tempitem As New ImItemTie(.Pattern)
                        tempitem.Tick = curtickloc
                        tempitem.Length = addedticklen
                        tieitems.Add(tempitem)
                        addedtime += addedticklen
                    Loop
                End If
            Next
            ' Same splitting for rests, except the extra pieces are further rests. They are
            ' appended to restitems, but the loop walks a snapshot, so the new pieces are not
            ' split again.
            For Each restitem As ImItemRest In restitems.ToArray
                Dim nexttimestep As Integer = .GetNextTimeStep(restitem.Tick)
                Dim nx As Integer = nexttimestep - restitem.Tick
                If restitem.Length > 127 OrElse restitem.Length > nx Then 'modify/add tieitem
                    Dim keeplen As Integer = restitem.Length
                    Dim addedtime As Integer = 0

                    If nx > 127 Then 'create a new timestep!
                        restitem.Length = 127
                        .TimeStepList.Insert(.TimeStepList.IndexOf(restitem.Tick) + 1, restitem.Tick + 127)
                    Else
                        restitem.Length = nx
                    End If
                    addedtime = restitem.Length
                    Do While addedtime < keeplen
                        Dim curtickloc As Integer = restitem.Tick + addedtime
                        nexttimestep = .GetNextTimeStep(curtickloc)
                        nx = nexttimestep - curtickloc
                        Dim addedticklen As Integer
                        If nx > 127 Then
                            addedticklen = 127
                            .TimeStepList.Insert(.TimeStepList.IndexOf(curtickloc) + 1, curtickloc + 127)
                        Else
                            addedticklen = nx
                        End If
                        Dim tempitem As New ImItemRest(.Pattern)
                        tempitem.Tick = curtickloc
                        tempitem.Length = addedticklen
                        restitems.Add(tempitem)
                        addedtime += addedticklen
                    Loop
                End If
            Next

            Dim previousts As TimeStepItems = Nothing
            .TimeStepList.Sort()

            ' Builds the doubly linked chain in ascending tick order; a duplicate tick makes Add
            ' throw.
            For Each ts As Integer In .TimeStepList
                Dim tii As New TimeStepItems
                tii.Tick = ts
                If previousts Is Nothing Then
                Else
                    tii.PrevTSI = previousts
                    previousts.NextTSI = tii
                End If
                previousts = tii
                .TSIDict.Add(ts, tii)
            Next

            ' Ties and rests fill the note slot first; a note starting at the same tick replaces
            ' it in the main loop below.
            For Each itie As ImItemTie In tieitems
                .TSIDict(itie.Tick).ImNote = itie
            Next
            For Each itie As ImItemRest In restitems
                .TSIDict(itie.Tick).ImNote = itie
            Next
            ' A percussion hit plays for its whole step, so it takes the step's note slot.
            For Each evt In .Pattern.Events
                ' This runs before the note loop, so a note that starts at the same tick still
                ' gets its ImNote later.
                If evt.EventType = EventTypes.Percussion AndAlso .TSIDict.ContainsKey(evt.Tick) Then
                    .TSIDict(evt.Tick).ImNote = Nothing
                End If
            Next

            ' Note values in step order, one for each step that starts a note; the transpose
            ' search reads ahead in this list.
            Dim nlist As New List(Of Short) 'list of all note values in sheet
            For Each Timestep As Integer In .TimeStepList
                Dim n = .Pattern.GetNoteAtTick(Timestep)
                If n IsNot Nothing Then
                    nlist.Add(n.NoteValue)
                End If
            Next

            Dim prevtranspose As SByte = 0
            Dim prevvolring As Byte
            'ok so now lets just assume that I've already calculated ALL transposes and there's
            ' no need to adjust transposes for voltag changes, and that if voltag changes, then
            '  you write volume with the note length byte.
            'so now we need to adjust note length for vol in the case of any tie notes and/or
            '  notevaluechange, and adjust transposition if notes get too high/too low

            Dim outernoteindex As Integer = 0
            ' Seeds the running volume ring from the first sorted note, so steps before any note
            ' share that note's value.
            If .Pattern.Notes.Count > 0 Then
                prevvolring = .Pattern.Notes(0).VolRingByte
            Else
                prevvolring = &H7F 'default volring
            End If

            ' Main pass: attaches events, length changes, transposes and notes to each step, and
            ' records the volume ring in force there.
            For Each timestep As Integer In .TimeStepList
                Dim tstepitems = .TSIDict(timestep)
                tstepitems.Tick = timestep
                If timestep = 0 Then tstepitems.IsStartOfPattern = True
                If timestep = .Pattern.SheetLength Then tstepitems.IsEndOfPattern = True

                Dim timestepevents As [Event]() = .Pattern.GetEventsAtTick(timestep)
                For Each evt In timestepevents
                    tstepitems.Events.Add(evt)
                Next

                ' A length item is written only where the step length differs from PrevLength, and
                ' never on the final step, which has no NextTSI. The &H7F limit matches the
                ' 127-tick cap used when splitting notes and rests.
                If tstepitems.PrevLength <> tstepitems.Length AndAlso tstepitems.NextTSI IsNot Nothing Then
                    Dim imits As New ImItemNoteLength(.Pattern)
                    If tstepitems.Length > &H7F Then Throw New Exception("invalid note length")
                    imits.NoteTickLength = CByte(tstepitems.Length)
                    tstepitems.ImNoteLength = imits
                End If

                Dim curnote = .Pattern.GetNoteAtTick(timestep)
                If curnote IsNot Nothing Then
                    Dim NoteValuesOutOfBounds As Boolean = False
                    ' Notes are stored relative to the current transpose and must land in 0 to
                    ' &H47. Otherwise the code reads ahead in nlist and widens a min/max window
                    ' while its span stays under &H48, then uses the window minimum as the new
                    ' transpose. Example: transpose 0, note 80 followed by 85 and 160 gives
                    ' transpose 80, so 80 is written as 0 and 85 as 5. Values above 127 make
                    ' CSByte throw OverflowException.
                    Dim thisnotetranspose As Integer = curnote.NoteValue - prevtranspose
                    If thisnotetranspose < 0 Or thisnotetranspose >= &H48 Then
                        NoteValuesOutOfBounds = True
                        'create new value
                        Dim minnval As Short = curnote.NoteValue
                        Dim maxnval As Short = curnote.NoteValue
                        Dim maxvalindex As Integer = 1
                        For j As Integer = outernoteindex + 1 To nlist.Count - 1
                            Dim newminnval As Short = minnval
                            Dim newmaxnval As Short = maxnval
                            Dim nv As Short = nlist(j)
                            If nv < newminnval Then newminnval = nv
                            If nv > newmaxnval Then newmaxnval = nv
                            If CShort(newmaxnval - newminnval) >= &H48 OrElse j = nlist.Count - 1 Then
                                Exit For
                            Else
                                minnval = newminnval
                                maxnval = newmaxnval
                                outernoteindex += 1
                            End If

                        Next
                        If NoteValuesOutOfBounds Then
                            prevtranspose = CSByte(minnval)

                            Dim imit As New ImItemTranspose(.Pattern)
                            imit.Tick = timestep

                            imit.TransposeValue = prevtranspose
                            tstepitems.ImEvents.Add(imit)
                        End If
                    End If

                    ' The window minimum is never above this note and spans less than &H48, so the
                    ' relative value fits the byte conversion.
                    Dim imin As New ImItemNote(.Pattern)
                    imin.AbsoluteNoteValue = curnote.NoteValue
                    imin.TransposeValue = prevtranspose
                    imin.NoteValue = CByte(curnote.NoteValue - prevtranspose)
                    tstepitems.ImNote = imin

                    ' The ring of the latest note carries forward to following steps that have no
                    ' note of their own.
                    prevvolring = curnote.VolRingByte
                    outernoteindex += 1
                End If

                tstepitems.InherentVolRing = prevvolring

            Next

            ' The first step, and every step whose volume ring differs from the step before it,
            ' must carry a length item flagged with that ring. A missing length item is created
            ' from the step length. Unlike the pass above, this also applies to the final step.
            Dim previntns As TimeStepItems = Nothing
            For Each ts As Integer In .TimeStepList
                Dim thistns = .TSIDict(ts)
                If previntns Is Nothing OrElse thistns.InherentVolRing <> previntns.InherentVolRing Then
                    If thistns.HasNoteLength = False Then
                        thistns.ImNoteLength = New ImItemNoteLength(.Pattern)
                        DirectCast(thistns.ImNoteLength, [ImItemNoteLength]).NoteTickLength = thistns.Length
                    End If
                    DirectCast(thistns.ImNoteLength, [ImItemNoteLength]).HasVolRing = True
                    DirectCast(thistns.ImNoteLength, [ImItemNoteLength]).VolumeRingByte = thistns.InherentVolRing

                End If
                previntns = thistns
            Next

        End With

        Return ret
    End Function

End Class

End Namespace
