' Routes toolbar clicks to command methods that switch tools, toggle snap, ghost notes and repeat,
' change horizontal or vertical zoom, select or delete notes, and drive playback. It also holds
' the control's note and event data, plus the per-edit state kept while notes or events are being
' changed. The pitch range of the roll comes from Notes: HighestNoteOnRoll and LowestNoteOnRoll
' feed every coordinate conversion, so adding or moving a note can shift where every row is drawn.
' The conversion helpers map between client pixels and (tick, note value) pairs using TickWidth,
' NoteHeight, ScrollX, ScrollY and RollViewRect, and the inverse helpers clamp their results to
' the roll. Init_Data has to run before the note properties are read, since several getters read
' Notes.Count without checking for Nothing.
#Region " Imports "

Imports SMME.Interfaces
Imports SMME.Resources.Global_Resources
Imports System.Windows.Forms

#End Region

Namespace Controls
Partial Public Class ctlPatternView
    Inherits System.Windows.Forms.Control
    Implements IProjectItemView
    Implements IKeyProcessor

#Region " Data "

#Region "Toolbar Clicks"

    ''' <summary>
    ''' Single handler for the whole tool strip, matching the clicked item by reference identity
    ''' rather than by name or text; an item that matches none of the branches is ignored.
    ''' </summary>
    Private Sub OnToolStripButtonClick(sender As Object, e As ToolStripItemClickedEventArgs)
        If ReferenceEquals(e.ClickedItem, btnTsToolPencil) Then
            CmdChangeActiveTool(Tools.Pencil)
        ElseIf ReferenceEquals(e.ClickedItem, btnTsToolSelect) Then
            CmdChangeActiveTool(Tools.Select)
        ElseIf ReferenceEquals(e.ClickedItem, btnTsToolPlay) Then
            CmdChangeActiveTool(Tools.Play)
        ElseIf ReferenceEquals(e.ClickedItem, btnTsUndo) Then
            CmdUndo()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsRedo) Then
            CmdRedo()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsCut) Then
            CmdCut()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsCopy) Then
            CmdCopy()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsPaste) Then
            CmdPaste()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsDelete) Then
            CmdDelete()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsSnap) Then
            ' btnTsSnap is a split button: when its drop-down arrow was pressed, nothing is
            ' toggled so the snap-mode menu can open, and only a click on the main part flips
            ' snapping on or off.
            If btnTsSnap.DropDownButtonPressed Then
                ' Let the menu display.
            Else
                CmdSnapToggle()
            End If
        ElseIf ReferenceEquals(e.ClickedItem, btnTsGhostNotes) Then
            CmdToggleGhostNotes()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsZoomIn) Then
            CmdZoomIn()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsZoomOut) Then
            CmdZoomOut()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsRewind) Then
            CmdRewind()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsStop) Then
            CmdStop()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsPause) Then
            CmdPause()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsPlay) Then
            CmdPlay()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsPlayAll) Then
            CmdPlayAll()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsPlayFromStart) Then
            CmdPlayFromStart()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsPlayAllFromStart) Then
            CmdPlayAllFromStart()
        ElseIf ReferenceEquals(e.ClickedItem, btnTsRepeat) Then
            CmdToggleRepeat()
        End If
    End Sub

#End Region

#End Region

#Region " Interface Implementations "

    Private Sub Init_Commands()

    End Sub

#Region "ChangeActiveTool"

    ''' <summary>
    ''' The tool is switched first and CancelMouseOperation is called afterwards, so any mouse
    ''' operation already under way is ended once the new tool is in place.
    ''' </summary>
    Private Sub CmdChangeActiveTool(ByVal Tool As Tools)
        ChangeActiveTool(Tool)
        CancelMouseOperation()
    End Sub

#End Region

#Region "Undo And Redo"

    Private Sub CmdUndo()

    End Sub

    Private Sub CmdRedo()

    End Sub

#End Region

#Region " Selection "

    Private Sub CmdSelectAll()
        ' Select-all does nothing during playback, and it only acts while MouseState is Normal.
        If IsPlaying() Then Exit Sub
        If MouseState = MouseStates.Normal Then
            ' Only notes not already flagged IsSelected are added, which keeps already-selected
            ' notes from being added to SelectedNotes a second time.
            For Each N As NoteObject In Notes
                If Not N.IsSelected Then SelectedNotes.Add(N)
            Next
            ' Repaints the roll so the new selection shows at once.
            InvalidateOuterRoll()
        End If
    End Sub

#End Region

#Region " Cut / Copy / Paste "

    Private Sub CmdCut()
        If ReadOnlyMode Then Exit Sub


    End Sub

    Private Sub CmdCopy()


    End Sub

    Private Sub CmdPaste()
        If ReadOnlyMode Then Exit Sub


    End Sub

#End Region

#Region " Delete "

    Private Sub CmdDelete()
        ' Deleting is refused both during playback and in read-only mode, and either guard alone
        ' ends the command.
        If IsPlaying() Then Exit Sub
        If ReadOnlyMode Then Exit Sub

        ' Notes
        Dim SelectedNoteList As New List(Of NoteObject)(SelectedNotes)
        ' The loop runs over a snapshot copy of SelectedNotes rather than the live selection list,
        ' so the loop is not disturbed if deleting a note changes the selection.
        For Each N As NoteObject In SelectedNoteList
            DeleteNote(N)
        Next
        SelectedNoteList.Clear()

    End Sub

#End Region

#Region " Snap "

    ''' <summary>
    ''' Sets only the snap granularity; it leaves SnapOn unchanged, so a mode can be chosen while
    ''' snapping is off.
    ''' </summary>
    Private Sub CmdSnap(ByVal SnapMode As SnapModes)
        Me.SnapMode = SnapMode
    End Sub

    ''' <summary>
    ''' Tri-state argument: Nothing flips the current value and True or False forces it. For
    ''' example, with SnapOn True, CmdSnapToggle() makes it False, while CmdSnapToggle(True) leaves
    ''' it True.
    ''' </summary>
    Private Sub CmdSnapToggle(Optional bTurnOn As Boolean? = Nothing)
        If bTurnOn Is Nothing Then
            SnapOn = Not SnapOn
        ElseIf bTurnOn Then
            SnapOn = True
        Else
            SnapOn = False
        End If
    End Sub

#End Region

#Region " Ghost Notes "

    ''' <summary>
    ''' Same tri-state rule as CmdSnapToggle: the toolbar passes no argument and so flips
    ''' ShowGhostNotes, while an explicit True or False sets it outright.
    ''' </summary>
    Private Sub CmdToggleGhostNotes(Optional bTurnOn As Boolean? = Nothing)
        If bTurnOn Is Nothing Then
            ShowGhostNotes = Not ShowGhostNotes
        ElseIf bTurnOn Then
            ShowGhostNotes = True
        Else
            ShowGhostNotes = False
        End If
    End Sub

#End Region

#Region " Zoom "

    ''' <summary>
    ''' Zooming in moves ZoomLevel one step back with GetPrevZoomLevel, and CmdZoomOut moves it one
    ''' step forward with GetNextZoomLevel.
    ''' </summary>
    Private Sub CmdZoomIn()
        ZoomLevel = GetPrevZoomLevel(ZoomLevel)
    End Sub

    Private Sub CmdZoomOut()
        ZoomLevel = GetNextZoomLevel(ZoomLevel)
    End Sub

    Private Sub CmdZoomInVert()

        ' Vertical zoom-in grows NoteHeight one pixel at a time and stops at 32; together with the
        ' lower limit of 12 in CmdZoomOutVert, these commands keep the row height between 12 and
        ' 32, starting from the 16 set in Init_Data.
        If NoteHeight < 32 Then
            ' The centre position is captured before the height changes and restored only after
            ' the scrollbars are recomputed, so the pitch that was centred stays centred and the
            ' restore uses the new scroll range.
            Dim CenterNote As Double = GetVertScrollCenterPct()
            NoteHeight += 1
            ' Unlike CmdZoomOutVert, this path also recomputes the horizontal scrollbar before the
            ' general scrollbar adjustment.
            AdjustHorzScrollbar()
            AdjustScrollbars()
            SetVertScrollCenterPct(CenterNote)
            InvalidateOuterRoll()
        End If

    End Sub

    Private Sub CmdZoomOutVert()

        ' Vertical zoom-out shrinks NoteHeight by one pixel, but only while it is above 12, so 12
        ' is the smallest row height these commands produce.
        If NoteHeight > 12 Then
            ' Same order as zoom-in: read the centre position, change the height, readjust the
            ' scrollbars, then restore the centre and repaint.
            Dim CenterNote As Double = GetVertScrollCenterPct()
            NoteHeight -= 1
            AdjustScrollbars()
            SetVertScrollCenterPct(CenterNote)
            InvalidateOuterRoll()
        End If

    End Sub


#End Region

#Region " Playback Control "

    ''' <summary>
    ''' Thin wrappers over the playback routines; each Play/PlayAll pair differs only in the Boolean
    ''' passed, which is True from the Play variants and False from the PlayAll variants.
    ''' </summary>
    Private Sub CmdRewind()
        RewindPlayback()
    End Sub
    Private Sub CmdStop()
        StopPlayback()
    End Sub
    Private Sub CmdPause()
        PausePlayback()
    End Sub
    Private Sub CmdPlay()
        StartPlayback(True)
    End Sub
    Private Sub CmdPlayAll()
        StartPlayback(False)
    End Sub
    Private Sub CmdPlayFromStart()
        StartPlaybackFromStart(True)
    End Sub
    Private Sub CmdPlayAllFromStart()
        StartPlaybackFromStart(False)
    End Sub
    ''' <summary>
    ''' Repeat is toggled purely by flipping the Checked state of btnTsRepeat; no other field is
    ''' touched here.
    ''' </summary>
    Private Sub CmdToggleRepeat()
        If btnTsRepeat.Checked Then
            btnTsRepeat.Checked = False
        Else
            btnTsRepeat.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' When stopped, this starts from the beginning rather than resuming, and when playing it stops
    ''' rather than pausing.
    ''' </summary>
    Private Sub CmdTogglePlayback()
        If IsPlaying() Then
            CmdStop()
        Else
            CmdPlayFromStart()
        End If
    End Sub
    ''' <summary>
    ''' Same as CmdTogglePlayback, but the start path uses the PlayAll variant, which passes False
    ''' to StartPlaybackFromStart.
    ''' </summary>
    Private Sub CmdTogglePlaybackAll()
        If IsPlaying() Then
            CmdStop()
        Else
            CmdPlayAllFromStart()
        End If
    End Sub

#End Region

#Region " Snap Modes "

    ''' <summary>
    ''' Maps each of the seven snap modes to its menu item; any other value returns Nothing, so
    ''' callers must allow for a missing item.
    ''' </summary>
    Private Function SnapModeToMenuItem(ByVal Mode As SnapModes) As ToolStripMenuItem
        Select Case Mode
            Case SnapModes.Bar
                Return mnuSnapToBar
            Case SnapModes.Beat
                Return mnuSnapToBeat
            Case SnapModes.HalfBeat
                Return mnuSnapToHalfBeat
            Case SnapModes.ThirdBeat
                Return mnuSnapToThirdBeat
            Case SnapModes.QuarterBeat
                Return mnuSnapToQuarterBeat
            Case SnapModes.SixthBeat
                Return mnuSnapToSixthBeat
            Case SnapModes.EighthBeat
                Return mnuSnapToEighthBeat
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Matches the item by its Name rather than by reference. Any unrecognised item falls back to
    ''' Bar instead of failing, and passing Nothing throws when Item.Name is read.
    ''' </summary>
    Private Function MenuItemToSnapMode(ByVal Item As ToolStripMenuItem) As SnapModes
        Dim ItemName As String = Item.Name
        If ItemName = mnuSnapToBar.Name Then
            Return SnapModes.Bar
        ElseIf ItemName = mnuSnapToBeat.Name Then
            Return SnapModes.Beat
        ElseIf ItemName = mnuSnapToHalfBeat.Name Then
            Return SnapModes.HalfBeat
        ElseIf ItemName = mnuSnapToThirdBeat.Name Then
            Return SnapModes.ThirdBeat
        ElseIf ItemName = mnuSnapToQuarterBeat.Name Then
            Return SnapModes.QuarterBeat
        ElseIf ItemName = mnuSnapToSixthBeat.Name Then
            Return SnapModes.SixthBeat
        ElseIf ItemName = mnuSnapToEighthBeat.Name Then
            Return SnapModes.EighthBeat
        Else
            Return SnapModes.Bar
        End If
    End Function
    ''' <summary>
    ''' Image counterpart of SnapModeToMenuItem, covering the same seven modes; an unmapped mode
    ''' gives Nothing.
    ''' </summary>
    Private Function SnapModeToButtonImage(ByVal Mode As SnapModes) As Image
        Select Case Mode
            Case SnapModes.Bar
                Return TB_SnapToBar
            Case SnapModes.Beat
                Return TB_SnapToBeat
            Case SnapModes.HalfBeat
                Return TB_SnapToHalfBeat
            Case SnapModes.ThirdBeat
                Return TB_SnapToThirdBeat
            Case SnapModes.QuarterBeat
                Return TB_SnapToQuarterBeat
            Case SnapModes.SixthBeat
                Return TB_SnapToSixthBeat
            Case SnapModes.EighthBeat
                Return TB_SnapToEighthBeat
        End Select
        Return Nothing
    End Function

#End Region

#End Region

#Region "Objects"

#Region "Notes"

    ''' <summary>
    ''' Like the other properties in this region, this one is hidden from the designer's property
    ''' grid and is not serialized by the designer; the getter and setter simply read and write the
    ''' backing field.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Notes As List(Of NoteObject)
        Get
            Return _Notes
        End Get
        Set(ByVal value As List(Of NoteObject))
            _Notes = value
        End Set
    End Property

#Region "Selected Notes"

    ''' <summary>
    ''' The selection list is a NoteSelectionList, which Init_Data builds with the argument True,
    ''' separate from the Notes list itself.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SelectedNotes As NoteSelectionList
        Get
            Return _SelectedNotes
        End Get
        Set(ByVal value As NoteSelectionList)
            _SelectedNotes = value
        End Set
    End Property

#End Region

#Region "Changing Notes"

    ''' <summary>
    ''' ChangingNote and the four properties after it are plain stored values, and Init_Data resets
    ''' each of them to Nothing.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ChangingNote As NoteObject
        Get
            Return _ChangingNote
        End Get
        Set(ByVal value As NoteObject)
            _ChangingNote = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ChangingSelectedNotes As NoteSelectionList
        Get
            Return _ChangingSelectedNotes
        End Get
        Set(ByVal value As NoteSelectionList)
            _ChangingSelectedNotes = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SavedNoteState As BackupNoteObject
        Get
            Return _SavedNoteState
        End Get
        Set(ByVal value As BackupNoteObject)
            _SavedNoteState = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SavedSelectedNoteStates As NoteSelectionList
        Get
            Return _SavedSelectedNoteStates
        End Get
        Set(ByVal value As NoteSelectionList)
            _SavedSelectedNoteStates = value
        End Set
    End Property
    ''' <summary>
    ''' Because Point is a structure, the Nothing that Init_Data assigns gives (0, 0) rather than a
    ''' null value.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property NoteGrabOffset As Point
        Get
            Return _NoteGrabOffset
        End Get
        Set(ByVal value As Point)
            _NoteGrabOffset = value
        End Set
    End Property

#End Region

#Region "Notes: Next Note Length"

    ''' <summary>
    ''' Remembered values for the next note: Init_Data starts length at TimeGridMinorTicks, volume
    ''' at 15 and ring at 7.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property LastNoteLength As Integer
        Get
            Return _LastNoteLength
        End Get
        Set(ByVal value As Integer)
            _LastNoteLength = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property LastNoteVolume As Integer
        Get
            Return _LastNoteVolume
        End Get
        Set(ByVal value As Integer)
            _LastNoteVolume = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property LastNoteRing As Integer
        Get
            Return _LastNoteRing
        End Get
        Set(ByVal value As Integer)
            _LastNoteRing = value
        End Set
    End Property

#End Region

#Region "Notes: Minimum Length"

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property MinNoteMoveWidth As Integer
        Get
            ' Half a tick's width, rounded, but never below one pixel. Math.Round rounds halves to
            ' even, so a TickWidth of 3 gives 1.5 and then 2, while a TickWidth of 1 gives 0.5,
            ' which rounds to 0 and is lifted to 1.
            Return Math.Max(Math.Round(TickWidth / 2), 1)
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property MinNoteSizeWidth As Integer
        Get
            ' Constant one-pixel minimum for resizing, independent of TickWidth.
            Return 1
        End Get
    End Property

#End Region

#End Region

#Region "Events"

    ''' <summary>
    ''' Event list counterpart of Notes; Init_Data replaces it with a new empty list.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property EventObjects As List(Of EventObject)
        Get
            Return _EventObjects
        End Get
        Set(ByVal value As List(Of EventObject))
            _EventObjects = value
        End Set
    End Property

#Region "Selected Events"

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SelectedEvents As EventSelectionList
        Get
            Return _SelectedEvents
        End Get
        Set(ByVal value As EventSelectionList)
            _SelectedEvents = value
        End Set
    End Property

#End Region

#Region "Changing Events"
    ''' <summary>
    ''' Mirrors the changing-note state, except that the selected collections here are plain List(Of
    ''' EventObject) rather than a selection-list type; Init_Data resets all five to Nothing.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ChangingEvent As EventObject
        Get
            Return _ChangingEvent
        End Get
        Set(ByVal value As EventObject)
            _ChangingEvent = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ChangingSelectedEvents As List(Of EventObject)
        Get
            Return _ChangingSelectedEvents
        End Get
        Set(ByVal value As List(Of EventObject))
            _ChangingSelectedEvents = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SavedEventState As BackupEventObject
        Get
            Return _SavedEventState
        End Get
        Set(ByVal value As BackupEventObject)
            _SavedEventState = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SavedSelectedEventStates As List(Of EventObject)
        Get
            Return _SavedSelectedEventStates
        End Get
        Set(ByVal value As List(Of EventObject))
            _SavedSelectedEventStates = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property EventGrabOffset As Point
        Get
            Return _EventGrabOffset
        End Get
        Set(ByVal value As Point)
            _EventGrabOffset = value
        End Set
    End Property

#End Region

#Region "Events: Next Event Length"
    ''' <summary>
    ''' Starts at TimeGridMinorTicks, the same starting value Init_Data gives LastNoteLength.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property LastEventLength As Integer
        Get
            Return _LastEventLength
        End Get
        Set(ByVal value As Integer)
            _LastEventLength = value
        End Set
    End Property

#End Region

#Region "Events: Minimum Length"
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property MinEventMoveWidth As Integer
        Get
            ' Same formula as MinNoteMoveWidth, so notes and events share one move threshold for a
            ' given TickWidth.
            Return Math.Max(Math.Round(TickWidth / 2), 1)
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property MinEventSizeWidth As Integer
        Get
            Return 1
        End Get
    End Property


#End Region

#End Region

#Region "Note value being played"

    ''' <summary>
    ''' Nullable so that Nothing can stand for no value; Init_Data starts it at Nothing.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Private Property NoteValueBeingPlayed As Integer?
        Get
            Return _NoteValueBeingPlayed
        End Get
        Set(ByVal value As Integer?)
            _NoteValueBeingPlayed = value
        End Set
    End Property

#Region "Note Channel"

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentChannel As Integer
        Get
            ' Without a ProjectPattern the channel reads as 0; otherwise it is taken straight from
            ' the pattern each time it is read.
            If ProjectPattern Is Nothing Then
                Return 0
            Else
                Return ProjectPattern.Channel
            End If
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

#End Region

#End Region

#Region "Notes on Roll"

#Region "Highest and Lowest Notes and Number of Notes on Roll"

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property HighestNoteOnRoll As Short
        Get
            ' Exclusive upper bound of the rows drawn: at least DefaultNumNotesOnRoll, or one
            ' above the highest note if that is larger. If DefaultNumNotesOnRoll were 60 and the
            ' highest note were 72, this would return 73, placing note 72 on the top row.
            If Notes Is Nothing OrElse Notes.Count = 0 Then Return DefaultNumNotesOnRoll
            Return Math.Max(DefaultNumNotesOnRoll, CShort(Me.HighestNote + 1))
        End Get
        Set(value As Short)
            _HighestNoteOnRoll = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property LowestNoteOnRoll As Short
        Get
            ' Zero with no notes; otherwise Math.Min keeps it at 0 unless some note value is
            ' negative, in which case the roll extends down to that value.
            If Notes Is Nothing OrElse Notes.Count = 0 Then Return 0
            Return Math.Min(0, Me.LowestNote)
        End Get
        Set(value As Short)
            _LowestNoteOnRoll = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property NumNotesOnRoll As Short
        Get
            ' Row count is the exclusive top minus the inclusive bottom; for example, 73 and 0
            ' give 73 rows for note values 0 through 72.
            Return Me.HighestNoteOnRoll - Me.LowestNoteOnRoll
        End Get
    End Property

#End Region

#Region "Sheet Length"

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property TrackLength As Integer
        Get
            ' Without a ProjectPattern, reads fall back to DefaultTrackLength and writes are
            ' ignored.
            If ProjectPattern Is Nothing Then
                Return Me.DefaultTrackLength
            Else
                Return ProjectPattern.SheetLength
            End If
        End Get
        Set(ByVal value As Integer)
            If ProjectPattern IsNot Nothing Then
                ' After the pattern length changes, the horizontal scrollbar is recomputed and the
                ' control repainted so the new length shows at once.
                ProjectPattern.SheetLength = value
                AdjustHorzScrollbar()
                Me.Invalidate()
            End If
        End Set
    End Property

#End Region

#End Region

#Region "Highest and Lowest Notes On Sheet"

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property HighestNote As Short
        Get
            ' With no notes this returns DefaultNumNotesOnRoll rather than a note value;
            ' HighestNoteOnRoll checks for Nothing and empty before calling it.
            If Me.Notes.Count = 0 Then Return Me.DefaultNumNotesOnRoll

            ' Starts from Short.MinValue so that the first note always replaces it, which makes
            ' the loop a plain maximum scan.
            Dim retval As Short = Short.MinValue
            For Each N As NoteObject In Me.Notes
                If N.NoteValue > retval Then retval = N.NoteValue
            Next
            Return retval
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property LowestNote As Short
        Get
            ' Empty gives 0; otherwise the scan starts at Short.MaxValue so that the first note
            ' always replaces it.
            If Me.Notes.Count = 0 Then Return 0

            Dim retval As Short = Short.MaxValue
            For Each N As NoteObject In Me.Notes
                If N.NoteValue < retval Then retval = N.NoteValue
            Next
            Return retval
        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property HighestNoteOnSheet As Short
        Get
            ' Includes ghost notes as well as real notes. If both are empty, the Short.MinValue
            ' starting value is returned unchanged.
            Dim retval As Short = Short.MinValue
            For Each N As NoteObject In Me.Notes
                If N.NoteValue > retval Then retval = N.NoteValue
            Next
            For Each Ghost As GhostNote In Me.GhostNotes
                If Ghost.NoteValue > retval Then retval = Ghost.NoteValue
            Next
            Return retval
        End Get
    End Property
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LowestNoteOnSheet As Short
        Get
            ' Minimum over notes and ghost notes; if both are empty, Short.MaxValue is returned as
            ' is.
            Dim retval As Short = Short.MaxValue
            For Each N As NoteObject In Me.Notes
                If N.NoteValue < retval Then retval = N.NoteValue
            Next
            For Each Ghost As GhostNote In Me.GhostNotes
                If Ghost.NoteValue < retval Then retval = Ghost.NoteValue
            Next
            Return retval
        End Get
    End Property

    ''' <summary>
    ''' Private stored values for previous note bounds; the four properties here only read and write
    ''' their fields.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private Property PrevHighestNoteToShow As Short
        Get
            Return _PrevHighestNoteToShow
        End Get
        Set(ByVal value As Short)
            _PrevHighestNoteToShow = value
        End Set
    End Property
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Private Property PrevLowestNoteToShow As Short
        Get
            Return _PrevLowestNoteToShow
        End Get
        Set(ByVal value As Short)
            _PrevLowestNoteToShow = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private Property PrevHighestNoteOnSheet As Short
        Get
            Return _PrevHighestNoteOnSheet
        End Get
        Set(ByVal value As Short)
            _PrevHighestNoteOnSheet = value
        End Set
    End Property
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Private Property PrevLowestNoteOnSheet As Short
        Get
            Return _PrevLowestNoteOnSheet
        End Get
        Set(ByVal value As Short)
            _PrevLowestNoteOnSheet = value
        End Set
    End Property

#End Region

#Region "Highest and Lowest Note"

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NoteRange As Integer()
        Get
            ' Returns Nothing for an empty list, otherwise a two-element array holding the low and
            ' then the high value; for example, notes 60, 64 and 57 give {57, 64}.
            If Me.Notes.Count = 0 Then Return Nothing
            Dim Low As Integer = Short.MaxValue
            Dim High As Integer = Short.MinValue
            For Each N As NoteObject In Me.Notes
                If N.NoteValue < Low Then
                    Low = N.NoteValue
                End If
                If N.NoteValue > High Then
                    High = N.NoteValue
                End If
            Next
            Return New Integer() {Low, High}
        End Get
    End Property

#End Region

#Region "Note Height"

    ''' <summary>
    ''' Pixel height of one roll row, used by all vertical conversions. The setter does not repaint,
    ''' so callers such as the vertical zoom commands readjust the scrollbars and invalidate the
    ''' roll themselves.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property NoteHeight As Integer
        Get
            Return _NoteHeight
        End Get
        Set(ByVal value As Integer)
            _NoteHeight = value
        End Set
    End Property

#End Region

#Region " Initialize Data "

    ''' <summary>
    ''' Puts all note and event state back to defaults, with new empty lists and selection lists and
    ''' cleared edit state. Several getters read Notes.Count directly, so this must run before they
    ''' are used.
    ''' </summary>
    Private Sub Init_Data()

        ' Notes
        NoteHeight = 16
        Notes = New List(Of NoteObject)
        EventObjects = New List(Of EventObject)
        SelectedNotes = New NoteSelectionList(True)
        ChangingNote = Nothing
        ChangingSelectedNotes = Nothing
        SavedNoteState = Nothing
        SavedSelectedNoteStates = Nothing
        NoteGrabOffset = Nothing
        LastNoteLength = TimeGridMinorTicks
        LastNoteVolume = 15
        LastNoteRing = 7
        NoteValueBeingPlayed = Nothing
        SelectedEvents = New EventSelectionList(True)
        ChangingEvent = Nothing
        ChangingSelectedEvents = Nothing
        SavedEventState = Nothing
        SavedSelectedEventStates = Nothing
        EventGrabOffset = Nothing
        LastEventLength = TimeGridMinorTicks
        CurrentChannel = 0

    End Sub

#End Region

#Region " Helper Methods "

#Region " Coordinate Conversions "

    ''' <summary> Translates a NoteObject's location to a client rectangle. </summary>
    ''' <param name="Note">NoteObject to get the client rectangle for.</param>
    ''' <returns>A System.Drawing.Rectangle describing the client coordinates of a note.</returns>
    Private Function GetNoteClientRect(ByVal Note As NoteObject) As Rectangle
        ' Left edge is the roll origin plus Tick × TickWidth minus the horizontal scroll. The row
        ' index counted from the top is HighestNoteOnRoll − NoteValue − 1, so with a top of 73,
        ' NoteHeight 16, no scroll and RollViewRect.Y 20, note 72 lands at Y 20 and note 71 at Y
        ' 36.
        Dim Result As Rectangle
        Result.X = Me.RollViewRect.X + Note.Tick * TickWidth - ScrollX
        Result.Y = (Me.HighestNoteOnRoll - Note.NoteValue - 1) * NoteHeight - Me.ScrollY + Me.RollViewRect.Y
        Result.Width = Note.Length * TickWidth
        Result.Height = NoteHeight
        Return Result
    End Function
    Private Function GetGhostNoteClientRect(ByVal Note As GhostNote) As Rectangle
        ' Uses exactly the same formula as GetNoteClientRect, so ghost notes line up with real
        ' notes at the same tick and pitch.
        Dim Result As Rectangle
        Result.X = Me.RollViewRect.X + Note.Tick * TickWidth - ScrollX
        Result.Y = (Me.HighestNoteOnRoll - Note.NoteValue - 1) * NoteHeight - Me.ScrollY + Me.RollViewRect.Y
        Result.Width = Note.Length * TickWidth
        Result.Height = NoteHeight
        Return Result
    End Function
    ''' <summary> Translates a note value to a client rectangle. 
    ''' <para>This Client Rectangle is confined to the piano roll portion of the screen, and the Y/Height properties are set to show where the note would appear on the current screen.</para></summary>
    ''' <param name="NoteValue">Note value to get the client rectangle for.</param>
    ''' <returns>A System.Drawing.Rectangle describing the client coordinates of a note.</returns>
    Private Function GetNoteValueClientRect(ByVal NoteValue As Integer) As Rectangle
        Dim Result As Rectangle
        ' Takes its horizontal extent from NotesAndRollRect rather than from any tick, while its
        ' vertical extent matches the note rectangle for the same value.
        Result.X = Me.NotesAndRollRect.X
        Result.Y = (Me.HighestNoteOnRoll - NoteValue - 1) * NoteHeight - Me.ScrollY + Me.RollViewRect.Y
        Result.Width = Me.NotesAndRollRect.Width
        Result.Height = NoteHeight
        Return Result
    End Function

    ''' <summary> Translates a NoteObject's location to a client rectangle, based on the current Event View. </summary>
    ''' <param name="Note">NoteObject to get the event client rectangle for.</param>
    ''' <returns>A System.Drawing.Rectangle describing the client coordinates of a note.</returns>
    Private Function GetNoteEventClientRect(ByVal Note As NoteObject) As Rectangle
        Dim Result As Rectangle
        ' Horizontal extent matches GetNoteClientRect, but the vertical extent fills the whole
        ' EventViewRect whatever the note's pitch.
        Result.X = Me.RollViewRect.X + Note.Tick * TickWidth - ScrollX
        Result.Y = Me.EventViewRect.Y
        Result.Width = Note.Length * TickWidth
        Result.Height = Me.EventViewRect.Height
        Return Result
    End Function

    ''' <summary> Translates a Client location to a Note location. </summary>
    Private Function ClientPtToNoteLocation(ByVal ClientCoords As Point) As Point
        Dim Result As Point
        ' Packs the tick into X and the note value into Y, each clamped by its own converter.
        Result.X = ClientXToTick(ClientCoords.X)
        Result.Y = ClientYToNoteValue(ClientCoords.Y)
        Return Result
    End Function
    ''' <summary> Translates a Client X location to a Note Length location. </summary>
    Private Function ClientPtToEventLocation(ByVal ClientCoords As Point) As Integer
        ' Only the horizontal coordinate matters, so this is simply the clamped tick for the
        ' point's X.
        Return ClientXToTick(ClientCoords.X)
    End Function

    ''' <summary> Translates a Client X location to a Tick location. </summary>
    Private Function ClientXToTick(ByVal ClientX As Integer) As Integer
        ' Figure it out without rolling over (just chop at zero)
        Dim res As Integer
        ' Reverses the X part of the note rectangle: subtract the roll origin, add back the
        ' scroll, divide by TickWidth and round. With origin 40, no scroll and TickWidth 4,
        ' ClientX 50 gives 2.5, which rounds to 2, and ClientX 30 gives −2.5, which rounds to −2
        ' and is then clamped to 0.
        Dim resCalc As Double = ClientX - Me.RollViewRect.X + ScrollX
        resCalc /= TickWidth
        res = Math.Round(resCalc)
        ' The result is kept within 0 to RollLength inclusive, so points left of the roll or past
        ' its end map to the first or last tick.
        If res < 0 Then
            res = 0
        ElseIf res > RollLength Then
            res = RollLength
        End If
        Return res
    End Function
    Private Function TickToClientX(ByVal Tick As Integer) As Integer
        ' Forward tick-to-pixel mapping in client space, floored to a whole pixel.
        Dim res As Double = Tick * TickWidth + Me.RollViewRect.X - ScrollX
        Return Math.Floor(res)
    End Function
    Private Function TickToRollX(ByVal Tick As Integer) As Integer
        ' Same scaling as TickToClientX but with no origin or scroll, giving a position measured
        ' from the start of the whole roll.
        Dim res As Double = Tick * TickWidth
        Return Math.Floor(res)
    End Function

    ''' <summary> Translates a Client Y location to a Note Value location. </summary>
    Private Function ClientYToNoteValue(ByVal ClientY As Integer) As Integer
        Dim res As Integer
        ' Adding half a row before dividing makes the rounding choose the row that contains the
        ' point. With NoteHeight 16, no scroll and a point 20 pixels below the roll top, (20 + 8)
        ' / 16 = 1.75 rounds to 2, so the value is HighestNoteOnRoll − 2, the second row.
        Dim resCalc As Double = CDbl(ClientY) - Me.RollViewRect.Y + ScrollY + (Me.NoteHeight / 2)
        resCalc /= Me.NoteHeight
        res = Me.HighestNoteOnRoll - Math.Round(resCalc)
        ' The value is clamped to the rows drawn, LowestNoteOnRoll through HighestNoteOnRoll − 1,
        ' because the top bound is exclusive.
        If res < Me.LowestNoteOnRoll Then
            res = Me.LowestNoteOnRoll
        ElseIf res > Me.HighestNoteOnRoll - 1 Then
            res = Me.HighestNoteOnRoll - 1
        End If
        Return res
    End Function

    ''' <summary> Translates a NoteObject's location to a visibility flag. </summary>
    Private Function IsNoteVisible(ByVal Note As NoteObject) As Boolean
        ' A note counts as visible when any part of its client rectangle overlaps the roll view,
        ' so partly scrolled-off notes are included.
        Return GetNoteClientRect(Note).IntersectsWith(Me.RollViewRect)
    End Function

#End Region

#End Region

#End Region

End Class
End Namespace
