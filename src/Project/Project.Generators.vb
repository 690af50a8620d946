' Builds throwaway projects flagged IsIntermediate, each holding one collection, one song, one
' sheet and a one-entry sequence. The content is either copied from an existing pattern or sheet,
' or built around a single instrument playing a single note. The file also creates projects from a
' base ROM or an SPC file and opens saved ones. Each of those clears Globals.GlobalLoaded while it
' builds and sets it again only after the project is fully loaded. Export settings are read from
' Globals.GlobalConfig display strings into ExportOptions, and small EventArgs classes carry the
' items for the event delegates declared on Project.
Imports SMME.Project
Imports System.IO

Namespace Project
    Partial Public Class Project
        Inherits ProjectItem

        ''' <summary>
        ''' Handler signatures for the project's events; the EventArgs subclasses at the end of the
        ''' namespace are the payloads for the content, hierarchy, added, removed and reverted
        ''' events.
        ''' </summary>
        Public Delegate Sub BeforeSaveEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        Public Delegate Sub ContentChangedEventHandler(ByVal sender As Object, ByVal e As ProjectContentChangedEventArgs)
        Public Delegate Sub DirtyChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        Public Delegate Sub HierarchyChangedEventHandler(ByVal sender As Object, ByVal e As ProjectHierarchyChangedEventArgs)
        Public Delegate Sub ItemAddedEventHandler(ByVal sender As Object, ByVal e As ProjectItemAddedEventArgs)
        Public Delegate Sub ItemRemovedEventHandler(ByVal sender As Object, ByVal e As ProjectItemRemovedEventArgs)
        Public Delegate Sub ItemRevertedEventHandler(ByVal sender As Object, ByVal e As ProjectItemRevertedEventArgs)
        Public Delegate Sub LoadedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        Public Delegate Sub ShouldBeSavedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

#Region "New Project Generators"
        ''' <summary>
        ''' Builds its result in a fixed order: it gathers the patterns, then the instruments their
        ''' events select, then those instruments' sound files, mirrors the source collection, and
        ''' then wraps the patterns in a new song and sheet. It returns the song rather than the
        ''' project, and the project is reachable through the song's Project property. Instruments
        ''' and sound files go into the new collection as the same objects, while patterns go
        ''' through MakeDeepCopyForItemExport.
        ''' </summary>
        Public Function MakeTempProjectForItem(ByVal Item As ProjectItem) As Song
            Dim ItemPatterns As New List(Of Pattern)
            Dim OldCollection As Collection
            Dim OldSong As Song
            Dim OldSheet As Sheet
            ' A pattern is reached through its sheet to find the song, so it must already sit
            ' under a sheet that belongs to a song.
            If Item.ItemType = ProjectItemTypes.Pattern Then
                Dim Pat As Pattern = CType(Item, Pattern)
                ItemPatterns.Add(Pat)
                OldCollection = Pat.Collection
                OldSong = Pat.Sheet.Song
                OldSheet = Pat.Sheet
            ElseIf Item.ItemType = ProjectItemTypes.Sheet Then
                Dim Sht As Sheet = CType(Item, Sheet)
                ' A sheet contributes every one of its patterns; for a sheet with none, the
                ' start-event copy further down is skipped.
                ItemPatterns.AddRange(Sht.Patterns)
                OldCollection = Sht.Collection
                OldSong = Sht.Song
                OldSheet = Sht
            Else
                ' Only patterns and sheets are accepted; any other item type raises here, before
                ' anything is created.
                Throw New Exception("Invalid item type")
            End If

            'Find the instruments used by the patterns
            Dim UsedInstruments As New List(Of Instrument)
            For Each SrcPat As Pattern In ItemPatterns
                For Each Evt As [Event] In SrcPat.Events
                    ' Only SetInstrument events with a non-null InstRef count, and Contains keeps
                    ' each instrument once. For example, three events selecting the same
                    ' instrument give one entry.
                    If Evt.EventType = EventTypes.SetInstrument AndAlso Evt.InstRef IsNot Nothing AndAlso Not UsedInstruments.Contains(Evt.InstRef) Then
                        UsedInstruments.Add(Evt.InstRef)
                    End If
                Next
            Next

            'Find the sound files used by those instruments
            Dim UsedFiles As New List(Of SoundFile)
            For Each Inst As Instrument In UsedInstruments
                ' Instruments without a sound file add nothing, and a file shared by several
                ' instruments is listed once.
                If Inst.HasSoundFile AndAlso Not UsedFiles.Contains(Inst.SoundFile) Then
                    UsedFiles.Add(Inst.SoundFile)
                End If
            Next

            'Make project
            Dim NewProject As New Project
            ' The new project shares BaseRomPath and BaseProject with this one, and its Project
            ' property points at itself so it can be handed to the items below in the same way.
            NewProject.BaseRomPath = BaseRomPath
            NewProject.BaseProject = Me.BaseProject
            NewProject.IsIntermediate = True
            NewProject.Name = "TempProject"
            NewProject.Project = NewProject

            'Make collection
            Dim NewCollection As New Collection
            NewCollection.ParentItem = NewProject
            NewCollection.Project = NewProject
            ' Copying CollectionIndex puts the collection into the same slot of Collections that
            ' the original occupies in this project.
            NewCollection.CollectionIndex = OldCollection.CollectionIndex
            NewCollection.Creation = OldCollection.Creation
            NewCollection.Name = OldCollection.Name
            NewCollection.NoteRingTable = OldCollection.NoteRingTable
            NewCollection.NoteVolumeTable = OldCollection.NoteVolumeTable
            NewCollection.OriginalRomAddress = OldCollection.OriginalRomAddress
            NewProject.Collections(NewCollection.CollectionIndex) = NewCollection

            'Add sound files
            For Each SF As SoundFile In UsedFiles
                ' Sound files, instruments and the song all share the collection's ChildDict and
                ' are keyed there by Name.
                NewCollection.ChildDict.Add(SF.Name, SF)
            Next

            'Add instruments
            For Each Inst As Instrument In UsedInstruments
                NewCollection.ChildDict.Add(Inst.Name, Inst)
            Next

            'Create song
            Dim NewSong As New Song
            NewSong.ParentItem = NewCollection
            NewSong.Project = NewProject
            ' The song is marked FromScratch whatever the original's creation type was; only its
            ' name is carried over.
            NewSong.Creation = ProjectItemCreationTypes.FromScratch
            NewSong.Name = OldSong.Name
            NewCollection.ChildDict.Add(NewSong.Name, NewSong)

            'Create sheet
            Dim NewSheet As New Sheet
            NewSheet.ParentItem = NewSong
            NewSheet.Project = NewProject
            NewSheet.Name = OldSheet.Name
            ' Timing and length come from the original sheet, so copied pattern events keep their
            ' positions against the same tick grid.
            NewSheet.TicksPerBeat = OldSheet.TicksPerBeat
            NewSheet.TicksPerMeasure = OldSheet.TicksPerMeasure
            NewSheet.Length(False) = OldSheet.Length(False)
            NewSong.ChildDict.Add(NewSheet.Name, NewSheet)

            'Copy patterns
            For Each SrcPat As Pattern In ItemPatterns
                ' The pattern returned for NewProject and NewSheet is what gets stored under its
                ' name, not the source pattern.
                Dim NewPattern As Pattern = SrcPat.MakeDeepCopyForItemExport(NewProject, NewSheet)
                NewSheet.ChildDict.Add(NewPattern.Name, NewPattern)
            Next

            'Copy the global start events of the song and sheet
            If NewSheet.Patterns.Length > 0 Then
                Dim FirstPattern As Pattern = NewSheet.Patterns(0)
                ' Both lists are read before any event is added, and the Need flags are set once,
                ' so adding events in the loop below never changes them. If the old list has two
                ' Tempo events and the new one has none, both are added.
                Dim OldStartEvents As [Event]() = OldSheet.GetGlobalStartEventsForSongAndSheet()
                Dim NewStartEvents As [Event]() = NewSheet.GetGlobalStartEventsForSongAndSheet()
                Dim NeedSongVolume As Boolean = True
                Dim NeedTempo As Boolean = True
                Dim NeedEchoSources As Boolean = True
                Dim NeedEchoParams As Boolean = True
                Dim NeedPercussionBase As Boolean = True
                For Each Evt As [Event] In NewStartEvents
                    Select Case Evt.EventType
                        Case EventTypes.SongVolume
                            NeedSongVolume = False
                        Case EventTypes.Tempo
                            NeedTempo = False
                        Case EventTypes.EchoSources
                            NeedEchoSources = False
                        Case EventTypes.EchoParams
                            NeedEchoParams = False
                        Case EventTypes.PercussionBase
                            NeedPercussionBase = False
                    End Select
                Next
                For Each Evt As [Event] In OldStartEvents
                    Dim NeedEvent As Boolean = True
                    Select Case Evt.EventType
                        Case EventTypes.SongVolume
                            NeedEvent = NeedSongVolume
                        Case EventTypes.Tempo
                            NeedEvent = NeedTempo
                        Case EventTypes.EchoSources
                            NeedEvent = NeedEchoSources
                        Case EventTypes.EchoParams
                            NeedEvent = NeedEchoParams
                        Case EventTypes.PercussionBase
                            NeedEvent = NeedPercussionBase
                    End Select
                    ' Every copied start event goes onto the first pattern of the new sheet only.
                    If NeedEvent Then FirstPattern.AddEvent(Evt)
                Next
            End If

            'Create sequence
            Dim Sequence As New SequenceItem(NewSheet)
            ' The sequence has a single entry for the sheet; unlike the instrument variant, no
            ' SequenceLoopIndex is set here.
            NewSong.Sequence.Add(Sequence)

            'Return the song.
            Return NewSong
        End Function

        ''' <summary>
        ''' Builds a project whose only song plays NoteValue at Volume with a copy of the given
        ''' instrument. The instrument and its sound file are new objects with their fields copied
        ''' one by one, unlike MakeTempProjectForItem, which reuses the originals. It returns
        ''' Nothing if the instrument, its collection or its sound file is missing, and raises for
        ''' an unrecognized sound file type.
        ''' </summary>
        Public Function MakeTempProjectForInstrument(ByVal Item As Instrument, ByVal NoteValue As Integer, ByVal Volume As Integer) As Song
            Dim Inst As Instrument = Item
            If Inst Is Nothing Then Return Nothing
            Dim OldCollection As Collection = Inst.Collection
            If OldCollection Is Nothing Then Return Nothing

            Dim SF As SoundFile = Item.SoundFile
            If SF Is Nothing Then Return Nothing

            'Create project
            Dim NewProject As New Project
            NewProject.BaseRomPath = BaseRomPath
            NewProject.BaseProject = Me.BaseProject
            NewProject.IsIntermediate = True
            NewProject.Name = "TempProject"
            ' Unlike MakeTempProjectForItem, this also carries over ProjectFilename, ProjectFolder
            ' and ProjectType.
            NewProject.ProjectFilename = ProjectFilename
            NewProject.ProjectFolder = ProjectFolder
            NewProject.BaseProject = BaseProject
            NewProject.BaseRomPath = BaseRomPath
            NewProject.ProjectType = ProjectType
            NewProject.Project = NewProject

            'Create collection
            Dim NewCollection As New Collection()
            NewCollection.ParentItem = NewProject
            NewCollection.Project = NewProject
            NewCollection.CollectionIndex = OldCollection.CollectionIndex
            NewCollection.Creation = OldCollection.Creation
            NewCollection.Name = OldCollection.Name
            NewCollection.NoteRingTable = OldCollection.NoteRingTable
            NewCollection.NoteVolumeTable = OldCollection.NoteVolumeTable
            NewCollection.OriginalRomAddress = OldCollection.OriginalRomAddress
            NewProject.Collections(NewCollection.CollectionIndex) = NewCollection

            'Create sound file
            Dim NewFile As New SoundFile()
            NewFile.ParentItem = NewCollection
            NewFile.Project = NewProject
            NewFile.Creation = SF.Creation
            NewFile.Name = SF.Name
            NewFile.FileType = SF.FileType
            NewFile.LoopPoint(True) = SF.LoopPoint(True)
            ' The sound file copy and the instrument copy both get the same fixed NspcIndex of 24,
            ' not the source's value.
            NewFile.NspcIndex = 24
            NewFile.OriginalDataRomLength = SF.OriginalDataRomLength
            NewFile.OriginalDataRomOffset = SF.OriginalDataRomOffset
            NewFile.OriginalDataSpcAddress = SF.OriginalDataSpcAddress
            NewFile.OriginalDataSpcLength = SF.OriginalDataSpcLength
            NewFile.OriginalRomAddress = SF.OriginalRomAddress
            NewFile.OriginalRomLength = SF.OriginalRomLength
            NewFile.OriginalSpcAddress = SF.OriginalSpcAddress
            NewFile.OriginalSpcLength = SF.OriginalSpcLength
            NewFile.RomPath = SF.RomPath
            NewFile.FileType = SF.FileType

            ' Only file-based sources (FileBrr, FileWav) copy a Filename, and RomBrr keeps just
            ' the ROM fields set above. Any other type raises before the file is added to the
            ' collection.
            Select Case SF.FileType
                Case SoundFile.SoundFileTypes.RomBrr
                Case SoundFile.SoundFileTypes.FileBrr
                    NewFile.Filename = SF.Filename
                Case SoundFile.SoundFileTypes.FileWav
                    NewFile.Filename = SF.Filename
                Case Else
                    Throw New Exception("unexpected sound file type")
            End Select
            ' IsInited is set last, after every field of the copy, Filename included, has been
            ' assigned.
            NewFile.IsInited = True

            NewCollection.ChildDict.Add(NewFile.Name, NewFile)

            'Create instrument
            Dim NewInst As New Instrument()
            NewInst.ParentItem = NewCollection
            NewInst.Project = NewProject
            NewInst.Creation = Inst.Creation
            NewInst.Name = Inst.Name
            NewInst.AdsrAttack = Inst.AdsrAttack
            NewInst.AdsrDecay = Inst.AdsrDecay
            NewInst.AdsrRelease = Inst.AdsrRelease
            NewInst.AdsrSustain = Inst.AdsrSustain
            NewInst.GainLevel = Inst.GainLevel
            NewInst.GainMode = Inst.GainMode
            NewInst.InstrumentId = Inst.InstrumentId
            NewInst.Mode = Inst.Mode
            NewInst.NspcIndex = 24
            NewInst.OriginalRomAddress = Inst.OriginalRomAddress
            NewInst.OriginalRomLength = Inst.OriginalRomLength
            NewInst.OriginalSpcAddress = Inst.OriginalSpcAddress
            NewInst.OriginalSpcLength = Inst.OriginalSpcLength
            NewInst.PitchMultMajor = Inst.PitchMultMajor
            NewInst.PitchMultMinor = Inst.PitchMultMinor
            ' The instrument points at the new file, so the temporary collection references no
            ' sound file from the source project.
            NewInst.SoundFile = NewFile

            NewCollection.ChildDict.Add(NewInst.Name, NewInst)

            'Create song
            Dim NewSong As New Song()
            NewSong.ParentItem = NewCollection
            NewSong.Project = NewProject
            NewSong.Creation = ProjectItemCreationTypes.FromScratch
            NewSong.Name = "TempSong"
            NewCollection.ChildDict.Add(NewSong.Name, NewSong)

            'Create sheet
            Dim NewSheet As New Sheet()
            NewSheet.ParentItem = NewSong
            NewSheet.Project = NewProject
            NewSheet.Creation = ProjectItemCreationTypes.FromScratch
            NewSheet.Name = "TempSheet"
            ' The sheet uses fixed timing: 32 ticks per beat and a length of 2048, the same 2048
            ' passed as the note's third argument below.
            NewSheet.TicksPerBeat = 32
            NewSheet.Length(False) = 2048
            NewSong.ChildDict.Add(NewSheet.Name, NewSheet)

            'Create pattern
            Dim NewPat As New Pattern()
            NewPat.ParentItem = NewSheet
            NewPat.Project = NewProject
            NewPat.Creation = ProjectItemCreationTypes.FromScratch
            NewPat.Name = "TempPattern"
            NewPat.Channel = 0
            NewSheet.ChildDict.Add(NewPat.Name, NewPat)

            'Add events
            NewPat.AddEvent(0, 0, EventTypes.EchoSources, 2, 0, 0)
            NewPat.AddEvent(0, 0, EventTypes.SongVolume, 255)
            NewPat.AddEvent(0, 0, EventTypes.Tempo, 0, 10, 10)
            NewPat.AddEvent(0, 0, EventTypes.PercussionBase, 2, 10, 0)
            NewPat.AddEvent(0, 0, EventTypes.EchoFadeIn, 39, 0, 0)
            NewPat.AddEvent(0, 0, EventTypes.ReleaseRateSust, 0)
            NewPat.AddEvent(0, 0, EventTypes.NoteVolume, Volume)
            NewPat.AddEvent(0, 0, EventTypes.SetInstrument, NewInst)

            ' Whatever NoteValue the caller passes, the note gets the same fixed RingLengthIndex
            ' and VolMultIndex.
            Dim NewNote As Note = NewPat.AddNote(NoteValue, 0, 2048)
            NewNote.RingLengthIndex = 7
            NewNote.VolMultIndex = 15


            'Create sequence
            NewSong.Sequence.Add(New SequenceItem(NewSheet))
            ' The loop index names the first and only sequence entry.
            NewSong.SequenceLoopIndex = 0

            'Return the song.
            Return NewSong
        End Function
#End Region

#Region "Load/Save Project"
        ''' <summary>
        ''' Creates a new project from a vanilla base ROM.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function NewProject(ByVal BaseRomPath As String) As Project
            ' GlobalLoaded stays False from here until the project is built and its base project
            ' loaded; if BuildFromBaseRom or LoadBaseProject throws, it is left False.
            Globals.TraceMethodStart("NewProject")
            Globals.GlobalLoaded = False
            Dim NewP As New Project
            NewP.IsNew = True
            NewP.BaseRomPath = BaseRomPath
            NewP.Name = "NewProject"

            NewP.BuildFromBaseRom()

            ' The dirty flag is cleared after BuildFromBaseRom, so content generated from the ROM
            ' does not start the project in a modified state.
            NewP.IsDirty = False
            NewP.IsLoaded = True

            NewP.LoadBaseProject()

            Globals.GlobalLoaded = True
            Globals.TraceMethodEnd()
            Return NewP
        End Function

        Public Shared Function NewEmptyProject() As Project
            Globals.TraceMethodStart("NewEmptyProject")
            ' This always raises, so new projects come from NewProject, NewProjectFromSpcFile or
            ' OpenProject.
            Throw New Exception("Don't allow empty projects anymore")
        End Function

        ''' <summary>
        ''' Creates a new project from an SPC file
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function NewProjectFromSpcFile(ByVal SpcPath As String) As Project
            ' Unlike NewProject, this stores the SPC path as BaseRomPath and calls neither
            ' LoadBaseProject nor the trace methods.
            Globals.GlobalLoaded = False
            Dim NewP As New Project
            NewP.IsNew = True
            NewP.BaseRomPath = SpcPath
            NewP.Name = "NewProject"

            NewP.BuildFromSpcFile(SpcPath)
            NewP.IsDirty = False
            NewP.IsLoaded = True

            Globals.GlobalLoaded = True
            Return NewP
        End Function

        ''' <summary>
        ''' Loads the project.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function OpenProject(ByVal ProjectFilePath As String) As Project
            Globals.TraceMethodStart("OpenProject")
            Globals.GlobalLoaded = False
            Dim NewP As New Project
            ' The file name and folder are split and stored before ReadFromProjectFile runs.
            NewP.ProjectFilename = IO.Path.GetFileName(ProjectFilePath)
            NewP.ProjectFolder = IO.Path.GetDirectoryName(ProjectFilePath)

            'Read project file
            Using stream As New FileStream(ProjectFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using reader As New BinaryReader(stream)
                    NewP.ReadFromProjectFile(reader)
                    reader.Close()
                End Using
            End Using
            NewP.IsNew = False
            ' RaiseDirtyOnLoad is a one-shot flag: if it is set after reading, the project opens
            ' dirty and the flag is cleared, so it does not take effect again.
            If NewP.RaiseDirtyOnLoad Then
                NewP.IsDirty = True
                NewP.RaiseDirtyOnLoad = False
            Else
                NewP.IsDirty = False
            End If
            NewP.IsLoaded = True

            ' The order matters: BuildItemByAddressDict is called on NewP.BaseProject, so
            ' LoadBaseProject must run first, and the used-by dictionaries are rebuilt only after
            ' the base items are loaded.
            NewP.LoadBaseProject()
            NewP.LoadBaseItems()

            NewP.BaseProject.BuildItemByAddressDict()
            NewP.RebuildUsedByDictionaries(True, False)

            Globals.GlobalLoaded = True
            Globals.TraceMethodEnd()
            Return NewP
        End Function
#End Region

#Region "Export"
        ''' <summary>
        ''' Default is an alias, so ExportAlignmentOptions.Default equals ModifiedOnly and
        ''' ExportSkipOptions.Default equals Common.
        ''' </summary>
        Public Enum ExportAlignmentOptions
            Auto
            AutoNoCompress
            Compact
            Preserve
            ModifiedOnly
            [Default] = ModifiedOnly
        End Enum
        Public Enum ExportSkipOptions
            None
            Common
            CommonAndTitle
            [Default] = Common
        End Enum

        ''' <summary>
        ''' Seven GlobalConfig entries are read, and the two text settings go through
        ''' StringToAlignment and StringToSkip, so unrecognized text falls back to Default.
        ''' </summary>
        Public Shared Function GetCurrentExportOptions() As ExportOptions
            Dim Options As New ExportOptions()
            Options.Alignment = ExportOptions.StringToAlignment(CStr(Globals.GlobalConfig("ExportAlignment")))
            Options.Async = CBool(Globals.GlobalConfig("ExportAsync"))
            Options.PadUnusedSpace = CBool(Globals.GlobalConfig("ExportPadding"))
            Options.Skip = ExportOptions.StringToSkip(CStr(Globals.GlobalConfig("ExportSkip")))
            Options.SkipBlockLengthChecks = CBool(Globals.GlobalConfig("ExportSkipLengthChecks"))
            Options.SupressWarnings = CBool(Globals.GlobalConfig("ExportSupressWarnings"))
            Options.AutoEvents = CBool(Globals.GlobalConfig("ExportAutoEvents"))
            Return Options
        End Function

        Public Class ExportOptions
            ''' <summary>
            ''' The instance is created on first access and then shared, so any property set on it
            ''' is seen by every later caller of Default.
            ''' </summary>
            Public Shared ReadOnly Property [Default]() As ExportOptions
                Get
                    If _Default Is Nothing Then _Default = New ExportOptions()
                    Return _Default
                End Get
            End Property
            Private Shared _Default As ExportOptions

            ''' <summary>
            ''' Unlike Default, this returns a new instance on every access, built from whatever
            ''' GlobalConfig holds at that moment.
            ''' </summary>
            Public Shared ReadOnly Property FromConfig() As ExportOptions
                Get
                    Return GetCurrentExportOptions()
                End Get
            End Property

            Public Property [Async] As Boolean
            Public Property Alignment As ExportAlignmentOptions
            Public Property Skip As ExportSkipOptions
            Public Property SkipBlockLengthChecks As Boolean
            Public Property SupressWarnings As Boolean
            Public Property PadUnusedSpace As Boolean
            Public Property AutoEvents As Boolean

            ''' <summary>
            ''' These values match the enums' Default members (ModifiedOnly and Common), with
            ''' asynchronous export, padding and auto events turned on.
            ''' </summary>
            Public Sub New()
                Me.Async = True
                Alignment = ExportAlignmentOptions.ModifiedOnly
                Skip = ExportSkipOptions.Common
                SkipBlockLengthChecks = False
                SupressWarnings = False
                PadUnusedSpace = True
                AutoEvents = True
            End Sub
            Public Sub New(ByVal [Async] As Boolean, ByVal Alignment As ExportAlignmentOptions, ByVal Skip As ExportSkipOptions, ByVal SkipBlockLengthChecks As Boolean, ByVal SupressWarnings As Boolean, ByVal PadUnusedSpace As Boolean, ByVal AutoEvents As Boolean)
                Me.Async = [Async]
                Me.Alignment = Alignment
                Me.Skip = Skip
                Me.SkipBlockLengthChecks = SkipBlockLengthChecks
                Me.SupressWarnings = SupressWarnings
                Me.PadUnusedSpace = PadUnusedSpace
                Me.AutoEvents = AutoEvents

            End Sub

            ''' <summary>
            ''' The settings use display texts rather than enum names. For example, "Automatic (No
            ''' Compression)" maps to AutoNoCompress, and any other text, including Nothing, maps to
            ''' Default, which is ModifiedOnly.
            ''' </summary>
            Public Shared Function StringToAlignment(ByVal Text As String) As ExportAlignmentOptions
                Select Case Text
                    Case "Default" : Return ExportAlignmentOptions.Default
                    Case "Automatic" : Return ExportAlignmentOptions.Auto
                    Case "Automatic (No Compression)" : Return ExportAlignmentOptions.AutoNoCompress
                    Case "Preserve" : Return ExportAlignmentOptions.Preserve
                    Case "Modified Only" : Return ExportAlignmentOptions.ModifiedOnly
                    Case "Compact" : Return ExportAlignmentOptions.Compact
                    Case Else : Return ExportAlignmentOptions.Default
                End Select
            End Function
            ''' <summary>
            ''' As with alignment, "Common &amp; Title" maps to CommonAndTitle, and any unrecognized
            ''' text maps to Default, which is Common.
            ''' </summary>
            Public Shared Function StringToSkip(ByVal Text As String) As ExportSkipOptions
                Select Case Text
                    Case "Default" : Return ExportSkipOptions.Default
                    Case "None" : Return ExportSkipOptions.None
                    Case "Common" : Return ExportSkipOptions.Common
                    Case "Common & Title" : Return ExportSkipOptions.CommonAndTitle
                    Case Else : Return ExportSkipOptions.Default
                End Select
            End Function
        End Class
#End Region
    End Class

    ''' <summary>
    ''' Payload for the item-added event; it carries both the item passed as Creator and the item
    ''' passed as NewItem.
    ''' </summary>
    Public Class ProjectItemAddedEventArgs : Inherits EventArgs
        Public Property Creator As ProjectItem
        Public Property NewItem As ProjectItem
        Public Sub New(ByVal Creator As ProjectItem, ByVal NewItem As ProjectItem)
            Me.Creator = Creator
            Me.NewItem = NewItem
        End Sub
    End Class
    ''' <summary>
    ''' Payload for the item-removed event; it holds the item passed as Collection together with the
    ''' removed item.
    ''' </summary>
    Public Class ProjectItemRemovedEventArgs : Inherits EventArgs
        Public Property Collection As ProjectItem
        Public Property DeletedItem As ProjectItem
        Public Sub New(ByVal Collection As ProjectItem, ByVal DeletedItem As ProjectItem)
            Me.Collection = Collection
            Me.DeletedItem = DeletedItem
        End Sub
    End Class
    ''' <summary>
    ''' Payload for the item-reverted event, carrying the single reverted item.
    ''' </summary>
    Public Class ProjectItemRevertedEventArgs : Inherits EventArgs
        Public Property RevertedItem As ProjectItem
        Public Sub New(ByVal RevertedItem As ProjectItem)
            Me.RevertedItem = RevertedItem
        End Sub
    End Class
    ''' <summary>
    ''' Hierarchy-changed and content-changed payloads have the same shape, each holding one item.
    ''' </summary>
    Public Class ProjectHierarchyChangedEventArgs : Inherits EventArgs
        Public Property Item As ProjectItem
        Public Sub New(ByVal Item As ProjectItem)
            Me.Item = Item
        End Sub
    End Class
    Public Class ProjectContentChangedEventArgs : Inherits EventArgs
        Public Property Item As ProjectItem
        Public Sub New(ByVal Item As ProjectItem)
            Me.Item = Item
        End Sub
    End Class
End Namespace
