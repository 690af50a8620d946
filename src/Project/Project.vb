' Loads a project from its binary file, first checking an 8-character ASCII signature and a
' version number, then reading version 1 fields in a fixed order that must match how the file was
' written. Before the rest of the stream is read, the base ROM path is checked in a loop that
' shows an error and asks the user for another file until the file exists, is compatible and
' passes VerifyBaseRomHash. Cancelling the dialog throws BaseRomException, which ends the load.
' Items are then read as a flat list, each tagged with a type byte and indexed by FileIndex.
' Parents, child dictionaries and cross-references are resolved only after every item is read,
' because any index can point to an item later in the file.
Imports System.IO

Namespace Project
Partial Public Class Project
    Inherits ProjectItem


    '*******************************************************************************************************************
    '* INSTANCE METHODS
    '*******************************************************************************************************************

    ''' <summary>
    ''' This is the top-level method for reading data from the Project file. It delegates the work to helper methods
    ''' that take into account different file format versions.
    ''' </summary>
    Public Sub ReadFromProjectFile(br As BinaryReader)
        TraceMethodStart("ReadFromProjectFile")
        ' Reset at the start and set back to True only inside the base ROM loop when the user
        ' browses to a new file, so a load that needs no prompt leaves it False.
        RaiseDirtyOnLoad = False

        Dim fileid As String = ReadAscii(br, 8)
        ' A bad signature throws before any project data has been read or assigned.
        If fileid <> "SMMEPROJ" Then Throw New InvalidDataException("Invalid project file format")

        Dim ver = br.ReadUInt32()
        ' Only version 1 is handled; any other value throws instead of guessing at the layout.
        Select Case ver
            Case 1
                ReadFromProjectFileV1(br)
            Case Else
                Throw New InvalidDataException("Unrecognized project file format version")
        End Select
        TraceMethodEnd()
    End Sub

    ''' <summary>
    ''' Reads in project data for file version 1.
    ''' </summary>
    Public Sub ReadFromProjectFileV1(br As BinaryReader)
        TraceMethodStart("ReadFromProjectFileV1")

        'Build the project object itself (top-most node)
        FileIndex = 0
        ' The project is the root node with FileIndex 0 and no parent, so items whose
        ' ParentFileIndex is 0 are later linked to Me rather than looked up in the index.
        ParentFileIndex = -1

        ' The shared ProjectItem fields come before the project-specific ones, so the two reads
        ' must stay in this order.
        CommonReadFromProjectFile(br)

        'General info
        ProjectType = br.ReadByte
        BaseRomPath = br.ReadString()

        'Read in data (except readonly flags)
        Dim indexProjectItems As Dictionary(Of Integer, ProjectItem), collectionsInFile() As Collection, num As UInteger, j As Integer, romguard As Boolean
        Dim len As UShort = br.ReadUInt16
        ' The hash is length-prefixed: a UInt16 byte count followed by that many bytes.
        BaseRomHash = br.ReadBytes(len)

        ' On the first pass the messages describe the path stored in the project. After one
        ' browse, romguard is True and the messages describe the file the user just picked.
        romguard = False
        Do 'Verify base rom
            Dim strErr As String = ""
            If Not IO.File.Exists(BaseRomPath) Then
                If romguard Then
                    strErr = "ROM file not found." & vbNewLine & _
                             "Browse to the original base ROM file in the next dialog box."
                Else
                    strErr = "Project's base ROM file does not exist." & vbNewLine & _
                             "Browse to the original base ROM file in the next dialog box."
                End If
            ElseIf Not SM.Verify.IsRomCompatible(BaseRomPath) Then
                If romguard Then
                    strErr = "ROM file is incompatible with SMME." & vbNewLine & _
                             "Browse to the original base ROM file in the next dialog box."
                Else
                    strErr = "Project points to an incompatible base ROM." & vbNewLine & _
                             "Browse to the original base ROM file in the next dialog box."
                End If
            Else
                ' This is the only way out of the loop, and it is reached only when the file
                ' exists and is compatible. The loop reads nothing from br, so the stream stays
                ' positioned for the fields that follow.
                If VerifyBaseRomHash() Then Exit Do
                If romguard Then
                    strErr = "ROM file does not match project's original base ROM." & vbNewLine & _
                             "Browse to the original base ROM file in the next dialog box."
                Else
                    strErr = "Project's base ROM file does not match its original contents." & vbNewLine & _
                             "Browse to the original base ROM file in the next dialog box."
                End If
            End If

            MsgBox(strErr, MsgBoxStyle.Critical, "ERROR")
            Using ofd As New OpenFileDialog()
                ofd.Title = "Open ROM File"
                ofd.Filter = "ROM Files (*.smc;*.sfc)|*.smc;*.sfc|All Files (*.*)|*.*"
                ofd.FilterIndex = 0
                ofd.DefaultExt = "smc"
                ofd.InitialDirectory = EEV(GlobalConfig.LastFolder_ROMs)
                Dim result As DialogResult = ofd.ShowDialog()
                If result = Windows.Forms.DialogResult.OK Then
                    GlobalConfig.LastFolder_ROMs = Path.GetDirectoryName(ofd.FileName)
                    ' The picked path replaces BaseRomPath, and the loop checks it again from the
                    ' top.
                    BaseRomPath = ofd.FileName
                Else
                    Throw New Exceptions.BaseRomException
                End If

                romguard = True
                RaiseDirtyOnLoad = True
            End Using
        Loop

        ' Reading resumes only after a ROM has been accepted.
        Author = br.ReadString()
        Notes = br.ReadString()
        LastNodePath = br.ReadString()
        NextInstrumentId = br.ReadInt32()

        MusicPointersAddress = br.ReadUInt32()
        NumMusicPointers = br.ReadByte()

        ' Each of the numItems records starts with a type byte that selects the reader for that
        ' item.
        Dim numItems As Integer = br.ReadInt32()

        indexProjectItems = New Dictionary(Of Integer, ProjectItem)
        collectionsInFile = New Collection(NumCollections - 1) {}
        Dim instrumentsInFile As New List(Of Instrument)
        Dim patternsInFile As New List(Of Pattern)
        Dim sheetsInFile As New List(Of Sheet)
        Dim songsInFile As New List(Of Song)
        Dim soundfilesInFile As New List(Of SoundFile)
        Dim finalItemType As ProjectItemTypes = ProjectItemTypes.Invalid
        For j = 0 To numItems - 1
            Dim itemType As ProjectItemTypes = br.ReadByte
            Dim pi As ProjectItem = Nothing
            Select Case itemType
                Case ProjectItemTypes.Collection 'Collection
                    pi = Collection.ReadFromProjectFile(br)
                    Dim k As Integer = DirectCast(pi, Collection).CollectionIndex
                    ' The collection is placed at its own CollectionIndex slot, both in the local
                    ' array and in Me.Collections, so its position in the file does not decide its
                    ' slot.
                    collectionsInFile(k) = pi
                    Me.Collections(k) = pi
                Case ProjectItemTypes.Instrument 'Instrument
                    pi = Instrument.ReadFromProjectFile(br)
                    instrumentsInFile.Add(pi)
                Case ProjectItemTypes.Pattern 'Pattern
                    pi = Pattern.ReadFromProjectFile(br)
                    patternsInFile.Add(pi)
                Case ProjectItemTypes.Project 'Project
                    Throw New Exception("we shouldn't reach here")
                Case ProjectItemTypes.Sheet 'Sheet
                    pi = Sheet.ReadFromProjectFile(br)
                    sheetsInFile.Add(pi)
                Case ProjectItemTypes.Song 'Song
                    pi = Song.ReadFromProjectFile(br)
                    songsInFile.Add(pi)
                Case ProjectItemTypes.SoundFile 'SoundFile
                    pi = SoundFile.ReadFromProjectFile(br)
                    ' Sound files take the BaseRomPath accepted above, so a ROM chosen in the
                    ' dialog carries through to them.
                    DirectCast(pi, SoundFile).RomPath = BaseRomPath
                    soundfilesInFile.Add(pi)
                Case Else
                    Throw New Exception("Unrecognized project item type")
            End Select

            pi.Project = Me
            ' Add throws if two items share a FileIndex.
            indexProjectItems.Add(pi.FileIndex, pi)

            finalItemType = itemType
        Next

        'Build child dicts AFTER ReadFromProjectFile for ALL items
        ChildDict = New Dictionary(Of String, ProjectItem)
        ' Lookups throw KeyNotFoundException if a child index is not in the file. ChildDict.Add
        ' throws if two children share a name.
        For Each cfi As Integer In ChildFileIndices
            Dim pi As ProjectItem = indexProjectItems(cfi)
            ChildDict.Add(pi.Name, pi)
        Next

        For Each pi As ProjectItem In indexProjectItems.Values
            'Set parent item
            If pi.ParentFileIndex = 0 Then
                ' Index 0 is the project, which is not stored in indexProjectItems.
                pi.ParentItem = Me
            Else
                pi.ParentItem = indexProjectItems(pi.ParentFileIndex)
            End If

            'Build child dicts
            pi.ChildDict = New Dictionary(Of String, ProjectItem)
            For Each cfi As Integer In pi.ChildFileIndices
                Dim child As ProjectItem = indexProjectItems(cfi)
                pi.ChildDict.Add(child.Name, child)
            Next
        Next

        'Build instrument dictionary
        For Each inst As Instrument In instrumentsInFile
            ' Every instrument must carry an id. Add throws on a duplicate id.
            If inst.InstrumentId = -1 Then Throw New Exception("Instrument id not set")
            InstrumentsById.Add(inst.InstrumentId, inst)
        Next

        'Assign references
        'Soundfile references for Instruments in a Collection
        For Each col As Collection In collectionsInFile
            For Each inst As Instrument In col.Instruments
                ' Instruments whose SoundFileFileIndex does not match any item read from the file
                ' keep their current SoundFile.
                If indexProjectItems.ContainsKey(inst.SoundFileFileIndex) Then
                    inst.SoundFile = indexProjectItems(inst.SoundFileFileIndex)
                End If
            Next
        Next

        'Sheet references for each PlaySheet SequenceItem
        For Each col As Collection In collectionsInFile
            For Each sng As Song In col.Songs
                For Each si As SequenceItem In sng.Sequence
                    If si.Type = SequenceItem.SequenceItemTypes.PlaySheet Or si.Type = SequenceItem.SequenceItemTypes.PlaySheetN Then
                        ' Zero or a negative index means no sheet, since index 0 is the project
                        ' itself.
                        If si.SheetFileIndex > 0 Then
                            si.Sheet = indexProjectItems(si.SheetFileIndex)
                        End If
                    End If
                Next
            Next
        Next

        'Reference to InstrumentsById for each instrument in each SetInstrument event for each pattern.
        For Each col As Collection In collectionsInFile
            For Each sng As Song In col.Songs
                For Each sht As Sheet In sng.Sheets
                    For Each pat As Pattern In sht.Patterns
                        ' Patterns marked Unmodified are skipped, so their SetInstrument events
                        ' get no InstRef here.
                        If pat.Creation = ProjectItemCreationTypes.Unmodified Then Continue For
                        For Each e As [Event] In pat.Events
                            If e.EventType = EventTypes.SetInstrument Then
                                ' -1 means the event names no instrument. Any other id must be in
                                ' InstrumentsById, or the lookup throws.
                                If e.InstrumentId <> -1 Then
                                    e.InstRef = InstrumentsById(e.InstrumentId)
                                End If
                            End If
                        Next
                    Next
                Next
            Next
        Next

        num = br.ReadUInt32()
        ExpandedNodes = New List(Of String)
        ' num is UInteger and 1 is Integer, so num - 1 is a Long; a count of zero gives -1 and the
        ' loop reads nothing.
        For j = 0 To num - 1
            ExpandedNodes.Add(br.ReadString())
        Next

        FileRefCounts = New Dictionary(Of String, Integer)
        num = br.ReadUInt32()
        For j = 0 To num - 1
            Dim key As String = br.ReadString()
            Dim value As Integer = br.ReadInt32()
            ' With a duplicate key, the first value is kept, but the later pair is still read so
            ' the stream stays aligned.
            If Not FileRefCounts.ContainsKey(key) Then FileRefCounts.Add(key, value)
        Next

        ' Read-only flags are applied last, once every item and reference exists.
        Call Me.SetReadOnlyForCommonItems()

        TraceMethodEnd()
    End Sub

    '*******************************************************************************************************************
    '* PUBLIC API
    '*******************************************************************************************************************

    Public Sub BuildEmpty()
        ' This always throws, so within this file a Project gets its contents only from
        ' ReadFromProjectFile.
        Throw New Exception("Don't allow empty projects anymore")
    End Sub
End Class
End Namespace
