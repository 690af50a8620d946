' Prepares a project for playback and export, and keeps its cross-references in order: it inserts
' default events at tick 0 of each edited song, keeps a dictionary from instrument ids to
' instruments, gives instruments and samples new export indices in each collection, removes unused
' sheets, instruments and sound files, and makes deep copies. The instrument-id methods share
' InstrumentsById and NextInstrumentId. Set-instrument events hold either an id or a direct
' InstRef, and the rebuild and copy routines convert between the two. The deep copy first maps
' every original and every copied item by FileIndex, then uses those maps to point copied
' references at copied items.
Namespace Project
Partial Public Class Project
    Inherits ProjectItem


#Region "Automatic Auto-added Pattern Events"
    ''' <summary>
    ''' Only collections and songs that are not completely unmodified are processed, and only songs
    ''' whose sequence is not empty. Song-wide defaults go into the first sheet of the sequence.
    ''' Per-channel defaults go into the first pattern, in sequence order, that plays each channel.
    ''' </summary>
    Public Sub AutoAddEvents()
        For Each C As Collection In Collections
            If C.IsCompletelyUnmodified = True Then Continue For
            For Each S As Song In C.Songs
                If S.IsCompletelyUnmodified = True Then Continue For
                If S.Sequence.Count = 0 Then Continue For
                ' Song-wide settings are checked only on the sheet that plays first. Later sheets
                ' in the sequence are not looked at for these flags.
                Dim Sh As Sheet = S.Sequence.Item(0).Sheet
                Dim P As Pattern

                ' Each flag is set if any pattern of that sheet, on any channel, has an event of
                ' that type at tick 0. In that case nothing of that type is added.
                Dim HasTempoAt0 As Boolean = False
                Dim HasEchoVolAt0 As Boolean = False
                Dim HasEchoParamsAt0 As Boolean = False
                Dim HasGlobalVolumeAt0 As Boolean = False
                For Each Pat As Pattern In Sh.Patterns
                    For Each Evt As [Event] In Pat.GetEventsAtTick(0)
                        Select Case Evt.EventType
                            Case EventTypes.SetGlobalVolume
                                HasGlobalVolumeAt0 = True
                            Case EventTypes.SetTempo
                                HasTempoAt0 = True
                            Case EventTypes.SetEchoVolume
                                HasEchoVolAt0 = True
                            Case EventTypes.SetEchoParams
                                HasEchoParamsAt0 = True
                            Case Else
                        End Select
                    Next
                Next

                ' This check runs after the scan, so a sheet with no patterns stops the whole pass
                ' for this song and every later song. Songs already handled keep their added
                ' events.
                If Sh.Patterns.Length = 0 Then Throw New Exception("Sheet has no patterns!") 'I don't think this should ever happen
                P = Sh.Patterns(0)

                ' Missing settings are added at tick 0 of the sheet's first pattern, whatever
                ' channel it belongs to. Tempo defaults to &H20 and global volume to &HE0, and the
                ' echo events take their three values from DefaultEchoSources and
                ' DefaultEchoParams.
                If HasTempoAt0 = False Then P.AddEvent(0, 0, EventTypes.SetTempo, &H20, Nothing, Nothing)
                If HasGlobalVolumeAt0 = False Then P.AddEvent(0, 0, EventTypes.SetGlobalVolume, &HE0, Nothing, Nothing)
                If HasEchoVolAt0 = False Then P.AddEvent(0, 0, EventTypes.SetEchoVolume, DefaultEchoSources(0), DefaultEchoSources(1), DefaultEchoSources(2))
                If HasEchoParamsAt0 = False Then P.AddEvent(0, 0, EventTypes.SetEchoParams, DefaultEchoParams(0), DefaultEchoParams(1), DefaultEchoParams(2))

                ' For each of the eight channels, only the earliest pattern that uses the channel
                ' gets defaults. The Exit For statements below leave both the pattern loop and the
                ' sequence loop once one is found.
                For Channel As Integer = 0 To 7
                    Dim Found As Boolean = False
                    For Each SI As SequenceItem In S.Sequence
                        For Each Pat As Pattern In SI.Sheet.Patterns
                            If Pat.Channel = Channel Then
                                Dim FirstInst As [Event] = Nothing
                                Dim FoundVolume As Boolean = False
                                Dim FoundPanning As Boolean = False
                                Dim FoundTuning As Boolean = False
                                ' The earliest SetInstrument event is kept by comparing ticks, so
                                ' the order of Pat.Events does not matter. The volume, panning and
                                ' tuning flags count an event at any tick, not only at tick 0.
                                For Each Evt As [Event] In Pat.Events
                                    Select Case Evt.EventType
                                        Case EventTypes.SetInstrument
                                            If FirstInst Is Nothing OrElse Evt.Tick < FirstInst.Tick Then
                                                FirstInst = Evt
                                            End If
                                        Case EventTypes.SetPanning
                                            FoundPanning = True
                                        Case EventTypes.SetVolume
                                            FoundVolume = True
                                        Case EventTypes.SetTuning
                                            FoundTuning = True
                                    End Select
                                Next
                                ' Volume &HE0, panning 10 and tuning 0 are added at tick 0 only
                                ' when the pattern has no event of that kind anywhere.
                                If FoundVolume = False Then Pat.AddEvent(0, 0, EventTypes.SetVolume, &HE0, Nothing, Nothing)
                                If FoundPanning = False Then Pat.AddEvent(0, 0, EventTypes.SetPanning, 10, Nothing, Nothing)
                                If FoundTuning = False Then Pat.AddEvent(0, 0, EventTypes.SetTuning, 0, Nothing, Nothing)
                                Dim FirstNote As Note = Nothing
                                For Each N As Note In Pat.Notes
                                    If FirstNote Is Nothing OrElse N.Tick < FirstNote.Tick Then FirstNote = N
                                Next
                                If FirstNote IsNot Nothing Then
                                    ' An instrument is added when no SetInstrument exists or the
                                    ' first one comes after the first note. For example, a first
                                    ' note at tick 0 and a first instrument at tick 48 adds the
                                    ' collection's first instrument at tick 0. An instrument at
                                    ' tick 0 together with a note at tick 0 adds nothing. A
                                    ' collection with no instruments gets nothing.
                                    If FirstInst Is Nothing OrElse FirstInst.Tick > FirstNote.Tick Then
                                        If Pat.Collection.Instruments.Length > 0 Then Pat.AddEvent(0, 0, EventTypes.SetInstrument, Pat.Collection.Instruments(0), Nothing, Nothing, Nothing)
                                    End If
                                End If
                                Found = True
                                Exit For
                            End If
                        Next
                        If Found = True Then Exit For
                    Next
                Next
            Next
        Next
    End Sub
#End Region

#Region "Instrument Ids"
    ''' <summary>
    ''' Hands out ids from the counter in NextInstrumentId. For example, with the counter at 5 the
    ''' instrument gets 5 and the counter moves to 6.
    ''' </summary>
    Public Function AssignIdToInstrument(Instrument As Instrument) As Integer
        ' Once the counter reaches InstrumentIdThreshold, every instrument is renumbered from 1
        ' instead of being given a new id, and the id it got from that renumbering is returned.
        If NextInstrumentId >= InstrumentIdThreshold Then
            RebuildInstrumentIds()
            Return Instrument.InstrumentId
        End If
        ' Any earlier id is released first so the dictionary never holds two entries for one
        ' instrument.
        If Instrument.InstrumentId <> -1 Then RemoveIdFromInstrument(Instrument)

        Dim id As Integer = NextInstrumentId
        NextInstrumentId += 1

        Instrument.InstrumentId = id

        InstrumentsById.Add(id, Instrument)
        Return id
    End Function

    ''' <summary>
    ''' Does nothing for an instrument that has no id (-1). Otherwise it drops the dictionary entry
    ''' and marks the instrument as having no id.
    ''' </summary>
    Public Sub RemoveIdFromInstrument(Instrument As Instrument)
        If Instrument.InstrumentId = -1 Then Exit Sub

        InstrumentsById.Remove(Instrument.InstrumentId)
        Instrument.InstrumentId = -1
    End Sub

    ''' <summary>
    ''' Renumbers every instrument from 1 upward in AllInstruments order, then rewrites the ids on
    ''' all SetInstrument events so they still name the same instruments.
    ''' </summary>
    Public Sub RebuildInstrumentIds()
        Dim SiEvents As [Event]()

        ' Maps each instrument's old id to its new one. Every old id must be distinct, because
        ' Dictionary.Add throws on a duplicate key.
        Dim idConversion As New Dictionary(Of Integer, Integer)
        Dim instruments As Instrument() = AllInstruments
        InstrumentsById.Clear()
        NextInstrumentId = 1
        For Each inst In instruments
            Dim oldId As Integer = inst.InstrumentId
            Dim newId As Integer = NextInstrumentId
            NextInstrumentId += 1
            inst.InstrumentId = newId
            InstrumentsById.Add(newId, inst)
            idConversion.Add(oldId, newId)
        Next

        ' Events with an id are translated through the map, so an id that no current instrument
        ' had makes the lookup throw. Events with id -1 take the new id of the instrument in
        ' InstRef, if there is one.
        SiEvents = GetAllSetInstrumentEvents()
        For Each SiEvent In SiEvents
            If SiEvent.InstrumentId <> -1 Then
                SiEvent.InstrumentId = idConversion(SiEvent.InstrumentId)
            ElseIf SiEvent.InstRef IsNot Nothing Then
                SiEvent.InstrumentId = SiEvent.InstRef.InstrumentId
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks every sheet of every song, including sheets that no sequence item plays, and collects
    ''' the SetInstrument events. Empty pattern slots are skipped.
    ''' </summary>
    Public Function GetAllSetInstrumentEvents() As [Event]()
        Dim result As New List(Of [Event])()
        For Each C In Collections
            For Each S In C.Songs
                For Each Sh In S.Sheets
                    For Each P In Sh.Patterns
                        If P Is Nothing Then Continue For
                        For Each E In P.Events
                            If E.EventType = EventTypes.SetInstrument Then
                                result.Add(E)
                            End If
                        Next
                    Next
                Next
            Next
        Next
        Return result.ToArray()
    End Function
#End Region

#Region "Reassign Nspc Indices"
    ''' <summary>
    ''' Sample indices are assigned before instrument indices. Each pass works on its own, one
    ''' collection at a time.
    ''' </summary>
    Public Sub ReassignNspcIndicesForExport()
        ReassignSampleNspcIndicesForExport()
        ReassignInstrumentNspcIndicesForExport()
    End Sub

    Public Sub ReassignInstrumentNspcIndicesForExport()
        For Each C In Collections
            ' The common collection numbers from 0 and every other collection from 24. Because of
            ' the &H27 limit below, a non-common collection has 15 slots (24 to 38).
            Dim Offset As Byte = 0
            If C.IsCommon = False Then Offset = 24
            ' Preserved instruments keep their NspcIndex and reserve it. The rest are numbered
            ' upward from Offset, skipping reserved values. For example, with 24 and 26 preserved
            ' in a non-common collection, the next three instruments get 25, 27 and 28.
            Dim Taken As New List(Of Byte)
            For Each I In C.Instruments
                If I.ShouldPreserve = True Then Taken.Add(I.NspcIndex)
            Next
            Dim NewIndex As Byte = Offset
            For Each I In C.Instruments
                If I.ShouldPreserve = True Then Continue For
                While Taken.Contains(NewIndex)
                    NewIndex = NewIndex + 1
                End While
                ' Stops with an error instead of giving out an index of &H27 or higher.
                If NewIndex >= &H27 Then Throw New Exception("Ran out of available instrument indices")
                I.NspcIndex = NewIndex
                NewIndex = NewIndex + 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Uses the same numbering scheme as the instrument pass, this time over each collection's
    ''' sound files: preserved files keep and reserve their index, and the rest fill the free values
    ''' from Offset up to below &amp;H27.
    ''' </summary>
    Public Sub ReassignSampleNspcIndicesForExport()
        For Each C In Collections
            Dim Offset As Byte = 0
            If C.IsCommon = False Then Offset = 24
            Dim Taken As New List(Of Byte)
            For Each I In C.SoundFiles

                If I.ShouldPreserve = True Then Taken.Add(I.NspcIndex)
            Next
            Dim NewIndex As Byte = Offset
            For Each SoundFile In C.SoundFiles
                If SoundFile.ShouldPreserve = True Then Continue For
                While Taken.Contains(NewIndex)
                    NewIndex = NewIndex + 1
                End While
                If NewIndex >= &H27 Then Throw New Exception("Ran out of available sample indices")
                SoundFile.NspcIndex = NewIndex
                NewIndex = NewIndex + 1
            Next
        Next
    End Sub
#End Region

#Region "Cleanup"
    ''' <summary>
    ''' Removes sheets first, then instruments, then sound files. The instrument and sound-file
    ''' steps decide by the ShouldPreserve flag and the UsedBy count of each item.
    ''' </summary>
    Public Sub DeleteAllUnusedItems()
        RebuildUsedByDictionaries()
        DeleteUnusedSheets()
        TruncatePatterns()
        DeleteUnusedInstruments()
        DeleteUnusedSoundFiles()
    End Sub

    ''' <summary>
    ''' The common collection is skipped. In each other song, any sheet that no sequence item points
    ''' to is deleted.
    ''' </summary>
    Public Sub DeleteUnusedSheets()
        For Each C In Collections
            If C.IsCommon = True Then Continue For
            For Each Song In C.Songs
                Dim UsedSheets As New List(Of Sheet)()
                For Each SI In Song.Sequence
                    If UsedSheets.Contains(SI.Sheet) = False Then UsedSheets.Add(SI.Sheet)
                Next
                ' The loop runs over a copy of the sheet list so the deletions do not change the
                ' collection being enumerated.
                For Each Sheet In Song.Sheets.ToArray()
                    If UsedSheets.Contains(Sheet) = False Then

                        Song.DeleteSheet(Sheet, True)
                    End If
                Next
            Next
        Next
    End Sub

    Public Sub TruncatePatterns()
    End Sub

    Public Sub DeleteUnusedInstruments()
        For Each C In Collections
            If C.IsCommon = True Then Continue For
            For Each I In C.Instruments.ToArray()
                ' An instrument is deleted only when it is not marked to preserve and nothing uses
                ' it. The loop runs over a copy because deletion changes C.Instruments.
                If I.ShouldPreserve = False AndAlso I.UsedBy.Count = 0 Then
                    C.SuperDeleteInstrument(I)
                End If
            Next
        Next
    End Sub

    Public Sub DeleteUnusedSoundFiles()
        For Each C In Collections
            If C.IsCommon = True Then Continue For
            For Each SF In C.SoundFiles.ToArray()
                ' Uses the same rule as for instruments: a sound file is removed only when it is
                ' not preserved and no instrument is listed in its UsedBy.
                If SF.ShouldPreserve = False AndAlso SF.UsedBy.Count = 0 Then
                    C.SuperDeleteSoundFile(SF)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' All work happens only when Force is True. Otherwise the call returns without doing anything.
    ''' IncludeBase is not read here.
    ''' </summary>
    Public Sub RebuildUsedByDictionaries(Optional ByVal Force As Boolean = False, Optional ByVal IncludeBase As Boolean = False)
        ' All UsedBy lists are cleared before being filled again, so no stale entry survives. Each
        ' instrument that has a sound file is then added once to that file's list.
        If Force = True Then
            For Each SF In AllSoundFiles
                SF.UsedBy.Clear()
            Next
            For Each Inst In AllInstruments
                Inst.UsedBy.Clear()
            Next

            For Each Inst In AllInstruments
                If Inst.HasSoundFile Then
                    If Not Inst.SoundFile.UsedBy.Contains(Inst) Then
                        Inst.SoundFile.UsedBy.Add(Inst)
                    End If
                End If
            Next
            Dim events As New List(Of [Event])()
            For Cidx = 0 To Collections.Length - 1
                Dim col = Collections(Cidx)
                ' At each level (collection, song, sheet, pattern), an item with the Unmodified
                ' creation type is swapped for its base item when one is found, so its events are
                ' read from the base version.
                If col.Creation = ProjectItemCreationTypes.Unmodified Then
                    Dim base = col.FindBaseItem()
                    If base IsNot Nothing Then col = DirectCast(base, Collection)
                End If
                For Sidx = 0 To col.Songs.Length - 1
                    Dim s = col.Songs(Sidx)
                    If s.Creation = ProjectItemCreationTypes.Unmodified Then
                        Dim base = s.FindBaseItem()
                        If base IsNot Nothing Then s = DirectCast(base, Song)
                    End If
                    For Shidx = 0 To s.Sheets.Length - 1
                        Dim sh = s.Sheets(Shidx)
                        If sh.Creation = ProjectItemCreationTypes.Unmodified Then
                            Dim base = sh.FindBaseItem()
                            If base IsNot Nothing Then sh = DirectCast(base, Sheet)
                        End If
                        For pIdx = 0 To sh.Patterns.Length - 1
                            Dim pat = sh.Patterns(pIdx)
                            If pat.Creation = ProjectItemCreationTypes.Unmodified Then
                                Dim base = pat.FindBaseItem()
                                If base IsNot Nothing Then pat = DirectCast(base, Pattern)
                            End If
                            ' Each set-instrument reference is set to Nothing and then set again
                            ' rather than left as it is. When an event has no InstRef but has an
                            ' id, the instrument is looked up in InstrumentsById, which throws if
                            ' the id is missing.
                            For Each evt As [Event] In pat.Events
                                If evt.EventType = EventTypes.SetInstrument Then
                                    Dim prevInst = evt.InstRef
                                    evt.InstRef = Nothing
                                    If prevInst Is Nothing AndAlso Not evt.InstrumentId = -1 Then
                                        prevInst = InstrumentsById(evt.InstrumentId)
                                    End If
                                    evt.InstRef = prevInst
                                End If
                            Next
                        Next
                    Next
                Next
            Next
        End If
    End Sub
#End Region

    <Obsolete("Unused")>
    Protected Overrides Function GetPropBag() As Object()
        Dim l As New List(Of Object)(MyBase.GetPropBag())
        l.Add(IsNew)
        l.Add(IsDirty)
        l.Add(IsLoaded)
        l.Add(ProjectFilename)
        l.Add(ProjectFolder)
        l.Add(BaseRomPath)
        l.Add(TriggerEvents)
        l.Add(Author)
        l.Add(Notes)
        l.Add(LastNodePath)
        Return l.ToArray()
    End Function

    <Obsolete("LEFT OFF HERE (SEE TODO)")>
    Private Function MakeItemDeepCopy(Project As Project, NewParent As ProjectItem, OrigItem As ProjectItem) As ProjectItem
        Dim Result As ProjectItem = Nothing
        Select Case OrigItem.ItemType
            Case ProjectItemTypes.Project
                Dim OrigP As Project = DirectCast(OrigItem, Project)
                Dim NewP As Project = OrigP.MakeDeepCopy
                OrigP.DeepCopyBasePropsTo(NewP)
                Project = NewP
                If OrigItem.ChildDict IsNot Nothing Then
                    NewP.ChildDict = New Dictionary(Of String, ProjectItem)()
                    For Each StrK As String In OrigItem.ChildDict.Keys
                        NewP.ChildDict.Add(StrK, MakeItemDeepCopy(Project, NewP, OrigItem.ChildDict(StrK)))
                    Next
                End If
                NewP.Collections = New Collection(OrigP.Collections.Length() - 1) {}
                For Each PIt As ProjectItem In NewP.ChildDict.Values
                    If PIt.ItemType = ProjectItemTypes.Collection Then
                        Dim C As Collection = DirectCast(PIt, Collection)
                        NewP.Collections(C.CollectionIndex) = C
                    End If
                Next
                Return NewP
            Case ProjectItemTypes.Collection
                Result = DirectCast(OrigItem, Collection).MakeDeepCopy()
            Case ProjectItemTypes.SoundFile
                Result = DirectCast(OrigItem, SoundFile).MakeDeepCopy()
            Case ProjectItemTypes.Instrument
                Result = DirectCast(OrigItem, Instrument).MakeDeepCopy()
            Case ProjectItemTypes.Song
                Result = DirectCast(OrigItem, Song).MakeDeepCopy()
            Case ProjectItemTypes.Sheet
                Result = DirectCast(OrigItem, Sheet).MakeDeepCopy()
            Case ProjectItemTypes.Pattern
                Result = DirectCast(OrigItem, Pattern).MakeDeepCopy()
            Case Else
                Throw New Exception()
        End Select
        Result.Project = Project
        Result.ParentItem = NewParent
        Result.IsReadOnly = OrigItem.IsReadOnly
        If OrigItem.ChildDict IsNot Nothing Then
            Result.ChildDict = New Dictionary(Of String, ProjectItem)()
            For Each StrK As String In OrigItem.ChildDict.Keys
                Result.ChildDict.Add(StrK, MakeItemDeepCopy(Project, Result, OrigItem.ChildDict(StrK)))
            Next
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Only the properties shared by all project items are copied. The project's own fields are
    ''' not.
    ''' </summary>
    Protected Friend Overrides Sub ShallowCopyFrom(Item As ProjectItem)
        ShallowCopyBasePropsFrom(Item)
    End Sub

    Public Function MakeDeepCopy2() As Project
        Return MakeDeepCopy2(False)
    End Function

    ''' <summary>
    ''' Makes a base-project copy when this instance is the base project, and an ordinary project
    ''' copy otherwise.
    ''' </summary>
    Public Function MakeDeepCopy2(IsIntermediate As Boolean) As Project
        If IsBaseProject Then
            Return Me.MakeDeepCopy2(True, IsIntermediate)
        Else
            Return Me.MakeDeepCopy2(False, IsIntermediate)
        End If
    End Function

    ''' <summary>
    ''' A non-base copy also deep-copies its base project, as a base project, and uses it as the new
    ''' project's _BaseProject.
    ''' </summary>
    Public Function MakeDeepCopy2(IsBaseProject As Boolean, IsIntermediate As Boolean) As Project
        Dim result As Project
        If IsBaseProject Then
            result = New BaseProject
        Else
            ' This (reindex-all-items thing) stops existing indices from being lost
            Me.ReindexAllItems()

            result = New Project
            result._BaseProject = DirectCast(Me._BaseProject.MakeDeepCopy2(True, IsIntermediate), BaseProject)
        End If
        result.IsIntermediate = IsIntermediate

        ' Maps FileIndex to each original item, from this project and from its base project.
        ' FileIndex values must be unique across both, because Dictionary.Add throws on a repeat.
        Dim dict As New Dictionary(Of Integer, ProjectItem)()
        For Each item In Me.AllItems
            dict.Add(item.FileIndex, item)
        Next
        
        If Not IsBaseProject Then
            For Each item In Me._BaseProject.AllItems
                dict.Add(item.FileIndex, item)
            Next
        End If

        Me.DeepCopyBasePropsTo2(result)
        With result
            .Project = result

            ._Author = Me._Author
            ._BaseRomHash = Globals.BufferCopy(Me._BaseRomHash)
            ._BaseRomPath = Globals.MakeCopy(Me._BaseRomPath)
            ._ExpandedNodes = Globals.MakeCopy(Me._ExpandedNodes)
            ._IsDirty = Me._IsDirty
            ._IsLoaded = Me._IsLoaded
            ._IsNew = Me._IsNew
            ._LastFileIndex = Me._LastFileIndex
            ._LastNodePath = Me._LastNodePath
            ._Notes = Me._Notes
            .OriginalName = Me.OriginalName
            ._ProjectFilename = Me._ProjectFilename
            ._ProjectFolder = Me._ProjectFolder
            ._ProjectType = Me._ProjectType
            ._NextInstrumentId = Me._NextInstrumentId
            ._MusicPointersAddress = Me._MusicPointersAddress
            ._NumMusicPointers = Me._NumMusicPointers

            ' Keeps each collection at the same array position, leaves empty slots empty, and
            ' registers each copy in ChildDict under its name. Its file index is recorded only
            ' when it is not -1.
            ._Collections = New Collection(Me._Collections.Length - 1) {}
            For cdx As Integer = 0 To Me._Collections.Length - 1
                Dim C As Collection = Me._Collections(cdx)
                If C IsNot Nothing Then
                    Dim AddC As Collection = C.MakeDeepCopy2(result)
                    ._Collections(cdx) = AddC
                    .ChildDict.Add(AddC.Name, AddC)
                    If AddC.FileIndex <> -1 Then .ChildFileIndices.Add(AddC.FileIndex)
                End If
            Next
        End With

        ' Builds the same FileIndex map over the copied items. Each original then finds its copy
        ' through the shared FileIndex.
        Dim newdict As New Dictionary(Of Integer, ProjectItem)
        For Each item In result.AllItems
            newdict.Add(item.FileIndex, item)
        Next
        If Not IsBaseProject Then
            For Each item In result._BaseProject.AllItems
                newdict.Add(item.FileIndex, item)
            Next
        End If

        ' Each copied instrument starts with an empty UsedBy list. Its sound file is pointed at
        ' the copy that has the original sound file's FileIndex, and is left unset when that index
        ' is -1.
        For Each i In result.AllInstruments
            Dim findex = i.FileIndex
            Dim origItem = DirectCast(dict(findex), Instrument)

            i.UsedBy = New List(Of [Event])()

            If origItem.SoundFile IsNot Nothing Then
                Dim sfid = origItem.SoundFile.FileIndex
                If sfid <> -1 Then i.SoundFile = DirectCast(newdict(sfid), SoundFile) : i.SoundFileFileIndex = sfid
            End If
        Next
        ' Each sound file's UsedBy list is rebuilt from the original's users, translated to the
        ' copied instruments. Users whose FileIndex is -1 are dropped.
        For Each sf In result.AllSoundFiles
            Dim findex = sf.FileIndex
            Dim origItem = DirectCast(dict(findex), SoundFile)

            sf.UsedBy = New List(Of Instrument)()

            For Each i In origItem.UsedBy
                Dim fid = i.FileIndex
                If fid <> -1 Then
                    Dim I2 = DirectCast(newdict(fid), Instrument)
                    sf.UsedBy.Add(I2)
                End If
            Next
        Next


        ' An event whose IndexRefForCopy is not -1 is pointed at the copied instrument with that
        ' file index, and the marker is then reset to -1. The single-line If applies both
        ' statements.
        For Each A In result.AllPatternInstEvents
            If A.IndexRefForCopy <> -1 Then A.InstRef = DirectCast(newdict(A.IndexRefForCopy), Instrument) : A.IndexRefForCopy = -1
        Next
        ' Only positive sheet file indices are resolved. Sequence items with 0 or a negative index
        ' keep the sheet they already have.
        For Each A In result.AllSequenceItems
            If A.SheetFileIndex > 0 Then A.Sheet = DirectCast(newdict(A.SheetFileIndex), Sheet)
        Next

        Return result
    End Function

End Class
End Namespace
