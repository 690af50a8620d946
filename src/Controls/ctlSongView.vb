' Shows a song's playback sequence as a numbered list and lets the user edit it: add sheets from a
' picker dialog or by dragging them in, remove, clear, move a contiguous block up or down, and set
' or clear a single loop point. The ListView and the song's sequence are kept parallel: each list
' item's Tag holds the SequenceItem the song stores at the same position, and each edit changes
' both in step, often by rebuilding both from one reordered list. After an edit, RefreshNames
' rewrites the labels and ButtonCheck recomputes which buttons apply. LoadSong must run before
' editing, and ReadOnlyMode, taken from the song, keeps the editing buttons disabled and makes
' drag-drop and Delete do nothing.
Imports SMME.Project
Imports System.ComponentModel

Imports SMME.Common

Imports SheetSequenceItem = SMME.Project.SequenceItem

Namespace Controls
''' <summary>
''' When the control is dropped onto a form in the designer, the Docking attribute makes the
''' designer offer to dock it.
''' </summary>
<System.Windows.Forms.Docking(DockingBehavior.Ask)> _
Public Class ctlSongView
    Implements SMME.Interfaces.IProjectItemView

    ''' <summary>
    ''' Song currently shown; Nothing until LoadSong runs and again after Reset, which is what
    ''' IsSongPresent tests.
    ''' </summary>
    Private _ProjectSong As Project.Song
    ''' <summary>
    ''' Browsable(False) and Hidden keep this runtime-only property out of the Properties window and
    ''' out of designer-generated code; the same pair is used on the other properties below.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ProjectSong() As Project.Song
        Get
            Return _ProjectSong
        End Get
        Set(ByVal value As Project.Song)
            _ProjectSong = value
        End Set
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IsSongPresent() As Boolean
        Get
            Return (ProjectSong IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Backing field for SelectSheetForm, which creates the dialog on first use and then reuses
    ''' that one instance for every Add Sheet click.
    ''' </summary>
    Private _SelectSheetForm As frmSelectSheet = Nothing
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Protected ReadOnly Property SelectSheetForm() As frmSelectSheet
        Get
            If _SelectSheetForm Is Nothing Then
                _SelectSheetForm = New frmSelectSheet
            End If
            Return _SelectSheetForm
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     Browsable(False)> _
    Protected ReadOnly Property LoopExists() As Boolean
        Get
            ' Without a song there is no loop; with a song, SequenceLoopIndex of -1 means no loop
            ' point is set.
            If Not IsSongPresent Then Return False
            If ProjectSong.SequenceLoopIndex = -1 Then Return False
            Return True
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     Browsable(False)> _
    Protected ReadOnly Property IsSelectionContiguous() As Boolean
        Get
            ' if there is only one item selected, the selection is contiguous
            If lvPlaylist.SelectedItems.Count = 0 Then Return False

            ' Compares each selected item's index with the previous one in the collection, so
            ' indices 2,3,4 pass while 2,4 fails because 4 - 2 = 2; a single selection skips the
            ' loop and counts as contiguous.
            Dim PreviousIndex As Integer = lvPlaylist.SelectedItems(0).Index
            For SelectedItemNo As Integer = 1 To lvPlaylist.SelectedItems.Count - 1
                Dim ThisItemIndex As Integer = lvPlaylist.SelectedItems(SelectedItemNo).Index
                If ThisItemIndex - PreviousIndex <> 1 Then Return False
                PreviousIndex = ThisItemIndex
            Next

            ' we passed all tests (well, the test)
            Return True
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     Browsable(False)> _
    Public ReadOnly Property ActiveItem() As Project.ProjectItem Implements Interfaces.IProjectItemView.ActiveItem
        Get
            ' The view's active project item is the loaded song, so it is Nothing when no song is
            ' loaded.
            Return ProjectSong
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     Browsable(False)> _
    Private ReadOnly Property EditingControls() As Control()
        Get
            ' Every button that changes the sequence; EnableControl refuses to enable these while
            ' ReadOnlyMode is on, and the read-only switches toggle them as a group.
            Return New Control() _
            { _
                btnAddSheet, _
                btnSetLoop, _
                btnUnsetLoop, _
                btnRemove, _
                btnClear, _
                btnMoveUp, _
                btnMoveDown _
            }
        End Get
    End Property

    Private _ReadOnlyMode As Boolean
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     Browsable(False)> _
    Public Property ReadOnlyMode() As Boolean
        Get
            Return _ReadOnlyMode
        End Get
        Set(ByVal value As Boolean)
            ' The read-only switch only runs when SetWithDiff reports a change, so setting the
            ' same value again does not re-run ButtonCheck.
            If SetWithDiff(_ReadOnlyMode, value) Then _
                Me.OnReadOnlyModeChange()
        End Set
    End Property

    Private Sub ctlSongView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        

    End Sub

    Private Sub ctlSongView_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated

    End Sub

    ''' <summary>
    ''' Song must not be Nothing, because its Sequence is read straight away; one list item is made
    ''' per sequence entry, in the same order.
    ''' </summary>
    Public Sub LoadSong(ByVal Song As Project.Song)

        ProjectSong = Song
        lvPlaylist.BeginUpdate()

        lvPlaylist.Items.Clear()
        For SequenceIndex As Integer = 0 To ProjectSong.Sequence.Count - 1
            Dim Item As SequenceItem = ProjectSong.Sequence(SequenceIndex)
            ' The placeholder text is replaced by RefreshNames once all items exist, since the
            ' label needs the position and the loop marker.
            Dim ThisItem As New ListViewItem("sequence item")
            ' The Tag links the list row to its SequenceItem; later rebuilds and RefreshNames read
            ' the sequence back from these Tags.
            ThisItem.Tag = Item
            lvPlaylist.Items.Add(ThisItem)
        Next

        ' Columns are sized to the placeholder text here; RefreshNames relabels the items
        ' afterwards.
        lvPlaylist.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)

        lvPlaylist.EndUpdate()

        ' Setting ReadOnlyMode may itself run ButtonCheck through OnReadOnlyModeChange;
        ' ButtonCheck is called again below so the buttons are correct even when the mode did not
        ' change.
        ReadOnlyMode = Song.IsReadOnly
        RefreshNames()
        ButtonCheck()
    End Sub

    Public Sub Reset()

        lvPlaylist.BeginUpdate()
        lvPlaylist.Items.Clear()

        lvPlaylist.EndUpdate()

        ' Cleared after the list, so RefreshNames and ButtonCheck see no song and disable every
        ' button.
        ProjectSong = Nothing

        RefreshNames()
        ButtonCheck()

    End Sub


    ''' <summary>
    ''' A dragged object is accepted only if it is a Sheet, or a type derived from Sheet, that
    ''' belongs to a song whose FullItemPath equals the loaded song's path, so sheets from other
    ''' songs cannot be dropped in.
    ''' </summary>
    Private Function IsValidSheet(ByVal obj As Object) As Boolean
        If Not IsSongPresent Then Return False
        If obj Is Nothing Then Return False
        If Not IsObjectExactTypeOrInheritedFromType(Of Sheet)(obj) Then Return False
        Dim sheet As Sheet = CType(obj, Sheet)
        If sheet.Song Is Nothing Then Return False
        If sheet.Song.FullItemPath <> ProjectSong.FullItemPath Then Return False
        Return True
    End Function


    Private Sub EnableControl(ByVal ctl As Control)
        ' The read-only guard is here rather than in ButtonCheck, so ButtonCheck can apply its
        ' rules unchanged and read-only mode still keeps the editing buttons off.
        If ReadOnlyMode AndAlso EditingControls.Contains(ctl) Then Return
        ctl.Enabled = True
    End Sub
    Private Sub DisableControl(ByVal ctl As Control)
        ctl.Enabled = False
    End Sub

    ''' <summary>
    ''' Recomputes each button's state from the song, the selection and the loop index; it must run
    ''' after every change to any of these.
    ''' </summary>
    Private Sub ButtonCheck()
        If IsSongPresent Then

            EnableControl(btnAddSheet)

            If LoopExists Then
                EnableControl(btnUnsetLoop)
            Else
                DisableControl(btnUnsetLoop)
            End If

            If lvPlaylist.SelectedIndices.Count = 0 Then
                DisableControl(btnMoveDown)
                DisableControl(btnMoveUp)
                DisableControl(btnRemove)
            Else
                EnableControl(btnRemove)
                ' Moving is only offered for a contiguous block, since the move handlers shift one
                ' block of consecutive rows past one neighbour.
                If IsSelectionContiguous Then
                    ' A block that already holds the last row cannot move down, and one holding
                    ' row 0 cannot move up.
                    If lvPlaylist.Items(lvPlaylist.Items.Count - 1).Selected Then
                        DisableControl(btnMoveDown)
                    Else
                        EnableControl(btnMoveDown)
                    End If
                    If lvPlaylist.Items(0).Selected Then
                        DisableControl(btnMoveUp)
                    Else
                        EnableControl(btnMoveUp)
                    End If
                Else
                    DisableControl(btnMoveDown)
                    DisableControl(btnMoveUp)
                End If
            End If

            If lvPlaylist.Items.Count = 0 Then
                DisableControl(btnClear)
            Else
                EnableControl(btnClear)
            End If

            If lvPlaylist.SelectedIndices.Count = 1 Then
                ' can only set a loop point on a single selected item
                If lvPlaylist.SelectedIndices(0) <> ProjectSong.SequenceLoopIndex Then
                    EnableControl(btnSetLoop)
                Else
                    DisableControl(btnSetLoop)
                End If
            Else
                DisableControl(btnSetLoop)
            End If

        Else

            ' With no song, every button is disabled, whatever the read-only setting.
            DisableControl(btnAddSheet)
            DisableControl(btnUnsetLoop)

            DisableControl(btnSetLoop)
            DisableControl(btnClear)
            DisableControl(btnMoveDown)
            DisableControl(btnMoveUp)
            DisableControl(btnRemove)

        End If

    End Sub

    Private Sub RefreshNames()
        ' Under Mono a list item's width is laid out when items are added or an update ends, not
        ' when its text changes, so the longer names would be cut off ("(loop)" hidden) without
        ' this update.
        lvPlaylist.BeginUpdate()
        ' Labels are 1-based positions followed by the item text; for example, the third row with
        ' text "Intro" that is also the loop point becomes "3. Intro (loop)".
        For i As Integer = 0 To lvPlaylist.Items.Count - 1
            Dim lvi As ListViewItem = lvPlaylist.Items(i)
            Dim seqi As SequenceItem = CType(lvi.Tag, SequenceItem)
            Dim item_name As String = (i + 1).ToString & ". " & seqi.Text
            If IsSongPresent AndAlso ProjectSong.SequenceLoopIndex = i Then
                ' add the loop marker
                item_name &= " (loop)"
            End If
            lvi.Text = item_name
            ' Text, Name and the first sub-item all get the same label, so the row shows it and
            ' can be found by that name.
            lvi.Name = item_name
            lvi.SubItems(0).Text = item_name
        Next
        lvPlaylist.EndUpdate()
    End Sub

    ''' <summary>
    ''' Takes a 0-based row index; the labels and button states are refreshed even when no song is
    ''' loaded.
    ''' </summary>
    Private Sub SetLoop(ByVal index As Integer)

        If IsSongPresent Then
            ProjectSong.SetSequenceLoopIndex(index)
        End If

        RefreshNames()
        ButtonCheck()
    End Sub

    Private Sub UnsetLoop()
        If IsSongPresent Then
            ' Writing -1 is how the loop point is cleared; LoopExists and ButtonCheck treat -1 as
            ' no loop.
            ProjectSong.SetSequenceLoopIndex(-1)
        End If

        RefreshNames()
        ButtonCheck()
    End Sub

    ''' <summary>
    ''' Deletes every selected row from both the list and the song, then moves the loop index so it
    ''' still points at the same item, or clears it if that item was removed.
    ''' </summary>
    Private Sub RemoveSelection()

        If IsSongPresent AndAlso lvPlaylist.SelectedItems.Count > 0 Then

            Dim NumberRemovedBeforeLoop As Integer = 0

            ' While no loop is set the count stays 0, so the update after this block writes -1
            ' back unchanged.
            If ProjectSong.SequenceLoopIndex <> -1 Then
                ' loop enabled
                For Each ix As Integer In lvPlaylist.SelectedIndices
                    ' if the loop index is not included in the selection and is after the 
                    ' selected index, the loop index will change
                    If ProjectSong.SequenceLoopIndex = ix Then
                        ' Removing the loop item itself clears the loop; the count is reset so the
                        ' update after this block keeps -1 rather than going below it.
                        ProjectSong.SetSequenceLoopIndex(-1)
                        NumberRemovedBeforeLoop = 0
                        Exit For
                    End If
                    If ix < ProjectSong.SequenceLoopIndex Then
                        ' Each removed row before the loop item moves that item up one place; for
                        ' example, with the loop at 5 and rows 1 and 3 removed, the new loop index
                        ' is 5 - 2 = 3.
                        NumberRemovedBeforeLoop += 1
                    End If
                Next
            End If

            ProjectSong.SetSequenceLoopIndex(ProjectSong.SequenceLoopIndex - NumberRemovedBeforeLoop)

            ' The kept rows are collected in their current order into two parallel lists, so the
            ' ListView and the song end up with the same items in the same positions.
            Dim NewListViewItemCollection As New List(Of ListViewItem)
            Dim NewSequenceList As New List(Of SequenceItem)
            For i As Integer = 0 To lvPlaylist.Items.Count - 1
                Dim lstp As ListViewItem = lvPlaylist.Items(i)
                If Not lstp.Selected Then
                    NewListViewItemCollection.Add(lstp)
                    NewSequenceList.Add(CType(lstp.Tag, SequenceItem))
                End If
            Next

            lvPlaylist.Items.Clear()

            lvPlaylist.Items.AddRange(NewListViewItemCollection.ToArray())

            Dim LoopIndex As Integer
            ' The loop index is read before ClearSequence and written back afterwards, so the
            ' value computed above is what the song holds once the sequence is rebuilt.
            LoopIndex = ProjectSong.SequenceLoopIndex

            ProjectSong.ClearSequence()

            ProjectSong.SequenceLoopIndex = CShort(LoopIndex)
            ProjectSong.AddSequenceRange(NewSequenceList.ToArray())

            ButtonCheck()
            RefreshNames()
        End If

    End Sub

    Public Sub RefreshItemData() Implements Interfaces.IProjectItemView.RefreshItemData
        ' The song reference is kept in a local first, because Reset sets ProjectSong to Nothing
        ' before LoadSong needs it again.
        Dim song As Project.Song = ProjectSong

        Reset()
        LoadSong(song)
    End Sub

    Private Sub OnReadOnlyModeChange()
        If ReadOnlyMode Then
            SetReadOnlyMode()
        Else
            ResetReadOnlyMode()
        End If
    End Sub
    ''' <summary>
    ''' Turns every editing button off, then ButtonCheck re-applies the state rules, which in
    ''' read-only mode cannot turn an editing button back on.
    ''' </summary>
    Private Sub SetReadOnlyMode()
        For Each ctl As Control In EditingControls
            ctl.Enabled = False
        Next
        ButtonCheck()
    End Sub
    ''' <summary>
    ''' Turns every editing button on, then ButtonCheck disables whichever ones do not fit the
    ''' current song and selection.
    ''' </summary>
    Private Sub ResetReadOnlyMode()
        For Each ctl As Control In EditingControls
            ctl.Enabled = True
        Next
        ButtonCheck()
    End Sub

    Private Sub SongViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, lvPlaylist.MouseMove
        
    End Sub

    Public Sub NotifyKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Implements Interfaces.IProjectItemView.NotifyKeyDown
        
    End Sub

    Public Sub NotifyKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Implements Interfaces.IProjectItemView.NotifyKeyUp
        
    End Sub

    ''' <summary>
    ''' Double-clicking a row that plays a sheet selects that sheet's node in the main form's
    ''' project tree; only the first selected row is used, and rows of other types do nothing.
    ''' </summary>
    Private Sub lvPlaylist_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvPlaylist.DoubleClick
        Dim lvpsi As ListView.SelectedListViewItemCollection = lvPlaylist.SelectedItems
        If lvpsi.Count > 0 Then
            Dim seqi As SequenceItem = DirectCast(lvpsi(0).Tag, SequenceItem)
            If seqi.Type = SequenceItem.SequenceItemTypes.PlaySheet Then
                Dim sht As Sheet = seqi.Sheet
                SMME.Forms.frmSmme.MainForm.ProjectTreeView.tvProjectTree.SelectedNode = sht.TreeViewItem
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts a valid dropped sheet as a new sequence item at the spot under the mouse, adding it
    ''' to the ListView and the song at the same index.
    ''' </summary>
    Private Sub lvPlaylist_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvPlaylist.DragDrop
        If ReadOnlyMode Then Return
        If IsSongPresent Then
            If e.Data.GetDataPresent(GetType(Sheet)) Then
                If IsValidSheet(e.Data.GetData(GetType(Sheet))) Then
                    Dim sht As Sheet = CType(e.Data.GetData(GetType(Sheet)), Sheet)
                    Dim seqi As New SequenceItem(sht)
                    ' This text is overwritten by RefreshNames below, which adds the row's number
                    ' and uses the SequenceItem's text.
                    Dim lvi As New ListViewItem(sht.Name)
                    lvi.Text = sht.Name
                    lvi.SubItems(0).Text = sht.Name
                    lvi.Tag = seqi

                    Dim _insert_index As Integer
                    ' Drag coordinates arrive in screen space, so they are converted to ListView
                    ' client space before looking up the row under the mouse.
                    Dim _target As ListViewItem = lvPlaylist.GetItemAt(lvPlaylist.PointToClient(New Point(e.X, e.Y)).X, lvPlaylist.PointToClient(New Point(e.X, e.Y)).Y)
                    Dim _target_index As Integer
                    If _target Is Nothing Then
                        _target_index = -1
                    Else
                        _target_index = _target.Index
                    End If
                    If _target_index > -1 Then
                        ' target item exists - need to check whether insertion happens above or below
                        Dim _relative_pos As Point = lvPlaylist.PointToClient(New Point(e.X, e.Y))
                        Dim _item_rect As Rectangle = lvPlaylist.GetItemRect(_target_index)
                        ' The lower half of a row means insert after it; for example, with Top =
                        ' 40 and Height = 16 the midpoint is 48, so a drop at Y = 50 inserts at
                        ' the target index + 1 and a drop at Y = 45 inserts at the target index.
                        If _relative_pos.Y > (_item_rect.Top + (_item_rect.Height / 2)) Then
                            _insert_index = _target_index + 1
                        Else
                            _insert_index = _target_index
                        End If
                    Else
                        ' target item is not an item - insert at end
                        _insert_index = lvPlaylist.Items.Count
                    End If

                    lvPlaylist.Items.Insert(_insert_index, lvi)
                    ' The song gets the same index as the ListView, so the two sequences stay
                    ' aligned.
                    ProjectSong.InsertSequenceItem(_insert_index, seqi)

                    RefreshNames()
                    ButtonCheck()
                End If
            End If
        End If
        ' Hides the insertion mark that DragOver showed, whether or not the drop was accepted.
        lvPlaylist.InsertionMark.Index = -1
    End Sub

    Private Sub lvPlaylist_DragLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lvPlaylist.DragLeave
        ' Hides the insertion mark when the drag leaves the list without dropping.
        lvPlaylist.InsertionMark.Index = -1
    End Sub

    ''' <summary>
    ''' Decides whether a drag may drop here and shows where it would land, using the same target
    ''' and half-height rule as the drop handler so the mark matches the actual insertion point.
    ''' </summary>
    Private Sub lvPlaylist_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvPlaylist.DragOver
        If ReadOnlyMode Then Return
        If IsSongPresent Then
            If e.Data.GetDataPresent(GetType(Sheet)) Then
                If IsValidSheet(e.Data.GetData(GetType(Sheet))) Then
                    Dim rv As Point = New Point(e.X, e.Y)
                    Dim rv_lvp_ptc As Point = lvPlaylist.PointToClient(rv)
                    ' The mouse position is converted both ways against the list and against this
                    ' control, and the results are only sent to the debug window.
                    Dim rv_lvp_pts As Point = lvPlaylist.PointToScreen(rv)

                    Dim rv_csv_ptc As Point = PointToClient(rv)
                    Dim rv_csv_pts As Point = PointToScreen(rv)

                    DebugWindow_SetValue("dp_e", String.Format("{0},{1}", e.X, e.Y))

                    DebugWindow_SetValue("dp_e_lvp_ptc", String.Format("{0},{1}", rv_lvp_ptc.X, rv_lvp_ptc.Y))
                    DebugWindow_SetValue("dp_e_lvp_pts", String.Format("{0},{1}", rv_lvp_pts.X, rv_lvp_pts.Y))

                    DebugWindow_SetValue("dp_e_csv_ptc", String.Format("{0},{1}", rv_csv_ptc.X, rv_csv_ptc.Y))
                    DebugWindow_SetValue("dp_e_csv_pts", String.Format("{0},{1}", rv_csv_pts.X, rv_csv_pts.Y))

                    ' Item rectangles 1 to 3 are reported only when at least four rows exist;
                    ' otherwise their debug entries are removed.
                    If lvPlaylist.Items.Count > 3 Then
                        Dim ir_1_lvp As Rectangle = lvPlaylist.GetItemRect(1)
                        Dim ir_2_lvp As Rectangle = lvPlaylist.GetItemRect(2)
                        Dim ir_3_lvp As Rectangle = lvPlaylist.GetItemRect(3)
                        DebugWindow_SetValue("ir_1_lvp", String.Format("{0},{1} ({2},{3})", ir_1_lvp.X, ir_1_lvp.Y, ir_1_lvp.Width, ir_1_lvp.Height))
                        DebugWindow_SetValue("ir_2_lvp", String.Format("{0},{1} ({2},{3})", ir_2_lvp.X, ir_2_lvp.Y, ir_2_lvp.Width, ir_2_lvp.Height))
                        DebugWindow_SetValue("ir_3_lvp", String.Format("{0},{1} ({2},{3})", ir_3_lvp.X, ir_3_lvp.Y, ir_3_lvp.Width, ir_3_lvp.Height))
                    Else
                        DebugWindow_RemoveValue("ir_1_lvp")
                        DebugWindow_RemoveValue("ir_2_lvp")
                        DebugWindow_RemoveValue("ir_3_lvp")
                    End If

                    ' Link is the only effect offered; any other result below sets None, which
                    ' refuses the drop.
                    e.Effect = DragDropEffects.Link

                    Dim _target As ListViewItem = lvPlaylist.GetItemAt(lvPlaylist.PointToClient(New Point(e.X, e.Y)).X, lvPlaylist.PointToClient(New Point(e.X, e.Y)).Y)
                    Dim _target_index As Integer
                    If _target Is Nothing Then
                        _target_index = -1
                    Else
                        _target_index = _target.Index
                    End If
                    DebugWindow_SetValue("ti", _target_index)
                    If _target_index > -1 Then
                        ' target item exists - need to check whether insertion happens above or below
                        Dim _relative_pos As Point = lvPlaylist.PointToClient(New Point(e.X, e.Y))
                        Dim _item_rect As Rectangle = lvPlaylist.GetItemRect(_target_index)
                        If _relative_pos.Y > (_item_rect.Top + (_item_rect.Height / 2)) Then
                            lvPlaylist.InsertionMark.AppearsAfterItem = True
                        Else
                            lvPlaylist.InsertionMark.AppearsAfterItem = False
                        End If
                        ' The mark sits on the target row, drawn before or after it according to
                        ' which half of the row the mouse is over.
                        lvPlaylist.InsertionMark.Index = _target_index
                    Else
                        ' target item is not an item - insert at end
                        lvPlaylist.InsertionMark.AppearsAfterItem = False
                        ' Over empty space the mark uses the row count as its index, matching the
                        ' drop handler's insert at end.
                        lvPlaylist.InsertionMark.Index = lvPlaylist.Items.Count
                    End If
                Else
                    e.Effect = DragDropEffects.None
                End If
            Else
                e.Effect = DragDropEffects.None
            End If
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub lvPlaylist_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lvPlaylist.ItemDrag

    End Sub

    Private Sub lvPlaylist_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvPlaylist.KeyDown
        ' KeyData includes modifier keys, so only a plain Delete removes rows; Shift+Delete or
        ' Ctrl+Delete is ignored.
        If e.KeyData = Keys.Delete Then
            If ReadOnlyMode Then Return
            RemoveSelection()
        End If
    End Sub
    Private Sub lvPlaylist_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvPlaylist.KeyPress
        
    End Sub

    Private Sub lvPlaylist_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvPlaylist.SelectedIndexChanged
        ' Every selection change can change which buttons apply, so the state is recomputed.
        ButtonCheck()
    End Sub

    Private Sub lvPlaylist_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvPlaylist.SizeChanged
        
    End Sub


    Private Sub btnAddSheet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddSheet.Click
        ' The dialog is shown modally in add mode; only an OK result with a sheet chosen adds
        ' anything.
        Dim _ssf As frmSelectSheet.SelectSheetResult = SelectSheetForm.ShowDialog(Me, frmSelectSheet.SelectSheetModes.AddSheet)
        If _ssf.Result = Windows.Forms.DialogResult.OK AndAlso _ssf.SelectedSheet IsNot Nothing Then
            Dim lvi As New ListViewItem("sheet")
            Dim seqi As SequenceItem
            ' A repeat count above 1 is passed to the two-argument constructor; a count of 1 or
            ' less uses the sheet-only constructor.
            If _ssf.JumpTimes > 1 Then
                seqi = New SequenceItem(_ssf.SelectedSheet, _ssf.JumpTimes)
            Else
                seqi = New SequenceItem(_ssf.SelectedSheet)
            End If
            lvi.Tag = seqi

            If lvPlaylist.SelectedIndices.Count = 0 Then
                ' no item selected - add at end
                ProjectSong.AddSequenceItem(seqi)
                lvPlaylist.Items.Add(lvi)
            Else
                ' item selected - insert before selected item
                Dim si As Integer = lvPlaylist.SelectedIndices(0)
                ProjectSong.InsertSequenceItem(si, seqi)
                lvPlaylist.Items.Insert(si, lvi)
            End If
            RefreshNames()
            ButtonCheck()
        End If
    End Sub

    Private Sub btnSetLoop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetLoop.Click
        If lvPlaylist.SelectedIndices.Count = 1 Then
            SetLoop(lvPlaylist.SelectedIndices(0))
        End If
    End Sub

    Private Sub btnUnsetLoop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnsetLoop.Click
        UnsetLoop()
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click

        RemoveSelection()

    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ' Both the list and the song's sequence are emptied, and the loop point is cleared because
        ' no item remains for it to mark.
        lvPlaylist.Items.Clear()
        If IsSongPresent Then
            ProjectSong.ClearSequence()
            ProjectSong.SetSequenceLoopIndex(-1)
        End If
        RefreshNames()
        ButtonCheck()
    End Sub

    Private Sub btnMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        ' Swaps a contiguous selected block with the row just above it: for rows 0 to 4 with 2 and
        ' 3 selected, the new order is 0,2,3,1,4.
        If IsSongPresent AndAlso IsSelectionContiguous Then

            '   a = first selected item
            '   b = amount to shift loop point

            Dim a, b As Integer

            ' first, check whether or not the loop index is part of the selection
            Dim LoopIndexSelected As Boolean = False
            b = 0
            a = Integer.MaxValue

            Dim _si2 As Integer = 0
            For Each _si As Integer In lvPlaylist.SelectedIndices
                If _si < a Then a = _si
                ' _si2 ends as the highest selected index and a as the lowest, so a to _si2 spans
                ' the whole block.
                If _si2 < _si Then _si2 = _si
                If _si = ProjectSong.SequenceLoopIndex Then LoopIndexSelected = True
            Next
            If ProjectSong.SequenceLoopIndex <> -1 Then
                If LoopIndexSelected Then
                    ' If the loop item is inside the block it moves up one place with the block.
                    b = -1
                ElseIf a = ProjectSong.SequenceLoopIndex + 1 Then
                    ' If the loop item is the row just above the block, it ends up below the
                    ' block; for example, with the loop at 1 and rows 2 and 3 selected, it moves
                    ' to 1 + 2 = 3.
                    b = lvPlaylist.SelectedItems.Count
                End If
            End If

            ' A block that starts at row 0 has no row above it, so nothing moves.
            If a <= 0 Then Return

            Dim NewListViewItemCollection As New List(Of ListViewItem)
            Dim NewSequenceList As New List(Of SequenceItem)
            Dim lvi As ListViewItem

            ' enter items before affected two
            For i As Integer = 0 To a - 2
                lvi = lvPlaylist.Items(i)
                NewListViewItemCollection.Add(lvi)
                NewSequenceList.Add(CType(lvi.Tag, SequenceItem))
            Next

            ' enter selected items
            For i As Integer = a To _si2
                lvi = lvPlaylist.Items(i)
                NewListViewItemCollection.Add(lvi)
                NewSequenceList.Add(CType(lvi.Tag, SequenceItem))
            Next

            ' enter prior item
            lvi = lvPlaylist.Items(a - 1)
            NewListViewItemCollection.Add(lvi)
            NewSequenceList.Add(CType(lvi.Tag, SequenceItem))

            ' enter unaffected items
            For i As Integer = _si2 + 1 To lvPlaylist.Items.Count - 1
                lvi = lvPlaylist.Items(i)
                NewListViewItemCollection.Add(lvi)
                NewSequenceList.Add(CType(lvi.Tag, SequenceItem))
            Next

            lvPlaylist.Items.Clear()

            lvPlaylist.Items.AddRange(NewListViewItemCollection.ToArray())

            Dim LoopIndex As Integer = ProjectSong.SequenceLoopIndex

            ProjectSong.ClearSequence()
            ProjectSong.AddSequenceRange(NewSequenceList.ToArray())
            ' With no loop, b stays 0, so -1 is written back and the loop stays cleared.
            ProjectSong.SetSequenceLoopIndex(LoopIndex + b)

            RefreshNames()
            ButtonCheck()
        End If
    End Sub

    ''' <summary>
    ''' Swaps a contiguous selected block with the row just below it: for rows 0 to 4 with 1 and 2
    ''' selected, the new order is 0,3,1,2,4.
    ''' </summary>
    Private Sub btnMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        If IsSongPresent AndAlso IsSelectionContiguous Then

            '   a = first selected item
            '   b = amount to shift loop point

            Dim a, b As Integer

            ' first, check whether or not the loop index is part of the selection
            Dim LoopIndexSelected As Boolean = False
            b = 0
            a = Integer.MaxValue

            Dim _si2 As Integer = 0
            For Each _si As Integer In lvPlaylist.SelectedIndices
                If _si < a Then a = _si
                If _si2 < _si Then _si2 = _si
                If _si = ProjectSong.SequenceLoopIndex Then LoopIndexSelected = True
            Next
            If ProjectSong.SequenceLoopIndex <> -1 Then
                If LoopIndexSelected Then
                    ' If the loop item is inside the block it moves down one place with the block.
                    b = +1
                ElseIf _si2 = ProjectSong.SequenceLoopIndex - 1 Then
                    ' If the loop item is the row just below the block, it ends up above the
                    ' block; for example, with the loop at 3 and rows 1 and 2 selected, it moves
                    ' to 3 - 2 = 1.
                    b = -lvPlaylist.SelectedItems.Count
                End If
            End If

            ' A block that ends on the last row has no row below it, so nothing moves.
            If _si2 >= lvPlaylist.Items.Count - 1 Then Return

            Dim NewListViewItemCollection As New List(Of ListViewItem)
            Dim NewSequenceList As New List(Of SequenceItem)
            Dim lvi As ListViewItem

            ' enter items before affected two
            For i As Integer = 0 To a - 1
                lvi = lvPlaylist.Items(i)
                NewListViewItemCollection.Add(lvi)
                NewSequenceList.Add(CType(lvi.Tag, SequenceItem))
            Next

            ' enter subsequent neighbour
            lvi = lvPlaylist.Items(_si2 + 1)
            NewListViewItemCollection.Add(lvi)
            NewSequenceList.Add(CType(lvi.Tag, SequenceItem))

            ' enter selected items
            For i As Integer = a To _si2
                lvi = lvPlaylist.Items(i)
                NewListViewItemCollection.Add(lvi)
                NewSequenceList.Add(CType(lvi.Tag, SequenceItem))
            Next


            ' enter unaffected items
            For i As Integer = _si2 + 2 To lvPlaylist.Items.Count - 1
                lvi = lvPlaylist.Items(i)
                NewListViewItemCollection.Add(lvi)
                NewSequenceList.Add(CType(lvi.Tag, SequenceItem))
            Next

            lvPlaylist.Items.Clear()

            lvPlaylist.Items.AddRange(NewListViewItemCollection.ToArray())

            Dim LoopIndex As Integer = ProjectSong.SequenceLoopIndex

            ProjectSong.ClearSequence()
            ProjectSong.AddSequenceRange(NewSequenceList.ToArray())
            ' The loop index is added back after AddSequenceRange, once the rebuilt sequence holds
            ' the item it points at.
            ProjectSong.SetSequenceLoopIndex(LoopIndex + b)

            RefreshNames()
            ButtonCheck()
        End If
    End Sub

    Private Sub timDebug_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timDebug.Tick
        
    End Sub

    Public Sub NotifyDeactivate() Implements Interfaces.IProjectItemView.NotifyDeactivate
        
    End Sub
End Class
End Namespace
