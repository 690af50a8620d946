' Supports a Project in four ways: debug text dumps of the collection tree, bringing outside files
' into the project folder, building its base project, and exporting to an IPS patch or ROM.
' PrepareFileImport copies a file into the project folder, and IncrementFileRef and
' DecrementFileRef keep per-file-name reference counts in FileRefCounts. Each public export first
' calls PreExport, then runs an async export job through frmWorker. ToExportDeltas builds an
' NspcExport from the collections, using base-ROM data for collection 0 and for any collection not
' marked for export, and then asks it for deltas. ReindexAllItems gives every item a sequential
' FileIndex and then resolves parent, child, sound-file and sheet links from those numbers,
' continuing the numbering into the base project.
Imports SMME.NSPC
Imports SMME.SPC
Imports SMME.Formats
Imports SMME.Async
Imports SMME.Forms

Namespace Project
    Partial Public Class Project
        Inherits ProjectItem

#Region "Properties"


#End Region 'Properties

#Region "Functions"

#End Region 'Functions

#Region "Debug"

        ''' <summary>
        ''' Walks collection, song, sheet and pattern, and counts the notes whose RingLengthIndex is
        ''' below 7; for example, indices 7, 3 and 5 give a count of 2. A pattern is listed as
        ''' "Col\Song\Sheet\Pattern - count" only when its count is non-zero, so an empty result
        ''' means no pattern qualified.
        ''' </summary>
        Public Function DebugCheckForLowerNoteRings() As String
            Dim Results As New List(Of String)
            Dim RingCount As Integer
            For Each COL As Collection In Me.Collections
                For Each SNG As Song In COL.Songs
                    For Each SHT As Sheet In SNG.Sheets
                        For Each PAT As Pattern In SHT.Patterns
                            ' The counter is reset for each pattern, so each count covers one
                            ' pattern only.
                            RingCount = 0
                            For Each N As Note In PAT.Notes
                                If N.RingLengthIndex < 7 Then
                                    RingCount += 1
                                End If
                            Next
                            If RingCount > 0 Then
                                Results.Add(COL.Name & "\" & SNG.Name & "\" & SHT.Name & "\" & PAT.Name & " - " & RingCount.ToString)
                            End If
                        Next
                    Next
                Next
            Next
            Return String.Join(vbNewLine, Results.ToArray)
        End Function

        ''' <summary>
        ''' Emits one {&amp;HXXXXXX,"Name"} entry per item, with the ROM address padded to six hex
        ''' digits. Per collection the order is the collection itself, then songs with their nested
        ''' sheets and patterns, then instruments, then sound files.
        ''' </summary>
        Public Function DebugGetRomAddresses() As String
            Dim Results As New List(Of String)

            For Each Col As Collection In Me.Collections
                Results.Add("{&H" & Col.OriginalRomAddress.ToString("X6") & ",""" & Col.Name & """}")
                For Each Song As Song In Col.Songs
                    Results.Add("{&H" & Song.OriginalRomAddress.ToString("X6") & ",""" & Song.Name & """}")
                    For Each Sheet As Sheet In Song.Sheets
                        Results.Add("{&H" & Sheet.OriginalRomAddress.ToString("X6") & ",""" & Sheet.Name & """}")
                        For Each Pattern As Pattern In Sheet.Patterns
                            Results.Add("{&H" & Pattern.OriginalRomAddress.ToString("X6") & ",""" & Pattern.Name & """}")
                        Next
                    Next
                Next
                For Each Instr As Instrument In Col.Instruments
                    Results.Add("{&H" & Instr.OriginalRomAddress.ToString("X6") & ",""" & Instr.Name & """}")
                Next
                For Each SoundFile As SoundFile In Col.SoundFiles
                    Results.Add("{&H" & SoundFile.OriginalRomAddress.ToString("X6") & ",""" & SoundFile.Name & """}")
                Next
            Next

            ' Entries are separated by a comma and newline, with no trailing comma, so the output
            ' reads as the body of a VB initializer list.
            Return String.Join("," & vbNewLine, Results.ToArray)
        End Function

        ''' <summary>
        ''' Same layout as DebugGetRomAddresses, but only for collections and songs, and with
        ''' symbolic names instead of quoted ones. Numbering is 1-based, so the second song of the
        ''' third collection becomes SNGNAME_3_2, matching the constants produced by
        ''' DebugGetColSongNames.
        ''' </summary>
        Public Function DebugGetRomAddresses2() As String
            Dim Results As New List(Of String)
            Dim CI As Integer = 1

            For Each Col As Collection In Me.Collections
                Results.Add("{&H" & Col.OriginalRomAddress.ToString("X6") & ", COLNAME_" & CI.ToString & "}")
                ' Declared inside the collection loop, so song numbering restarts at 1 for each
                ' collection.
                Dim SI As Integer = 1
                For Each Song As Song In Col.Songs
                    Results.Add("{&H" & Song.OriginalRomAddress.ToString("X6") & ", SNGNAME_" & CI.ToString & "_" & SI.ToString & "}")
                    SI += 1
                Next
                CI += 1
            Next

            Return String.Join("," & vbNewLine, Results.ToArray)
        End Function

        ''' <summary>
        ''' Groups items by collection: each outer entry is keyed by the collection's six-digit ROM
        ''' address and holds a nested Dictionary(Of UInt16, String) initializer of four-digit SPC
        ''' addresses for its songs, sheets, patterns, instruments and sound files.
        ''' </summary>
        Public Function DebugGetSpcAddresses() As String
            Dim Results As New List(Of String)

            For Each Col As Collection In Me.Collections
                Dim Results2 As New List(Of String)
                For Each Song As Song In Col.Songs
                    Results2.Add(vbTab & "{&H" & Song.OriginalSpcAddress.ToString("X4") & ",""" & Song.Name & """}")
                    For Each Sheet As Sheet In Song.Sheets
                        Results2.Add(vbTab & "{&H" & Sheet.OriginalSpcAddress.ToString("X4") & ",""" & Sheet.Name & """}")
                        For Each Pattern As Pattern In Sheet.Patterns
                            Results2.Add(vbTab & "{&H" & Pattern.OriginalSpcAddress.ToString("X4") & ",""" & Pattern.Name & """}")
                        Next
                    Next
                Next
                For Each Instr As Instrument In Col.Instruments
                    Results2.Add(vbTab & "{&H" & Instr.OriginalSpcAddress.ToString("X4") & ",""" & Instr.Name & """}")
                Next
                For Each SoundFile As SoundFile In Col.SoundFiles
                    Results2.Add(vbTab & "{&H" & SoundFile.OriginalSpcAddress.ToString("X4") & ",""" & SoundFile.Name & """}")
                Next
                ' Inner entries are tab-indented and comma-joined; a collection with no items
                ' still produces an empty From {} block.
                Results.Add("{&H" & Col.OriginalRomAddress.ToString("X6") & ", New Dictionary(Of UInt16, String) From {" & vbNewLine & String.Join("," & vbNewLine, Results2.ToArray) & vbNewLine & "}}")
            Next

            Return String.Join("," & vbNewLine, Results.ToArray)
        End Function

        ''' <summary>
        ''' Song-only version of DebugGetSpcAddresses that writes the SNGNAME_ci_si constant names
        ''' instead of quoted song names.
        ''' </summary>
        Public Function DebugGetSpcAddresses2() As String
            Dim Results As New List(Of String)
            Dim CI As Integer = 1
            Dim SI As Integer

            For Each Col As Collection In Me.Collections
                Dim Results2 As New List(Of String)
                ' Reset per collection so the song number matches what DebugGetColSongNames
                ' produced for the same collection.
                SI = 1
                For Each Song As Song In Col.Songs
                    Results2.Add("{&H" & Song.OriginalSpcAddress.ToString("X4") & ", SNGNAME_" & CI.ToString & "_" & SI.ToString & "}")
                    SI += 1
                Next
                Results.Add("{&H" & Col.OriginalRomAddress.ToString("X6") & ", New Dictionary(Of UInt16, String) From {" & vbNewLine & _
                            String.Join("," & vbNewLine, Results2.ToArray) & vbNewLine & "}}")
                CI += 1
            Next

            Return String.Join("," & vbNewLine, Results.ToArray)
        End Function

        ''' <summary>
        ''' Produces the Private Const declarations that the symbolic names in DebugGetRomAddresses2
        ''' and DebugGetSpcAddresses2 refer to, using the same 1-based collection and song
        ''' numbering.
        ''' </summary>
        Public Function DebugGetColSongNames() As String
            Dim Results As New List(Of String)
            Dim CI As Integer = 1
            Dim SI As Integer

            For Each Col As Collection In Me.Collections
                Results.Add("Private Const COLNAME_" & CI.ToString & " As String = """ & Col.Name & """")
                SI = 1
                For Each Song As Song In Col.Songs
                    Results.Add("Private Const SNGNAME_" & CI.ToString & "_" & SI.ToString & " As String = """ & Song.Name & """")
                    SI += 1
                Next
                CI += 1
            Next

            Return String.Join(vbNewLine, Results.ToArray)
        End Function

#End Region 'Debug

#Region "Initialization"

        ''' <summary>
        ''' An existing project passes at once. A new one raises the should-be-saved event and then
        ''' passes only if, afterwards, IsNew has been cleared and ProjectFolder names an existing
        ''' directory; if the project is still new, the result is False.
        ''' </summary>
        Public Function EnsureProjectFolderExists() As Boolean
            If Not Me.IsNew Then
                Return True
            End If

            Me.RaiseShouldBeSaved()
            ' Re-checking IsNew is how this method learns whether raising the event led to the
            ' project being saved.
            If Not Me.IsNew Then
                If String.IsNullOrEmpty(Me.ProjectFolder) OrElse Not IO.Directory.Exists(Me.ProjectFolder) Then
                    Return False
                End If
                Return True
            End If

            Return False
        End Function

#End Region 'Initialization

#Region "CopyProject"

#Region "Import / Dependencies"

        ''' <summary>
        ''' Returns the full path of the file as it should be referenced from the project folder, or
        ''' "" when the file is missing or the user cancels or fails. A file already in the folder
        ''' is used in place; an identical same-named file there is reused; a different same-named
        ''' file leads to a rename dialog limited to the project folder; with no name clash the file
        ''' is simply copied.
        ''' </summary>
        Public Function PrepareFileImport(ByVal FilePath As String) As String
            Dim FileName As String

            Dim Source = IO.Path.GetFullPath(FilePath)

            If Not IO.File.Exists(Source) Then
                MsgBox("File doesn't exist." & vbNewLine & "(""" & Source & """)")
                Return ""
            End If

            ' This check needs both a matching folder and the file existing there, so the source's
            ' own full path can be returned without copying.
            If Me.IsFileInProjectFolder(FilePath) Then
                Return Source
            End If

            'Ok, source file is not in the project folder
            'Get the file's filename (name.ext)
            FileName = IO.Path.GetFileName(FilePath)
            'Get the folder the file is in
            Dim SourceFolder As String
            SourceFolder = IO.Path.GetFullPath(IO.Path.GetDirectoryName(FilePath))
            'Get the project folder 
            Dim Dest, SourceFolder_Trimmed, ProjectFolder_Trimmed As String
            ' Trailing backslashes are removed so that "C:\Proj\" and "C:\Proj" compare as the
            ' same folder.
            SourceFolder_Trimmed = SourceFolder.TrimEnd("\".ToCharArray)
            ProjectFolder_Trimmed = IO.Path.GetFullPath(Me.ProjectFolder).TrimEnd("\".ToCharArray)
            Dest = IO.Path.Combine(ProjectFolder_Trimmed, FileName)

            If IO.File.Exists(Dest) Then
                ' When the existing file matches the source according to AreFilesIdentical, it is
                ' reused instead of copied or renamed.
                If AreFilesIdentical(Source, Dest) Then
                    Return Dest
                End If
                If MsgBox("File with same name exists in the project folder. Rename?", MsgBoxStyle.YesNo) = vbYes Then
                    Using InputDialog As New SaveFileDialog
                        ' The extension without its dot drives the filter; for example "brr" gives
                        ' "BRR Files (*.brr)|*.brr|All Files (*.*)|*.*".
                        Dim Ext As String = IO.Path.GetExtension(Source).TrimStart(".".ToCharArray)

                        InputDialog.Title = "Save File"
                        If String.IsNullOrEmpty(Ext) Then
                            InputDialog.Filter = "All Files (*.*)|*.*"
                            InputDialog.FilterIndex = 0
                            InputDialog.DefaultExt = "*"
                        Else
                            InputDialog.Filter = String.Format("{0} Files (*.{1})|*.{1}|All Files (*.*)|*.*", Ext.ToUpper, Ext)
                            InputDialog.FilterIndex = 0
                            InputDialog.DefaultExt = Ext
                        End If
                        InputDialog.InitialDirectory = ProjectFolder_Trimmed
                        ' No overwrite prompt is shown; instead, an existing target is refused
                        ' after the dialog closes, so nothing in the project folder is overwritten
                        ' by this path.
                        InputDialog.OverwritePrompt = False
                        InputDialog.RestoreDirectory = True
                        InputDialog.ValidateNames = True

                        If InputDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return ""

                        Dest = IO.Path.GetFullPath(InputDialog.FileName)

                        ' The chosen folder must equal the project folder exactly, ignoring case,
                        ' so subfolders are rejected as well.
                        Dim InputDialog_Folder_Trimmed As String = IO.Path.GetFullPath(IO.Path.GetDirectoryName(InputDialog.FileName)).TrimEnd("\".ToCharArray)
                        If Not String.Equals(ProjectFolder_Trimmed, InputDialog_Folder_Trimmed, StringComparison.OrdinalIgnoreCase) Then
                            MsgBox("File must be saved in project folder.", , "ERROR")
                            Return ""
                        End If
                    End Using

                    If IO.File.Exists(Dest) Then
                        MsgBox("File already exists.", , "ERROR")
                        Return ""
                    End If

                    ' If the copy fails, any destination file left behind is deleted before
                    ' reporting the error and returning "".
                    Try
                        IO.File.Copy(Source, Dest)
                    Catch ex As Exception
                        If IO.File.Exists(Dest) Then
                            IO.File.Delete(Dest)
                        End If
                        MsgBox(ex.Message, , ex.Message)
                        Return ""
                    End Try
                    Return Dest
                Else
                    Return ""
                End If
            Else
                ' In the no-clash case, exceptions from Copy are not caught here and reach the
                ' caller, unlike in the rename branch.
                IO.File.Copy(Source, Dest)
                Return Dest
            End If
        End Function

        ''' <summary>
        ''' Counts are keyed by the lowercased file name alone, with the folder dropped, so
        ''' "Sounds\Kick.BRR" and "kick.brr" share one counter. Nothing is counted while the project
        ''' isn't loaded. A new key starts at 0 and then becomes 1.
        ''' </summary>
        Public Sub IncrementFileRef(ByVal Filename As String)
            If Not Me.IsLoaded Then
                Exit Sub
            End If

            Dim FilenameOnly = IO.Path.GetFileName(Filename).ToLower

            If Not Me.FileRefCounts.ContainsKey(FilenameOnly) Then
                Me.FileRefCounts.Add(FilenameOnly, 0)
            End If

            Me.FileRefCounts(FilenameOnly) += 1
        End Sub

        ''' <summary>
        ''' Returns False only when Me.Project isn't loaded. An unknown name returns True without
        ''' adding an entry, and counts are clamped at zero; entries that reach zero stay in the
        ''' dictionary.
        ''' </summary>
        Public Function DecrementFileRef(ByVal Filename As String) As Boolean
            If Not Me.Project.IsLoaded Then
                Return False
            End If

            Dim FilenameOnly = IO.Path.GetFileName(Filename).ToLower

            If Not Me.FileRefCounts.ContainsKey(FilenameOnly) Then Return True
            Me.FileRefCounts(FilenameOnly) -= 1
            If Me.FileRefCounts(FilenameOnly) < 0 Then
                Me.FileRefCounts(FilenameOnly) = 0
            End If

            Return True
        End Function

        ''' <summary>
        ''' True only when the file's directory equals the project folder, ignoring case and
        ''' trailing backslashes, and the file exists there. A file in a subfolder of the project
        ''' folder gives False.
        ''' </summary>
        Public Function IsFileInProjectFolder(ByVal Filename As String) As Boolean
            Dim FilenameOnly As String = IO.Path.GetFileName(Filename)
            Dim SourceFolder As String = IO.Path.GetFullPath(IO.Path.GetDirectoryName(Filename))
            Dim SourceFolder_Trimmed, ProjectFolder_Trimmed, Dest As String
            SourceFolder_Trimmed = SourceFolder.TrimEnd("\".ToCharArray)
            ProjectFolder_Trimmed = IO.Path.GetFullPath(Me.ProjectFolder).TrimEnd("\".ToCharArray)
            Dest = IO.Path.Combine(ProjectFolder_Trimmed, FilenameOnly)

            Return String.Equals(ProjectFolder_Trimmed, SourceFolder_Trimmed, StringComparison.OrdinalIgnoreCase) AndAlso IO.File.Exists(Dest)
        End Function

#End Region 'Import / Dependencies

#Region "Base Items"

        ''' <summary>
        ''' Skipped for a base project, so a base project never gets a base of its own. IsDirty and
        ''' IsLoaded are set only after BuildEmpty, so changes made during the build don't leave the
        ''' new base project marked dirty.
        ''' </summary>
        Protected Sub LoadEmptyBaseProject()
            If Me.IsBaseProject Then
                Exit Sub
            End If

            Dim NewBaseProject As New BaseProject
            With NewBaseProject
                .IsNew = False
                .BaseRomPath = Me.BaseRomPath
                .Name = "BaseProject"
                .BuildEmpty()
                .IsDirty = False
                .IsLoaded = True
            End With
            Me.BaseProject = NewBaseProject
        End Sub

        ''' <summary>
        ''' Same sequence as LoadEmptyBaseProject, but the content comes from BuildFromBaseRom using
        ''' this project's BaseRomPath.
        ''' </summary>
        Protected Sub LoadBaseProject()
            If Me.IsBaseProject Then
                Exit Sub
            End If

            Dim NewBaseProject As New BaseProject
            With NewBaseProject
                .IsNew = False
                .BaseRomPath = Me.BaseRomPath
                .Name = "BaseProject"
                .BuildFromBaseRom()
                .IsDirty = False
                .IsLoaded = True
            End With
            Me.BaseProject = NewBaseProject
        End Sub

        ''' <summary>
        ''' Items whose creation type is Unmodified take their data from the base item found by
        ''' FindBaseItem; an item with no base item found is left as it is.
        ''' </summary>
        Protected Sub LoadBaseItems()
            For Each ProjectItem As ProjectItem In Me.AllItems
                If ProjectItem.Creation = ProjectItemCreationTypes.Unmodified Then
                    Dim bi = ProjectItem.FindBaseItem
                    If bi IsNot Nothing Then
                        ProjectItem.ShallowCopyFrom(bi)
                    End If
                End If
            Next

        End Sub


#End Region 'Base Items

#End Region 'CopyProjects

#Region "Changes"

#Region "BaseRom"

        <Obsolete("LEFT OFF HERE")>
        Public Function ChangeBaseRom(ByVal BaseRomPath As String) As Boolean
            Return False
        End Function

#End Region 'BaseRom

#End Region 'Changes

#Region "ProjectItem"

        ''' <summary>
        ''' Copies project-level state into a new Project. ExpandedNodes and FileRefCounts get new
        ''' containers, so later adds or count changes on the copy don't touch the original's lists.
        ''' </summary>
        Protected Friend Overrides Function MakeDeepCopy() As ProjectItem
            Dim Result As New Project
            Me.DeepCopyBasePropsTo(Result)

            Result.IsNew = Me.IsNew
            Result._IsDirty = Me._IsDirty
            Result._IsLoaded = Me._IsLoaded
            Result.ProjectFilename = Me.ProjectFilename
            Result.ProjectFolder = Me.ProjectFolder

            Result.BaseRomPath = Me.BaseRomPath

            Result.TriggerEvents = Me.TriggerEvents

            Result.Author = Me.Author
            Result.Notes = Me.Notes

            Result.LastNodePath = Me.LastNodePath
            If Me.ExpandedNodes IsNot Nothing Then
                Result.ExpandedNodes = New List(Of String)(Me.ExpandedNodes.ToArray)
            End If
            If Me.FileRefCounts IsNot Nothing Then
                Dim NewFileRefCounts As New Dictionary(Of String, Integer)
                For Each K As String In Me.FileRefCounts.Keys
                    NewFileRefCounts.Add(K, Me.FileRefCounts.Item(K))
                Next
                Result.FileRefCounts = NewFileRefCounts
            End If

            Return Result
        End Function

#End Region 'ProjectItem

#Region "Export"

        ''' <summary>
        ''' Both the IPS and ROM export paths run this before creating their async job, so N-SPC
        ''' indices are reassigned before any export data is built.
        ''' </summary>
        Public Sub PreExport()
            Me.ReassignNspcIndicesForExport()
        End Sub

        Public Sub ExportIps(ByVal IpsPath As String)
            Me.ExportIps(IpsPath, ExportOptions.Default)
        End Sub

        ''' <summary>
        ''' Runs the export under frmWorker over MainSmmeForm. Its Boolean result chooses between
        ''' the "Done." and "Aborted." messages, and ThreadCleanup runs after either outcome.
        ''' </summary>
        Public Sub ExportIps(ByVal IpsPath As String, ByVal Options As ExportOptions)
            Me.PreExport()
            Dim ExportAsync As New AsyncExportIps(IpsPath, Me, Options)
            Dim Result As Boolean = frmWorker.Go(MainSmmeForm, ExportAsync)
            If Result Then
                MsgBox("Done.")
            Else
                MsgBox("Aborted.")
            End If
            ThreadCleanup()
        End Sub

        Public Sub ExportRom(ByVal RomPath As String)
            Me.ExportRom(RomPath, ExportOptions.Default)
        End Sub

        Public Sub ExportRom(ByVal RomPath As String, ByVal Options As ExportOptions)
            Me.PreExport()
            Dim ExportAsync As New AsyncExportRom(RomPath, Me, Options)
            Dim Result As Boolean = frmWorker.Go(MainSmmeForm, ExportAsync)
            If Result Then
                MsgBox("Done.")
            Else
                MsgBox("Aborted.")
            End If
            ThreadCleanup()
        End Sub

        ''' <summary>
        ''' Hashes the file at BaseRomPath and compares it byte-for-byte with the stored
        ''' BaseRomHash.
        ''' </summary>
        Private Function VerifyBaseRomHash() As Boolean
            Dim bytHash() = HashFile(Me.BaseRomPath)
            Return SMME.Common.ByteArrayComparer.Compare(bytHash, Me.BaseRomHash)
        End Function

#End Region 'Export

        Public Function CheckForWarnings() As String()
            Dim Warnings As New List(Of String)

            DOCL("TODO: CheckForWarnings()", TraceCategories.Export)

            Return Warnings.ToArray
        End Function

        ''' <summary>
        ''' Should be called by Load
        ''' </summary>
        Private Sub SetReadOnlyForCommonItems()
            ' Marks each common collection, and everything beneath it, read-only by recursing
            ' depth-first through Children.
            For Each Col In Me.Collections
                If Col.IsCommon Then
                    SetReadOnlyForCommonItems(DirectCast(Col, ProjectItem))
                End If
            Next
        End Sub
        Private Sub SetReadOnlyForCommonItems(ByVal pi As ProjectItem)
            pi.IsReadOnly = True
            For Each pi_child In pi.Children
                SetReadOnlyForCommonItems(pi_child)
            Next
        End Sub

        ''' <summary>
        ''' Runs in two stages: build the NspcExport from the collections, then compute its deltas,
        ''' passing the same options and status callbacks to both.
        ''' </summary>
        Public Function ToExportDeltas(ByVal Options As ExportOptions, ByVal Status As StatusCallback, ByVal SubStatus As StatusCallback) As NspcExport.Delta()
            Dim EX = Me.ToNspcExport(Options, Status, SubStatus)
            Dim result = EX.GetDeltas(Options, Status, SubStatus)
            Return result
        End Function

        ''' <summary>
        ''' Returns a NspcExport object built from the current ProjectTree. NOTE: This method is for internal use only.
        ''' Exporting/Saving should use d.Export functions instead.
        ''' </summary>
        ''' <param name="Options">An ExportOptions value used to specify various behavior during the export.</param>
        ''' <param name="Status">A StatusCallback delegate that can be used to specify an alternate method of displaying
        ''' export progress than a Windows.Forms.ProgressBar.</param>
        ''' <returns>Returns a NspcExport object that contains information for building a deltas list for an IPS patch.</returns>
        Private Function ToNspcExport(ByVal Options As ExportOptions, ByVal Status As StatusCallback, ByVal SubStatus As StatusCallback) As NSPC.NspcExport
            Dim NSPC As New NSPC.NspcExport()
            Dim NewData As NSPC.NspcData, BaseSourceAddress As UInt32, BaseSourceOffset, BaseSourceLength As UInt32
            Dim BaseSmRom As SM.SmRom
            Dim ShouldExport As Boolean

            If Me.Collections.Length <> SM.Globals.NumMusicPointers Then
                Throw New Exception("Wrong number of collections")
            End If

            For I = 0 To Me.Collections.Length - 1
                If Status IsNot Nothing Then Status.Invoke(String.Format("Writing Collection {0} of {1}", I + 1, Me.Collections.Length))
                BaseSourceAddress = CType(Me.Collections(I).OriginalRomAddress, UInt32)
                BaseSourceOffset = Snes.SnesRom.LoROMToOffset(BaseSourceAddress)
                BaseSourceLength = CType(Me.Collections(I).OriginalRomLength, UInt32)

                ' Collection 0 is never rebuilt from the project even when its ShouldExport is
                ' True; it and any collection not marked for export are reread from the base ROM.
                ShouldExport = ((I <> 0) AndAlso Me.Collections(I).ShouldExport)

                If ShouldExport Then
                    NewData = Me.Collections(I).ToNspcData(BaseSourceOffset, -1, Options.SkipBlockLengthChecks, SubStatus)
                Else
                    ' A new SmRom is opened for each collection that isn't exported, so the base
                    ' ROM file is read once per such collection.
                    BaseSmRom = New SM.SmRom(Me.BaseRomPath)
                    NewData = Converter.ToNspcDataByIndex(BaseSmRom, I)
                End If
                NSPC.Collections(I) = NewData
                NSPC.OriginalOffsets(I) = BaseSourceOffset
                NSPC.OriginalLengths(I) = BaseSourceLength
                NSPC.IsModified(I) = ShouldExport
            Next

            Return NSPC
        End Function

        Public Sub ReindexAllItems()
            Me.ReindexAllItems(0)
        End Sub

        ''' <summary>
        ''' FileIndex follows AllItems order starting at StartingIndex; for example, 5 items from 0
        ''' get 0 to 4, and LastFileIndex becomes 4. Every index must be assigned before the second
        ''' loop, because parent and child links read the FileIndex of other items.
        ''' </summary>
        Public Sub ReindexAllItems(ByVal StartingIndex As Integer)
            'Index the project tree
            Me._LastFileIndex = -1
            Dim Items() As ProjectItem = Me.AllItems
            For i = 0 To Items.Length - 1
                Items(i).FileIndex = i + StartingIndex
            Next

            'Set the last index value
            Me._LastFileIndex = Items.Length - 1 + StartingIndex

            'Set parent and child file indexes
            For I = 0 To Items.Length - 1
                Dim pi As ProjectItem = Items(I)
                ' Root items get -1, and -1 likewise means no sound file or no sheet in the loops
                ' below.
                If pi.ParentItem Is Nothing Then
                    pi.ParentFileIndex = -1
                Else
                    pi.ParentFileIndex = pi.ParentItem.FileIndex
                End If
                ' The child list is rebuilt on each call, so indices from an earlier reindex are
                ' never kept.
                pi.ChildFileIndices = New List(Of Integer)
                For Each child In pi.Children
                    pi.ChildFileIndices.Add(child.FileIndex)
                Next
            Next
            'Set soundfile indexes
            For Each Instr As Instrument In Me.AllInstruments
                If Instr.SoundFile Is Nothing Then
                    Instr.SoundFileFileIndex = -1
                Else
                    Instr.SoundFileFileIndex = Instr.SoundFile.FileIndex
                End If
            Next
            'Set sheet indexes
            For Each SI As SequenceItem In Me.AllSequenceItems
                If SI.Sheet Is Nothing Then
                    SI.SheetFileIndex = -1
                Else
                    SI.SheetFileIndex = SI.Sheet.FileIndex
                End If
            Next

            ' The base project continues numbering after this project's last index, so in the
            ' 5-item example its items start at 5 and no index is shared between the two trees.
            If Not Me.IsBaseProject Then
                Me.BaseProject.ReindexAllItems(Me.LastFileIndex + 1)
            End If
        End Sub

        ''' <summary>
        ''' Rejects null, empty strings and names containing a backslash; every other string is
        ''' accepted.
        ''' </summary>
        Public Function ValidateProjectName(ByVal Name As String) As Boolean
            If String.IsNullOrEmpty(Name) OrElse Name.Contains("\") Then
                Return False
            End If
            Return True
        End Function

    End Class
End Namespace
