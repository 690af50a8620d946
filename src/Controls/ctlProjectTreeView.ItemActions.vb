#Region " Imports "

Imports SMME.Project
Imports SMME.NSPC
Imports SMME.Forms
Imports SMME.SM
Imports SMME.Snes
Imports SMME.Formats
Imports SMME.Exceptions
Imports SMME.InheritedControls

Imports System.Drawing
Imports System.Linq

#End Region

Namespace Controls
Partial Public Class ctlProjectTreeView
    Inherits UserControl

#Region "Controls"

#End Region

#Region "Add Flag"

    ''' <summary> Adds a given collection of instruments to the program by appending them to the Instruments node. </summary>
    ''' <param name="CollectionNode"> The TreeNode for which the instruments should be added. This should be the node of the parent collection. </param>
    Public Sub AddInstrumentsToCollection(ByVal CollectionNode As TreeNode, ByVal Instruments() As Instrument, Optional ByVal Expand As Nullable(Of Boolean) = Nothing)
        BeginTreeUpdate()

        ' Nodes are looked up by key, so the collection node must already hold a child keyed
        ' "Instruments". The key of each new node is the item name, so later key lookups return
        ' the first node with that name.
        Dim instrumentsNode As TreeNode = CollectionNode.Nodes("Instruments")
        For Each i As Instrument In Instruments
            ' The node, the Tag and TreeViewItem link the item and its node both ways; the delete
            ' methods rely on TreeViewItem to find the node again.
            Dim newNode As TreeNode = instrumentsNode.Nodes.Add(i.Name, i.Name, "tnInstrument", "tnInstrument")
            newNode.Tag = i
            i.TreeViewItem = newNode
            newNode.ContextMenuStrip = ctxInstrumentMenu
            ApplyCreationFlag(newNode, i.Creation)
        Next

        ' When Expand is Nothing, the current expanded or collapsed state is left unchanged.
        If Expand IsNot Nothing Then
            If Expand Then
                CollectionNode.Expand()
            Else
                CollectionNode.Collapse()
            End If
        End If

        EndTreeUpdate()
    End Sub

    ''' <summary> Adds a given collection of songs to the program by appending them to the Songs node. </summary>
    ''' <param name="CollectionNode"> The TreeNode for which the songs should be added. This should be the node of the parent collection. </param>
    Public Sub AddSongsToCollection(ByVal CollectionNode As TreeNode, ByVal Songs() As Song, Optional ByVal Expand As Nullable(Of Boolean) = Nothing)
        BeginTreeUpdate()

        Dim songsNode As TreeNode = CollectionNode.Nodes("Songs")
        For Each s As Song In Songs
            Dim newNode As TreeNode = songsNode.Nodes.Add(s.Name, s.Name, "tnMusicSheet", "tnMusicSheet")
            newNode.Tag = s
            s.TreeViewItem = newNode
            newNode.ContextMenuStrip = ctxSongMenu
            ApplyCreationFlag(newNode, s.Creation)
            ' Expand is passed down, so every sheet and pattern under the new song gets the same
            ' expand state as the collection.
            AddSheetsToSong(newNode, s.Sheets, Expand)
        Next

        If Expand IsNot Nothing Then
            If Expand Then
                CollectionNode.Expand()
            Else
                CollectionNode.Collapse()
            End If
        End If

        EndTreeUpdate()
    End Sub

    ''' <summary> Adds a given collection of sheets to the program by appending them to the given song. </summary>
    ''' <param name="SongNode"> The TreeNode for which the sheets should be added. This should be the node of the parent song. </param>
    Public Sub AddSheetsToSong(ByVal SongNode As TreeNode, ByVal Sheets() As Sheet, Optional ByVal Expand As Nullable(Of Boolean) = Nothing)
        BeginTreeUpdate()

        For Each s As Sheet In Sheets
            Dim newNode As TreeNode = SongNode.Nodes.Add(s.Name, s.Name, "tnMusicSheet", "tnMusicSheet")
            newNode.Tag = s
            s.TreeViewItem = newNode
            newNode.ContextMenuStrip = ctxSheetMenu
            ApplyCreationFlag(newNode, s.Creation)
            ' Patterns are added under each sheet as it is created, so the whole song subtree is
            ' built within this one update.
            AddPatternsToSheet(newNode, s.Patterns, Expand)
        Next

        If Expand IsNot Nothing Then
            If Expand Then
                SongNode.Expand()
            Else
                SongNode.Collapse()
            End If
        End If

        EndTreeUpdate()
    End Sub

    ''' <summary> Adds a given collection of patterns to the program by appending them to the given sheet. </summary>
    ''' <param name="SheetNode"> The TreeNode for which the patterns should be added. This should be the node of the parent sheet. </param>
    Public Sub AddPatternsToSheet(ByVal SheetNode As TreeNode, ByVal Patterns() As Pattern, Optional ByVal Expand As Nullable(Of Boolean) = Nothing)
        BeginTreeUpdate()

        For Each p As Pattern In Patterns
            Dim newNode As TreeNode = SheetNode.Nodes.Add(p.Name, p.Name, "tnMusicSheet", "tnMusicSheet")
            newNode.Tag = p
            p.TreeViewItem = newNode
            newNode.ContextMenuStrip = ctxPatternMenu
            ApplyCreationFlag(newNode, p.Creation)
        Next

        If Expand IsNot Nothing Then
            If Expand Then
                SheetNode.Expand()
            Else
                SheetNode.Collapse()
            End If
        End If

        EndTreeUpdate()
    End Sub

    ''' <summary> Adds a given sound file to the program by appending it to the Sound Files node. </summary>
    ''' <param name="CollectionNode"> The TreeNode for which the instrument should be added. This should be the node of the parent collection. </param>
    Public Sub AddSoundFileToCollection(ByVal CollectionNode As TreeNode, ByVal SoundFile As SoundFile, Optional ByVal AutoSelect As Boolean = False, Optional ByVal Expand As Nullable(Of Boolean) = Nothing)
        BeginTreeUpdate()

        Dim sfNodes As TreeNode = CollectionNode.Nodes("Sound Files")
        Dim sfNode As TreeNode = sfNodes.Nodes.Add(SoundFile.Name, SoundFile.Name, "tnSoundFile", "tnSoundFile")
        sfNode.Tag = SoundFile
        SoundFile.TreeViewItem = sfNode
        sfNode.ContextMenuStrip = ctxSoundFileMenu
        ApplyCreationFlag(sfNode, SoundFile.Creation)

        ' Selection is set before the tree update ends, so it applies to the node that was just
        ' created.
        If AutoSelect Then tvProjectTree.SelectedNode = sfNode

        If Expand IsNot Nothing Then
            If Expand Then
                CollectionNode.Expand()
            Else
                CollectionNode.Collapse()
            End If
        End If

        EndTreeUpdate()
    End Sub

    ''' <summary> Adds a given instrument to the program by appending it to the Instruments node. </summary>
    ''' <param name="CollectionNode"> The TreeNode for which the instrument should be added. This should be the node of the parent collection. </param>
    Public Sub AddInstrumentToCollection(ByVal CollectionNode As TreeNode, ByVal Instrument As Instrument, Optional ByVal AutoSelect As Boolean = False, Optional ByVal Expand As Nullable(Of Boolean) = Nothing)
        BeginTreeUpdate()

        Dim insNodes As TreeNode = CollectionNode.Nodes("Instruments")
        Dim insNode As TreeNode = insNodes.Nodes.Add(Instrument.Name, Instrument.Name, "tnInstrument", "tnInstrument")
        insNode.Tag = Instrument
        Instrument.TreeViewItem = insNode
        insNode.ContextMenuStrip = ctxInstrumentMenu
        ApplyCreationFlag(insNode, Instrument.Creation)

        If AutoSelect Then tvProjectTree.SelectedNode = insNode

        If Expand IsNot Nothing Then
            If Expand Then
                CollectionNode.Expand()
            Else
                CollectionNode.Collapse()
            End If
        End If

        EndTreeUpdate()
    End Sub

    ''' <summary> Adds a given song to the program by appending it to the Songs node. </summary>
    ''' <param name="CollectionNode"> The TreeNode for which the song should be added. This should be the node of the parent collection. </param>
    Public Sub AddSongToCollection(ByVal CollectionNode As TreeNode, ByVal Song As Song, Optional ByVal AutoSelect As Boolean = False, Optional ByVal Expand As Nullable(Of Boolean) = Nothing)
        BeginTreeUpdate()

        Dim songNodes As TreeNode = CollectionNode.Nodes("Songs")
        Dim songNode As TreeNode = songNodes.Nodes.Add(Song.Name, Song.Name, "tnMusicSheet", "tnMusicSheet")
        songNode.Tag = Song
        Song.TreeViewItem = songNode
        songNode.ContextMenuStrip = ctxSongMenu
        ApplyCreationFlag(songNode, Song.Creation)

        ' The sheets are added before selection, so the song's whole subtree already exists when
        ' it becomes selected.
        AddSheetsToSong(songNode, Song.Sheets, Expand)

        If AutoSelect Then tvProjectTree.SelectedNode = songNode

        If Expand IsNot Nothing Then
            If Expand Then
                CollectionNode.Expand()
            Else
                CollectionNode.Collapse()
            End If
        End If

        EndTreeUpdate()
    End Sub

    ''' <summary> Adds a given sheet to the program by appending it to the given song. </summary>
    ''' <param name="SongNode"> The TreeNode for which the sheet should be added. This should be the node of the parent song. </param>
    Public Sub AddSheetToSong(ByVal SongNode As TreeNode, ByVal Sheet As Sheet, Optional ByVal AutoSelect As Boolean = False, Optional ByVal Expand As Nullable(Of Boolean) = Nothing)
        BeginTreeUpdate()

        Dim sheetNode As TreeNode = SongNode.Nodes.Add(Sheet.Name, Sheet.Name, "tnMusicSheet", "tnMusicSheet")
        sheetNode.Tag = Sheet
        Sheet.TreeViewItem = sheetNode
        sheetNode.ContextMenuStrip = ctxSheetMenu
        ApplyCreationFlag(sheetNode, Sheet.Creation)
        AddPatternsToSheet(sheetNode, Sheet.Patterns, Expand)

        If AutoSelect Then tvProjectTree.SelectedNode = sheetNode

        If Expand IsNot Nothing Then
            If Expand Then
                SongNode.Expand()
            Else
                SongNode.Collapse()
            End If
        End If

        EndTreeUpdate()
    End Sub

    ''' <summary> Adds a given pattern to the program by appending it to the given sheet. </summary>
    ''' <param name="SheetNode"> The TreeNode for which the pattern should be added. This should be the node of the parent sheet. </param>
    Public Sub AddPatternToSheet(ByVal SheetNode As TreeNode, ByVal Pattern As Pattern, Optional ByVal AutoSelect As Boolean = False, Optional ByVal Expand As Nullable(Of Boolean) = Nothing)
        BeginTreeUpdate()

        Dim patternNode As TreeNode = SheetNode.Nodes.Add(Pattern.Name, Pattern.Name, "tnMusicSheet", "tnMusicSheet")
        patternNode.Tag = Pattern
        Pattern.TreeViewItem = patternNode
        patternNode.ContextMenuStrip = ctxPatternMenu
        ApplyCreationFlag(patternNode, Pattern.Creation)

        If AutoSelect Then tvProjectTree.SelectedNode = patternNode

        If Expand IsNot Nothing Then
            If Expand Then
                SheetNode.Expand()
            Else
                SheetNode.Collapse()
            End If
        End If

        EndTreeUpdate()
    End Sub

#End Region

#Region "Getters"

    ''' <summary> Returns the first ProjectItem up a node tree from the given <see cref="CurrentNode">CurrentNode</see> is the same type as <see cref="NodeType">NodeType</see>. </summary>
    ''' <param name="NodeType"> The type of node to get </param>
    ''' <param name="CurrentNode">
    ''' <para>Node to start searching at. If null (default), <see cref="tvProjectTree.SelectedNode">tvProjectTree.SelectedNode</see> is used.</para>
    ''' CurrentNode is included in the search. Searches go against the node's Parent values.
    ''' </param>
    ''' <remarks> Catch-all function for getting specific parents of child nodes, where the type is not static. </remarks>
    Public Function GetAncestorNodeOfType(ByVal NodeType As ProjectItemTypes, Optional ByVal CurrentNode As TreeNode = Nothing) As ProjectItem
        ' When no node is passed and nothing is selected, the search below returns Nothing instead
        ' of throwing.
        If CurrentNode Is Nothing Then CurrentNode = tvProjectTree.SelectedNode

        Dim itemType As Type = Nothing
        Select Case NodeType
            Case ProjectItemTypes.Collection : itemType = GetType(Collection)
            Case ProjectItemTypes.Instrument : itemType = GetType(Instrument)
            Case ProjectItemTypes.Pattern : itemType = GetType(Pattern)
            Case ProjectItemTypes.Project : itemType = GetType(Project.Project)
            Case ProjectItemTypes.Sheet : itemType = GetType(Sheet)
            Case ProjectItemTypes.Song : itemType = GetType(Song)
            ' Item types without a case here, such as sound files, always return Nothing, even
            ' when a matching node exists above.
            Case Else : Return Nothing
        End Select

        If CurrentNode Is Nothing Then Return Nothing
        Do
            ' GetType() Is requires the exact type, so a Tag whose type derives from the requested
            ' one is skipped and the search keeps climbing.
            If CurrentNode.Tag IsNot Nothing AndAlso CurrentNode.Tag.GetType() Is itemType Then
                Return DirectCast(CurrentNode.Tag, ProjectItem)
            End If
            ' The FullPath comparison stops the walk if a parent reports the same path as its
            ' child, so the loop cannot revisit a node; reaching a root node also ends it.
            If CurrentNode.Parent Is Nothing OrElse CurrentNode.Parent.FullPath = CurrentNode.FullPath Then Exit Do
            CurrentNode = CurrentNode.Parent
        Loop

        Return Nothing
    End Function

    ''' <summary> Converts the node selected by the user to a nspc data object for export purposes. </summary>
    Public Function SelectedCollectionToNspcData() As NspcData
        Try
            'Get selected collection
            Dim col As Collection
            ' A right-clicked node takes precedence over the selection. A non-collection Tag
            ' returns Nothing without a message, while conversion errors show a message box and
            ' also return Nothing.
            If RightClickedNode IsNot Nothing Then
                If Not IsObjectExactType(Of Collection)(RightClickedNode.Tag) Then Return Nothing
                col = RightClickedNode.Tag
            ElseIf tvProjectTree.SelectedNode IsNot Nothing Then
                If Not IsObjectExactType(Of Collection)(tvProjectTree.SelectedNode.Tag) Then Return Nothing
                col = tvProjectTree.SelectedNode.Tag
            Else
                Return Nothing
            End If
            If Not IsObjectExactType(Of Collection)(col) Then Return Nothing

            'Convert to NSPC
            Return col.ToNspcData(SnesRom.LoROMToOffset(CUInt(col.OriginalRomAddress)), -1, False, Nothing)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ERROR")
            Return Nothing
        End Try
    End Function

#End Region

#Region "Public UI API"

    ''' <summary> Selects the node that is specified by the given path. </summary>
    ''' <param name="Path"> The path to the project item to select. Can be a full path or individual names as path elements. </param>
    Public Sub SelectNodePath(ByVal Path As String)
        If tvProjectTree Is Nothing OrElse Me.Project Is Nothing Then Exit Sub
        ' The path is first passed through the project's indexer and then resolved against the
        ' tree.
        Path = Me.Project(Path)
        Globals.SelectNodePath(tvProjectTree, Path)
    End Sub

#Region "Expading/Collapsin"

    Public Function GetExpandedNodes() As TreeNode()
        Dim list As New List(Of TreeNode)

        For Each nod As TreeNode In tvProjectTree.Nodes
            GetExpandedNodes(nod, list)
        Next

        Return list.ToArray()
    End Function
    ''' <summary>
    ''' The walk is depth-first with each parent before its children. Expanded children under a
    ''' collapsed parent are collected as well.
    ''' </summary>
    Private Sub GetExpandedNodes(ByVal Node As TreeNode, ByRef NodeList As List(Of TreeNode))
        If Node.IsExpanded Then NodeList.Add(Node)
        For Each cn As TreeNode In Node.Nodes
            GetExpandedNodes(cn, NodeList)
        Next
    End Sub
    Public Function GetExpandedNodePaths() As String()
        Dim list As New List(Of String)

        Dim exNodes() As TreeNode = GetExpandedNodes()
        For Each n As TreeNode In exNodes
            ' FullPath uses the tree's path separator, so stored paths only match while node names
            ' stay unchanged.
            list.Add(n.FullPath)
        Next

        Return list.ToArray()
    End Function
    Public Sub ExpandNodePathsFromProject()
        If Me.Project Is Nothing Then Exit Sub
        ExpandNodePaths(Me.Project.ExpandedNodes.ToArray())
    End Sub
    Public Sub ExpandNodePaths(ByVal NodePaths() As String)
        For Each p As String In NodePaths
            Dim path As String
            If Me.Project IsNot Nothing Then path = Me.Project(p) Else path = p
            Dim n As TreeNode = GetNodeFromPath(tvProjectTree, path)
            ' Paths that no longer match a node are skipped without error.
            If n IsNot Nothing Then n.Expand()
        Next
    End Sub

#End Region

#End Region

#Region "Project Modification - Get From User (Import/Export/Delete)"

    Public Sub ImportSoundFileToCollection(ByVal col As Project.Collection)
        ' This slot check runs before the dialog and is not caught in this method, so the caller
        ' must handle TooManySoundFilesException. The overload below catches its own.
        If col.NumAvailableSampleSlots < 1 Then Throw New TooManySoundFilesException()
        ' The folder check only applies to a loaded project; if the folder cannot be ensured, the
        ' import is dropped before any dialog opens.
        If Me.Project IsNot Nothing AndAlso Me.Project.IsLoaded AndAlso Not Me.Project.EnsureProjectFolderExists() Then Exit Sub

        If Not IsObjectExactType(Of Collection)(col) Then Exit Sub

        Using ofd As New OpenFileDialog()
            'Setup
            ofd.CheckFileExists = True
            ofd.CheckPathExists = True
            ofd.Title = "Import Sound File"
            ofd.Filter = "Sound files (*.wav;*.brr)|*.wav;*.brr|Wave files (*.wav)|*.wav|BRR files (*.brr)|*.brr|All files (*.*)|*.*"
            ofd.FilterIndex = 0
            ofd.InitialDirectory = EEV(GlobalConfig.LastFolder_SoundFiles)
            ofd.Multiselect = False

            'Add
            If ofd.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

            'Remember location and add file
            GlobalConfig.LastFolder_SoundFiles = IO.Path.GetDirectoryName(ofd.FileName)
            ImportSoundFileToCollection(col, ofd.FileName)
        End Using
    End Sub
    Public Sub ImportSoundFileToCollection(ByVal col As Project.Collection, ByVal Path As String)
        Try
            col.AddSoundFileFromFile(Path)
        Catch ex As TooManySoundFilesException
            ' This message covers the case where the collection fills up between the slot check
            ' and the add, and also direct calls to this overload.
            MsgBox("Cannot add sound file. There are too many sound files in the collection.", MsgBoxStyle.Critical, "Error Adding Sound File")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Importing Sound File")
        End Try
    End Sub

    ''' <summary> Gets the export path from the user and saves the WAV file. </summary>
    ''' <param name="sf"> The sound file to export. </param>
    Public Sub ExportWaveFile(ByVal sf As Project.SoundFile)
        Using sfd As New SaveFileDialog()
            sfd.Title = "Export WAV File"
            sfd.Filter = "Wave Files (*.wav)|*.wav|All files (*.*)|*.*"
            sfd.FilterIndex = 0
            sfd.DefaultExt = "wav"
            sfd.InitialDirectory = EEV(GlobalConfig.LastFolder_Export)
            If sfd.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            GlobalConfig.LastFolder_Export = IO.Path.GetDirectoryName(sfd.FileName)

            ExportWaveFile(sf, sfd.FileName)
        End Using
    End Sub
    ''' <summary> Saves the given sound file as a WAV file at the indicated path. </summary>
    ''' <param name="sf"> The sound file to export. </param>
    ''' <param name="SavePath"> The file path to save the WAV file to. </param>
    Public Sub ExportWaveFile(ByVal sf As Project.SoundFile, ByVal SavePath As String)
        Try
            'Get data and write file
            Formats.WaveWriter.WriteAllSamples(SavePath, sf.WaveData)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Exporting WAV")
        End Try
    End Sub

    ''' <summary> Gets the export path from the user and saves the BRR file. </summary>
    ''' <param name="sf"> The sound file to export. </param>
    Public Sub ExportBrrFile(ByVal sf As Project.SoundFile)
        Using sfd As New SaveFileDialog()
            sfd.Title = "Export BRR File"
            sfd.Filter = "BRR Files (*.brr)|*.brr|All files (*.*)|*.*"
            sfd.FilterIndex = 0
            sfd.DefaultExt = "brr"
            sfd.InitialDirectory = EEV(GlobalConfig.LastFolder_Export)
            If sfd.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            GlobalConfig.LastFolder_Export = IO.Path.GetDirectoryName(sfd.FileName)

            ExportBrrFile(sf, sfd.FileName)
        End Using
    End Sub
    ''' <summary> Saves the given sound file as a BRR file at the indicated path. </summary>
    ''' <param name="sf"> The sound file to export. </param>
    ''' <param name="SavePath"> The file path to save the BRR file to. </param>
    Public Sub ExportBrrFile(ByVal sf As Project.SoundFile, ByVal SavePath As String)
        Try
            'Write the file
            IO.File.WriteAllBytes(SavePath, sf.BrrData)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Exporting BRR")
        End Try
    End Sub

    ''' <summary> Gets the export path from the user and exports the SPC file. </summary>
    ''' <param name="sng"> The song to export as SPC. </param>
    Public Sub ExportSpcFileAndPlay(ByVal sng As Project.Song)
        ExportSpcFile(sng, True)
    End Sub
    ''' <summary> Gets the export path from the user and exports the SPC file. </summary>
    ''' <param name="sng"> The song to export as SPC. </param>
    ''' <param name="AutoPlay"> Determines whether or not to automatically play the SPC in the player specified in the config. </param>
    Public Sub ExportSpcFile(ByVal sng As Project.Song, Optional ByVal AutoPlay As Boolean = False)
        Using sfd As New SaveFileDialog()
            sfd.Title = "Export SPC File"
            sfd.Filter = "SPC Files (*.spc)|*.spc|All files (*.*)|*.*"
            sfd.FilterIndex = 0
            sfd.DefaultExt = "spc"
            sfd.InitialDirectory = EEV(GlobalConfig.LastFolder_Export)
            If sfd.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            GlobalConfig.LastFolder_Export = IO.Path.GetDirectoryName(sfd.FileName)

            ExportSpcFile(sng, sfd.FileName, AutoPlay)
        End Using
    End Sub
    ''' <summary> Exports the given song to an SPC file and saves it at the path specified. </summary>
    ''' <param name="sng"> The song to export as SPC. </param>
    ''' <param name="SavePath"> The path to save the exported SPC to. </param>
    ''' <param name="AutoPlay"> Determines whether or not to automatically play the SPC in the player specified in the config. </param>
    ''' <remarks> This method checks if the song is part of the common collection. For the most part, such songs will not export correctly. </remarks>
    Public Sub ExportSpcFile(ByVal sng As Project.Song, ByVal SavePath As String, Optional ByVal AutoPlay As Boolean = False)
        ' A failed export (e.g. a collection too large) shows its message and plays nothing.
        Try
            'Check for common collection
            If sng.IsCommonItem Then
                sng.ExportSpcFile_Common(SavePath)
            Else
                If CBool(GlobalConfig("ExportAutoEvents")) Then
                    sng.ExportSpcFile_AutoEvents(SavePath)
                Else
                    sng.ExportSpcFile(SavePath)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Exporting SPC")
            Return
        End Try

        'Play
        If AutoPlay Then PlaySpcFile(SavePath)
    End Sub

    ''' <summary> Automatically plays the SPC file at the given path, using the player defined in the configuration. </summary>
    ''' <param name="Path"> The path of the SPC file to be played. </param>
    Public Sub PlaySpcFile(ByVal Path As String)
        Try
            ' The path is wrapped in quotes so a path with spaces reaches the player as a single
            ' argument.
            Process.Start(EEV(GlobalConfig.SpcPlayerPath), """" & Path & """")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Playing SPC")
        End Try
    End Sub

#End Region

#Region "Do Comparison"

    ''' <summary> Opens an instance of <see cref="frmDebugPattern">frmDebugPattern</see> to compare the original pattern data and the new pattern data of the given pattern. </summary>
    ''' <param name="pat"> The <see cref="Pattern">Pattern</see> to compare. </param>
    Public Sub DoPatternComparison(ByVal pat As Project.Pattern)
        Try
            Dim proj As Project.Project = pat.Project

            'Get original
            Dim orig As DebugPatternData
            ' The original data is read from the base ROM at the pattern's original address; the
            ' Using block closes the ROM before the new data is built.
            Using rom As New SmRom(proj.BaseRomPath)
                orig = New DebugPatternData(rom, SnesRom.LoROMToOffset(CUInt(pat.OriginalRomAddress)), pat.SheetLength, CUInt(pat.OriginalSpcAddress))
                rom.Close()
            End Using

            'Get index
            Dim i As Integer = pat.Sheet.Song.ItemIndex
            ' A song without a valid index ends the comparison silently, with no message.
            If i = -1 Then Exit Sub

            'Get new
            Dim col As Project.Collection = pat.Sheet.Song.Collection
            If col Is Nothing Then Exit Sub
            Dim nd As NspcData = col.ToNspcData(SnesRom.LoROMToOffset(CUInt(col.OriginalRomAddress)), -1, False, Nothing)
            ' The rebuilt song is written to "debug.spc" in the current working directory and
            ' overwritten on every comparison. The new data is then read back from that file.
            Formats.Converter.ToSpcFile(nd, "debug.spc", i)
            Dim modf As New DebugPatternData("debug.spc", pat.Sheet.Song.ItemIndex, pat.Sheet.ItemIndex, CInt(pat.Channel), pat.SheetLength)

            'Open comparison
            Dim daf As New frmDebugPattern()
            daf.SetData(orig, modf)
            daf.Show()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Doing Comparison")
        End Try
    End Sub

#End Region

#Region "Open hex?"

    Public Sub DisassembleCollection(ByVal col As Project.Collection)
        Try
            'Disassemble NSPC file
            Dim dat As NspcData = SelectedCollectionToNspcData()
            If dat Is Nothing Then Exit Sub

            'Dump uncompressed file to temp to inspect
            Dim tmp As String = IO.Path.GetTempFileName()
            IO.File.Delete(tmp)
            tmp = IO.Path.ChangeExtension(tmp, "txt")
            dat.DumpToPjTextFile(tmp)
            ' The dump is added to TempFileList so it is tracked with the other temporary files.
            TempFileList.Add(tmp)
            Process.Start("C:\Program Files (x86)\Notepad++\notepad++.exe", """" & tmp & """")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Disassembling Collection")
        End Try
    End Sub

#End Region

#Region "Test Compression"

    Public Sub TestCompression(ByVal col As Project.Collection)
        Try
            'Get the Nspc data
            Dim pos As UInt32 = SnesRom.LoROMToOffset(CUInt(col.OriginalRomAddress))
            Dim dat As NspcData = col.ToNspcData(pos, -1, True, Nothing)

            'Compress
            Dim comp As New Compression.Compressor(dat.SongDataBlock)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Testing Compression")
        End Try
    End Sub

#End Region

#Region "Project Modification - Add New"

    Public Sub AddNewInstrument(ByVal col As Project.Collection)
        Try
            ' The slot check throws here, inside the Try, so the specific handler below shows the
            ' too-many-instruments message.
            If col.NumAvailableInstrumentSlots < 1 Then Throw New TooManyInstrumentsException()

            'Determine new instrument name
            Dim suggestedName As String = col.GetAvailableInstrumentName()
            ' A missing suggestion becomes an empty default. An empty result, including Cancel,
            ' which makes InputBox return "", aborts without adding anything.
            If suggestedName Is Nothing Then suggestedName = ""

            'Get new instrument name from user
            Dim newName As String = InputBox("Enter name of new instrument:", "Add Instrument", suggestedName)
            If String.IsNullOrEmpty(newName) Then Exit Sub

            'Create instrument
            col.AddNewInstrument(newName)
        Catch ex As TooManyInstrumentsException
            MsgBox("Cannot add instrument. There are too many instruments in the collection.", MsgBoxStyle.Critical, "Error Adding Instrument")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Adding Instrument")
        End Try
    End Sub

    Public Sub AddNewSong(ByVal col As Project.Collection)
        Try
            'Determine new song name
            Dim suggestedName As String = col.GetAvailableSongName()
            If suggestedName Is Nothing Then suggestedName = ""

            'Get new song name from user
            Dim newName As String = InputBox("Enter name of new song:", "Add Song", suggestedName)
            ' Cancel or an empty name ends here without creating a song.
            If String.IsNullOrEmpty(newName) Then Exit Sub

            'Create song
            col.AddNewSong(newName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Adding Song")
        End Try
    End Sub

    Public Sub AddNewSheet(ByVal sng As Project.Song)
        Try
            'Get collection
            Dim col As Project.Collection = sng.Collection

            'Determine new sheet name
            Dim suggestedName As String = sng.GetAvailableSheetName()
            If suggestedName Is Nothing Then suggestedName = ""

            'Get new sheet name from user
            Dim newName As String = InputBox("Enter name of new sheet:", "Add Sheet", suggestedName)
            ' Cancel or an empty name ends here without creating a sheet.
            If String.IsNullOrEmpty(newName) Then Exit Sub

            'Create sheet
            sng.AddNewSheet(newName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Adding Sheet")
        End Try
    End Sub

    Public Sub AddNewPattern(ByVal sht As Project.Sheet, ByVal Channel As SByte)
        Try
            ' A sheet holds at most one pattern per channel. If the channel is taken, its node is
            ' selected instead of a duplicate being created; a pattern with no tree node only
            ' shows a message.
            For Each pat As Project.Pattern In sht.Patterns
                If pat.Channel = Channel Then
                    If pat.TreeViewItem IsNot Nothing Then
                        SelectNodePath(pat.TreeViewItem.FullPath)
                        Exit Sub
                    Else
                        MsgBox("Channel already exists", MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If
                End If
            Next

            ' The channel is zero-based but the name is one-based, so channel 0 gets the name
            ' "Channel 1".
            sht.AddNewPattern("Channel " & (Channel + 1).ToString(), Channel, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Adding Pattern")
        End Try
    End Sub

#End Region

#Region "Project Modification - Delete"

    Public Sub DeleteSoundFile(ByVal sf As Project.SoundFile)
        ' The creation type is read before the collection deletes the item, so the branch below
        ' follows the state the item had before deletion.
        Dim ct As ProjectItemCreationTypes = sf.Creation
        ' An item already marked Deleted is left alone, so deleting it a second time does nothing.
        If ct = ProjectItemCreationTypes.Deleted Then Exit Sub
        sf.Collection.DeleteSoundFile(sf)

        ' Items made from scratch lose their tree node entirely. Any other item keeps its node and
        ' only has its flag redrawn, so it stays visible as deleted.
        If ct = ProjectItemCreationTypes.FromScratch Then
            sf.TreeViewItem.Remove()
            sf.TreeViewItem = Nothing
            sf = Nothing
        Else
            If sf.TreeViewItem IsNot Nothing Then ApplyCreationFlag(sf.TreeViewItem, sf.Creation)
        End If
    End Sub

    Public Sub DeleteInstrument(ByVal ins As Project.Instrument)
        ' Read before the deletion call so the branch below uses the pre-deletion state; a second
        ' delete of the same item does nothing.
        Dim ct As ProjectItemCreationTypes = ins.Creation
        If ct = ProjectItemCreationTypes.Deleted Then Exit Sub
        ins.Collection.DeleteInstrument(ins)

        ' Only items made from scratch are removed from the tree. Other instruments keep their
        ' node, and it is redrawn with the flag left by DeleteInstrument.
        If ct = ProjectItemCreationTypes.FromScratch Then
            ins.TreeViewItem.Remove()
            ins.TreeViewItem = Nothing
            ins = Nothing
        Else
            If ins.TreeViewItem IsNot Nothing Then ApplyCreationFlag(ins.TreeViewItem, ins.Creation)
        End If
    End Sub

#End Region


End Class
End Namespace
