' Mouse-driven editing for the roll and event views: moving and resizing notes and events,
' panning, rubber-band note selection, placing new notes and events, and searching for a start
' tick where a note or event does not overlap others. Each gesture is a set of Begin, Update, End
' and Cancel methods that share the control's drag fields: MouseState, DragStartLocation,
' DragHasMoved, ChangingNote or ChangingEvent, the saved backup states and GlobalCursor. Begin
' fills those fields, Update reads them on each mouse move, and End or Cancel reads them one last
' time and then clears them. So Begin must run before the others, and End or Cancel must run only
' once. End keeps the edited object's values as defaults for the next new object, while Cancel
' restores the backup. The file also routes mouse-down and enter/leave calls to each layout
' region, keeps the status bar and tool buttons up to date, and adds or removes handlers on the
' host form.
#Region " Imports "

Imports System
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports SMME.Common
Imports SMME.Interfaces
Imports SMME.Project

#End Region

Namespace Controls
    Partial Public Class ctlPatternView
        Inherits System.Windows.Forms.Control

        ''' <summary>
        ''' Resizes every note in ChangingSelectedNotes by the same signed amount, measured from the
        ''' saved state of the grabbed note, so the notes keep their relative lengths. The new
        ''' lengths are always computed from the saved lengths, not the current ones, so repeated
        ''' mouse moves do not add up.
        ''' </summary>
        Private Sub UpdateSizeNoteSelection(ByVal e As MouseEventArgs)
            Dim rawNewLength As Integer
            Dim snappedNewLength As Integer
            Dim minLength As Integer
            Dim maxLength As Integer

            ' DragStartLocation holds a screen position taken from MousePosition, so it is
            ' compared with MousePosition rather than with e.Location. Until the pointer has moved
            ' at least once, a plain click changes nothing.
            If Not Me.DragHasMoved Then
                If Not Me.DragStartLocation.X = MousePosition.X OrElse Not Me.DragStartLocation.Y = MousePosition.Y Then
                    Me.DragHasMoved = True
                Else
                    Return
                End If
            End If

            ' The cursor tick is turned into an offset from the grabbed note's saved start and
            ' then snapped with NonZero set. With snapping on, that offset is never less than one
            ' interval.
            Dim clickTick As Integer = Me.ClientXToTick(e.Location.X)
            Dim snappedClickTick As Integer = GetSnappedValue(clickTick - Me.SavedNoteState.Tick, True)

            ' Turns the grabbed note's requested length into a delta from its saved length. With
            ' snapping off, a saved note at tick 96 with length 48 and a cursor at tick 200 gives
            ' an offset of 104 and a delta of +56.
            rawNewLength = snappedClickTick - Me.SavedNoteState.Length

            ' The lower bound keeps a note whose saved length equals MinLength at length 1 or
            ' more. For example, MinLength 24 gives minLength -23. The upper bound uses RollLength
            ' minus MaxTicks.
            minLength = -Me.SavedSelectedNoteStates.MinLength + 1
            maxLength = RollLength - Me.SavedSelectedNoteStates.MaxTicks

            ' The maximum is applied after the minimum, so if the two bounds cross, the maximum
            ' wins.
            If rawNewLength < minLength Then rawNewLength = minLength
            If rawNewLength > maxLength Then rawNewLength = maxLength

            'At this point we've limited the requested size to somewhere within the extents of the notes.

            For i As Integer = 0 To Me.ChangingSelectedNotes.Count - 1
                ' ChangingSelectedNotes and SavedSelectedNoteStates are read by the same index.
                ' Both lists must hold the same number of entries, in the same order.
                Me.ChangingSelectedNotes(i).Length = Me.SavedSelectedNoteStates(i).Length + rawNewLength
            Next

            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' Commits a single-note resize. The length is already on the note, so this only clears the
        ''' drag state and records defaults for later notes.
        ''' </summary>
        Private Sub EndSizeNote()
            Me.DragStartLocation = Nothing
            Me.DragHasMoved = False
            Me.ChangingNote.State = NoteObject.NoteStates.Normal
            Me.MouseState = MouseStates.Normal
            ' These values become the length, volume, ring and channel that CreateNewNote gives
            ' the next note. That is why they are read before ChangingNote is cleared below.
            Me.LastNoteLength = Me.ChangingNote.Length
            Me.LastNoteVolume = Me.ChangingNote.Volume
            Me.LastNoteRing = Me.ChangingNote.Ring
            Me.CurrentChannel = Me.ChangingNote.Channel
            Me.SavedNoteState = Nothing
            Me.ChangingNote = Nothing
            Me.GlobalCursor = Nothing
            ' The resized note may now reach a different range, so the range check and the
            ' scrollbars are refreshed before repainting.
            Me.CheckNoteRange()
            Me.AdjustScrollbars()
            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' Commits a resize of a whole selection. Every changed note goes back to the Normal state,
        ''' and only the grabbed ChangingNote supplies the defaults for new notes.
        ''' </summary>
        Private Sub EndSizeNoteSelection()
            Me.DragStartLocation = Nothing
            Me.DragHasMoved = False
            For Each nt As NoteObject In Me.ChangingSelectedNotes
                nt.State = NoteObject.NoteStates.Normal
            Next
            Me.MouseState = MouseStates.Normal
            Me.LastNoteLength = Me.ChangingNote.Length
            Me.LastNoteVolume = Me.ChangingNote.Volume
            Me.LastNoteRing = Me.ChangingNote.Ring
            Me.CurrentChannel = Me.ChangingNote.Channel
            Me.SavedNoteState = Nothing
            Me.ChangingNote = Nothing
            ' Both parallel lists are emptied and released, so a later selection resize must build
            ' them again.
            Me.ChangingSelectedNotes.Clear()
            Me.ChangingSelectedNotes = Nothing
            Me.SavedSelectedNoteStates.Clear()
            Me.SavedSelectedNoteStates = Nothing
            Me.GlobalCursor = Nothing
            Me.CheckNoteRange()
            Me.AdjustScrollbars()
            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' Undoes a single-note resize by merging the backup taken at the start of the drag back
        ''' into the note. The Last* defaults are left as they were, and the scrollbars are not
        ''' refreshed because the note's earlier extent comes back.
        ''' </summary>
        Private Sub CancelSizeNote()
            Me.DragStartLocation = Nothing
            Me.DragHasMoved = False
            Me.ChangingNote.State = NoteObject.NoteStates.Normal
            Me.MouseState = MouseStates.Normal
            Me.ChangingNote.MergeBackupState(Me.SavedNoteState)
            Me.ChangingNote = Nothing
            Me.SavedNoteState = Nothing
            Me.GlobalCursor = Nothing
            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' Undoes a selection resize. Each note gets back its own backup, and ChangingNote and
        ''' SavedNoteState are cleared too.
        ''' </summary>
        Private Sub CancelSizeNoteSelection()
            Me.DragStartLocation = Nothing
            Me.DragHasMoved = False
            Me.MouseState = MouseStates.Normal
            For i As Integer = 0 To Me.ChangingSelectedNotes.Count - 1
                Me.ChangingSelectedNotes(i).State = NoteObject.NoteStates.Normal
                ' The restore has to happen in this loop, before the lists are cleared below.
                ' After that the backups can no longer be matched to their notes.
                Me.ChangingSelectedNotes(i).MergeBackupState(Me.SavedSelectedNoteStates(i))
            Next
            Me.ChangingSelectedNotes.Clear()
            Me.ChangingSelectedNotes = Nothing
            Me.SavedSelectedNoteStates.Clear()
            Me.SavedSelectedNoteStates = Nothing
            Me.ChangingNote = Nothing
            Me.SavedNoteState = Nothing
            Me.GlobalCursor = Nothing
            Me.InvalidateOuterRoll()
        End Sub

#Region " Event Dragging " '

        ''' <summary>
        ''' Starts moving an event. It records where inside the event the pointer grabbed it and
        ''' takes a backup so that CancelDragEvent can restore it.
        ''' </summary>
        Private Sub BeginDragEvent(ByVal [Event] As EventObject, ByVal CursorLocation As Point)
            ' Grabbing an event that is not already selected drops the current event selection.
            If Not [Event].IsSelected Then Me.SelectedEvents.Clear()
            ' This is a screen position, like the MousePosition checks in the Update methods.
            Me.DragStartLocation = MousePosition
            Me.DragHasMoved = False

            ' For example, a click at client X 130 on an event whose rectangle starts at X 100
            ' gives an offset of 30. UpdateDragEvent subtracts it so the event's left edge stays
            ' 30 pixels to the left of the pointer.
            Me.EventGrabOffset = Point.Subtract(CursorLocation, GetEventClientRect([Event]).Location)
            Me.MouseState = MouseStates.DraggingEvent
            [Event].State = EventObject.EventStates.Dragging
            Me.ChangingEvent = [Event]
            ' Keeps a copy of the event as it was before the drag. CancelDragEvent merges it back.
            Me.SavedEventState = [Event].MakeBackupCopy()
            Me.LastEventLength = [Event].Length
            Me.GlobalCursor = Cursors.SizeAll
        End Sub

        ''' <summary>
        ''' Moves the event that is being dragged. The new tick is taken from the pointer's X,
        ''' adjusted by the grab offset, and is snapped and clamped before it is set.
        ''' </summary>
        Private Sub UpdateDragEvent(ByVal e As MouseEventArgs)
            Dim rawNewTick As Integer
            Dim snappedNewTick As Integer

            If Not Me.DragHasMoved Then
                If Not Me.DragStartLocation.X = MousePosition.X OrElse Not Me.DragStartLocation.Y = MousePosition.Y Then
                    Me.DragHasMoved = True
                Else
                    Return
                End If
            End If

            ' Only X is adjusted by the grab offset. Y is passed through unchanged.
            Dim location As Point = New Point(e.Location.X - Me.EventGrabOffset.X, e.Location.Y)

            rawNewTick = ClientPtToEventLocation(location)
            snappedNewTick = GetSnappedValue(rawNewTick)

            DebugWindow_SetValue("NST1", snappedNewTick)

            ' Keeps the whole event inside the roll. For example, with RollLength 384 and an event
            ' length of 48, any snapped tick above 336 becomes 336 and any negative tick becomes
            ' 0.
            If snappedNewTick < 0 Then
                snappedNewTick = 0
            ElseIf snappedNewTick > RollLength - Me.ChangingEvent.Length Then
                DebugWindow_SetValue("RollLength", RollLength)
                DebugWindow_SetValue("ChangingEvent.Length", Me.ChangingEvent.Length)
                snappedNewTick = RollLength - Me.ChangingEvent.Length
            End If

            DebugWindow_SetValue("NST2", snappedNewTick)

            ' The tick is written straight onto the live event. The backup from BeginDragEvent is
            ' the only way back to the old position.
            Me.ChangingEvent.Tick = snappedNewTick

            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' Commits an event move, keeps its length as the default for new events, and resets the
        ''' grab offset.
        ''' </summary>
        Private Sub EndDragEvent()
            Me.DragStartLocation = Nothing
            Me.DragHasMoved = False
            Me.ChangingEvent.State = EventObject.EventStates.Normal
            Me.MouseState = MouseStates.Normal
            Me.LastEventLength = Me.ChangingEvent.Length
            Me.ChangingEvent = Nothing
            Me.SavedEventState = Nothing
            ' The backing field is written directly because Point is a structure. Assigning X or Y
            ' through a property would only change a copy.
            Me._EventGrabOffset.X = 0
            Me._EventGrabOffset.Y = 0
            Me.GlobalCursor = Nothing
            ' In Instrument view mode the event's new position can change the lengths shown in the
            ' UI, so they are recalculated before the scrollbars are adjusted.
            If EventViewMode = EventViewModes.Instrument Then EventView_Instrument_CalcUiLengths()
            Me.AdjustScrollbars()
            Me.InvalidateOuterRoll()
        End Sub

        Private Sub CancelDragEvent()
            Me.DragStartLocation = Nothing
            Me.DragHasMoved = False
            Me.ChangingEvent.State = EventObject.EventStates.Normal
            Me.MouseState = MouseStates.Normal
            Me.ChangingEvent.MergeBackupState(Me.SavedEventState)
            Me.ChangingEvent = Nothing
            Me.SavedEventState = Nothing
            Me._EventGrabOffset.X = 0
            Me._EventGrabOffset.Y = 0
            Me.GlobalCursor = Nothing
            Me.InvalidateOuterRoll()
        End Sub

#End Region

#Region " Event Size-dragging " '

        ''' <summary>
        ''' Starts resizing an event by putting it in the Sizing state and taking a backup. Unlike
        ''' BeginDragEvent, this sets no grab offset and no cursor.
        ''' </summary>
        Private Sub BeginSizeEvent(ByVal [Event] As EventObject, ByVal CursorLocation As Point)
            If Not [Event].IsSelected Then Me.SelectedNotes.Clear()
            Me.DragStartLocation = MousePosition
            Me.DragHasMoved = False

            Me.MouseState = MouseStates.SizingEvent
            [Event].State = EventObject.EventStates.Sizing
            Me.ChangingEvent = [Event]
            Me.SavedEventState = [Event].MakeBackupCopy()

        End Sub

        ''' <summary>
        ''' Sets the event's length from the distance between its start tick and the pointer. The
        ''' start tick stays fixed.
        ''' </summary>
        Private Sub UpdateSizeEvent(ByVal e As MouseEventArgs)
            Dim rawNewLength As Integer
            Dim snappedNewLength As Integer

            If Not Me.DragHasMoved Then
                If Not Me.DragStartLocation.X = MousePosition.X OrElse Not Me.DragStartLocation.Y = MousePosition.Y Then
                    Me.DragHasMoved = True
                Else
                    Return
                End If
            End If

            Dim clickTick As Integer = Me.ClientXToTick(e.Location.X)
            ' NonZero snapping keeps the snapped length at one interval or more while snapping is
            ' on. With snapping off, the raw offset is passed through.
            Dim snappedClickMeasure As Integer = GetSnappedValue(clickTick - Me.ChangingEvent.Tick, True)

            rawNewLength = snappedClickMeasure

            ' For example, with the event at tick 100 and snapping off, a pointer at tick 130
            ' gives length 30, while a pointer at tick 90 gives -10, which is raised to 1. The
            ' upper bound stops the event from running past RollLength.
            If rawNewLength < 1 Then
                rawNewLength = 1
            ElseIf rawNewLength > RollLength - Me.ChangingEvent.Tick Then
                rawNewLength = RollLength - Me.ChangingEvent.Tick
            End If

            Me.ChangingEvent.Length = rawNewLength

            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' Commits an event resize and records its length and channel as defaults. Only the event
        ''' view is repainted.
        ''' </summary>
        Private Sub EndSizeEvent()
            Me.DragStartLocation = Nothing
            Me.DragHasMoved = False
            Me.ChangingEvent.State = EventObject.EventStates.Normal
            Me.MouseState = MouseStates.Normal
            Me.LastEventLength = Me.ChangingEvent.Length
            Me.CurrentChannel = Me.ChangingEvent.Channel
            Me.SavedEventState = Nothing
            Me.ChangingEvent = Nothing
            Me.GlobalCursor = Nothing
            Me.InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Undoes an event resize by merging the backup taken in BeginSizeEvent back into the
        ''' event.
        ''' </summary>
        Private Sub CancelSizeEvent()
            Me.DragStartLocation = Nothing
            Me.DragHasMoved = False
            Me.ChangingEvent.State = EventObject.EventStates.Normal
            Me.MouseState = MouseStates.Normal
            Me.ChangingEvent.MergeBackupState(Me.SavedEventState)
            Me.SavedEventState = Nothing
            Me.ChangingEvent = Nothing
            Me.GlobalCursor = Nothing
            Me.InvalidateOuterRoll()
        End Sub

#End Region

        ''' <summary>
        ''' Rounds a tick value to the current snap grid. The interval is a fraction of
        ''' TicksPerMeasure, and it is a Single, so divisions that don't come out even keep their
        ''' fraction.
        ''' </summary>
        Private Function GetSnappedValue(ByVal Value As Integer, Optional ByVal NonZero As Boolean = False) As Integer
            Dim Interval As Single = 1

            If Me.SnapOn Then
                Select Case Me.SnapMode
                    Case SnapModes.Bar
                        ' For example, with 192 ticks per measure the intervals are: Bar 192, Beat
                        ' 48, HalfBeat 24, ThirdBeat 16, QuarterBeat 12, SixthBeat 8, EighthBeat
                        ' 6.
                        Interval = Me.TicksPerMeasure
                    Case SnapModes.Beat
                        Interval = Me.TicksPerMeasure / 4
                    Case SnapModes.HalfBeat
                        Interval = Me.TicksPerMeasure / 8
                    Case SnapModes.ThirdBeat
                        Interval = Me.TicksPerMeasure / 12
                    Case SnapModes.QuarterBeat
                        Interval = Me.TicksPerMeasure / 16
                    Case SnapModes.SixthBeat
                        Interval = Me.TicksPerMeasure / 24
                    Case SnapModes.EighthBeat
                        Interval = Me.TicksPerMeasure / 32

                    Case Else
                        ' Any SnapMode value not listed above is treated as an error instead of
                        ' falling back to no snapping.
                        Throw New Exception("invalid snap mode")
                End Select

                If NonZero Then
                    ' With NonZero set, the result is never less than one interval, even for zero
                    ' or negative input. The resize methods depend on this to avoid zero-length
                    ' sizes.
                    Return CInt(Math.Max(Interval, Math.Round(GetClosestInterval(Value, Interval))))
                Else
                    Return CInt(Math.Round(GetClosestInterval(Value, Interval)))
                End If
            Else
                ' With snapping off, the value is returned as is, so NonZero has no effect and
                ' callers must do their own clamping.
                Return Value
            End If
        End Function

        ''' <summary>
        ''' Pans only when the virtual roll is larger than the client area in at least one
        ''' direction. It stores both the pointer position and the scroll position at the start so
        ''' that each move is worked out from fixed origins.
        ''' </summary>
        Private Sub BeginMousePan(ByVal CursorLocation As Point)
            If Me.VirtualRollRect.Width > Me.ClientSize.Width _
              Or Me.VirtualRollRect.Height > Me.ClientSize.Height Then
                ' The backing fields are written directly because these origins are Point
                ' structures.
                Me._PanClickOrigin.X = CursorLocation.X
                Me._PanClickOrigin.Y = CursorLocation.Y

                Me._PanRollOrigin.X = Me.ScrollX
                Me._PanRollOrigin.Y = Me.ScrollY

                Me.GlobalCursor = Cursors.Hand

                Me.MouseState = MouseStates.Panning
            End If
        End Sub

        ''' <summary>
        ''' Scrolls each axis on its own, and only along an axis where the virtual roll is larger
        ''' than the client area.
        ''' </summary>
        Private Sub UpdateMousePan(ByVal e As MouseEventArgs)
            If Me.VirtualRollRect.Width > Me.ClientSize.Width Then
                Dim offsetX As Integer = e.X - Me.PanClickOrigin.X
                ' Dragging moves the content with the pointer, so the scroll position goes the
                ' opposite way. For example, a scroll origin of 200 and a drag from X 300 to X 350
                ' gives ScrollX 150.
                Dim newScrollX As Integer = Me.PanRollOrigin.X - offsetX

                If newScrollX < 0 Then
                    newScrollX = 0
                End If
                ' Clamps so the visible roll rectangle never goes past the end of the virtual
                ' roll.
                If newScrollX + Me.RollViewRect.Width > Me.VirtualRollRect.Width Then
                    newScrollX = Me.VirtualRollRect.Width - Me.RollViewRect.Width
                End If

                Me.ScrollX = newScrollX
                ' The scrollbar is set to the same value so that it matches the panned view.
                Me.HorzScrollbar.Value = Me.ScrollX
            End If

            If Me.VirtualRollRect.Height > Me.ClientSize.Height Then
                Dim offsetY As Integer = e.Y - Me.PanClickOrigin.Y
                Dim newScrollY As Integer = Me.PanRollOrigin.Y - offsetY

                If newScrollY < 0 Then
                    newScrollY = 0
                End If
                If newScrollY + Me.RollViewRect.Height > Me.VirtualRollRect.Height Then
                    newScrollY = Me.VirtualRollRect.Height - Me.RollViewRect.Height
                End If

                Me.ScrollY = newScrollY
                Me.VertScrollbar.Value = Me.ScrollY
            End If

            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' The scroll offsets were already applied during the moves, so ending a pan only resets
        ''' the state and the cursor.
        ''' </summary>
        Private Sub EndMousePan()
            Me.MouseState = MouseStates.Normal
            Me.GlobalCursor = Nothing
            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' Goes back to the scroll position saved in BeginMousePan, on both axes, whichever axes
        ''' actually moved.
        ''' </summary>
        Private Sub CancelMousePan()
            Me.ScrollX = Me.PanRollOrigin.X
            Me.HorzScrollbar.Value = Me.PanRollOrigin.X

            Me.ScrollY = Me.PanRollOrigin.Y
            Me.VertScrollbar.Value = Me.PanRollOrigin.Y

            Me.MouseState = MouseStates.Normal
            Me.GlobalCursor = Nothing

            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' Works out the note value under the pointer's Y in the note label panel and keeps it
        ''' while the button is held, so the label can be drawn as playing.
        ''' </summary>
        Private Sub BeginPlayingNoteLabel(ByVal CursorLocation As Point)
            Dim noteValue As Integer = Me.ClientYToNoteValue(CursorLocation.Y)

            Me.MouseState = MouseStates.PlayingNote
            Me.NoteValueBeingPlayed = noteValue
            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' Clears the note value that was being played and returns the mouse to the Normal state.
        ''' </summary>
        Private Sub EndPlayingNoteLabel()
            Me.MouseState = MouseStates.Normal
            Me.NoteValueBeingPlayed = Nothing
            Me.InvalidateOuterRoll()
        End Sub

#Region " Object creation " '

        ''' <summary>
        ''' Adds a new note at the pointer with the last used length, volume, ring and channel. It
        ''' then starts dragging it right away, so the note follows the pointer until the button is
        ''' released.
        ''' </summary>
        Private Sub CreateNewNote(ByVal CursorLocation As Point, _
                                       Optional ByVal ForceNoSnapping As Boolean = False)
            Dim location As Point = Me.ClientPtToNoteLocation(CursorLocation)
            Dim note As NoteObject

            ' this is only set by the beginning of size-drag so that the 1st click
            ' when placing a new note doesn't grab the real edge and scale the note
            ' after it has complete the 2nd click
            Me._NoteGrabOffset.X = 0
            Me._NoteGrabOffset.Y = 0

            ' Only location.X is snapped. location.Y is used as it comes from
            ' ClientPtToNoteLocation.
            If ForceNoSnapping Then
                note = New NoteObject(ProjectPattern, location.Y, location.X, Me.LastNoteLength, Me.CurrentChannel)
            Else
                note = New NoteObject(ProjectPattern, location.Y, Me.GetSnappedValue(location.X), Me.LastNoteLength, Me.CurrentChannel)
            End If

            ' Volume and ring come from the last committed resize, so new notes match the most
            ' recently edited one.
            note.Volume = Me.LastNoteVolume
            note.Ring = Me.LastNoteRing
            Me.AddNote(note)

            ' The new note is already in the pattern before the drag starts. Cancelling that drag
            ' restores its first position; it does not remove the note.
            Me.BeginDragNote(note, CursorLocation)
        End Sub

        ''' <summary>
        ''' Adds a new event of the given type at the pointer and starts dragging it.
        ''' </summary>
        Private Sub CreateNewEvent(ByVal CursorLocation As Point, _
                           ByVal EventType As SMME.Project.EventTypes, _
                           Optional ByVal ForceNoSnapping As Boolean = False, _
                           Optional ByVal Length As Integer = -1)
            ' -1 is the marker for 'use the last event length'. Any other value is used as given.
            If Length = -1 Then Length = Me.LastEventLength

            Dim location As Integer = Me.ClientPtToEventLocation(CursorLocation)
            Dim [Event] As EventObject

            ' this is only set by the beginning of size-drag so that the 1st click
            ' when placing a new note doesn't grab the real edge and scale the note
            ' after it has complete the 2nd click
            Me._EventGrabOffset.X = 0
            Me._EventGrabOffset.Y = 0

            If ForceNoSnapping Then
                ' The length is converted with CByte, so it must be within 0 to 255. Larger or
                ' negative values throw an OverflowException.
                [Event] = New EventObject(ProjectPattern, location, CByte(Length), EventType, Me.CurrentChannel, Nothing)
            Else
                [Event] = New EventObject(ProjectPattern, Me.GetSnappedValue(location), CByte(Length), EventType, Me.CurrentChannel, Nothing)
            End If

            Me.AddEventObject([Event])

            ' Like CreateNewNote, the new event starts out being dragged, so it follows the
            ' pointer until release.
            Me.BeginDragEvent([Event], CursorLocation)
        End Sub

#End Region

        ''' <summary>
        ''' Starts a rubber-band selection from the pointer position. Notes are actually added only
        ''' in EndSelection.
        ''' </summary>
        Private Sub BeginSelection(ByVal CursorLocation As Point)
            Me.MouseState = MouseStates.SelectingNotes

            Me.SelectionOrigin = CursorLocation

            ' Only Ctrl held alone adds to the existing selection. With no modifier, or with Ctrl
            ' together with another modifier, the selection is cleared first.
            If Not ModifierKeys = Keys.Control Then
                Me.SelectedNotes.Clear()
            End If

            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' Finishes a rubber-band selection. Notes flagged as inside the selection rectangle are
        ''' added unless Cancel is set.
        ''' </summary>
        Private Sub EndSelection(ByVal CursorLocation As Point, ByVal Cancel As Boolean)
            For Each nt As NoteObject In Me.Notes
                ' Notes that are already selected are skipped, so a Ctrl selection does not add a
                ' note twice.
                If Not Cancel AndAlso Not nt.IsSelected AndAlso nt.IsInSelectRect Then
                    Me.SelectedNotes.Add(nt)
                End If

                ' The flag is cleared on every note, even when the selection is cancelled, so no
                ' note keeps a stale in-rectangle state.
                nt.IsInSelectRect = False
            Next nt

            Me.MouseState = MouseStates.Normal
            Me.InvalidateOuterRoll()
        End Sub

        ''' <summary>
        ''' Every path returns DefaultCursor. Only the Else branches also assign DefaultCursor to
        ''' Cursor, and the three listed tool states do nothing.
        ''' </summary>
        <Obsolete("unused")>
        Private Function GetCursorForComponent(ByVal Component As LayoutComponents) As Cursor
            Select Case Component
                Case LayoutComponents.RollView, LayoutComponents.EventView
                    Select Case Me.ToolState
                        Case ToolStates.Pencil
                        Case ToolStates.Play
                        Case ToolStates.Selection
                        Case Else
                            Me.Cursor = Me.DefaultCursor
                    End Select

                Case Else
                    Me.Cursor = Me.DefaultCursor
            End Select

            Return Me.DefaultCursor
        End Function

        ''' <summary>
        ''' Writes a trace line in the Cursor category, then stores the cursor from
        ''' GetCursorForComponent as LocalCursor.
        ''' </summary>
        <Obsolete("unused")>
        Private Sub SetCursorForComponent(ByVal Component As LayoutComponents)
            Globals.DOCL("SetCursorForComponent: LocalCursor = GetCursorForComponent(Component)", TraceCategories.Cursor)
            Me.LocalCursor = Me.GetCursorForComponent(Component)
        End Sub

        ''' <summary>
        ''' Simulates mouse enter and leave for the layout regions inside this single control by
        ''' comparing the current region with the one last seen. Nothing happens while the pointer
        ''' stays in the same region.
        ''' </summary>
        Private Sub CheckMouseCrossings(ByVal ActiveComponent As LayoutComponents)
            If Not ActiveComponent = Me.LastMouseOverComponent Then
                Dim oldComponent As LayoutComponents = Me.LastMouseOverComponent
                ' The new region is recorded before any handler runs, so the leave and enter
                ' handlers already see it as current.
                Me.LastMouseOverComponent = ActiveComponent

                Select Case oldComponent
                    Case LayoutComponents.RollView
                        Me.RollView_MouseLeave()

                    Case LayoutComponents.TimeBar
                        Me.TimeBar_MouseLeave()

                    Case LayoutComponents.EventView
                        Me.EventView_MouseLeave()

                    Case LayoutComponents.NoteLabelPanel
                        Me.NoteLabelPanel_MouseLeave()

                    Case LayoutComponents.HorzScrollbar
                        Me.HorzScrollbar_MouseLeave()

                    Case LayoutComponents.VertScrollbar
                        Me.VertScrollbar_MouseLeave()

                    Case LayoutComponents.UnusedNE
                        Me.UnusedNE_MouseLeave()

                    Case LayoutComponents.UnusedNW
                        Me.UnusedNW_MouseLeave()

                    Case LayoutComponents.UnusedSE
                        Me.UnusedSE_MouseLeave()

                    Case LayoutComponents.EventViewLeftPanel
                        Me.EventViewLeftPanel_MouseLeave()

                End Select

                ' Enter always runs after leave, so the old region finishes its cleanup before the
                ' new one sets up. Regions not listed here get no callback.
                Select Case ActiveComponent
                    Case LayoutComponents.RollView
                        Me.RollView_MouseEnter()
                    Case LayoutComponents.TimeBar
                        Me.TimeBar_MouseEnter()
                    Case LayoutComponents.EventView
                        Me.EventView_MouseEnter()
                    Case LayoutComponents.NoteLabelPanel
                        Me.NoteLabelPanel_MouseEnter()
                    Case LayoutComponents.HorzScrollbar
                        Me.HorzScrollbar_MouseEnter()
                    Case LayoutComponents.VertScrollbar
                        Me.VertScrollbar_MouseEnter()
                    Case LayoutComponents.UnusedNE
                        Me.UnusedNE_MouseEnter()
                    Case LayoutComponents.UnusedNW
                        Me.UnusedNW_MouseEnter()
                    Case LayoutComponents.UnusedSE
                        Me.UnusedSE_MouseEnter()
                    Case LayoutComponents.EventViewLeftPanel
                        Me.EventViewLeftPanel_MouseEnter()
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Builds the rubber-band rectangle from the selection origin and the live cursor position,
        ''' in whichever direction the user dragged. For example, origin (100,50) and cursor (40,80)
        ''' give X 40, Y 50, width 60, height 30.
        ''' </summary>
        Private Function GetSelectionRectangle() As Rectangle
            Dim cursorPt As Point = Me.PointToClient(System.Windows.Forms.Cursor.Position)
            Dim minX As Integer = Math.Min(Me.SelectionOrigin.X, cursorPt.X)
            Dim maxX As Integer = Math.Max(Me.SelectionOrigin.X, cursorPt.X)
            Dim minY As Integer = Math.Min(Me.SelectionOrigin.Y, cursorPt.Y)
            Dim maxY As Integer = Math.Max(Me.SelectionOrigin.Y, cursorPt.Y)

            Return New Rectangle(minX, minY, maxX - minX, maxY - minY)
        End Function

        ''' <summary>
        ''' Sets TrackLength from the pointer's tick, snapped unless ForceNoSnapping is set. It does
        ''' nothing when no pattern is loaded.
        ''' </summary>
        Private Sub SetTrackEndMarker(ByVal CursorLocation As Point, Optional ByVal ForceNoSnapping As Boolean = False)
            If Me.ProjectPattern IsNot Nothing Then
                Dim tick As Integer

                If ForceNoSnapping Then
                    tick = Me.ClientXToTick(CursorLocation.X)
                Else
                    tick = Me.GetSnappedValue(Me.ClientXToTick(CursorLocation.X))
                End If

                Me.TrackLength = tick
                Me.InvalidateOuterRoll()
            End If
        End Sub

        ''' <summary>
        ''' Keeps the Activated and Deactivate subscriptions in line with whether a host form is
        ''' set. It subscribes when a form is present and unsubscribes once the form is gone.
        ''' </summary>
        Private Sub CheckHostHandlers()
            If Me.HostHandlersSet Then
                If Me._HostForm Is Nothing Then
                    Me.ResetHostHandlers()
                End If
            ElseIf Me._HostForm IsNot Nothing Then
                Me.SetHostHandlers()
            End If
        End Sub

        ''' <summary>
        ''' The HostHandlersSet flag prevents adding the handlers twice, which would make each host
        ''' event run them twice.
        ''' </summary>
        Private Sub SetHostHandlers()
            If Not Me.HostHandlersSet Then
                AddHandler Me._HostForm.Activated, AddressOf Me.HostForm_Activated
                AddHandler Me._HostForm.Deactivate, AddressOf Me.HostForm_Deactivate
                Me.HostHandlersSet = True
            End If
        End Sub

        ''' <summary>
        ''' Handlers are removed only while the form reference still exists, but the flag is cleared
        ''' either way so that a later host form can be subscribed again.
        ''' </summary>
        Private Sub ResetHostHandlers()
            If Me.HostHandlersSet Then
                If Me._HostForm IsNot Nothing Then
                    RemoveHandler Me._HostForm.Activated, AddressOf Me.HostForm_Activated
                    RemoveHandler Me._HostForm.Deactivate, AddressOf Me.HostForm_Deactivate
                End If
                Me.HostHandlersSet = False
            End If
        End Sub

#Region " Tool switcher "

        ''' <summary>
        ''' Checks exactly one of the three toolbar buttons and sets ToolState to match. A Tools
        ''' value that is not listed changes neither.
        ''' </summary>
        Private Sub ChangeActiveTool(ByVal Tool As Tools)
            Select Case Tool
                Case Tools.Pencil
                    Me.btnTsToolPencil.Checked = True
                    Me.btnTsToolSelect.Checked = False
                    Me.btnTsToolPlay.Checked = False
                    Me.ToolState = ToolStates.Pencil
                Case Tools.Select
                    Me.btnTsToolPencil.Checked = False
                    Me.btnTsToolSelect.Checked = True
                    Me.btnTsToolPlay.Checked = False
                    Me.ToolState = ToolStates.Selection
                Case Tools.Play
                    Me.btnTsToolPencil.Checked = False
                    Me.btnTsToolSelect.Checked = False
                    Me.btnTsToolPlay.Checked = True
                    Me.ToolState = ToolStates.Play

            End Select
        End Sub

#End Region

        ''' <summary>
        ''' Shows the note name and tick under the pointer in the status bar, plus the start and
        ''' length of the note concerned.
        ''' </summary>
        Private Sub RollViewStatus()
            Dim pl As Point = Me.PointToClient(MousePosition)

            Dim px As Integer = pl.X
            Dim py As Integer = pl.Y

            Dim note As String = ControlsGlobals.GetNoteName(Me.ClientYToNoteValue(py))
            Dim beat As String
            Dim start As String
            Dim length As String

            beat = Me.ClientXToTick(px).ToString & " ticks"

            Dim tNote As NoteObject = Nothing

            ' While a note is being dragged or resized, the note being changed is reported,
            ' because the pointer may have left its rectangle. Otherwise the status shows
            ' whichever note is under the pointer.
            If (Me.MouseState = MouseStates.DraggingNote) Or (Me.MouseState = MouseStates.SizingNote) Then
                tNote = Me.ChangingNote
            Else
                tNote = Me.NoteHitTest(pl)
            End If

            start = ""
            length = ""

            ' With no note, start and length stay empty strings, so the status bar fields are
            ' cleared.
            If tNote IsNot Nothing Then
                start = "Start: " & tNote.Tick.ToString & " ticks"
                length = "Length: " & tNote.Length.ToString & " ticks"
            End If

            Globals.StatusBar(note, beat, start, length)
        End Sub

        ''' <summary>
        ''' Shows only the name of the note whose row is under the pointer in the label panel.
        ''' </summary>
        Private Sub NoteLabelStatus()
            Globals.StatusBar(ControlsGlobals.GetNoteName(Me.ClientYToNoteValue(Me.PointToClient(MousePosition).Y)))
        End Sub

        ''' <summary>
        ''' The measure field is always empty here. Only the tick under the pointer is shown.
        ''' </summary>
        Private Sub TimebarStatus()
            Dim measure As String = ""
            Dim beat As String = Me.ClientXToTick(Me.PointToClient(MousePosition).X).ToString & " ticks"
            Globals.StatusBar(measure, beat)
        End Sub

#Region " FitNote functions "

        ''' <summary>Attempts to find the nearest acceptable start tick to the
        ''' target. This function checks for notes fitting both left and right
        ''' of the starting tick, and will return the closest to it.</summary>
        ''' <param name="TargetStartTick">The tick that is trying to be
        ''' fit to.</param>
        ''' <param name="NoteLength">The length of the note trying to be
        ''' fit.</param>
        ''' <returns>The actual start tick that the note should be at in
        ''' order to fit.</returns>
        ''' <remarks></remarks>
        Private Function FindNoteFit(ByVal TargetStartTick As UInt16, ByVal NoteLength As UInt16) As Integer
            ' When the PatternOverlap setting is on, overlaps are allowed and the target is
            ' returned without any search. Otherwise the nearer of the left and right fits wins.
            If Globals.GlobalConfig.Setting("PatternOverlap") Then
                Return TargetStartTick
            Else
                Dim ln, rn As Integer

                ln = Me.FindNoteFitLeft(TargetStartTick, NoteLength)
                rn = Me.FindNoteFitRight(TargetStartTick, NoteLength)

                ' For example, with target 100, a left fit at 90 and a right fit at 104, the right
                ' fit is 4 away against 10, so 104 is returned. On an exact tie the left fit is
                ' returned. When no left fit exists, the right one is returned.
                If (ln = -1) OrElse rn - TargetStartTick < TargetStartTick - ln Then Return rn
                Return ln
            End If
        End Function

        ''' <summary>Attempts to find the nearest acceptable start tick to the
        ''' target. This function only checks for notes fitting to the left
        ''' of the starting tick.</summary>
        ''' <param name="TargetStartTick">The tick that is trying to be
        ''' fit to.</param>
        ''' <param name="NoteLength">The length of the note trying to be
        ''' fit.</param>
        ''' <returns>The actual start tick that the note should be at in
        ''' order to fit.</returns>
        ''' <remarks></remarks>
        Private Function FindNoteFitLeft(ByVal TargetStartTick As UInt16, ByVal NoteLength As UInt16) As Integer
            ' loop left
            Dim on_t As Integer = TargetStartTick
            ' Steps down one tick at a time. Tick 0 is tested only when the target itself is 0,
            ' because the loop stops once the counter reaches 0.
            Do
                If Me.DoesNoteFit(CUShort(on_t), CUShort(on_t + NoteLength)) Then
                    Return on_t
                End If
                on_t -= 1
            Loop While on_t > 0

            ' no realistic notes fit exactly in the same 
            Return -1
        End Function

        ''' <summary>Attempts to find the nearest acceptable start tick to the
        ''' target. This function only checks for notes fitting to the right
        ''' of the starting tick.</summary>
        ''' <param name="TargetStartTick">The tick that is trying to be
        ''' fit to.</param>
        ''' <param name="NoteLength">The length of the note trying to be
        ''' fit.</param>
        ''' <returns>The actual start tick that the note should be at in
        ''' order to fit.</returns>
        ''' <remarks></remarks>
        Private Function FindNoteFitRight(ByVal TargetStartTick As UInt16, ByVal NoteLength As UInt16) As Integer
            ' loop right
            Dim on_t As UInt16 = TargetStartTick
            ' Steps up one tick at a time until the note's end would reach 65280. Each step goes
            ' through every note, so a crowded pattern can make this slow.
            Do
                If Me.DoesNoteFit(on_t, on_t + NoteLength) Then
                    Return on_t
                End If
                on_t = CUShort(on_t + 1)
            Loop While on_t + NoteLength < 65280

            ' there's no free space to place this note, to the right of the start
            Return -1
        End Function

        ''' <summary>Determines if a note would fit between the two tick
        ''' positions.</summary>
        ''' <param name="StartTick">The note's start position.</param>
        ''' <param name="EndTick">The note's end position.</param>
        ''' <param name="TargetNote">Note to ignore if found to be in the way, 
        ''' since you can't check a note to see if it fits in the other note's
        ''' square. Optional.</param>
        ''' <returns>True if the note fits, false otherwise.</returns>
        ''' <remarks></remarks>
        Private Function DoesNoteFit(ByVal StartTick As UInt16, ByVal EndTick As UInt16, _
                                     Optional ByVal TargetNote As NoteObject = Nothing) As Boolean
            ' Compares tick ranges only, against every note in the Normal state. Notes being
            ' dragged or resized are in another state, so they never block a fit.
            For Each nt As NoteObject In Me.Notes
                If TargetNote IsNot Nothing AndAlso nt Is TargetNote Then
                    ' do not compare a note to itself, this is bad
                Else
                    ' Testing the state keeps the note currently being moved from blocking itself,
                    ' even when no TargetNote is passed in.
                    If nt.State = NoteObject.NoteStates.Normal Then
                        If Me.DoRangesOverlap(StartTick, EndTick, CUShort(nt.Tick), CUShort(nt.Tick + nt.Length)) Then
                            Return False
                        End If
                    End If
                End If
            Next

            Return True

        End Function

#End Region

#Region " FitEvent functions "

        ''' <summary>Attempts to find the nearest acceptable start tick to the
        ''' target. This function checks for Events fitting both left and right
        ''' of the starting tick, and will return the closest to it.</summary>
        ''' <remarks></remarks>
        Private Function FindEventFit(ByVal TargetStartTick As UInt16, ByVal EventLength As UInt16) As Integer
            ' Uses the same rules as FindNoteFit: PatternOverlap skips the search, the nearer side
            ' wins, and a tie goes to the left.
            If Globals.GlobalConfig.Setting("PatternOverlap") Then
                Return TargetStartTick
            Else
                Dim ln, rn As Integer

                ln = Me.FindEventFitLeft(TargetStartTick, EventLength)
                rn = Me.FindEventFitRight(TargetStartTick, EventLength)

                If (ln = -1) OrElse rn - TargetStartTick < TargetStartTick - ln Then Return rn
                Return ln
            End If
        End Function

        ''' <summary>Attempts to find the nearest acceptable start tick to the
        ''' target. This function only checks for Events fitting to the left
        ''' of the starting tick.</summary>
        ''' <param name="TargetStartTick">The tick that is trying to be
        ''' fit to.</param>
        ''' <param name="EventLength">The length of the Event trying to be
        ''' fit.</param>
        ''' <returns>The actual start tick that the Event should be at in
        ''' order to fit.</returns>
        ''' <remarks></remarks>
        Private Function FindEventFitLeft(ByVal TargetStartTick As UInt16, ByVal EventLength As UInt16) As Integer
            ' loop left
            Dim on_t As Integer = TargetStartTick
            ' Same downward scan as FindNoteFitLeft, but checked against events.
            Do
                If Me.DoesEventFit(CUShort(on_t), CUShort(on_t + EventLength)) Then
                    Return on_t
                End If
                on_t -= 1
            Loop While on_t > 0

            ' no realistic Events fit exactly in the same 
            Return -1
        End Function

        ''' <summary>Attempts to find the nearest acceptable start tick to the
        ''' target. This function only checks for Events fitting to the right
        ''' of the starting tick.</summary>
        ''' <param name="TargetStartTick">The tick that is trying to be
        ''' fit to.</param>
        ''' <param name="EventLength">The length of the Event trying to be
        ''' fit.</param>
        ''' <returns>The actual start tick that the Event should be at in
        ''' order to fit.</returns>
        ''' <remarks></remarks>
        Private Function FindEventFitRight(ByVal TargetStartTick As UInt16, ByVal EventLength As UInt16) As Integer
            ' loop right
            Dim on_t As UInt16 = TargetStartTick
            ' Same upward scan as FindNoteFitRight, with the same limit of 65280 on the end tick.
            Do
                If Me.DoesEventFit(on_t, on_t + EventLength) Then
                    Return on_t
                End If
                on_t = CUShort(on_t + 1)
            Loop While on_t + EventLength < 65280

            ' there's no free space to place this Event, to the right of the start
            Return -1
        End Function

        ''' <summary>Determines if a Event would fit between the two tick
        ''' positions.</summary>
        ''' <param name="StartTick">The Event's start position.</param>
        ''' <param name="EndTick">The Event's end position.</param>
        ''' <param name="TargetEvent">EventObject to ignore if found to be in the way, 
        ''' since you can't check a Event to see if it fits in the other Event's
        ''' square. Optional.</param>
        ''' <returns>True if the Event fits, false otherwise.</returns>
        ''' <remarks></remarks>
        Private Function DoesEventFit(ByVal StartTick As UInt16, ByVal EndTick As UInt16, _
                                     Optional ByVal TargetEvent As EventObject = Nothing) As Boolean
            ' Only events in the Normal state can block a fit, as with notes.
            For Each Evt As EventObject In Me.EventObjects
                ' The type filter applies only when TargetEvent is given. Without it, events of
                ' every type are compared.
                If TargetEvent IsNot Nothing Then
                    If (Evt Is TargetEvent) OrElse Not Evt.EventType = TargetEvent.EventType Then
                        ' do not compare a Event to itself, this is bad
                        ' do not compare a Event to one of a different type
                        Continue For
                    End If
                End If

                If Evt.State = EventObject.EventStates.Normal Then
                    If Me.DoRangesOverlap(StartTick, EndTick, CUShort(Evt.Tick), CUShort(Evt.Tick + Evt.Length)) Then
                        Return False
                    End If
                End If
            Next

            Return True

        End Function

#End Region

        ''' <summary>
        ''' Reports overlap when either range's end falls inside the other range, counting the start
        ''' as outside and the end as inside. Ranges that only touch do not overlap.
        ''' </summary>
        Private Function DoRangesOverlap(ByVal Start1 As UInt16, ByVal End1 As UInt16, ByVal Start2 As UInt16, ByVal End2 As UInt16) As Boolean
            ' For example, [0,48] and [48,96] do not overlap because neither end is above the
            ' other range's start while within it. [10,100] against [20,30] overlaps through the
            ' second condition, since 30 falls inside (10,100]. Identical ranges always overlap.
            If (End1 > Start2 AndAlso End1 <= End2) OrElse (End2 > Start1 AndAlso End2 <= End1) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Unlike DoRangesOverlap, this counts both ends of a note as inside, so a tick equal to a
        ''' note's end matches.
        ''' </summary>
        <Obsolete("Unused")>
        Private Function DoesTimeOverlapNote(ByVal Tick As UInt16) As Boolean
            For Each nt As NoteObject In Me.Notes
                If nt.Tick <= Tick AndAlso nt.Tick + nt.Length >= Tick Then Return True
            Next nt

            Return False
        End Function


        ''' <summary>
        ''' Focuses the control first, so that keyboard input goes here after any click. Then it
        ''' sends the press to the handler for the region under the pointer.
        ''' </summary>
        Private Sub OnMouseDown(sender As Object, e As MouseEventArgs)
            Me.Focus()

            Select Case ComponentFromPoint(e.Location)
                Case LayoutComponents.RollView
                    RollView_MouseDown(sender, e)
                Case LayoutComponents.EventView
                    EventView_MouseDown(sender, e)
                Case LayoutComponents.NoteLabelPanel
                    NoteLabelPanel_MouseDown(sender, e)
                Case LayoutComponents.EventViewLeftPanel
                    EventViewLeftPanel_MouseDown(sender, e)
                Case LayoutComponents.TimeBar
                    TimeBar_MouseDown(sender, e)
            End Select

            ' Runs for every press after the region handler, including presses on regions that
            ' have no handler of their own, such as the scrollbars.
            All_MouseDown(sender, e)
        End Sub

    End Class

End Namespace
