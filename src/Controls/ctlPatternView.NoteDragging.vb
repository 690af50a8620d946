' Holds the pattern view's drawing resources and mouse-interaction state, and runs the begin,
' update, end and cancel steps for dragging a note, dragging a selection and resizing notes. A
' Begin method sets MouseState and records the note being changed, a backup copy of it (and of
' each selected note, in index-matched lists), the screen start point and the grab offset. An
' Update method takes the latest MouseEventArgs and recomputes positions from those saved values.
' End keeps the changes, while Cancel merges the backups back, and CancelMouseOperation picks the
' right cancel routine from MouseState. Snap settings live in GlobalConfig and are mirrored into
' the toolbar snap button and menu items, and the shown cursor comes from a global cursor that
' overrides a local one.
Imports SMME.GraphicsMethods
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace Controls
Partial Public Class ctlPatternView
    Inherits Control
    Implements Interfaces.IProjectItemView
    Implements Interfaces.IKeyProcessor

#Region "Brushes, Pens & Fonts"

    ''' <summary>
    ''' The Browsable(False) and Hidden attributes on these properties keep them out of the property
    ''' grid and out of designer-generated initialisation code, so they are set only at run time.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property TimeGridMajorPen As Pen

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ComponentBorderPen As Pen

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property UnusedFillBrush As Brush

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SelectionBrush As SolidBrush

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SelectionBorderPen As Pen

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property NoteBeingPlayedShadingBrush As Brush

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property NoteLabelBrush As Brush

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property NoteLabelFont As Font

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property EventModeButtonFont As Font

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property TimeLabelBrush As Brush

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property TimeLabelFont As Font

    <Obsolete("Unused for now because we are inverting the line instead of drawing it"), _
     Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property TimeMarkerPen As Pen

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property CursorLinePen As Pen

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property NoteTextFont As Font

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property EventTextFont As Font

    ''' <summary>
    ''' Filled by Init_FontsColors with eight entries, indexes 0 to 7, one per channel colour.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ChannelNoteColors As NoteColors()

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SelectedNoteColors As NoteColors

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property PlayingNoteColors As NoteColors

    ''' <summary>
    ''' Sets the colour properties first, because the NoteColors objects below are built from their
    ''' current values.
    ''' </summary>
    Private Sub Init_FontsColors()
        SelectedColor = Color.Orange
        PlayingColor = Color.Gold
        ChannelColor0 = Color.RoyalBlue
        ChannelColor1 = Color.SeaGreen
        ChannelColor2 = Color.Firebrick
        ChannelColor3 = Color.DarkOrchid
        ChannelColor4 = Color.Teal
        ChannelColor5 = Color.Chocolate
        ChannelColor6 = Color.OliveDrab
        ChannelColor7 = Color.SteelBlue

        Me.SelectedNoteColors = New NoteColors(SelectedColor)
        Me.PlayingNoteColors = New NoteColors(PlayingColor)

        ' ReDim with an upper bound of 7 gives eight elements, matching the eight channel colours
        ' assigned below.
        ReDim Me.ChannelNoteColors(7)
        Me.ChannelNoteColors(0) = New NoteColors(ChannelColor0)
        Me.ChannelNoteColors(1) = New NoteColors(ChannelColor1)
        Me.ChannelNoteColors(2) = New NoteColors(ChannelColor2)
        Me.ChannelNoteColors(3) = New NoteColors(ChannelColor3)
        Me.ChannelNoteColors(4) = New NoteColors(ChannelColor4)
        Me.ChannelNoteColors(5) = New NoteColors(ChannelColor5)
        Me.ChannelNoteColors(6) = New NoteColors(ChannelColor6)
        Me.ChannelNoteColors(7) = New NoteColors(ChannelColor7)

        ' Size 9 in GraphicsUnit.Pixel is nine pixels tall whatever the screen DPI, in the dialog
        ' font's family.
        Me.EventTextFont = New Font(SystemFonts.DialogFont.FontFamily.Name, 9, GraphicsUnit.Pixel)

    End Sub

#End Region

#Region "Interaction Properties"

    ''' <summary>
    ''' Drives which Update, End or Cancel routine applies. Begin methods set it, and End and Cancel
    ''' methods put it back to Normal.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property MouseState As MouseStates

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ToolState As ToolStates

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SelectionOrigin As Point

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private Property LastMouseOverComponent As LayoutComponents

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private Property LocalCursor As Cursor
        Get
            ' Returns the stored local choice, which can differ from the cursor actually shown
            ' while a global cursor is set.
            Return Me._LocalCursor
        End Get
        Set(value As Cursor)
            ' A local cursor takes effect at once unless a global cursor is set. A global cursor
            ' always wins over a local one until it is set to Nothing.
            Me._LocalCursor = value

            If Me._GlobalCursor IsNot Nothing Then
                Me.Cursor = Me._GlobalCursor
            ElseIf Me._LocalCursor Is Nothing Then
                Me.Cursor = Cursors.Default
            Else
                Me.Cursor = Me._LocalCursor
            End If
        End Set
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private Property GlobalCursor As Cursor
        Get
            Return Me._GlobalCursor
        End Get
        Set(value As Cursor)
            ' Clearing the global cursor falls back to the local cursor, then to the default. A
            ' drag sets SizeAll here and clears it at the end, so the local cursor comes back
            ' afterwards.
            Me._GlobalCursor = value

            If Me._GlobalCursor Is Nothing Then
                If Me._LocalCursor Is Nothing Then
                    Me.Cursor = Cursors.Default
                Else
                    Me.Cursor = Me._LocalCursor
                End If
            Else
                Me.Cursor = Me._GlobalCursor
            End If
        End Set
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SnapMode As SnapModes
        Get
            ' Reads straight from GlobalConfig, so every view sharing that config sees the same
            ' snap mode.
            Return CInt(GlobalConfig("SnapMode"))
        End Get
        Set(ByVal value As SnapModes)
            With GlobalConfig
                ' Menu items are toggled only when Diff returns True. The old mode's item is
                ' unchecked before the setting changes, because the lookup uses the stored value.
                If Diff(.Setting("SnapMode"), value) Then
                    'Do we already have a snap mode?
                    Dim item As ToolStripMenuItem = SnapModeToMenuItem(CInt(.Setting("SnapMode")))
                    If item IsNot Nothing Then item.Checked = False 'Uncheck it

                    .Setting("SnapMode") = value
                    Me.btnTsSnap.Enabled = True 'Enable the toolbar snap toggle button

                    'Toggle the new menu item
                    item = SnapModeToMenuItem(CInt(.Setting("SnapMode")))
                    If item IsNot Nothing Then item.Checked = True

                End If
                ' Choosing a mode turns snapping on. When it is already on, only the button image
                ' is refreshed. When it is off, the SnapOn setter sets the image from the new
                ' mode.
                If SnapOn = False Then
                    SnapOn = True
                Else
                    Me.btnTsSnap.Image = SnapModeToButtonImage(CInt(.Setting("SnapMode")))
                End If
            End With

        End Set
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SnapOn As Boolean
        Get
            Return CBool(GlobalConfig("SnapOn"))
        End Get
        Set(value As Boolean)
            With GlobalConfig
                ' The button shows the current mode's image when snapping is on, and the
                ' snap-to-none image when it is off. Both the image and the setting change only
                ' when Diff returns True.
                If Diff(.Setting("SnapOn"), value) Then
                    If value = True Then
                        Me.btnTsSnap.Image = SnapModeToButtonImage(SnapMode)
                    Else
                        Me.btnTsSnap.Image = Global.SMME.Resources.Global_Resources.TB_SnapToNone
                    End If
                    .Setting("SnapOn") = value
                End If
            End With
        End Set
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property HostForm As Form
        Get
            Return Me._HostForm
        End Get
        Set(value As Form)

            ' The form counts as unchanged when both are Nothing, or when Equals or
            ' ReferenceEquals matches. Only a real change touches the event handlers.
            Dim OldIsNothing As Boolean = (Me._HostForm Is Nothing)
            Dim NewIsNothing As Boolean = (value Is Nothing)

            Dim IsSameForm As Boolean
            If OldIsNothing <> NewIsNothing Then
                IsSameForm = False
            Else
                If OldIsNothing = True And NewIsNothing = True Then
                    IsSameForm = True
                Else
                    If Me._HostForm.Equals(value) OrElse Object.ReferenceEquals(Me._HostForm, value) Then
                        IsSameForm = True
                    Else
                        IsSameForm = False
                    End If
                End If
            End If

            If IsSameForm = True Then Exit Property

            ' Runs before the field is reassigned, so ResetHostHandlers still sees the old form.
            ' Handlers are attached again only when the new form is not Nothing.
            Me.ResetHostHandlers()
            Me._HostForm = value

            If NewIsNothing = False Then Me.SetHostHandlers()

        End Set
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property HostHandlersSet As Boolean

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IsMidOperation As Boolean
        Get
            ' True for drag, size, pan and selection states. Normal, PlayingNote and
            ' DraggingInstrument are not counted as mid-operation.
            Return Me.MouseState = MouseStates.DraggingNote OrElse _
                   Me.MouseState = MouseStates.DraggingNoteSelection OrElse _
                   Me.MouseState = MouseStates.SizingNote OrElse _
                   Me.MouseState = MouseStates.SizingNoteSelection OrElse _
                   Me.MouseState = MouseStates.Panning OrElse _
                   Me.MouseState = MouseStates.SelectingNotes OrElse _
                   Me.MouseState = MouseStates.DraggingEvent OrElse _
                   Me.MouseState = MouseStates.DraggingEventSelection OrElse _
                   Me.MouseState = MouseStates.SizingEvent OrElse _
                   Me.MouseState = MouseStates.SizingEventSelection OrElse _
                   Me.MouseState = MouseStates.SelectingEvents OrElse _
                   Me.MouseState = MouseStates.SelectingNotesByTime OrElse _
                   Me.MouseState = MouseStates.SelectingEventsByTime OrElse _
                   Me.MouseState = MouseStates.SelectingNotesAndEventsByTime
        End Get
    End Property

#End Region

#Region "Beat Marker"

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ShowLineAtCursor As Boolean

#End Region

#Region "Drag"

    ''' <summary>
    ''' Screen coordinates from Control.MousePosition. The Update methods compare it with
    ''' Control.MousePosition, not with the client-relative e.Location.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property DragStartLocation As Point

    ''' <summary>
    ''' Latches True at the first mouse move away from DragStartLocation. Until then the Update
    ''' methods change nothing, so a plain click does not move or resize the note.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property DragHasMoved As Boolean

#End Region

#Region "Mod Keys"

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property IsMouseModNeutral As Boolean
        Get
            ' Each modifier test compares GetModKeyState with a single state. A combination such
            ' as Ctrl plus Shift matches none of them and so counts as neutral.
            Return Not (Me.IsMouseModAdd Or Me.IsMouseModRemove Or Me.IsMouseModChange)
        End Get
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property IsMouseModRemove As Boolean
        Get
            Return SMME.GetModKeyState = ModKeyStates.Shift
        End Get
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property IsMouseModAdd As Boolean
        Get
            Return SMME.GetModKeyState = ModKeyStates.Ctrl
        End Get
    End Property

    <Browsable(False), _
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property IsMouseModChange As Boolean
        Get
            Return SMME.GetModKeyState = ModKeyStates.Alt
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Cancels any operation first, so re-initialising cannot leave a note stuck in a dragging or
    ''' sizing state.
    ''' </summary>
    Private Sub Init_Interaction()
        Me.CancelMouseOperation()

        Me.MouseState = MouseStates.Normal
        Me.SelectionOrigin = Nothing

        Me._LocalCursor = Nothing
        Me._GlobalCursor = Nothing

        Me.LastMouseOverComponent = LayoutComponents.None

        With GlobalConfig
            Dim SnapMode As SnapModes = CInt(.Setting("SnapMode"))
            Dim SnapOn As Boolean = CBool(.Setting("SnapOn"))

            ' Reassigning through the properties runs their setters so the toolbar and menu match
            ' the config. The SnapMode setter forces SnapOn to True, so SnapOn must be assigned
            ' second to restore the saved value.
            Me.SnapMode = SnapMode
            Me.SnapOn = SnapOn
        End With

        ' Depends on the control already having a parent chain. Without one, FindHostForm returns
        ' Nothing and no host handlers are set.
        Me.HostForm = Me.FindHostForm

    End Sub

    ''' <summary>
    ''' Finds the host form for the pattern view
    ''' </summary>
    Private Function FindHostForm() As Form
        ' Walks up the Parent chain until a Form or the top is reached. DirectCast of Nothing
        ' yields Nothing when no form is found.
        Dim parent As Control = Me.Parent

        Do
            If parent Is Nothing Then Exit Do
            If TypeOf parent Is Form Then Exit Do
            parent = parent.Parent
        Loop

        Return DirectCast(parent, Form)

    End Function

    Private Sub CancelMouseOperation()
        Dim MouseState As MouseStates
        With Me

            Dim Invalidate As Boolean = False

            ' Only the states with a Cancel routine here are rolled back. DraggingInstrument is
            ' deliberately left alone.
            MouseState = CInt(.MouseState)
            If MouseState = MouseStates.DraggingNote Then
                Invalidate = True
                .CancelDragNote()
            ElseIf MouseState = MouseStates.DraggingNoteSelection Then
                Invalidate = True
                .CancelDragNoteSelection()
            ElseIf MouseState = MouseStates.SizingNote Then
                Invalidate = True
                .CancelSizeNote()
            ElseIf MouseState = MouseStates.SizingNoteSelection Then
                Invalidate = True
                .CancelSizeNoteSelection()

            ElseIf MouseState = MouseStates.DraggingEvent Then
                Invalidate = True
                .CancelDragEvent()
            ElseIf MouseState = MouseStates.SizingEvent Then
                Invalidate = True
                .CancelSizeEvent()

            ElseIf MouseState = MouseStates.DraggingInstrument Then
                'Do nothing.
            ElseIf MouseState = MouseStates.Panning Then
                Invalidate = True
                .CancelMousePan()
            ElseIf MouseState = MouseStates.SelectingNotes Then
                Invalidate = True
                .EndSelection(Nothing, True)
                .GlobalCursor = Nothing
            ElseIf MouseState = MouseStates.PlayingNote Then
                .EndPlayingNoteLabel()
            End If

            ' Runs for every state, since a cancelled drag or size may have changed the note range
            ' the scrollbars cover.
            .AdjustScrollbars()

            If Invalidate Then
                ' Fakes a button-less MouseMove at the current cursor position, so hover
                ' highlighting and the local cursor are recomputed for wherever the mouse now is.
                Dim loc As Point = .PointToClient(Cursor.Position)
                Dim e As New MouseEventArgs(MouseButtons.None, 0, loc.X, loc.Y, 0)
                .ctlPatternView_MouseMove(Me, e)
            End If

        End With
    End Sub

#Region " Drag Note "

    ''' <summary>
    ''' Clicking an unselected note drops the existing selection, so only this note moves. A
    ''' selected note keeps the selection intact.
    ''' </summary>
    Private Sub BeginDragNote(ByVal Note As NoteObject, ByVal CursorLocation As Point)

        'Clears removes the selection other notes if this note
        'becomes selected
        If Not Note.IsSelected Then Me.SelectedNotes.Clear()

        Me.DragStartLocation = Control.MousePosition
        Me.DragHasMoved = False

        ' Offset of the cursor from the note's top-left corner, for example cursor (130,40) on a
        ' note drawn at (100,32) gives (30,8). Update uses the X part so the note does not jump to
        ' put its start under the cursor.
        Me.NoteGrabOffset = Point.Subtract(CursorLocation, GetNoteClientRect(Note).Location)
        Me.MouseState = MouseStates.DraggingNote
        Note.State = NoteObject.NoteStates.Dragging
        Me.ChangingNote = Note
        ' The backup is what CancelDragNote merges back to undo the drag.
        Me.SavedNoteState = Note.MakeBackupCopy

        ' Remembers the grabbed note's properties. EndDragNote overwrites them with the final
        ' values.
        Me.LastNoteLength = Note.Length
        Me.LastNoteVolume = Note.Volume
        Me.LastNoteRing = Note.Ring

        Me.GlobalCursor = Cursors.SizeAll

    End Sub

    Private Sub BeginDragNoteSelection(ByVal Note As NoteObject, ByVal CursorLocation As Point)
        ' The caller must only use this for a note that is part of the current selection.
        If Not Note.IsSelected Then Throw New Exception("Note not in selection")

        Me.DragStartLocation = Control.MousePosition
        Me.DragHasMoved = False

        Me.NoteGrabOffset = Point.Subtract(CursorLocation, GetNoteClientRect(Note).Location)
        Me.MouseState = MouseStates.DraggingNoteSelection
        Me.ChangingNote = Note
        Me.SavedNoteState = Note.MakeBackupCopy

        Me.ChangingSelectedNotes = New NoteSelectionList(False)
        Me.SavedSelectedNoteStates = New NoteSelectionList(False)

        Dim n As NoteObject

        For Each n In SelectedNotes
            n.State = NoteObject.NoteStates.Dragging
            Me.ChangingSelectedNotes.Add(n)
            Me.SavedSelectedNoteStates.Add(n.MakeBackupCopy)
        Next

        Me.LastNoteLength = Note.Length
        Me.LastNoteVolume = Note.Volume
        Me.LastNoteRing = Note.Ring

        Me.GlobalCursor = Cursors.SizeAll

    End Sub

    Private Sub UpdateDragNote(ByVal e As MouseEventArgs)

        If Not Me.DragHasMoved Then
            If DragStartLocation.X = Control.MousePosition.X Then
                If DragStartLocation.Y = Control.MousePosition.Y Then
                    Return
                End If
            End If

            Me.DragHasMoved = True

        End If

        ' Only X is corrected by the grab offset. Y is the raw cursor Y, so the pitch follows the
        ' cursor row directly.
        Dim RawLocation As New Point(e.Location.X - Me.NoteGrabOffset.X, e.Location.Y)

        Dim NewLocation As Point = Me.ClientPtToNoteLocation(RawLocation)
        Dim tick As Integer

        'Get the new tick
        tick = Me.GetSnappedValue(NewLocation.X, False)
        ' Keeps the whole note inside the roll. For example, with RollLength 768 and Length 96, a
        ' snapped tick of 700 becomes 672 and a tick of -20 becomes 0.
        If tick < 0 Then
            tick = 0
        ElseIf tick > (Me.RollLength - Me.ChangingNote.Length) Then
            tick = Me.RollLength - Me.ChangingNote.Length
        End If
        'Check if it fits.
        tick = Me.FindNoteFit(CUShort(tick), Me.ChangingNote.Length)

        If tick <> -1 Then
            Me.ChangingNote.Tick = tick
            Dim NewValue As Integer = NewLocation.Y
            Me.ChangingNote.NoteValue = NewValue

            ' Runs after NoteValue changes, so the range check sees the new pitch.
            Me.CheckNoteRangeForDrag(NewValue)
        End If

        Me.InvalidateOuterRoll()

    End Sub

    Private Sub UpdateDragNoteSelection(ByVal e As MouseEventArgs)
        If Not Me.DragHasMoved Then
            If DragStartLocation.X = Control.MousePosition.X Then
                If DragStartLocation.Y = Control.MousePosition.Y Then
                    Return
                End If
            End If

            Me.DragHasMoved = True

        End If

        Dim RawLocation As New Point(e.Location.X - Me.NoteGrabOffset.X, e.Location.Y)
        Dim NewLocation As Point = Me.ClientPtToNoteLocation(RawLocation)

        Dim NewTick As Integer = Me.GetSnappedValue(NewLocation.X, False)

        ' Offsets are measured from the anchor's saved state, not its current one. Each move sets
        ' absolute positions, so repeated updates cannot accumulate rounding drift.
        Dim NewRelTick As Integer = NewTick - Me.SavedNoteState.Tick
        Dim NewRelTone As Integer = NewLocation.Y - Me.SavedNoteState.NoteValue

        ' Bounds are chosen so the whole group stays within tick 0 to RollLength and note value
        ' -128 to 198. For example, if the earliest selected note starts at tick 32, MinRelTick is
        ' -32, and a requested shift of -48 is clamped to -32 for every note.
        Dim MinRelTick As Integer = 0 - Me.SavedSelectedNoteStates.MinTicks
        Dim MaxRelTick As Integer = Me.RollLength - Me.SavedSelectedNoteStates.MaxTicks
        Dim MinRelTone As Integer = -128 - Me.SavedSelectedNoteStates.MinNoteValue
        Dim MaxRelTone As Integer = 198 - Me.SavedSelectedNoteStates.MaxNoteValue

        If NewRelTick < MinRelTick Then
            NewRelTick = MinRelTick
        ElseIf NewRelTick > MaxRelTick Then
            NewRelTick = MaxRelTick
        End If

        If NewRelTone < MinRelTone Then
            NewRelTone = MinRelTone
        ElseIf NewRelTone > MaxRelTone Then
            NewRelTone = MaxRelTone
        End If

        For I As Integer = 0 To Me.ChangingSelectedNotes.Count - 1
            ' Each note is rebuilt from its own backup plus the shared offsets, which keeps the
            ' notes' relative spacing exactly.
            Me.ChangingSelectedNotes(I).Tick = Me.SavedSelectedNoteStates(I).Tick + NewRelTick
            Me.ChangingSelectedNotes(I).NoteValue = Me.SavedSelectedNoteStates(I).NoteValue + NewRelTone
        Next

        Me.InvalidateOuterRoll()

    End Sub

    ''' <summary>
    ''' Commits the drag by keeping the note's new values. Only interaction state is cleared, and
    ''' the last length, volume and ring are taken from the moved note.
    ''' </summary>
    Private Sub EndDragNote()

        Me.DragStartLocation = New Point
        Me.DragHasMoved = False
        Me.ChangingNote.State = NoteObject.NoteStates.Normal
        Me.MouseState = MouseStates.Normal
        Me.LastNoteLength = Me.ChangingNote.Length
        Me.LastNoteVolume = Me.ChangingNote.Volume
        Me.LastNoteRing = Me.ChangingNote.Ring
        Me.ChangingNote = Nothing
        Me.SavedNoteState = Nothing
        ' The backing field is written directly because Point is a structure. Setting X through
        ' the property would only change a returned copy.
        Me._NoteGrabOffset.X = 0
        Me._NoteGrabOffset.Y = 0

        Me.GlobalCursor = Nothing

        ' CheckNoteRange and AdjustScrollbars run after the note is released, so the view can grow
        ' or shrink to the final position.
        Me.CheckNoteRange()
        Me.AdjustScrollbars()
        Me.InvalidateOuterRoll()

    End Sub

    Private Sub EndDragNoteSelection()

        Me.DragStartLocation = New Point
        Me.DragHasMoved = False

        Dim n As NoteObject
        For Each n In Me.ChangingSelectedNotes
            n.State = NoteObject.NoteStates.Normal
        Next

        Me.MouseState = MouseStates.Normal
        ' The Last values come from the anchor note only, not from the other selected notes.
        Me.LastNoteLength = Me.ChangingNote.Length
        Me.LastNoteVolume = Me.ChangingNote.Volume
        Me.LastNoteRing = Me.ChangingNote.Ring
        Me.ChangingNote = Nothing
        Me.SavedNoteState = Nothing
        Me.ChangingSelectedNotes.Clear()
        Me.ChangingSelectedNotes = Nothing
        Me.SavedSelectedNoteStates.Clear()
        Me.SavedSelectedNoteStates = Nothing
        Me._NoteGrabOffset.X = 0
        Me._NoteGrabOffset.Y = 0


        Me.GlobalCursor = Nothing

        Me.CheckNoteRange()
        Me.AdjustScrollbars()
        Me.InvalidateOuterRoll()

    End Sub

    Private Sub CancelDragNote()

        Me.DragStartLocation = New Point
        Me.DragHasMoved = False
        Me.ChangingNote.State = NoteObject.NoteStates.Normal
        Me.MouseState = MouseStates.Normal
        ' The backup must be merged back before ChangingNote is cleared, since that reference is
        ' the only link to the note being restored.
        Me.ChangingNote.MergeBackupState(Me.SavedNoteState)
        Me.ChangingNote = Nothing
        Me.SavedNoteState = Nothing
        Me._NoteGrabOffset.X = 0
        Me._NoteGrabOffset.Y = 0

        Me.GlobalCursor = Nothing

        Me.InvalidateOuterRoll()

    End Sub

    Private Sub CancelDragNoteSelection()

        Me.DragStartLocation = New Point
        Me.DragHasMoved = False
        Me.MouseState = MouseStates.Normal

        For I As Integer = 0 To Me.ChangingSelectedNotes.Count - 1
            Me.ChangingSelectedNotes(I).State = NoteObject.NoteStates.Normal
            ' Restores each note from the backup at the same index, relying on the pairing made in
            ' BeginDragNoteSelection.
            Me.ChangingSelectedNotes(I).MergeBackupState(Me.SavedSelectedNoteStates(I))
        Next

        Me.ChangingSelectedNotes.Clear()
        Me.ChangingSelectedNotes = Nothing
        Me.SavedSelectedNoteStates.Clear()
        Me.SavedSelectedNoteStates = Nothing

        Me.ChangingNote = Nothing
        Me.SavedNoteState = Nothing

        Me._NoteGrabOffset.X = 0
        Me._NoteGrabOffset.Y = 0

        Me.GlobalCursor = Nothing

        Me.InvalidateOuterRoll()

    End Sub

#End Region

#Region "Sizing Notes"

    ''' <summary>
    ''' Unlike a drag, no grab offset or global cursor is set. LastNoteLength is not recorded here
    ''' because length is the value being changed.
    ''' </summary>
    Private Sub BeginSizeNote(ByVal Note As NoteObject)

        'Clears removes the selection other notes if this note
        'becomes selected
        If Not Note.IsSelected Then Me.SelectedNotes.Clear()

        Me.DragStartLocation = Control.MousePosition
        Me.DragHasMoved = False
        Me.MouseState = MouseStates.SizingNote
        Note.State = NoteObject.NoteStates.Sizing

        Me.LastNoteVolume = Note.Volume
        Me.LastNoteRing = Note.Ring

        Me.ChangingNote = Note
        Me.SavedNoteState = Note.MakeBackupCopy

    End Sub

    Private Sub BeginSizeNoteSelection(ByVal Note As NoteObject)
        ' As with the selection drag, the anchor note must already be selected.
        If Not Note.IsSelected Then Throw New Exception("Note not in selection")

        Me.DragStartLocation = Control.MousePosition
        Me.DragHasMoved = False
        Me.MouseState = MouseStates.SizingNoteSelection

        Me.ChangingNote = Note
        Me.SavedNoteState = Note.MakeBackupCopy

        Me.ChangingSelectedNotes = New NoteSelectionList(False)
        Me.SavedSelectedNoteStates = New NoteSelectionList(False)

        Dim n As NoteObject

        For Each n In SelectedNotes
            n.State = NoteObject.NoteStates.Sizing
            Me.ChangingSelectedNotes.Add(n)
            Me.SavedSelectedNoteStates.Add(n.MakeBackupCopy)
        Next

        Me.LastNoteVolume = Note.Volume
        Me.LastNoteRing = Note.Ring

    End Sub

    Private Sub UpdateSizeNote(ByVal e As MouseEventArgs)

        If Not Me.DragHasMoved Then
            If DragStartLocation.X = Control.MousePosition.X Then
                If DragStartLocation.Y = Control.MousePosition.Y Then
                    Return
                End If
            End If

            Me.DragHasMoved = True

        End If

        With Me
            Dim tick As Integer = .ClientXToTick(e.Location.X)

            'Get the new length
            Dim NewLength As Integer = Me.GetSnappedValue(tick - .ChangingNote.Tick, True)

            ' A cursor left of the note's start gives a length of 1 rather than a negative note.
            ' For example, a note at tick 192 in a 768-tick roll is capped at length 576.
            If NewLength < 1 Then
                NewLength = 1
            ElseIf NewLength > (.RollLength - .ChangingNote.Tick) Then
                NewLength = .RollLength - .ChangingNote.Tick
            End If

            .ChangingNote.Length = NewLength
            .InvalidateOuterRoll()

        End With
    End Sub

#End Region


End Class
End Namespace
