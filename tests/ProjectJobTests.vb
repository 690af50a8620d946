Imports System.Windows.Forms
Imports SMME.Controls
Imports SMME.Forms
Imports SMME.Project

' The project jobs as frmSmme runs them: from its menus, its tree (context menus, keys, drops) and
' its views. Each test starts the main window as the program does; its startup New Project meets
' the base-ROM check, which refuses (no compatible ROM is set), and the project that
' Project.NewProject builds from the synthetic ROM is then handed to frmSmme.Project.
Public Class ProjectJobTests

    ''' <summary>Runs Act while answering, in order, the modal dialogs it shows: a button's text is
    ''' pressed, an Action fills the dialog first, Nothing just closes it; one more fails the test.
    ''' Returns their titles.</summary>
    Friend Shared Function Answering(Act As System.Action, ParamArray Items As Object()) As List(Of String)
        Dim Todo As New Queue(Of Object)(Items), Seen As New List(Of String)
        ' Done stops a dialog from being answered again while it is still closing. Since records
        ' the tick that first saw each dialog, so the wait below is measured from then. Failed
        ' carries an exception out of the tick handler, because a throw there would land in the
        ' message loop instead of the test.
        Dim Done As New HashSet(Of Form), Failed As Exception = Nothing, Since As New Dictionary(Of Form, Date)
        ' A WinForms timer ticks on the UI thread, and so inside the modal loop that a dialog
        ' shown by Act runs. That lets the handler reach the dialog while Act is still blocked in
        ' it.
        Using Tim As New Timer With {.Interval = 30}
            AddHandler Tim.Tick, Sub()
                                     ' The last visible modal form not yet handled is taken, which
                                     ' is the topmost one when one dialog opens another. Between
                                     ' dialogs the search finds nothing and the tick returns.
                                     Dim d = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Visible AndAlso x.Modal AndAlso Not Done.Contains(x))
                                     If d Is Nothing Then Return
                                     ' A file dialog lists its folder on a thread of its own: let it finish first.
                                     If Not Since.ContainsKey(d) Then Since(d) = Now
                                     ' A form whose class is named DialogForm is left alone until
                                     ' 600 ms after the tick that first saw it. Any other modal
                                     ' form is answered on its first tick.
                                     If d.GetType().Name = "DialogForm" AndAlso Now - Since(d) < TimeSpan.FromMilliseconds(600) Then Return
                                     ' The dialog is marked before it is answered, so a throw or a
                                     ' slow close never makes a later tick pick it again.
                                     Done.Add(d)
                                     ' The title is read before the answer, while the form is
                                     ' still open.
                                     Seen.Add(d.Text)
                                     Try
                                         ' A dialog not foreseen is closed, so the test fails instead of waiting for a person.
                                         If Todo.Count = 0 Then Throw New InvalidOperationException("a dialog not foreseen")
                                         ' Answers are used strictly in order: the nth dialog
                                         ' shown takes the nth item.
                                         Dim a = Todo.Dequeue()
                                         If TypeOf a Is String Then
                                             ' A string answer clicks the button with that
                                             ' caption. Closing the dialog is left to what the
                                             ' button does.
                                             Press(d, CStr(a))
                                         Else
                                             ' An Action works the dialog first. Nothing goes
                                             ' straight to Close, which ends a modal dialog with a
                                             ' Cancel result.
                                             If a IsNot Nothing Then DirectCast(a, System.Action(Of Form))(d)
                                             ' The Action may already have closed the dialog by
                                             ' pressing a button, so Close runs only if it is
                                             ' still visible.
                                             If d.Visible Then d.Close()
                                         End If
                                     Catch ex As Exception
                                         ' The failure is kept and the dialog is closed, so Act
                                         ' can return and the error is thrown after the timer is
                                         ' gone.
                                         Failed = ex
                                         d.Close()
                                     End Try
                                 End Sub
            ' The timer starts before Act so the first dialog is met. Act runs on this thread and
            ' returns only once its dialogs are closed.
            Tim.Start()
            Act()
        End Using
        ' The message lists every title seen, including the one whose answer failed. The original
        ' exception is kept as the inner one.
        If Failed IsNot Nothing Then Throw New Exception("answering " & String.Join(" | ", Seen), Failed)
        ' Answers left over mean Act showed fewer dialogs than the test expected.
        Assert.True(Todo.Count = 0, "dialogs not shown; seen: " & String.Join(" | ", Seen))
        ' Tests compare these titles to check the exact order of the dialogs, as the Open test
        ' does with four.
        Return Seen
    End Function

    ''' <summary>
    ''' Walks all nested controls depth first, each control before its own children. A button inside
    ''' a panel inside the dialog is therefore found.
    ''' </summary>
    Private Shared Function All(Of T As Control)(c As Control) As IEnumerable(Of T)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) If(TypeOf x Is T, {DirectCast(x, T)}, {}).Concat(All(Of T)(x)))
    End Function
    Friend Shared Sub Press(c As Control, Text As String)
        ' The "&" marks are removed so that a caption like "&Save" matches "Save". First throws
        ' when no button has the text, which fails the test.
        All(Of Button)(c).First(Function(b) b.Text.Replace("&", "") = Text).PerformClick()
    End Sub
    Private Shared Function Find(Of T As Control)(Root As Control, Name As String) As T
        ' Find searches all descendants. Single throws if the name is missing or shared, so a
        ' renamed control shows up as a failure rather than a wrong match.
        Return DirectCast(Root.Controls.Find(Name, True).Single(), T)
    End Function
    ''' <summary>Types a path into a file dialog and presses its Save or Open button.</summary>
    Friend Shared Function FilePath(Path As String) As System.Action(Of Form)
        Return Sub(d)
                   ' The path goes into the dialog's only editable (DropDown style) combo box.
                   ' Single throws if there is none, or more than one.
                   All(Of ComboBox)(d).Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Path
                   ' A dialog that has a "Save" button is pressed there; any other is pressed at
                   ' "Open".
                   Press(d, If(All(Of Button)(d).Any(Function(b) b.Text = "Save"), "Save", "Open"))
               End Sub
    End Function
    ''' <summary>Types into an input box and presses OK.</summary>
    Private Shared Function Typed(Text As String) As System.Action(Of Form)
        Return Sub(d)
                   ' An input box is expected to hold exactly one text box.
                   All(Of TextBox)(d).Single().Text = Text
                   Press(d, "OK")
               End Sub
    End Function

    ''' <summary>The main window as the program starts it, holding a NewProject-built project.</summary>
    Private Shared Function Start() As frmSmme
        ' The window is only built here. Showing it happens inside Answering, so the dialogs that
        ' startup raises appear while the timer is running.
        Dim f As New frmSmme()
        ' File dialogs start in these folders; a missing one would add a message of its own.
        GlobalConfig.LastFolder_ROMs = IO.Path.GetTempPath()
        GlobalConfig.LastFolder_Projects = IO.Path.GetTempPath()
        GlobalConfig.LastFolder_SoundFiles = IO.Path.GetTempPath()
        GlobalConfig.LastFolder_Export = IO.Path.GetTempPath()
        ' Startup's New Project: "base ROM not set", the browse dialog (cancelled), "canceled".
        Answering(AddressOf f.Show, Nothing, Nothing, Nothing)
        ' The refused startup leaves no project, so the one set below is the only one the window
        ' holds.
        Assert.Null(f.Project)
        ' Then what frmSmme.NewProject does once the check has passed: show the project pane,
        ' take the project, raise ProjectOpened (its handler enables the File menu).
        Find(Of SplitContainer)(f, "splProject").Visible = True
        f.Project = TestProject.Build()
        ' VB keeps an event's delegate list in a hidden field named after the event plus "Event".
        ' DynamicInvoke calls each handler in it with the window as sender.
        Dim Opened = GetType(frmSmme).GetField("ProjectOpenedEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        DirectCast(Opened.GetValue(f), [Delegate]).DynamicInvoke(f, EventArgs.Empty)
        ' Lets the layout and paint work queued by the handlers run before the test begins.
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Disposes the main window, and the pattern view's tool strip, which frmSmme docks
    ''' only while that view is on (left undisposed, its finalizer fails under Mono). frmSmme.MainForm
    ''' goes back to Nothing, as before the window loaded, so later tests get no disposed window.</summary>
    Private Shared Sub Finish(f As frmSmme)
        ' The view and its strip are read before Dispose, while the window's controls can still be
        ' searched.
        Dim View = Find(Of ctlPatternView)(f, "PatternView")
        ' MainToolStrip is read through reflection because it is not public.
        Dim Strip = GetType(ctlPatternView).GetProperty("MainToolStrip", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(View)
        f.Dispose()
        ' Disposed separately, since disposing the window does not reach a strip that is not
        ' docked in it.
        DirectCast(Strip, ToolStrip).Dispose()
        ' The shared backing field behind MainForm is cleared through reflection.
        GetType(frmSmme).GetField("_MainForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    Private Shared Function Tree(f As frmSmme) As TreeView
        Return Find(Of TreeView)(f, "tvProjectTree")
    End Function
    Private Shared Function TreeView(f As frmSmme) As ctlProjectTreeView
        Return Find(Of ctlProjectTreeView)(f, "ProjectTreeView")
    End Function
    ''' <summary>Selects the item's node, then clicks the named entry of its context menu.</summary>
    Private Shared Sub Context(f As frmSmme, Node As TreeNode, Entry As String)
        ' Selecting the node first makes the item the one the menu acts on.
        Tree(f).SelectedNode = Node
        ' EnsureVisible scrolls the node into view, so its Bounds give a point inside the tree's
        ' client area.
        Node.EnsureVisible()
        Dim At = Node.Bounds.Location + New Drawing.Size(2, 2)
        ' The right click goes through the tree's own click handler, as a real click would, before
        ' the entry is used. The menu itself is never shown.
        Raise(Tree(f), "OnMouseClick", New MouseEventArgs(MouseButtons.Right, 1, At.X, At.Y, 0))
        ' If no entry has that name, Item returns Nothing and the click throws, failing the test.
        Item(Node.ContextMenuStrip.Items, Entry).PerformClick()
    End Sub
    ''' <summary>
    ''' Searches by Name, depth first, through each menu item's drop-down. The first match wins, and
    ''' Nothing is returned when the name is absent.
    ''' </summary>
    Private Shared Function Item(Items As ToolStripItemCollection, Name As String) As ToolStripItem
        For Each i As ToolStripItem In Items
            If i.Name = Name Then Return i
            If TypeOf i Is ToolStripMenuItem Then
                Dim Found = Item(DirectCast(i, ToolStripMenuItem).DropDownItems, Name)
                If Found IsNot Nothing Then Return Found
            End If
        Next
        Return Nothing
    End Function
    Private Shared Sub MenuClick(f As frmSmme, Entry As String)
        ' The same search, over the main menu bar.
        Item(Find(Of MenuStrip)(f, "msMainMenu").Items, Entry).PerformClick()
    End Sub
    Friend Shared Function TempDir() As String
        ' A GUID in "N" format is 32 hex digits with no dashes, so each call gets a new folder.
        ' The callers delete it in their Finally blocks.
        Dim d = IO.Path.Combine(IO.Path.GetTempPath(), "smme-jobs-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact> Public Sub NewProjectShowsTheTree()
        Dim f = Start()
        Try
            ' Single asserts that the tree has exactly one root, the project's node.
            Dim root = Tree(f).Nodes.Cast(Of TreeNode).Single()
            Assert.True(root.Tag Is f.Project)
            ' The root's child count has to match what TestProject.Build creates; c1 below is its
            ' second child.
            Assert.Equal(25, root.Nodes.Count)
            Dim c1 = root.Nodes(1)
            ' The folders of a collection come in this fixed order.
            Assert.Equal({"Songs", "Instruments", "Sound Files"}, c1.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal(2, c1.Nodes("Songs").Nodes.Count)
            Dim sheet = c1.Nodes("Songs").Nodes(0).Nodes(0)
            Assert.IsType(Of Sheet)(sheet.Tag)
            ' The first song's first sheet has two child nodes.
            Assert.Equal(2, sheet.Nodes.Count)
            ' The sheet's children are its patterns.
            Assert.IsType(Of Pattern)(sheet.Nodes(0).Tag)
            Assert.Equal(1, c1.Nodes("Instruments").Nodes.Count)
            Assert.Equal(1, c1.Nodes("Sound Files").Nodes.Count)
            ' The first collection's one sound file is the one the drop test later links as
            ' Common.
            Assert.Equal(1, root.Nodes(0).Nodes("Sound Files").Nodes.Count)
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact> Public Sub BrowsingShowsEachItemsViewAndTheProjectViewEditsTheProject()
        Dim f = Start()
        Try
            Dim P = f.Project
            Dim c1 = P.Collections(1)
            ' Each kind of item is browsed in turn. Each must become the window's active item, and
            ' its view must be switched on.
            For Each item As ProjectItem In {P, c1, c1.Songs(0), c1.Songs(0).Sheets(0).Patterns(0), c1.Instruments(0), c1.SoundFiles(0)}
                Tree(f).SelectedNode = item.TreeViewItem
                Assert.True(item Is f.ActiveItem)
                ' ActiveView.Visible shows that the view was really switched on, not just chosen.
                Assert.True(f.ActiveView.Visible)
            Next
            Tree(f).SelectedNode = P.TreeViewItem
            Find(Of TextBox)(f, "txtName").Text = "A\B"              ' '\' is the path separator
            ' Enter commits the name. The refusal message is answered with OK, and the box then
            ' shows the project's name again.
            Answering(Sub() SendKeysTo(Find(Of TextBox)(f, "txtName"), Keys.Enter), "OK")
            Assert.Equal(P.Name, Find(Of TextBox)(f, "txtName").Text)
            Find(Of TextBox)(f, "txtName").Text = "Mine"
            ' A valid name is committed by Enter with no dialog.
            SendKeysTo(Find(Of TextBox)(f, "txtName"), Keys.Enter)
            Find(Of TextBox)(f, "txtAuthor").Text = "Me"
            SendKeysTo(Find(Of TextBox)(f, "txtAuthor"), Keys.Enter)
            Find(Of TextBox)(f, "txtNotes").Text = "Notes"
            ' The notes box got no Enter, so the assert shows that leaving the view commits what
            ' the boxes hold.
            Tree(f).SelectedNode = c1.TreeViewItem          ' leaving the view keeps the edits
            Assert.Equal({"Mine", "Me", "Notes"}, {P.Name, P.Author, P.Notes})
            Assert.Equal("Mine", P.TreeViewItem.Text)
            ' A leading "*" in the title marks unsaved changes, and the title ends with the
            ' project name.
            Assert.StartsWith("*", f.Text)
            Assert.EndsWith(" - Mine", f.Text)
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact> Public Sub SaveFromTheFileMenuAsksForAFileAndWritesTheProject()
        Dim f = Start()
        Dim d = TempDir()
        Try
            ' The file name, without its extension, is what the project takes as its name below.
            Dim Path = IO.Path.Combine(d, "Song Pack.SmmeProj")
            Tree(f).SelectedNode = f.Project.TreeViewItem
            Find(Of TextBox)(f, "txtNotes").Text = "Typed"             ' saving takes what the view holds
            ' A project never saved has no path, so Save goes through the file dialog.
            Answering(Sub() MenuClick(f, "miFileSave"), FilePath(Path))   ' a new project: Save As
            Assert.True(IO.File.Exists(Path))
            Assert.Equal("Typed", f.Project.Notes)
            Assert.False(f.Project.IsNew)
            Assert.Equal("Song Pack", f.Project.Name)         ' a new project takes the file's name
            Assert.Equal("Song Pack", f.Project.TreeViewItem.Text)
            ' After saving, the title loses its "*".
            Assert.False(f.Text.StartsWith("*"))
            f.Project.Collections(1).Songs(0).Rename("Theme")
            Find(Of TextBox)(f, "txtAuthor").Text = "Me"
            ' The 20 ms sleep gives the second write a last-write time that can differ from the
            ' first.
            Dim Before = IO.File.GetLastWriteTimeUtc(Path)
            Threading.Thread.Sleep(20)
            ' This time no Answering wraps the call: any dialog would block the test.
            MenuClick(f, "miFileSave")                        ' saved before: no dialog
            Assert.NotEqual(Before, IO.File.GetLastWriteTimeUtc(Path))
            Assert.Equal("Me", f.Project.Author)
            ' The save clears the dirty state that the rename and the author box set.
            Assert.False(f.Project.IsDirty)
        Finally
            Finish(f)
            IO.Directory.Delete(d, True)
        End Try
    End Sub

    <Fact> Public Sub OpenRefusesAProjectOnTheSyntheticRom()
        Dim f = Start()
        Dim d = TempDir()
        Try
            Dim P = f.Project
            Dim Path = IO.Path.Combine(d, "p.SmmeProj")
            ' SaveProject with a path writes the file directly, with no dialog.
            f.SaveProject(Path)
            ' The check refuses the ROM; the browse for another one is cancelled.
            Dim Seen = Answering(Sub() MenuClick(f, "miFileOpen"), FilePath(Path), "OK", Nothing, "OK")
            Assert.Equal({"Open Project", "ERROR", "Open ROM File", "ERROR"}, Seen)
            ' A refused open keeps the project that was open, the same instance.
            Assert.True(f.Project Is P)
            ' Text that is not a project fails while it is read, with one error and before any ROM
            ' check.
            IO.File.WriteAllText(Path, "not a project")
            Assert.Equal({"Open Project", "ERROR"}, Answering(Sub() MenuClick(f, "miFileOpen"), FilePath(Path), "OK"))
            Assert.True(f.Project Is P)
        Finally
            Finish(f)
            IO.Directory.Delete(d, True)
        End Try
    End Sub

    ''' <summary>
    ''' What OpenProject reads behind the base-ROM check: the item records, each through its class's
    ''' own reader, and the tree they rebuild by file index.
    ''' </summary>
    <Fact> Public Sub SavedItemRecordsRebuildTheProject()
        ' Built without a window, so only the project classes take part in the save.
        Dim P = TestProject.Build()
        Dim d = TempDir()
        Try
            Dim c1 = P.Collections(1)
            ' Adds each kind of new item: a song with a sheet, a pattern and a sequence entry
            ' played 3 times, and a new instrument.
            c1.AddNewSong("New Song")
            Dim NewSong = c1.Songs.Last()
            NewSong.AddNewSheet("Intro")
            NewSong.Sheets(0).AddNewPattern("Channel 1", 0)
            NewSong.AddSequenceItem(New SequenceItem(NewSong.Sheets(0), 3))
            c1.AddNewInstrument("Bass")
            ' Another collection gets a copy of the new instrument. That adds a second instrument
            ' whose id must differ from the first.
            P.Collections(2).AddInstrumentFromInstrument(c1.Instruments.Last())   ' a copy in another collection
            Dim Pat = c1.Songs(0).Sheets(0).Patterns(0)
            ' A note added to a pattern marked Modified, so the pattern's content has to be
            ' written out.
            Pat.AddNote(40, 24, 12)
            Pat.Creation = ProjectItemCreationTypes.Modified
            c1.Instruments(0).Creation = ProjectItemCreationTypes.Modified
            ' A gain of 33 on a modified instrument is read back below.
            c1.Instruments(0).SetGainLevel(33)
            Dim Path = IO.Path.Combine(d, "p.SmmeProj")
            P.SaveProject(Path)

            Using br As New IO.BinaryReader(IO.File.OpenRead(Path))
                ' The file starts with an 8-byte ASCII tag followed by a UInt32 version, here 1.
                Assert.Equal("SMMEPROJ", ReadAscii(br, 8))
                Assert.Equal(1UI, br.ReadUInt32())
                ' A block whose length, counted in 4-byte units, comes first as an Int32 is
                ' skipped whole.
                br.ReadBytes(4 * br.ReadInt32())                                ' the project's common record
                ' These reads skip fields only by their types. Their values are not checked, but
                ' each one must be read for the next read to line up.
                br.ReadByte() : br.ReadBoolean() : br.ReadString() : br.ReadString() : br.ReadString()
                br.ReadByte()
                Assert.Equal(P.BaseRomPath, br.ReadString())
                ' A UInt16 byte count, then that many bytes.
                br.ReadBytes(br.ReadUInt16())
                ' (OpenProject checks the base ROM here.)
                br.ReadString() : br.ReadString() : br.ReadString() : br.ReadInt32() : br.ReadUInt32() : br.ReadByte()
                Dim Items As New Dictionary(Of Integer, ProjectItem)
                ' The item count comes first. Each record then starts with a type byte that picks
                ' the reader for that class.
                For n = 1 To br.ReadInt32()
                    Dim pi As ProjectItem
                    Select Case CType(br.ReadByte(), ProjectItemTypes)
                        Case ProjectItemTypes.Collection : pi = Collection.ReadFromProjectFile(br)
                        Case ProjectItemTypes.Instrument : pi = Instrument.ReadFromProjectFile(br)
                        Case ProjectItemTypes.Pattern : pi = Pattern.ReadFromProjectFile(br)
                        Case ProjectItemTypes.Sheet : pi = Sheet.ReadFromProjectFile(br)
                        Case ProjectItemTypes.Song : pi = Song.ReadFromProjectFile(br)
                        Case ProjectItemTypes.SoundFile : pi = SoundFile.ReadFromProjectFile(br)
                        ' An unknown type stops reading, since the rest of the record could not be
                        ' lined up.
                        Case Else : Throw New Exception("item type")
                    End Select
                    ' Add throws on a repeated key, so two records with the same file index fail
                    ' the test.
                    Items.Add(pi.FileIndex, pi)
                Next
                ' Each of the two trailing lists starts with a UInt32 count.
                For j = 1UI To br.ReadUInt32() : br.ReadString() : Next              ' expanded nodes
                For j = 1UI To br.ReadUInt32() : br.ReadString() : br.ReadInt32() : Next ' file references
                ' Reaching exactly the end of the stream shows that every field written was read,
                ' with nothing left over.
                Assert.Equal(br.BaseStream.Length, br.BaseStream.Position)

                ' Each record rebuilds its item in its place: same path, type, state and content.
                Dim PathOf As Func(Of ProjectItem, String) =
                    Function(x) If(x.ParentFileIndex = 0, "", PathOf(Items(x.ParentFileIndex))) & "\" & x.Name
                ' The first item is the project itself, which has no record of its own. That is
                ' why the remaining items must match the record count.
                Dim Saved = P.AllItems.Skip(1).ToList()
                Assert.Equal(Saved.Count, Items.Count)
                For Each x In Saved
                    Dim r = Items(x.FileIndex)
                    ' PathOf rebuilds a record's path by following ParentFileIndex up the read
                    ' records until an index of 0. It must equal the live item's path with the
                    ' project name and its separator cut off.
                    Assert.Equal(x.FullItemPath.Substring(P.Name.Length + 1), PathOf(r))
                    Assert.Equal(x.ItemType, r.ItemType)
                    Assert.Equal(x.Creation, r.Creation)
                    ' The child index lists are compared element by element, so their order must
                    ' match too.
                    Assert.Equal(x.ChildFileIndices, r.ChildFileIndices)
                Next
                Dim rPat = DirectCast(Items(Pat.FileIndex), Pattern)
                ' Each note is compared as a tuple of tick, length and value, in order.
                Assert.Equal(Pat.Notes.Select(Function(x) (x.Tick, x.Length, x.NoteValue)), rPat.Notes.Select(Function(x) (x.Tick, x.Length, x.NoteValue)))
                ' The pattern holds exactly one event, and its instrument id survives the write.
                Assert.Equal(Pat.Events.Single().InstrumentId, rPat.Events.Single().InstrumentId)
                Assert.Equal(33, DirectCast(Items(c1.Instruments(0).FileIndex), Instrument).GainLevel)
                ' OpenProject refuses an instrument without an id; each has its own.
                Dim Ids = Items.Values.OfType(Of Instrument)().Select(Function(x) x.InstrumentId).ToList()
                Assert.DoesNotContain(-1, Ids)
                Assert.Equal(Ids.Count, Ids.Distinct().Count())
                ' The instrument's link to its sound file is stored as that file's index.
                Assert.Equal(c1.Instruments(0).SoundFile.FileIndex, DirectCast(Items(c1.Instruments(0).FileIndex), Instrument).SoundFileFileIndex)
                Dim rSeq = DirectCast(Items(NewSong.FileIndex), Song).Sequence.Single()
                ' The sequence entry comes back pointing at the sheet by its file index, with its
                ' play count of 3.
                Assert.Equal((NewSong.Sheets(0).FileIndex, CByte(3)), (rSeq.SheetFileIndex, rSeq.PlayTimes))
            End Using
        Finally
            IO.Directory.Delete(d, True)
        End Try
    End Sub

    <Fact> Public Sub CloseAsksAboutUnsavedChangesThenSwitchesTheViewsOff()
        Dim f = Start()
        Try
            Tree(f).SelectedNode = f.Project.TreeViewItem
            Find(Of TextBox)(f, "txtNotes").Text = "Typed"             ' still in its box
            ' Cancel on the unsaved-changes question leaves the project open.
            Answering(Sub() MenuClick(f, "miFileClose"), "Cancel")
            Assert.NotNull(f.Project)
            ' Exit asks the same question, and Cancel keeps the window open.
            Answering(Sub() MenuClick(f, "miFileExit"), "Cancel")
            Assert.True(f.Visible)
            Answering(Sub() MenuClick(f, "miFileClose"), "Yes", "Cancel")   ' Save now? Yes, then no file
            Assert.NotNull(f.Project)
            ' No discards the changes and closes the project.
            Answering(Sub() MenuClick(f, "miFileClose"), "No")
            Assert.Null(f.Project)
            Assert.Null(f.ActiveView)
            Assert.Equal(0, Tree(f).Nodes.Count)
            Assert.Null(Tree(f).SelectedNode)                    ' Exit reads its path
            ' Save is switched off once no project is open.
            Assert.False(Item(Find(Of MenuStrip)(f, "msMainMenu").Items, "miFileSave").Enabled)
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact> Public Sub TheTreeMenusAddSongsSheetsPatternsAndInstruments()
        Dim f = Start()
        Try
            Dim c1 = f.Project.Collections(1)
            ' Typed fills in the name the add asks for.
            Answering(Sub() Context(f, c1.TreeViewItem.Nodes("Songs"), "miSongsFolderAdd"), Typed("Boss"))
            Dim Boss = c1.Songs.Last()
            Assert.Equal("Boss", Boss.Name)
            ' The new song's node is selected.
            Assert.True(Tree(f).SelectedNode.Tag Is Boss)
            Answering(Sub() Context(f, Boss.TreeViewItem, "miSongAddSheet"), Typed("Intro"))
            Dim Intro = Boss.Sheets.Single()
            ' Adding a channel pattern asks nothing.
            Context(f, Intro.TreeViewItem, "miSheetAddChannel3")
            ' Channel 3 is stored as 2, so channel numbers are zero-based.
            Assert.Equal(2, Intro.Patterns.Single().Channel)
            Assert.Equal("Channel 3", Intro.TreeViewItem.Nodes.Cast(Of TreeNode).Single().Text)
            Answering(Sub() Context(f, c1.TreeViewItem.Nodes("Instruments"), "miInstrumentsFolderAdd"), Typed("Bass"))
            ' The new instrument's node is added after the existing one.
            Assert.Equal({"Instrument 1", "Bass"}, c1.TreeViewItem.Nodes("Instruments").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            ' The new instrument becomes the active item.
            Assert.True(f.ActiveItem Is c1.Instruments.Last())
        Finally
            Finish(f)
        End Try
    End Sub

    ''' <summary>The mistake: renaming an item to a sibling's name is refused with a message.</summary>
    <Fact> Public Sub RenamingToATakenNameIsRefused()
        Dim f = Start()
        Try
            Dim Songs = f.Project.Collections(1).Songs
            Dim Node = Songs(0).TreeViewItem
            ' The rename entry starts a label edit, whose editor is a text box placed inside the
            ' tree.
            Context(f, Node, "miSongRename")
            Tree(f).Controls.OfType(Of TextBox)().Single().Text = "Song 2"
            ' EndEdit(False) commits the label. The clash is refused with exactly one dialog,
            ' titled "Error".
            Assert.Equal("Error", Answering(Sub() Node.EndEdit(False), "OK").Single())
            Assert.Equal({"Song 1", "Song 2"}, Songs.Select(Function(s) s.Name))
            ' After the refusal the node's label goes back to the old name.
            Assert.Equal("Song 1", Node.Text)
            Context(f, Node, "miSongRename")
            Tree(f).Controls.OfType(Of TextBox)().Single().Text = "Theme"
            ' A free name commits with no dialog.
            Node.EndEdit(False)
            Assert.Equal("Theme", Songs(0).Name)
        Finally
            Finish(f)
        End Try
    End Sub

    ''' <summary>While a node's label is edited, the keys are the editor's: the open pattern view
    ''' gets none of them (the form previews every key).</summary>
    <Fact> Public Sub LabelEditingKeepsKeysFromTheOpenView()
        Dim f = Start()
        Try
            Dim Pat = f.Project.Collections(1).Songs(0).Sheets(0).Patterns(0)
            Tree(f).SelectedNode = Pat.TreeViewItem
            ' F2 starts a label edit on the selected pattern's node.
            SendKeysTo(Tree(f), Keys.F2)
            ' Select-all and Delete, sent to the form during the edit, must leave the pattern's
            ' one note in place.
            SendKeysTo(f, Keys.Control Or Keys.A)
            SendKeysTo(f, Keys.Delete)
            Assert.Single(Pat.Notes)
            ' EndEdit(True) cancels the edit. The same keys then reach the view and clear the
            ' notes.
            Pat.TreeViewItem.EndEdit(True)
            SendKeysTo(f, Keys.Control Or Keys.A)
            SendKeysTo(f, Keys.Delete)
            Assert.Empty(Pat.Notes)
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact> Public Sub DeleteThenRevertBringsTheItemsBack()
        Dim f = Start()
        Try
            Dim c1 = f.Project.Collections(1)
            Dim Song = c1.Songs(0)
            Tree(f).SelectedNode = Song.TreeViewItem
            ' Delete on the tree asks for confirmation.
            Answering(Sub() SendKeysTo(Tree(f), Keys.Delete), "Yes")
            ' The song is only marked Deleted, not removed, so revert can bring it back.
            Assert.Equal(ProjectItemCreationTypes.Deleted, Song.Creation)
            ' Its sheets are marked too, its playlist is emptied, and its node is struck out.
            Assert.Equal(ProjectItemCreationTypes.Deleted, Song.Sheets(0).Creation)
            Assert.Empty(Song.Sequence)
            Assert.True(Song.TreeViewItem.NodeFont.Strikeout)
            Answering(Sub() Context(f, Song.TreeViewItem, "miSongRevertToBaseROM"), "Yes")
            Assert.Equal(ProjectItemCreationTypes.Unmodified, Song.Creation)
            ' The base playlist returns: one entry, with the loop on it at index 0.
            Assert.Equal((1, CShort(0)), (Song.Sequence.Count, Song.SequenceLoopIndex))  ' its playlist too
            Assert.True(Song.Sequence.All(Function(s) s.Sheet Is Song.Sheets(0)))
            Assert.True(Song.TreeViewItem.Nodes(0).Tag Is Song.Sheets(0))
            Assert.False(Song.TreeViewItem.NodeFont.Strikeout)
            ' A collection revert reverts each changed song, "Song 10" after "Song 1" too.
            Song.Creation = ProjectItemCreationTypes.Modified
            ' "Song 10" begins with "Song 1", so the revert must not mistake one song for the
            ' other.
            c1.Songs(1).Rename("Song 10", True)
            Answering(Sub() Context(f, c1.TreeViewItem, "miCollectionRevertToBaseROM"), "Yes")
            ' The collection revert undoes the rename of the second song.
            Assert.Equal("Song 2", c1.Songs(1).Name)
            ' A renamed collection reverts with all it holds.
            c1.Rename("Mine", True)
            Answering(Sub() Context(f, c1.TreeViewItem, "miCollectionRevertToBaseROM"), "Yes")
            ' The collection's node shows its base name again.
            Assert.Equal("Collection 2", c1.TreeViewItem.Text)
            Context(f, c1.TreeViewItem, "miCollectionRename")             ' the parent holds it as such
            Tree(f).Controls.OfType(Of TextBox)().Single().Text = "Mine"
            ' With no answers given, any dialog counts as unforeseen, so the rename must go
            ' through silently.
            Answering(Sub() c1.TreeViewItem.EndEdit(False))
            Assert.Equal("Mine", c1.Name)
            ' The reverted collection keeps its songs' playlists, its instrument's sound file link
            ' and its tree nodes.
            Assert.Single(c1.Songs(0).Sequence)
            Assert.True(c1.Instruments(0).SoundFile Is c1.SoundFiles(0))
            Assert.True(c1.TreeViewItem.Nodes("Songs").Nodes(0).Tag Is c1.Songs(0))
            ' A project imported from an SPC has no base items: a revert keeps what it holds.
            Dim Spc = IO.Path.Combine(TempDir(), "song.spc")
            ' The first song is written out as an SPC, and a new project is built from it.
            TreeView(f).ExportSpcFile(c1.Songs(0), Spc)
            f.NewProjectFromSpc(Spc)
            Dim Imported = f.Project.Collections(0)
            Answering(Sub() Context(f, Imported.TreeViewItem, "miCollectionRevertToBaseROM"), "Yes")
            ' The imported sheet keeps its two patterns after the revert.
            Assert.Equal(2, Imported.Songs(0).Sheets(0).Patterns.Count)
        Finally
            Finish(f)
        End Try
    End Sub

    ''' <summary>Revert is offered on sheets, patterns, instruments and sound files: the tree shows
    ''' each reverted item.</summary>
    <Fact> Public Sub RevertingASheetPatternInstrumentOrSoundFileShowsIt()
        Dim f = Start()
        Try
            Dim c1 = f.Project.Collections(1)
            Dim Sheet = c1.Songs(0).Sheets(0)
            ' Changes are made to a sheet, a pattern, an instrument and a sound file, so each has
            ' something to revert.
            Sheet.Patterns(0).AddNote(40, 24, 12)
            Sheet.Patterns(0).Creation = ProjectItemCreationTypes.Modified
            Sheet.Length = 96
            Sheet.Creation = ProjectItemCreationTypes.Modified
            ' Notes counts the second pattern's notes before the extra one is added, for the check
            ' after its revert.
            Dim Pat = c1.Songs(1).Sheets(0).Patterns(0), Notes = Pat.Notes.Count
            Pat.AddNote(40, 0, 6)
            c1.Instruments(0).SetGainLevel(33)
            c1.SoundFiles(0).LoopPoint = 0
            For Each Item As ProjectItem In {Sheet, Pat, c1.Instruments(0), c1.SoundFiles(0)}
                Dim Node = Item.TreeViewItem
                Dim Menu = Node.ContextMenuStrip
                Tree(f).SelectedNode = Node
                ' A tool strip item reports Visible as true only while its strip is shown, so the
                ' menu is opened before the entry is checked.
                Menu.Show(Tree(f), 0, 0)
                ' The revert entry is found by the end of its name, since each menu names it after
                ' its item type.
                Dim Entry = Menu.Items.Cast(Of ToolStripItem).Single(Function(x) x.Name.EndsWith("RevertToBaseROM"))
                Assert.True(Entry.Visible, Item.Name)
                Answering(Sub() Entry.PerformClick(), "Yes")
                ' The menu is closed before the next item, so its entry's Visible reflects that
                ' item's own menu.
                Menu.Close()
                ' Each reverted item must be Unmodified and drawn in the unmodified colour.
                Assert.Equal(ProjectItemCreationTypes.Unmodified, Item.Creation)
                Assert.Equal(ctlProjectTreeView.UnmodifiedNodeColor, Node.ForeColor)
                ' A sheet is allowed not to become the active item; every other reverted item must
                ' be.
                Assert.True(f.ActiveItem Is Item OrElse TypeOf Item Is Sheet)
            Next
            ' The sheet length goes back to 48 and its pattern to one note.
            Assert.Equal(48UI, Sheet.Length)
            Assert.Single(Sheet.Patterns(0).Notes)
            ' After the revert the sheet's nodes still match its patterns, by name and by object.
            Assert.Equal(Sheet.Patterns.Select(Function(p) p.Name), Sheet.TreeViewItem.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.True(Sheet.TreeViewItem.Nodes.Cast(Of TreeNode).Select(Function(n) n.Tag).SequenceEqual(Sheet.Patterns))
            Assert.Equal(Notes, Pat.Notes.Count)
            Assert.NotEqual(33, c1.Instruments(0).GainLevel)
            ' The loop point goes back to -1.
            Assert.Equal(-1, c1.SoundFiles(0).LoopPoint)
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact> Public Sub MovingASheetDownReordersTheSongsSheets()
        Dim f = Start()
        Try
            Dim Song = f.Project.Collections(1).Songs(1)
            Song.AddNewSheet("Outro")
            Dim First = Song.Sheets(0)
            ' Moving the first of two sheets down puts "Outro" first, in both the song's list and
            ' the tree.
            Context(f, First.TreeViewItem, "miSheetMoveDown")
            Assert.Equal({"Outro", First.Name}, Song.Sheets.Select(Function(s) s.Name))
            Assert.Equal({"Outro", First.Name}, Song.TreeViewItem.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            ' Moving it up restores the order.
            Context(f, First.TreeViewItem, "miSheetMoveUp")
            Assert.Equal({First.Name, "Outro"}, Song.Sheets.Select(Function(s) s.Name))
            Dim Inst = f.Project.Collections(1).Instruments
            f.Project.Collections(1).AddNewInstrument("Bass")
            ' Instruments can be moved the same way, through their own entry.
            Context(f, Inst(0).TreeViewItem, "miInstrumentMoveDown")
            Assert.Equal({"Bass", "Instrument 1"}, f.Project.Collections(1).Instruments.Select(Function(s) s.Name))
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact> Public Sub DroppingSoundFilesAndInstrumentsLinksAndCopiesThem()
        Dim f = Start()
        Try
            Dim P = f.Project
            Dim c1 = P.Collections(1), c2 = P.Collections(2)
            Dim Common = P.Collections(0).SoundFiles(0)
            Tree(f).SelectedNode = c1.Instruments(0).TreeViewItem
            ' A sound file dropped on an instrument: the instrument uses it, its view shows it.
            TreeView(f).DoItemDrop(New DataObject(Common), c1.Instruments(0).TreeViewItem)
            Assert.True(c1.Instruments(0).SoundFile Is Common)
            ' The instrument view shows the dropped file's name.
            Assert.Equal(Common.Name, Find(Of Label)(f, "lblSoundFileName").Text)
            ' A sound file and an instrument dropped on another collection: copied there.
            c1.SoundFiles(0).Rename("Kick", True)
            c1.AddNewInstrument("Bass")
            ' The sound file is dropped on its folder node, and the instrument on the collection
            ' node itself.
            TreeView(f).DoItemDrop(New DataObject(c1.SoundFiles(0)), c2.TreeViewItem.Nodes("Sound Files"))
            TreeView(f).DoItemDrop(New DataObject(c1.Instruments.Last()), c2.TreeViewItem)
            Assert.Equal({"Sample 1", "Kick"}, c2.TreeViewItem.Nodes("Sound Files").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal({"Instrument 1", "Bass"}, c2.TreeViewItem.Nodes("Instruments").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            ' The instrument copy counts as made from scratch.
            Assert.Equal(ProjectItemCreationTypes.FromScratch, c2.Instruments.Last().Creation)
            Assert.Single(c1.SoundFiles)                        ' copied: the source stays
            ' Dropped again: the name is taken there, so it is refused with a message.
            Answering(Sub() TreeView(f).DoItemDrop(New DataObject(c1.SoundFiles(0)), c2.TreeViewItem), "OK")
            ' Still two sound files: the refused copy added none.
            Assert.Equal(2, c2.SoundFiles.Length)
        Finally
            Finish(f)
        End Try
    End Sub

    ''' <summary>Shift held, a drop on another collection moves the item: its old node goes. A name
    ''' taken there refuses the move, and the source stays.</summary>
    <Fact> Public Sub ShiftDroppingMovesAnItemUnlessItsNameIsTaken()
        Dim f = Start()
        Try
            Dim c1 = f.Project.Collections(1), c2 = f.Project.Collections(2), c3 = f.Project.Collections(3)
            ' Renamed so the copy in c1 gets a name that is free in c3.
            c2.SoundFiles(0).Rename("Snare")
            c1.AddSoundFileFromSoundFile(c2.SoundFiles(0))
            c1.AddNewInstrument("Bass")
            Dim Snare = c1.SoundFiles.Last(), Bass = c1.Instruments.Last()
            ' Shift stays held across all four drops.
            Shifted(Sub()
                        TreeView(f).DoItemDrop(New DataObject(Snare), c3.TreeViewItem)
                        TreeView(f).DoItemDrop(New DataObject(Bass), c2.TreeViewItem)
                        ' The originals' names, "Sample 1" and "Instrument 1", are already taken
                        ' in the targets, so each of these moves is refused with a message.
                        Answering(Sub() TreeView(f).DoItemDrop(New DataObject(c1.SoundFiles(0)), c3.TreeViewItem), "OK")
                        Answering(Sub() TreeView(f).DoItemDrop(New DataObject(c1.Instruments(0)), c2.TreeViewItem), "OK")
                    End Sub)
            ' Only the moved items left c1; the refused ones stay, unchanged.
            Assert.Equal({"Sample 1"}, c1.TreeViewItem.Nodes("Sound Files").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal({"Instrument 1"}, c1.TreeViewItem.Nodes("Instruments").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal("Snare", c3.SoundFiles.Last().Name)
            ' The moved items keep their names in their new collections.
            Assert.Equal("Bass", c2.Instruments.Last().Name)
            Assert.Equal(ProjectItemCreationTypes.Unmodified, c1.SoundFiles(0).Creation)
            Assert.Equal(ProjectItemCreationTypes.Unmodified, c1.Instruments(0).Creation)
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact> Public Sub ThePlaylistAddsSheetsSetsTheLoopAndMovesRemovesAndClearsItems()
        Dim f = Start()
        Try
            Dim Song = f.Project.Collections(1).Songs(0)        ' Play Sheet 1, loop to it
            Tree(f).SelectedNode = Song.TreeViewItem
            Dim View = Find(Of ctlSongView)(f, "SongView")
            Dim List = Find(Of ListView)(View, "lvPlaylist")
            ' The song starts with one playlist row, which carries the loop.
            Assert.Equal({"1. Play Sheet 1 (loop)"}, List.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
            Answering(Sub() Press(View, "Add Sheet"), New System.Action(Of Form)(Sub(d)
                                                                             ' The Add Sheet dialog's count box sets how many
                                                                             ' times the sheet plays.
                                                                             Find(Of NumericUpDown)(d, "nudJumpCount").Value = 2
                                                                             Press(d, "OK")
                                                                         End Sub))
            Assert.Equal(2, Song.Sequence.Count)
            Assert.Equal(2, Song.Sequence(1).PlayTimes)
            List.Items(1).Selected = True
            ' The row's width before Set Loop is kept, to show that the row grows once the loop
            ' marker is added.
            Dim Width = List.GetItemRect(1).Width
            Press(View, "Set Loop")
            Assert.Equal(1, Song.SequenceLoopIndex)
            ' The row text shows the play count and the loop marker.
            Assert.Equal("2. Play Sheet 1 2 times (loop)", List.Items(1).Text)
            Assert.True(List.GetItemRect(1).Width > Width)        ' laid out again: the marker shows
            ' Moving the loop row up carries the loop index with it, from 1 to 0.
            Press(View, "Move Up")
            Assert.Equal(0, Song.SequenceLoopIndex)
            Assert.Equal(2, Song.Sequence(0).PlayTimes)
            Press(View, "Unset Loop")
            ' Unset Loop stores -1.
            Assert.Equal(-1, Song.SequenceLoopIndex)
            Press(View, "Set Loop")
            ' The loop is set on the first row and that row is removed. The one row left plays a
            ' sheet and has no loop.
            Press(View, "Remove")
            Assert.Equal((SequenceItem.SequenceItemTypes.PlaySheet, CShort(-1)), (Song.Sequence.Single().Type, Song.SequenceLoopIndex))
            Press(View, "Clear")
            ' Clear empties both the playlist and its list.
            Assert.Empty(Song.Sequence)
            Assert.Equal(0, List.Items.Count)
            ' Editing the playlist marks the song Modified.
            Assert.True(Song.Creation = ProjectItemCreationTypes.Modified)
        Finally
            Finish(f)
        End Try
    End Sub

    ''' <summary>A sheet dropped above the loop row leaves the loop on its sheet; a double-click on a
    ''' row selects its sheet's node, also after an ancestor's rename.</summary>
    <Fact> Public Sub DroppingASheetKeepsTheLoopAndDoubleClickSelectsTheSheet()
        Dim f = Start()
        Try
            Dim Song = f.Project.Collections(1).Songs(0), Sheet = Song.Sheets(0)
            ' Three more rows play the sheet 2, 3 and 4 times. With the first row that makes four,
            ' and the loop goes on the "2 times" row.
            For i = 1 To 3 : Song.AddSequenceItem(New SequenceItem(Sheet, i + 1)) : Next
            Song.SetSequenceLoopIndex(1)
            Tree(f).SelectedNode = Song.TreeViewItem
            Dim List = Find(Of ListView)(f.ActiveView, "lvPlaylist")
            ' DragEventArgs carries screen coordinates, so the row's corner is converted from list
            ' coordinates.
            Dim At = List.PointToScreen(List.GetItemRect(1).Location + New Drawing.Size(2, 2))
            ' The drop on row 1 inserts a row above it, giving 5 rows. The loop index moves from 1
            ' to 2, so it stays on the "2 times" row.
            Raise(List, "OnDragDrop", New DragEventArgs(New DataObject(Sheet), 0, At.X, At.Y, DragDropEffects.Link, DragDropEffects.Link))
            Assert.Equal(5, Song.Sequence.Count)
            Assert.Equal(2, Song.SequenceLoopIndex)
            Assert.EndsWith("2 times (loop)", List.Items(2).Text)
            ' The rename changes the sheet's path; the double-click must still find its node.
            Song.Rename("Theme", True)
            List.Items(1).Selected = True
            ' The double-click is raised through the list's own handler.
            Raise(List, "OnDoubleClick", EventArgs.Empty)
            Assert.True(Tree(f).SelectedNode Is Sheet.TreeViewItem)
        Finally
            Finish(f)
        End Try
    End Sub

    ''' <summary>Collection › Disassembly writes the dump of a song that doesn't loop; handing it to
    ''' the editor named in the code then fails with that handler's message.</summary>
    <Fact> Public Sub TheCollectionDisassemblyWritesItsDump()
        Dim f = Start()
        Try
            ' The disassembly adds exactly one temporary file. The test reads it, then deletes it.
            Dim Count = Globals.TempFileList.Count
            ' One dialog appears, answered with OK.
            Answering(Sub() Context(f, f.Project.Collections(1).TreeViewItem, "miCollectionDisassembly"), "OK")
            Assert.Equal(Count + 1, Globals.TempFileList.Count)
            ' The dump names the song whose sheets it lists.
            Assert.Contains("; Song 1 sheets", IO.File.ReadAllText(Globals.TempFileList.Last()))
            IO.File.Delete(Globals.TempFileList.Last())
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact> Public Sub TheInstrumentViewSetsModeEnvelopeAndPitch()
        Dim f = Start()
        Try
            Dim c1 = f.Project.Collections(1)
            Dim Inst = c1.Instruments(0)
            Tree(f).SelectedNode = Inst.TreeViewItem
            ' Unchecking the ADSR box switches the instrument to gain mode.
            Find(Of CheckBox)(f, "chkASDR").Checked = False
            Assert.Equal(Instrument.Modes.Gain, Inst.Mode)
            Find(Of RadioButton)(f, "btnLinInc").Checked = True
            ' The asserts show a trackbar value of 80 stored as gain level 20.
            Find(Of TrackBar)(f, "tbLevel").Value = 80
            Assert.Equal((Instrument.GainModes.LinearIncrease, CByte(20)), (Inst.GainMode, Inst.GainLevel))
            Find(Of CheckBox)(f, "chkASDR").Checked = True
            ' The attack trackbar's value 3 is stored as the attack and shown by the envelope
            ' drawing.
            Find(Of TrackBar)(f, "tbAttack").Value = 3
            Assert.Equal((Instrument.Modes.ADSR, CByte(3)), (Inst.Mode, Inst.AdsrAttack))
            Dim Envelope = Find(Of EnvelopeRenderer)(f.ActiveView, "Envelope")
            Assert.Equal((True, CByte(3)), (Envelope.UseADSR, Envelope.Attack))
            Find(Of TrackBar)(f, "tbMajorMult").Value = 5
            ' Setting Value in code raises no Scroll event, so the handler is raised by hand.
            Raise(Find(Of TrackBar)(f, "tbMajorMult"), "OnScroll", EventArgs.Empty)
            Assert.Equal(CByte(5), Inst.PitchMultMajor)
            Assert.Equal(ProjectItemCreationTypes.Modified, Inst.Creation)
            ' A sound file of its collection dropped on the view: the instrument takes it.
            f.Project.Collections(2).SoundFiles(0).Rename("Snare")
            c1.AddSoundFileFromSoundFile(f.Project.Collections(2).SoundFiles(0))
            Tree(f).SelectedNode = Inst.TreeViewItem
            Dim Snare = c1.SoundFiles.Last()
            ' The drop is raised through the view's own handler; its coordinates are not used
            ' here.
            Raise(f.ActiveView, "OnDragDrop", New DragEventArgs(New DataObject(Snare), 0, 0, 0, DragDropEffects.Link, DragDropEffects.Link))
            Assert.True(Inst.SoundFile Is Snare)
            Assert.Equal("Snare", Find(Of Label)(f, "lblSoundFileName").Text)
            ' The wave view shows the new file's wave data.
            Assert.Equal(Snare.WaveData, Find(Of ctlWaveView)(f.ActiveView, "WaveView").WaveData)
            ' Browsing to another instrument and back leaves both as they were.
            Dim Other = f.Project.Collections(0).Instruments(0)
            Dim Level = Other.GainLevel
            Tree(f).SelectedNode = Other.TreeViewItem
            Tree(f).SelectedNode = Inst.TreeViewItem
            ' Browsing to another instrument and back changes neither one's gain level.
            Assert.Equal((Level, CByte(20)), (Other.GainLevel, Inst.GainLevel))
        Finally
            Finish(f)
        End Try
    End Sub

    <Fact> Public Sub ImportingASoundFileAsksToSaveFirstAndSaveWaveAndBrrWriteItOut()
        Dim f = Start()
        Dim d = TempDir(), src = TempDir()
        Try
            Dim Wav = IO.Path.Combine(src, "beep.wav")
            WriteWave(Wav)
            Dim c1 = f.Project.Collections(1)
            ' Answers in order: Yes to saving first, the project file's path in d, then the wave
            ' to import.
            Answering(Sub() Context(f, c1.TreeViewItem.Nodes("Sound Files"), "miSoundFilesFolderImport"), "Yes", FilePath(IO.Path.Combine(d, "p.SmmeProj")), FilePath(Wav))
            Dim Beep = c1.SoundFiles.Last()
            Assert.Equal("beep", Beep.Name)
            ' The imported wave is copied next to the saved project.
            Assert.True(IO.File.Exists(IO.Path.Combine(d, "beep.wav")))     ' copied into the project folder
            Assert.True(f.ActiveItem Is Beep)
            Dim OutWav = IO.Path.Combine(src, "out.wav"), OutBrr = IO.Path.Combine(src, "out.brr")
            Answering(Sub() Context(f, Beep.TreeViewItem, "miSoundFileSaveWave"), FilePath(OutWav))
            Answering(Sub() Context(f, Beep.TreeViewItem, "miSoundFileSaveBRR"), FilePath(OutBrr))
            ' The saved BRR file holds the sound's BRR bytes exactly.
            Assert.Equal(Beep.BrrData, IO.File.ReadAllBytes(OutBrr))
            ' A wave file is a 44-byte header plus 2 bytes per 16-bit mono sample, so it must hold
            ' as many samples as WaveData.
            Assert.Equal(Beep.WaveData.Length, (New IO.FileInfo(OutWav).Length - 44) \ 2)
            ' The BRR file just written comes back in as a BRR sound file.
            TreeView(f).ImportSoundFileToCollection(c1, OutBrr)
            Assert.Equal(SoundFile.SoundFileTypes.FileBrr, c1.SoundFiles.Last().FileType)
            Assert.Equal(Beep.BrrData, c1.SoundFiles.Last().BrrData)
        Finally
            Finish(f)
            IO.Directory.Delete(d, True)
            IO.Directory.Delete(src, True)
        End Try
    End Sub

    ''' <summary>A one-cycle 16-bit mono wave of 64 samples.</summary>
    Private Shared Sub WriteWave(Path As String)
        Using bw As New IO.BinaryWriter(IO.File.Create(Path))
            ' With 64 samples the RIFF size is 36 + 128 = 164, and the file is 172 bytes.
            Dim n = 64
            bw.Write("RIFF".ToCharArray()) : bw.Write(36 + 2 * n) : bw.Write("WAVEfmt ".ToCharArray())
            ' A format chunk of 16 bytes: PCM (1), one channel, 32000 Hz, and 64000 bytes per
            ' second, from 32000 samples of 2 bytes.
            bw.Write(16) : bw.Write(CShort(1)) : bw.Write(CShort(1)) : bw.Write(32000) : bw.Write(64000)
            ' A block align of 2 and 16 bits per sample, then a data chunk of 128 bytes.
            bw.Write(CShort(2)) : bw.Write(CShort(16)) : bw.Write("data".ToCharArray()) : bw.Write(2 * n)
            ' One sine cycle over the 64 samples, with a peak of 8000, rounded to Short.
            For i = 0 To n - 1 : bw.Write(CShort(Math.Round(8000 * Math.Sin(2 * Math.PI * i / n)))) : Next
        End Using
    End Sub

    ''' <summary>Raises a control's input event (a key press, a click) as its own input does.</summary>
    Private Shared Sub Raise(c As Control, Method As String, e As EventArgs)
        ' GetMethod with NonPublic and Instance also finds protected methods declared in base
        ' classes, so OnKeyDown and the like resolve on any control.
        c.GetType().GetMethod(Method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub
    ''' <summary>Runs Act with Shift held, as the X11 driver's key state records it.</summary>
    Private Shared Sub Shifted(Act As System.Action)
        ' The X11 driver's shared keyboard object is reached through reflection, from the WinForms
        ' assembly.
        Dim Kb = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim State = DirectCast(Kb.GetType().GetField("key_state_table", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Kb), Byte())
        ' The table is indexed by key code, and a set high bit (&H80) marks the key as held.
        State(Keys.ShiftKey) = &H80
        Try
            Act()
        Finally
            ' Cleared in Finally, so Shift never stays held for later tests, even when Act fails.
            State(Keys.ShiftKey) = 0
        End Try
    End Sub
    Private Shared Sub SendKeysTo(c As Control, k As Keys)
        ' The key goes straight to the control's OnKeyDown, as if typed while it had focus.
        Raise(c, "OnKeyDown", New KeyEventArgs(k))
    End Sub
End Class
