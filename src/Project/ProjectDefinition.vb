' Holds the root node of a project's item tree, with its file location, base ROM details,
' metadata, state flags and the events that report changes. Edits are reported through the Raise*
' methods, which mark the project dirty and then raise the matching event; the OnlyIfLoaded
' overloads drop reports until IsLoaded is True. The All* properties flatten the tree on every
' read and filter it by item type. SaveProject raises BeforeSave and opens the file;
' WriteToProjectFile writes a tag and version, then WriteToProjectFileV1 numbers every item
' depth-first and writes the header, items, expanded nodes and reference counts, after which the
' path is stored and IsNew and IsDirty are cleared.
Imports System.IO

Namespace Project
    ''' <summary>
    ''' Represents an SMME project
    ''' </summary>
    <DebuggerDisplay("{Name}")>
    Partial Public Class Project
        Inherits ProjectItem

#Region "Constants"

        ''' <summary>
        ''' Current version of SMME projects
        ''' </summary>
        Public Const ProjectFormatVersion As UInteger = 1

        ''' <summary>
        ''' NumCollections sizes the Collections array in the constructor and bounds the index loop
        ''' in WriteToProjectFileV1, so changing it changes how many collection slots must be filled
        ''' before a save.
        ''' </summary>
        Public Const NumCollections As Integer = 25
        Public Const IncludeUnusedItems As Boolean = True
        Public Const IncludeCommonItems As Boolean = True
        Public Const SaveEverything As Boolean = False
        Public Const SaveAndLoadExpandedNodes As Boolean = True

        ''' <summary>
        ''' If the reference count for a file is set to zero, should the file be deleted from the project?
        ''' </summary>
        Public Const DeleteFileWithZeroRefs As Boolean = False

        ''' <summary>
        ''' Values equal to or higher than this are reserved for indicating sound files that aren't really instruments
        ''' </summary>
        Public Const InstrumentIdThreshold As Integer = 20000

#End Region

#Region "Default Vaules"

        Public Const DefaultSongTempo As Byte = 32
        Public Const DefaultSongVolume As Byte = 224
        Public Const DefaultChannelVolume As Byte = 224
        Public Const DefaultChannelPan As Byte = 10
        Public Const DefaultFineTune As Byte = 0

        ''' <summary>
        ''' ReadOnly stops these fields from being reassigned but not their elements from being
        ''' changed, so writing into either array alters the defaults seen by every later reader.
        ''' </summary>
        Public Shared ReadOnly DefaultEchoSources As Byte() = {&H7F, 100, 100}
        Public Shared ReadOnly DefaultEchoParams As Byte() = {2, &H7F, 0}

#End Region

#Region "Events"

        Public Event Loaded As LoadedEventHandler

        Public Event DirtyChanged As DirtyChangedEventHandler

        Public Event ShouldBeSaved As ShouldBeSavedEventHandler

        Public Event BeforeSave As BeforeSaveEventHandler

        Public Event ItemAdded As ItemAddedEventHandler

        Public Event HierarchyChanged As HierarchyChangedEventHandler

        Public Event ContentChanged As ContentChangedEventHandler

        Public Event ItemRemoved As ItemRemovedEventHandler

        Public Event ItemReverted As ItemRevertedEventHandler

#End Region

#Region "I/O Properties"

        ''' <summary>
        ''' Returns the index of this node in its collection
        ''' </summary>
        Public Overrides ReadOnly Property ItemIndex() As Integer
            Get
                ' The project is the root of the item tree, so its index is fixed at zero; the
                ' save code likewise gives it file index 0.
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Is this a new project and has never been saved?
        ''' </summary>
        Public Property IsNew() As Boolean
            Get
                Return _IsNew
            End Get
            Set(ByVal value As Boolean)
                _IsNew = value
            End Set
        End Property
        Private _IsNew As Boolean

        ''' <summary>
        ''' Does this project have unsaved changes?
        ''' </summary>
        Public Property IsDirty() As Boolean
            Get
                Return _IsDirty
            End Get
            Set(ByVal value As Boolean)
                ' An intermediate project ignores every write to this flag, so it keeps the value
                ' it had and never raises DirtyChanged, neither after edits nor after a save.
                If IsIntermediate Then Return
                ' DirtyChanged is raised only when SetWithDiff returns True; every Raise* method
                ' below sets this to True before raising its own event.
                If Globals.SetWithDiff(_IsDirty, value) Then RaiseDirtyChanged()
            End Set
        End Property
        Private _IsDirty As Boolean

        ''' <summary>
        ''' Not set from a file; used to determine when loading is complete
        ''' </summary>
        Public Property IsLoaded() As Boolean
            Get
                Return _IsLoaded
            End Get
            Set(ByVal value As Boolean)
                ' Loaded fires only when SetWithDiff returns True and the new value is True;
                ' setting the flag to False never raises it.
                If Globals.SetWithDiff(_IsLoaded, value) Then
                    If value Then RaiseLoaded()
                End If
                ' The debug window gets the plain value when the field ended up equal to the
                ' requested value, and both values side by side otherwise, e.g. "value=True,
                ' IsLoaded=False".
                If _IsLoaded = value Then
                    Common.DebugWindow_SetValue("Loaded", _IsLoaded.ToString)
                Else
                    Common.DebugWindow_SetValue("Loaded", String.Format("value={0}, IsLoaded={1}", value.ToString, _IsLoaded.ToString))
                End If
            End Set
        End Property
        ''' <summary>
        ''' The OnlyIfLoaded overloads of the Raise* methods check this flag, so until it becomes
        ''' True those calls neither mark the project dirty nor notify listeners.
        ''' </summary>
        Private _IsLoaded As Boolean = False

        ''' <summary>
        ''' Don't save this project; it will be deleted ASAP after closing
        ''' </summary>
        Public Property IsIntermediate() As Boolean
            Get
                Return _IsIntermediate
            End Get
            Set(ByVal value As Boolean)
                _IsIntermediate = value
            End Set
        End Property
        Private _IsIntermediate As Boolean = False

        ''' <summary>
        ''' This project's filename
        ''' </summary>
        Public Property ProjectFilename() As String
            Get
                Return _ProjectFilename
            End Get
            Set(ByVal value As String)
                _ProjectFilename = value
            End Set
        End Property
        Private _ProjectFilename As String

        ''' <summary>
        ''' Path to this project's folder
        ''' </summary>
        Public Property ProjectFolder() As String
            Get
                Return _ProjectFolder
            End Get
            Set(ByVal value As String)
                _ProjectFolder = value
            End Set
        End Property
        Private _ProjectFolder As String

        ''' <summary>
        ''' Path to this project's file
        ''' </summary>
        Public ReadOnly Property ProjectFilePath() As String
            Get
                ' Path.Combine rejects Nothing for either part, so ProjectFolder and
                ' ProjectFilename must both be set before this is read; folder "Songs" with name
                ' "demo.proj" gives "Songs\demo.proj".
                Return Path.Combine(ProjectFolder, ProjectFilename)
            End Get
        End Property

#End Region

#Region "Metadata"

        ''' <summary>
        ''' Project author (metadata)
        ''' </summary>
        Public Property Author() As String = ""

        ''' <summary>
        ''' Unformatted project notes (metadata)
        ''' </summary>
        Public Property Notes() As String = ""

#End Region

#Region "Data Elements"

        ''' <summary>
        ''' Array of collections in this project
        ''' </summary>
        Public Property Collections() As Collection()
            Get
                Return _Collections
            End Get
            Set(ByVal value As Collection())
                _Collections = value
            End Set
        End Property
        ''' <summary>
        ''' The constructor allocates NumCollections empty slots; WriteToProjectFileV1 and
        ''' CommonCollection read the slots in order, so each must hold a Collection by the time
        ''' they run.
        ''' </summary>
        Private _Collections As Collection()

        ''' <summary>
        ''' Path to the base ROM this project is based on
        ''' </summary>
        Public Property BaseRomPath() As String
            Get
                Return _BaseRomPath
            End Get
            Set(ByVal value As String)
                _BaseRomPath = value
            End Set
        End Property
        Private _BaseRomPath As String

        ''' <summary>
        ''' Hash of the base ROM file
        ''' </summary>
        Public Property BaseRomHash() As Byte()
            Get
                Return _BaseRomHash
            End Get
            Set(ByVal value As Byte())
                _BaseRomHash = value
            End Set
        End Property
        ''' <summary>
        ''' Must be non-null when saving, because WriteToProjectFileV1 reads its Length to write the
        ''' byte count ahead of the bytes.
        ''' </summary>
        Private _BaseRomHash As Byte()

#End Region

#Region "User Interface"

        Public Property TriggerEvents() As Boolean

        Public Overrides ReadOnly Property ItemType() As ProjectItemTypes
            Get
                Return ProjectItemTypes.Project
            End Get
        End Property

        Protected Overrides ReadOnly Property ValidCreationTypes() As ProjectItemCreationTypes()
            Get
                Return {ProjectItemCreationTypes.FromScratch}
            End Get
        End Property

        ''' <summary>
        ''' This property is ignored
        ''' </summary>
        Public Property NameSet() As Boolean
            Get
                Return _NameSet
            End Get
            Set(ByVal value As Boolean)
                _NameSet = value
            End Set
        End Property
        Private _NameSet As Boolean

        ''' <summary>
        ''' The path and index of the last node to be selected in the browser; resumed on reload
        ''' </summary>
        Public Property LastNodePath() As String = ""

        ''' <summary>
        ''' Are child nodes expanded for any of the nodes
        ''' </summary>
        Public Property ExpandedNodes() As List(Of String)
            Get
                Return _ExpandedNodes
            End Get
            Set(ByVal value As List(Of String))
                _ExpandedNodes = value
            End Set
        End Property
        ''' <summary>
        ''' Created empty by the constructor; when saving, its strings are written in list order
        ''' after all items.
        ''' </summary>
        Private _ExpandedNodes As List(Of String)

#End Region

#Region "Reference Counting"

        ''' <summary>
        ''' List of file references and their reference counts (absolute and relative paths are used as keys)
        ''' </summary>
        Private Property FileRefCounts() As Dictionary(Of String, Integer)
            Get
                Return _FileRefCounts
            End Get
            Set(ByVal value As Dictionary(Of String, Integer))
                _FileRefCounts = value
            End Set
        End Property
        ''' <summary>
        ''' Created empty by the constructor and written at the very end of a version-1 save as a
        ''' count followed by key and count pairs.
        ''' </summary>
        Private _FileRefCounts As Dictionary(Of String, Integer)

#End Region

#Region "Mathematical Properties"

        Public Property BaseProject() As BaseProject
            Get
                Return _BaseProject
            End Get
            Set(ByVal value As BaseProject)
                _BaseProject = value
            End Set
        End Property
        Private _BaseProject As BaseProject

        ''' <summary>
        ''' When this returns False, OriginalCollectionAddresses and OriginalCollectionLengths read
        ''' the collections of BaseProject instead of this project's own.
        ''' </summary>
        Protected Overridable ReadOnly Property IsBaseProject() As Boolean
            Get
                Return False
            End Get
        End Property


#End Region


#Region "Project Types and Data"

        Public ReadOnly Property AllItems() As ProjectItem()
            Get
                Dim rtn As New List(Of ProjectItem)
                ' Walks the tree depth-first, adding each parent before its children, so the
                ' project itself is element 0; a project with collection A holding song S, then
                ' collection B, yields {project, A, S, B}.
                EnumAllChildren(Me, rtn)
                Return rtn.ToArray
            End Get
        End Property
        ''' <summary>
        ''' Every level of the recursion appends to the same list; the recursion depth equals the
        ''' depth of the tree.
        ''' </summary>
        Private Sub EnumAllChildren(ByVal Parent As ProjectItem, ByRef ItemList As List(Of ProjectItem))
            ItemList.Add(Parent)
            Dim item As ProjectItem
            For Each item In Parent.Children
                EnumAllChildren(item, ItemList)
            Next
        End Sub
        Public ReadOnly Property AllSoundFiles() As SoundFile()
            Get
                Dim rtn As New List(Of SoundFile)
                ' AllItems rebuilds the full tree list on every read, so each of these filtering
                ' properties costs a whole tree walk, and reading several in a row walks the tree
                ' several times.
                For Each item As ProjectItem In AllItems
                    If item.ItemType = ProjectItemTypes.SoundFile Then rtn.Add(item)
                Next
                Return rtn.ToArray
            End Get
        End Property
        Public ReadOnly Property AllInstruments() As Instrument()
            Get
                Dim rtn As New List(Of Instrument)
                For Each item As ProjectItem In AllItems
                    If item.ItemType = ProjectItemTypes.Instrument Then rtn.Add(item)
                Next
                Return rtn.ToArray
            End Get
        End Property
        Public ReadOnly Property AllSongs() As Song()
            Get
                Dim rtn As New List(Of Song)
                For Each item As ProjectItem In AllItems
                    If item.ItemType = ProjectItemTypes.Song Then rtn.Add(item)
                Next
                Return rtn.ToArray
            End Get
        End Property
        Public ReadOnly Property AllSheets() As Sheet()
            Get
                Dim rtn As New List(Of Sheet)
                For Each item As ProjectItem In AllItems
                    If item.ItemType = ProjectItemTypes.Sheet Then rtn.Add(item)
                Next
                Return rtn.ToArray
            End Get
        End Property
        Public ReadOnly Property AllSequenceItems() As SequenceItem()
            Get
                Dim rtn As New List(Of SequenceItem)
                ' Items come song by song in tree order, each song contributing its Sequence in
                ' that sequence's own order.
                For Each Song As Song In AllSongs
                    rtn.AddRange(Song.Sequence)
                Next
                Return rtn.ToArray
            End Get
        End Property
        Public ReadOnly Property AllPatterns() As Pattern()
            Get
                Dim rtn As New List(Of Pattern)
                For Each item As ProjectItem In AllItems
                    If item.ItemType = ProjectItemTypes.Pattern Then rtn.Add(item)
                Next
                Return rtn.ToArray
            End Get
        End Property
        Public ReadOnly Property AllPatternItems() As PatternItem()
            Get
                Dim rtn As New List(Of PatternItem)
                ' For each pattern its notes come before its events, so the result is not grouped
                ' by kind across patterns: patterns P1 and P2 give P1 notes, P1 events, P2 notes,
                ' P2 events.
                For Each Pat As Pattern In AllPatterns
                    rtn.AddRange(Pat.Notes)
                    rtn.AddRange(Pat.Events)
                Next
                Return rtn.ToArray
            End Get
        End Property
        Public ReadOnly Property AllPatternNotes() As Note()
            Get
                Dim rtn As New List(Of Note)
                For Each Pat As Pattern In AllPatterns
                    rtn.AddRange(Pat.Notes)
                Next
                Return rtn.ToArray
            End Get
        End Property
        Public ReadOnly Property AllPatternEvents() As [Event]()
            Get
                Dim rtn As New List(Of [Event])
                For Each Pat As Pattern In AllPatterns
                    rtn.AddRange(Pat.Events)
                Next
                Return rtn.ToArray
            End Get
        End Property
        Public ReadOnly Property AllPatternInstEvents() As [Event]()
            Get
                Dim rtn As New List(Of [Event])
                ' Built on AllPatternEvents, which itself walks the tree through AllPatterns; only
                ' SetInstrument events are kept, in pattern order.
                For Each ev As [Event] In AllPatternEvents
                    If ev.EventType = EventTypes.SetInstrument Then rtn.Add(ev)
                Next
                Return rtn.ToArray
            End Get
        End Property

        Public Property ProjectType() As ProjectTypes = ProjectTypes.SmRom

#End Region

#Region "Collection Helper Properties"

        Public ReadOnly Property OriginalCollectionAddresses() As UInteger()
            Get
                Dim BaseProject As Project
                With Me
                    ' A non-base project takes its original addresses from BaseProject, which must
                    ' then be set; the result has one entry per collection slot of that project,
                    ' in slot order, and every slot must be filled.
                    If IsBaseProject Then
                        BaseProject = Me
                    Else
                        BaseProject = Me.BaseProject
                    End If
                End With

                Dim rtn(BaseProject.Collections.Length - 1) As UInteger
                With BaseProject
                    Dim SysColl As Collection
                    For c As Integer = 0 To .Collections.Length - 1
                        SysColl = .Collections(c)
                        rtn(c) = SysColl.OriginalRomAddress
                    Next
                End With
                Return rtn
            End Get
        End Property

        Public ReadOnly Property OriginalCollectionLengths() As UInteger()
            Get
                Dim BaseProject As Project
                With Me
                    ' Mirrors OriginalCollectionAddresses but reads OriginalRomLength, so entry c
                    ' in both arrays describes the same collection slot c.
                    If IsBaseProject Then
                        BaseProject = Me
                    Else
                        BaseProject = Me.BaseProject
                    End If
                End With

                Dim rtn(BaseProject.Collections.Length - 1) As UInteger
                With BaseProject
                    Dim SysColl As Collection
                    For c As Integer = 0 To .Collections.Length - 1
                        SysColl = .Collections(c)
                        rtn(c) = SysColl.OriginalRomLength
                    Next
                End With
                Return rtn
            End Get
        End Property

        Public ReadOnly Property CommonCollection() As Collection
            Get
                Dim tColl As Collection
                ' Returns the first collection in slot order whose IsCommon is True, or Nothing
                ' when none is; an empty slot reached before a match would throw when IsCommon is
                ' read.
                For Each tColl In Collections
                    If tColl.IsCommon Then Return tColl
                Next
                Return Nothing
            End Get
        End Property

#End Region

#Region "Project Filenames"

        Public ReadOnly Property IsIndexed() As Boolean
            Get
                ' _LastFileIndex starts at -1, so this stays False until that field is given
                ' another value.
                Return Not _LastFileIndex = -1
            End Get
        End Property

        Public ReadOnly Property LastFileIndex() As Integer
            Get
                Return _LastFileIndex
            End Get
        End Property
        Private _LastFileIndex As Integer = -1

#End Region

#Region "Properties"

        Public Overrides Property Project() As Project
            Get
                ' A project is its own owning project; the setter discards its value, so assigning
                ' Project changes nothing.
                Return Me
            End Get
            Set(ByVal value As Project)

            End Set
        End Property

#End Region

#Region "UI & Editor Changes"

        ''' <summary>
        ''' Starts at 1 from the constructor and is saved as a 32-bit integer in the version-1
        ''' header.
        ''' </summary>
        Public Property NextInstrumentId() As Integer

        ''' <summary>
        ''' Lookup table for instruments by their global ID (stored in songs; different from index which is stored in sample list)
        ''' </summary>
        Public Property InstrumentsById() As Dictionary(Of Integer, Instrument)
            Get
                Return _InstrumentsById
            End Get
            Set(ByVal value As Dictionary(Of Integer, Instrument))
                _InstrumentsById = value
            End Set
        End Property
        Private _InstrumentsById As Dictionary(Of Integer, Instrument)

#End Region

        Public Property MusicPointersAddress() As UInteger

        Public Property NumMusicPointers() As Byte

        Public Property RaiseDirtyOnLoad() As Boolean

        Public ReadOnly Property IsHeadered() As Nullable(Of Boolean)
            Get
                ' Nothing means unknown: there is no base ROM path, the path is blank, or no file
                ' exists there.
                If BaseRomPath Is Nothing OrElse
                   String.IsNullOrWhiteSpace(BaseRomPath) OrElse
                   (Not System.IO.File.Exists(BaseRomPath)) Then
                    Return Nothing
                Else
                    Dim fi As New IO.FileInfo(BaseRomPath)
                    ' Headered when the size leaves 512 after whole kilobytes: 1,049,088 bytes is
                    ' 1,024 × 1,024 + 512 and gives True, while 1,048,576 bytes gives False.
                    Return fi.Length Mod 1024 = 512

                End If
            End Get
        End Property

#Region "Constructor"

        ''' <summary>
        ''' Constructs a blank SMME project
        ''' </summary>
        Protected Sub New()
            Globals.TraceMethodStart("Project.Collection.New")
            ' Each list and dictionary is created empty here, so later adds and the save code find
            ' an object rather than Nothing.
            ExpandedNodes = New List(Of String)
            FileRefCounts = New Dictionary(Of String, Integer)
            InstrumentsById = New Dictionary(Of Integer, Instrument)
            NextInstrumentId = 1
            ' The music pointer settings start from the shared SM values; later changes apply only
            ' to this project and are what gets saved.
            MusicPointersAddress = SM.MusicAddresses
            NumMusicPointers = SM.NumMusicPointers
            ' ReDim leaves all NumCollections slots as Nothing; they must be filled before
            ' anything iterates Collections.
            ReDim Collections(NumCollections - 1)
            Globals.TraceMethodEnd()
        End Sub

#End Region

#Region "Event Raising & Handlers"

        Public Sub RaiseLoaded()
            RaiseEvent Loaded(Me, EventArgs.Empty)
        End Sub

        Public Sub RaiseDirtyChanged()
            RaiseEvent DirtyChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub RaiseShouldBeSaved()
            RaiseEvent ShouldBeSaved(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Invokes the BeforeSave event
        ''' </summary>
        Public Sub RaiseBeforeSave()
            RaiseEvent BeforeSave(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Invokes the ItemAdded event
        ''' </summary>
        ''' <param name="Creator">Parent of the new item</param>
        ''' <param name="NewItem">New item that was added to the project</param>
        Public Sub RaiseItemAdded(ByVal Creator As ProjectItem, ByVal NewItem As ProjectItem)
            ' The short overloads pass False, so they always mark the project dirty and raise the
            ' event, even while loading.
            RaiseItemAdded(Creator, NewItem, False)
        End Sub

        ''' <summary>
        ''' Invokes the ItemAdded event
        ''' </summary>
        ''' <param name="Creator">Parent of the new item</param>
        ''' <param name="NewItem">New item that was added to the project</param>
        Public Sub RaiseItemAdded(ByVal Creator As ProjectItem, ByVal NewItem As ProjectItem, ByVal OnlyIfLoaded As Boolean)
            ' With OnlyIfLoaded True, a report made before IsLoaded becomes True is dropped
            ' entirely: the project is not marked dirty and ItemAdded is not raised, so building
            ' the tree during a load leaves the project clean.
            If OnlyIfLoaded AndAlso Not IsLoaded Then Return

            ' IsDirty is set first, so ItemAdded handlers already see it as True, and
            ' DirtyChanged, when the flag actually changes, reaches its listeners before
            ' ItemAdded.
            IsDirty = True
            RaiseEvent ItemAdded(Me, New ProjectItemAddedEventArgs(Creator, NewItem))
        End Sub

        ''' <summary>
        ''' Invokes the HierarchyChanged event
        ''' </summary>
        ''' <param name="ChangedItem">The item that was directly affected by the modification</param>
        Public Sub RaiseHierarchyChanged(ByVal ChangedItem As ProjectItem)
            RaiseHierarchyChanged(ChangedItem, False)
        End Sub

        ''' <summary>
        ''' Invokes the HierarchyChanged event
        ''' </summary>
        ''' <param name="ChangedItem">The item that was directly affected by the modification</param>
        Public Sub RaiseHierarchyChanged(ByVal ChangedItem As ProjectItem, ByVal OnlyIfLoaded As Boolean)
            ' Same gate as RaiseItemAdded: with OnlyIfLoaded True, a report made while loading is
            ' ignored.
            If OnlyIfLoaded AndAlso Not IsLoaded Then Return

            IsDirty = True
            RaiseEvent HierarchyChanged(Me, New ProjectHierarchyChangedEventArgs(ChangedItem))
        End Sub

        ''' <summary>
        ''' Invokes the ContentChanged event
        ''' </summary>
        ''' <param name="ChangedItem">The item that was directly affected by the modification</param>
        Public Overloads Sub RaiseContentChanged(ByVal ChangedItem As ProjectItem)
            RaiseContentChanged(ChangedItem, False)
        End Sub

        ''' <summary>
        ''' Invokes the ContentChanged event
        ''' </summary>
        ''' <param name="ChangedItem">The item that was directly affected by the modification</param>
        Public Overloads Sub RaiseContentChanged(ByVal ChangedItem As ProjectItem, ByVal OnlyIfLoaded As Boolean)
            ' Same gate and order as the methods above: dirty first, then ContentChanged.
            If OnlyIfLoaded AndAlso Not IsLoaded Then Return

            IsDirty = True
            RaiseEvent ContentChanged(Me, New ProjectContentChangedEventArgs(ChangedItem))
        End Sub

        ''' <summary>
        ''' Invokes the ItemRemoved event
        ''' </summary>
        ''' <param name="Collection">Collection of the item that was removed</param>
        ''' <param name="DeletedItem">Item that was removed</param>
        Public Sub RaiseItemRemoved(ByVal Collection As ProjectItem, ByVal DeletedItem As ProjectItem)
            RaiseItemRemoved(Collection, DeletedItem, False)
        End Sub

        ''' <summary>
        ''' Invokes the ItemRemoved event
        ''' </summary>
        ''' <param name="Collection">Collection of the item that was removed</param>
        ''' <param name="DeletedItem">Item that was removed</param>
        Public Sub RaiseItemRemoved(ByVal Collection As ProjectItem, ByVal DeletedItem As ProjectItem, ByVal OnlyIfLoaded As Boolean)
            ' Same gate and order as the methods above: dirty first, then ItemRemoved.
            If OnlyIfLoaded AndAlso Not IsLoaded Then Return

            IsDirty = True
            RaiseEvent ItemRemoved(Me, New ProjectItemRemovedEventArgs(Collection, DeletedItem))
        End Sub

        ''' <summary>
        ''' Invokes the ItemReverted event
        ''' </summary>
        ''' <param name="RevertedItem">Item that was reverted</param>
        Public Sub RaiseItemReverted(ByVal RevertedItem As ProjectItem, ByVal OnlyIfLoaded As Boolean)
            ' RaiseItemReverted has no two-argument overload, so callers always choose
            ' OnlyIfLoaded; a revert that passes the gate still marks the project dirty.
            If OnlyIfLoaded AndAlso Not IsLoaded Then Return

            IsDirty = True
            RaiseEvent ItemReverted(Me, New ProjectItemRevertedEventArgs(RevertedItem))
        End Sub

#End Region

#Region "Project Manipulation"

        ''' <summary>
        ''' Handles saving of the project file
        ''' </summary>
        Public Sub SaveProject()
            ' Saves to the stored folder and filename only when their combination is not empty; a
            ' project that was never given them must be saved through the overload with an
            ' explicit path.
            If ProjectFilePath IsNot Nothing AndAlso
               (Not String.IsNullOrEmpty(ProjectFilePath)) Then SaveProject(ProjectFilePath)
        End Sub

        ''' <summary>
        ''' Handles saving of the project file
        ''' </summary>
        ''' <param name="Path">Path and filename of the project file</param>
        Public Sub SaveProject(ByVal Path As String)
            Globals.TraceMethodStart("SaveProject")
            ' BeforeSave is raised before the file is opened, so data its handlers change is
            ' picked up by the write.
            RaiseEvent BeforeSave(Me, EventArgs.Empty)
            Dim ProjectFilename As String = System.IO.Path.GetFileName(Path)
            Dim ProjectFolder As String = System.IO.Path.GetDirectoryName(Path)
            ' The folder part of Path is created, along with any missing parent folders, when it
            ' does not exist yet.
            If Not Directory.Exists(ProjectFolder) Then _
               Directory.CreateDirectory(ProjectFolder)
            ' FileMode.Create empties an existing file as soon as it is opened, before any data is
            ' written; FileShare.None keeps other opens out until the writer is closed.
            Dim fs As New FileStream(Path, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
            Dim bw As New BinaryWriter(fs)
            Try
                WriteToProjectFile(bw)
            Finally
                ' Closing the BinaryWriter also closes the FileStream beneath it, and Finally runs
                ' this even when writing throws; the exception then skips the updates below, so
                ' folder, filename, IsNew and IsDirty keep their old values.
                bw.Close()
            End Try
            ' Me is needed because the locals above share these property names; afterwards the
            ' project points at the file just written, so a later SaveProject() without arguments
            ' targets it.
            Me.ProjectFilename = ProjectFilename
            Me.ProjectFolder = ProjectFolder
            IsNew = False
            ' Has no effect on an intermediate project, whose IsDirty setter returns early.
            IsDirty = False
            Globals.TraceMethodEnd()
        End Sub

#End Region

#Region "Input/Output"

        Public Overrides Sub WriteToProjectFile(ByVal bw As System.IO.BinaryWriter)
            Globals.TraceMethodStart("WriteToProjectFile")
            ' The file opens with the ASCII tag SMMEPROJ and the format version, and the version-1
            ' body follows.
            Globals.WriteAscii(bw, "SMMEPROJ")
            Globals.WriteUInt32(bw, ProjectFormatVersion)
            WriteToProjectFileV1(bw)
            Globals.TraceMethodEnd()
        End Sub

        Public Sub WriteToProjectFileV1(ByVal bw As System.IO.BinaryWriter)
            Globals.TraceMethodStart("WriteToProjectFileV1")
            ' The project is the root record, with index 0 and parent -1; its descendants are
            ' numbered from 1 below.
            FileIndex = 0
            ParentFileIndex = -1

            Dim AllItems As List(Of ProjectItem)
            Dim AllCollections As New List(Of Collection)
            Dim AllInstruments As List(Of Instrument)
            Dim AllPatterns As List(Of Pattern)
            Dim AllRefs As List(Of String)
            Dim AllSheets As List(Of Sheet)
            Dim AllSongs As List(Of Song)
            Dim AllSoundFiles As List(Of SoundFile)

            Dim Count As Integer

            ' Every one of the NumCollections slots must hold a Collection, since CollectionIndex
            ' is set on each; the index stored is the slot number.
            For n As Integer = 0 To NumCollections - 1
                Collections(n).CollectionIndex = n
            Next

            AllItems = New List(Of ProjectItem)
            ' Unlike AllItems, this list leaves out the project itself, so its entries line up
            ' with file indices 1, 2, 3 and so on.
            WriteToProjectFileV1_EnumChildren(Me, AllItems)

            ' Sort them
            AllInstruments = New List(Of Instrument)
            AllPatterns = New List(Of Pattern)
            AllSheets = New List(Of Sheet)
            AllSongs = New List(Of Song)
            AllSoundFiles = New List(Of SoundFile)

            ' Numbering follows the same depth-first order: for collection A holding song S, then
            ' collection B, A gets 1, S gets 2 and B gets 3. The Select only sorts items by kind;
            ' a kind it does not list throws after that item already has its index.
            Count = 1
            For Each Item As ProjectItem In AllItems
                Item.FileIndex = Count
                Count += 1
                Select Case Item.ItemType
                    Case ProjectItemTypes.Collection : AllCollections.Add(Item)
                    Case ProjectItemTypes.Instrument : AllInstruments.Add(Item)
                    Case ProjectItemTypes.Pattern : AllPatterns.Add(Item)
                    Case ProjectItemTypes.Project
                    Case ProjectItemTypes.Sheet : AllSheets.Add(Item)
                    Case ProjectItemTypes.Song : AllSongs.Add(Item)
                    Case ProjectItemTypes.SoundFile : AllSoundFiles.Add(Item)
                    Case Else : Throw New Exception("Unrecognized project item type")
                End Select
            Next

            ' Get file indices for each item
            ChildFileIndices = New List(Of Integer)
            ' The project is not in AllItems, so its own child indices are gathered here; in the
            ' tree above they are {1, 3}.
            For Each Child As ProjectItem In Children
                ChildFileIndices.Add(Child.FileIndex)
            Next
            ' Runs only after every item is numbered, because parents and children are looked up
            ' by their new indices; an item without a parent keeps whatever ParentFileIndex it
            ' held before.
            For Each Item As ProjectItem In AllItems
                ' Get file indices
                If Item.ParentItem IsNot Nothing Then
                    Item.ParentFileIndex = Item.ParentItem.FileIndex
                End If
                Item.ChildFileIndices = New List(Of Integer)
                For Each Child As ProjectItem In Item.Children
                    Item.ChildFileIndices.Add(Child.FileIndex)
                Next
            Next

            CommonWriteToProjectFile(bw)

            ' Header fields follow in a fixed order: type, base ROM path, hash length and bytes,
            ' author, notes, last node path, next instrument ID, pointer address and pointer
            ' count. BinaryWriter prefixes each string with its length and throws for a Nothing
            ' string.
            bw.Write(ProjectType)
            bw.Write(BaseRomPath)
            Globals.WriteUInt16(bw, BaseRomHash.Length)
            bw.Write(BaseRomHash)

            bw.Write(Author)
            bw.Write(Notes)
            bw.Write(LastNodePath)

            bw.Write(NextInstrumentId)

            bw.Write(MusicPointersAddress)
            bw.Write(NumMusicPointers)

            ' Items are written as a 32-bit count followed by one record each in file index order,
            ' so record k, counting from 1, is the item numbered k.
            bw.Write(AllItems.Count)
            For Each Item As ProjectItem In AllItems
                Item.WriteToProjectFile(bw)
            Next

            ' Expanded node paths follow as a 32-bit count and then one string each.
            Globals.WriteUInt32(bw, ExpandedNodes.Count)
            For f As Integer = 0 To ExpandedNodes.Count - 1
                bw.Write(ExpandedNodes(f))
            Next

            ' Keys are copied to a list first so each key and its count can be written as a pair;
            ' an empty dictionary writes a count of 0 and no pairs.
            AllRefs = New List(Of String)(FileRefCounts.Keys)
            Dim NumRefs As UInteger = AllRefs.Count
            bw.Write(NumRefs)
            For r As Integer = 0 To NumRefs - 1
                Dim key As String = AllRefs(r)
                Dim val As Integer = FileRefCounts(key)
                bw.Write(key)
                Globals.WriteInt32(bw, val)
            Next

            Globals.TraceMethodEnd()
        End Sub
        ''' <summary>
        ''' Adds only the children of Item, never Item itself, each child before its own children;
        ''' this order is what defines the file indices.
        ''' </summary>
        Private Sub WriteToProjectFileV1_EnumChildren(ByVal Item As ProjectItem, ByRef ItemList As List(Of ProjectItem))
            Globals.TraceMethodStart("WriteToProjectFileV1_EnumChildren")
            For Each Child As ProjectItem In Item.Children
                ItemList.Add(Child)
                WriteToProjectFileV1_EnumChildren(Child, ItemList)
            Next
            Globals.TraceMethodEnd()
        End Sub

#End Region

    End Class

End Namespace
