' Routes the pattern view's mouse, drag, focus and key events to handlers for each layout region.
' Each top-level handler asks ComponentFromPoint which region holds the point, calls that region's
' handler, and then always calls the matching All_ handler, so state-wide work runs after region
' work. MouseState and ToolState are the shared state: roll-view presses call Begin… methods,
' All_MouseMove calls the Update… method for the current MouseState, and All_MouseUp calls the
' End… methods. Escape, focus loss, deactivation and some right-clicks abandon an operation
' through CancelMouseOperation. The file ends with keyboard shortcuts and layout rectangles kept
' in backing fields.
Namespace Controls
Partial Class ctlPatternView
  Inherits System.Windows.Forms.Control

#Region "Event handlers"

  ''' <summary>
  ''' The region handler runs first and All_MouseUp second, for every point, including one that
  ''' ComponentFromPoint maps to none of the four listed regions.
  ''' </summary>
  Private Sub OnMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    Select Case ComponentFromPoint(e.Location)
      Case LayoutComponents.RollView
        RollView_MouseUp(sender, e)
      Case LayoutComponents.EventView
        EventView_MouseUp(sender, e)
      Case LayoutComponents.NoteLabelPanel
        NoteLabelPanel_MouseUp(sender, e)
      Case LayoutComponents.TimeBar
        TimeBar_MouseUp(sender, e)
    End Select
    All_MouseUp(sender, e)
  End Sub

  Private Sub OnMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    ' CheckMouseCrossings gets the region under the pointer before any move handler runs, so
    ' whatever it does on a region change comes before the region's own MouseMove work.
    Dim CurrentComponent As LayoutComponents = ComponentFromPoint(e.Location)
    CheckMouseCrossings(CurrentComponent)
    Select Case ComponentFromPoint(e.Location)
      Case LayoutComponents.RollView
        RollView_MouseMove(sender, e)
      Case LayoutComponents.EventView
        EventView_MouseMove(sender, e)
      Case LayoutComponents.NoteLabelPanel
        NoteLabelPanel_MouseMove(sender, e)
      Case LayoutComponents.TimeBar
        TimeBar_MouseMove(sender, e)
    End Select
    All_MouseMove(sender, e)
  End Sub

  ''' <summary>
  ''' For a control's MouseWheel event, e.Location is in client coordinates, so it is hit-tested the
  ''' same way as clicks.
  ''' </summary>
  Private Sub OnMouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
    Select Case ComponentFromPoint(e.Location)
      Case LayoutComponents.RollView
        RollView_MouseWheel(sender, e)
      Case LayoutComponents.EventView
        EventView_MouseWheel(sender, e)
      Case LayoutComponents.NoteLabelPanel
        NoteLabelPanel_MouseWheel(sender, e)
      Case LayoutComponents.TimeBar
        TimeBar_MouseWheel(sender, e)
    End Select
    All_MouseWheel(sender, e)
  End Sub

  Private Sub OnMouseEnter(ByVal sender As Object, ByVal e As EventArgs)
    Form_MouseEnter(sender, e)
  End Sub

  Private Sub OnMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    Form_MouseLeave(sender, e)
  End Sub

  Private Sub OnDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
  End Sub

  Private Sub OnMouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
    Select Case ComponentFromPoint(e.Location)
      Case LayoutComponents.RollView
        RollView_MouseDoubleClick(sender, e)
      Case LayoutComponents.EventView
        EventView_MouseDoubleClick(sender, e)
      Case LayoutComponents.NoteLabelPanel
        NoteLabelPanel_MouseDoubleClick(sender, e)
      Case LayoutComponents.TimeBar
        TimeBar_MouseDoubleClick(sender, e)
    End Select
    All_MouseDoubleClick(sender, e)
  End Sub

  Private Sub OnGotFocus(ByVal sender As Object, ByVal e As EventArgs)
    ' Do nothing
  End Sub

  ''' <summary>
  ''' If focus leaves in the middle of a drag, size, pan or selection, the mouse-up may go
  ''' elsewhere. Cancelling here stops MouseState staying in that operation.
  ''' </summary>
  Private Sub OnLostFocus(ByVal sender As Object, ByVal e As EventArgs)
    If MouseState <> MouseStates.Normal Then CancelMouseOperation()
  End Sub

  Private Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    ' The Boolean from ProcessKeys is discarded here, and e.Handled is left unchanged.
    ProcessKeys(e.KeyData)
  End Sub

  Private Sub OnNotifyKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    EventView_NotifyKeyDown(sender, e)
  End Sub

  Private Sub OnNotifyKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
    EventView_NotifyKeyUp(sender, e)
  End Sub

  Private Sub OnActivated(ByVal sender As Object, ByVal e As EventArgs)
  End Sub

  ''' <summary>
  ''' Deactivation cancels a running mouse operation for the same reason as focus loss.
  ''' </summary>
  Private Sub OnDeactivate(ByVal sender As Object, ByVal e As EventArgs)
    If MouseState <> MouseStates.Normal Then CancelMouseOperation()
  End Sub

  Private Sub OnDragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
    ' DragEventArgs.X and Y are screen coordinates, so they are converted to client coordinates
    ' before the region hit test.
    Dim CurrentComponent As LayoutComponents = ComponentFromPoint(PointToClient(New Point(e.X, e.Y)))
    Select Case CurrentComponent
      Case LayoutComponents.EventView
        EventView_DragDrop(sender, e)
      Case Else
        Unused_DragDrop(sender, e)
    End Select
    All_DragDrop(sender, e)
  End Sub

  Private Sub OnDragOver(ByVal sender As Object, ByVal e As DragEventArgs)
    Dim CurrentComponent As LayoutComponents = ComponentFromPoint(PointToClient(New Point(e.X, e.Y)))
    Select Case CurrentComponent
      Case LayoutComponents.EventView
        EventView_DragOver(sender, e)
      Case Else
        Unused_DragOver(sender, e)
    End Select
    All_DragOver(sender, e)
  End Sub

  Private Sub OnDragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
    ' Do nothing
  End Sub

  Private Sub OnDragLeave(ByVal sender As Object, ByVal e As EventArgs)
    ' DragLeave carries no position, so the region is taken from Control.MousePosition, a screen
    ' position converted to client coordinates.
    Dim CurrentComponent As LayoutComponents = ComponentFromPoint(PointToClient(MousePosition))
    Select Case CurrentComponent
      Case LayoutComponents.EventView
        EventView_DragLeave(sender, e)
      Case Else
        Unused_DragLeave(sender, e)
    End Select
    All_DragLeave(sender, e)
  End Sub

  Private Sub OnDragScrollTimerTick(ByVal sender As Object, ByVal e As EventArgs)
  End Sub

#End Region

#Region "Container event handlers"

#Region "All"

  Private Sub Form_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
    ' Do nothing
  End Sub

  ''' <summary>
  ''' StatusBar is refreshed when the pointer leaves the control, and the cursor line is invalidated
  ''' if it is shown.
  ''' </summary>
  Private Sub Form_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    StatusBar()
    If ShowLineAtCursor Then InvalidateLineAtCursor()
    ' The cursor goes back to the default only when IsMidOperation is false, so an operation's
    ' cursor stays while it runs. DOCL receives the trace text under TraceCategories.Cursor.
    If Not IsMidOperation Then DOCL("Form_MouseLeave: LocalCursor = Cursors.Default", TraceCategories.Cursor) : LocalCursor = Cursors.Default
    ' Leaving the control ends the SettingEventValue state, just as any mouse-up does in
    ' All_MouseUp.
    If MouseState = MouseStates.SettingEventValue Then MouseState = MouseStates.Normal
  End Sub

  Private Sub All_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    ' No use
  End Sub

  Private Sub All_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    ' Exit setting event value state on any mouse-up.
    If MouseState = MouseStates.SettingEventValue Then MouseState = MouseStates.Normal
    Dim RefreshCursor As Boolean = False
    ' e.Button is masked per button and the result is tested as a Boolean, so any nonzero result
    ' counts. Each button releases a different operation, and RefreshCursor records whether a
    ' finished operation needs the hover state recomputed.
    If (e.Button And MouseButtons.Left) Then
      ' A playing note label ends on left release before the tool is checked, so it ends under
      ' either tool.
      If MouseState = MouseStates.PlayingNote Then
        EndPlayingNoteLabel()
      Else
        Select Case ToolState
          Case ToolStates.Pencil
            Select Case MouseState
              Case MouseStates.DraggingNote
                EndDragNote()
                RefreshCursor = True
              Case MouseStates.SizingNote
                EndSizeNote()
                RefreshCursor = True
              Case MouseStates.DraggingEvent
                EndDragEvent()
                RefreshCursor = True
              Case MouseStates.SizingEvent
                EndSizeEvent()
                RefreshCursor = True
              Case MouseStates.DraggingNoteSelection
                EndDragNoteSelection()
                RefreshCursor = True
              Case MouseStates.SizingNoteSelection
                EndSizeNoteSelection()
                RefreshCursor = True
            End Select
          ' With the Selection tool, every left release calls EndSelection, and MouseState is not
          ' checked first.
          Case ToolStates.Selection
            EndSelection(e.Location, False)
        End Select
      End If
    End If
    If (e.Button And MouseButtons.Middle) Then
      Select Case MouseState
        Case MouseStates.Panning
          EndMousePan()
          RefreshCursor = True
      End Select
    End If
    ' This ends the right-button rubber-band selection that RollView_MouseDown starts on empty
    ' roll space.
    If (e.Button And MouseButtons.Right) Then
      Select Case MouseState
        Case MouseStates.SelectingNotes
          EndSelection(e.Location, False)
          RefreshCursor = True
      End Select
    End If
    ' A synthetic no-button MouseEventArgs is built at the pointer's current client position,
    ' taken from screen Cursor.Position. It is replayed through ctlPatternView_MouseMove, so move
    ' handling runs again right after the operation ends, without the user moving the mouse.
    If RefreshCursor Then
      Dim Location As Point = PointToClient(Cursor.Position)
      Dim FakeMouseEventArgs As New MouseEventArgs(MouseButtons.None, 0, Location.X, Location.Y, 0)
      ' NOTE: If something else needs to be carried out at Me.MouseMove level, it will need to hooked into this sub.
      ctlPatternView_MouseMove(Me, FakeMouseEventArgs)
    End If
  End Sub

  Private Sub All_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    ' During playback the cursor line is not invalidated on mouse moves.
    If Not IsPlaying AndAlso ShowLineAtCursor Then InvalidateLineAtCursor()
    ' Only one Update… call runs per move, chosen by MouseState. In Normal and any unlisted state,
    ' this method only invalidates the cursor line.
    Select Case MouseState
      Case MouseStates.DraggingNote
        UpdateDragNote(e)
      Case MouseStates.DraggingNoteSelection
        UpdateDragNoteSelection(e)
      Case MouseStates.SizingNote
        UpdateSizeNote(e)
      Case MouseStates.SizingNoteSelection
        UpdateSizeNoteSelection(e)
      Case MouseStates.DraggingEvent
        UpdateDragEvent(e)
      Case MouseStates.SizingEvent
        UpdateSizeEvent(e)
      Case MouseStates.Panning
        UpdateMousePan(e)
      Case MouseStates.SelectingNotes
        ' Only unselected notes are retested, and selected notes keep their IsInSelectRect value.
        ' Example: a note rect at (10,10) of size 20×8 overlaps a selection rect at (0,0) of size
        ' 15×15, so the flag becomes True. The whole outer roll is then invalidated so the
        ' highlight is redrawn.
        For Each Note As NoteObject In Notes
          If Not Note.IsSelected Then
            If GetNoteClientRect(Note).IntersectsWith(GetSelectionRectangle()) Then
              Note.IsInSelectRect = True
            Else
              Note.IsInSelectRect = False
            End If
          End If
        Next
        InvalidateOuterRoll()
    End Select
  End Sub

  Private Sub All_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
    ' The mouse wheel is configured to do different jobs depending on the state of the CTRL and SHIFT keys.
    If MouseState = MouseStates.Normal Then
      ' The delta is converted to notches. A Delta of 120 with MouseWheelScrollDelta 120 gives
      ' 1.0, and -240 gives -2.0, so high-resolution wheels give fractions.
      Dim WheelDelta As Double = e.Delta / SystemInformation.MouseWheelScrollDelta
      If Keyboard.ShiftKeyDown And Not Keyboard.CtrlKeyDown Then
        ' Shift alone scrolls horizontally by notches × TickWidth × WheelTicks, rounded to
        ' Integer. Example: one notch, TickWidth 4 and WheelTicks 8 give Change 32. Value is
        ' reduced by 32, so wheeling forward moves toward Minimum.
        Dim Change As Integer = WheelDelta * TickWidth * WheelTicks
        Dim NewValue As Integer = HorzScrollbar.Value - Change
        ' The limit is Maximum − LargeChange + 1, the highest value a scrollbar reaches by user
        ' input. Example: Maximum 1000 and LargeChange 200 give 801.
        If NewValue > (HorzScrollbar.Maximum - HorzScrollbar.LargeChange + 1) Then
          NewValue = HorzScrollbar.Maximum - HorzScrollbar.LargeChange + 1
        ElseIf NewValue < HorzScrollbar.Minimum Then
          NewValue = HorzScrollbar.Minimum
        End If
        HorzScrollbar.Value = NewValue
      ElseIf Keyboard.CtrlKeyDown And Not Keyboard.ShiftKeyDown Then
        ' A negative delta (wheel toward the user) zooms out and a positive one zooms in. A zero
        ' delta does nothing.
        If WheelDelta < 0 Then
          CmdZoomOut()
        ElseIf WheelDelta > 0 Then
          CmdZoomIn()
        End If
      ElseIf Keyboard.CtrlKeyDown And Keyboard.ShiftKeyDown Then
        If WheelDelta < 0 Then
          CmdZoomOutVert()
        ElseIf WheelDelta > 0 Then
          CmdZoomInVert()
        End If
      Else
        ' With no modifier, or any other key combination, the view scrolls vertically by notches ×
        ' the system scroll-line count × NoteHeight. Example: one notch, 3 lines and NoteHeight 12
        ' give 36 pixels.
        Dim Change As Integer = WheelDelta * SystemInformation.MouseWheelScrollLines * NoteHeight
        Dim NewValue As Integer = VertScrollbar.Value - Change
        If NewValue > (VertScrollbar.Maximum - VertScrollbar.LargeChange + 1) Then
          NewValue = VertScrollbar.Maximum - VertScrollbar.LargeChange + 1
        ElseIf NewValue < VertScrollbar.Minimum Then
          NewValue = VertScrollbar.Minimum
        End If
        ' The clamp above can still leave NewValue below Minimum when LargeChange exceeds Maximum
        ' minus Minimum plus one. This guard then skips the assignment, because setting Value outside
        ' Minimum..Maximum throws ArgumentOutOfRangeException.
        If NewValue >= VertScrollbar.Minimum And NewValue <= VertScrollbar.Maximum Then VertScrollbar.Value = NewValue
      End If
    End If
  End Sub

  Private Sub All_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
  End Sub

  Private Sub All_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
  End Sub

  Private Sub All_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
  End Sub

  Private Sub All_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
  End Sub

#End Region

#Region "Unused area"

  Private Sub Unused_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
    ' Do nothing
  End Sub

  Private Sub Unused_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
    ' Dragging over any region except the event view shows the no-drop effect.
    e.Effect = DragDropEffects.None
  End Sub

  Private Sub Unused_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
    ' Do nothing
  End Sub

#End Region

#Region "Roll view"

  Private Sub RollView_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    ' Buttons are tested in the order left, middle, right, and each branch exits. If several
    ' buttons are reported, only the first matching one is handled.
    If (e.Button And MouseButtons.Left) <> 0 Then
      ' Left presses in the roll are ignored entirely during playback.
      If IsPlaying Then Return
      Select Case MouseState
        Case MouseStates.Normal
          Dim TestNote As NoteObject = NoteHitTest(e.Location)
          If TestNote IsNot Nothing Then
            Select Case ToolState
              Case ToolStates.Pencil
                ' The resize hit test is checked before the move hit test, so the resize zone wins
                ' where the two overlap. If the note is selected, the whole selection is sized or
                ' dragged instead of the single note.
                If NoteSizeHitTest(TestNote, e.Location) Then
                  If TestNote.IsSelected Then
                    BeginSizeNoteSelection(TestNote)
                  Else
                    BeginSizeNote(TestNote)
                  End If
                  Exit Sub
                ElseIf NoteMoveHitTest(TestNote, e.Location) Then
                  If TestNote.IsSelected Then
                    BeginDragNoteSelection(TestNote, e.Location)
                  Else
                    BeginDragNote(TestNote, e.Location)
                  End If
                  Exit Sub
                End If
              ' With the Selection tool, a press on an existing note starts nothing. With the
              ' Pencil, a press on a note outside both hit zones does nothing either.
              Case ToolStates.Selection
            End Select
          Else
            ' On empty roll space, the Pencil creates a note at the pointer and the Selection tool
            ' starts a rubber-band selection.
            Select Case ToolState
              Case ToolStates.Pencil
                CreateNewNote(e.Location, False)
              Case ToolStates.Selection
                BeginSelection(e.Location)
            End Select
          End If
      End Select
      Exit Sub
    End If

    If (e.Button And MouseButtons.Middle) <> 0 Then
      Select Case MouseState
        Case MouseStates.Normal
          ' Panning starts only from Normal. EndMousePan in All_MouseUp finishes it on middle
          ' release.
          BeginMousePan(e.Location)
      End Select
      Exit Sub
    End If

    If (e.Button And MouseButtons.Right) <> 0 Then
      Select Case MouseState
        Case MouseStates.Normal
          If Not IsPlaying Then
            ' From Normal and not playing, a right-click deletes the note under the pointer, or on
            ' empty space starts a selection that the right release ends.
            Dim TestNote As NoteObject = NoteHitTest(e.Location)
            If TestNote IsNot Nothing Then
              DeleteNote(TestNote)
            Else
              BeginSelection(e.Location)
            End If
          End If
        Case Else
          ' A right-click during any other operation cancels it, whether or not playback is
          ' running.
          CancelMouseOperation()
      End Select
    End If
  End Sub

  Private Sub RollView_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
  End Sub

  Private Sub RollView_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    ' The status text updates on every move. Cursor hit-testing runs only when idle with the
    ' Pencil and not playing.
    RollViewStatus()
    Select Case MouseState
      Case MouseStates.Normal
        If ToolState = ToolStates.Pencil AndAlso Not IsPlaying Then CursorHitTest(e.Location)
    End Select
  End Sub

  Private Sub RollView_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
  End Sub

  Private Sub RollView_MouseEnter()
    ' The cursor is reset to the default on entering the roll view, and the change is traced under
    ' TraceCategories.Cursor.
    DOCL("RollView_MouseEnter: LocalCursor = Cursors.Default", TraceCategories.Cursor) : LocalCursor = Cursors.Default
  End Sub

  Private Sub RollView_MouseLeave()
    StatusBar()
  End Sub

  Private Sub RollView_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
    ' CancelMouseOperation runs before the playback and tool checks, so a double-click ends any
    ' active operation even when editing is not allowed.
    CancelMouseOperation()
    If IsPlaying Then Exit Sub
    If ToolState <> ToolStates.Pencil Then Exit Sub
    Dim TestNote As NoteObject = NoteHitTest(e.Location)
    If TestNote IsNot Nothing Then
      ' The dialog is filled from the note under the pointer, and the note changes only if the
      ' dialog returns OK.
      NotePropertiesForm.Time = TestNote.Tick
      NotePropertiesForm.Length = TestNote.Length
      NotePropertiesForm.Volume = TestNote.Volume
      NotePropertiesForm.Ring = TestNote.Ring
      If NotePropertiesForm.ShowDialog = Windows.Forms.DialogResult.OK Then
        ' A zero or negative length throws before anything is applied, so Volume and Ring are not
        ' set either.
        If NotePropertiesForm.Length = 0 Then
          Throw New Exception("Cannot set note length to 0")
        ElseIf NotePropertiesForm.Length < 0 Then
          Throw New Exception("Cannot set note length to a negative value")
        Else
          ' When the PatternOverlap setting is true, time and length are applied with no check.
          ' Otherwise DoesNoteFit tests the span from Time to Time + Length with the edited note
          ' passed in. Example: Time 96 and Length 48 test 96..144.
          If CBool(GlobalConfig("PatternOverlap")) Then
            TestNote.Tick = NotePropertiesForm.Time
            TestNote.Length = NotePropertiesForm.Length
          Else
            If DoesNoteFit(NotePropertiesForm.Time, NotePropertiesForm.Time + NotePropertiesForm.Length, TestNote) Then
              TestNote.Tick = NotePropertiesForm.Time
              TestNote.Length = NotePropertiesForm.Length
            Else
              MsgBox("Change would result in overlap. Keeping previous start tick/length.", MsgBoxStyle.Exclamation)
            End If
          End If
        End If
        ' Volume and Ring are applied even when the overlap check rejected the new time and
        ' length.
        TestNote.Volume = NotePropertiesForm.Volume
        TestNote.Ring = NotePropertiesForm.Ring
        InvalidateOuterRoll()
      End If
      ' The Last… values are copied from the double-clicked note on both OK and Cancel.
      LastNoteLength = TestNote.Length
      LastNoteVolume = TestNote.Volume
      LastNoteRing = TestNote.Ring
    End If
  End Sub

#End Region

#Region "Timebar"

  Private Sub TimeBar_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    ' A left press takes the first branch and does nothing. A right press places the track end
    ' marker only with the Pencil, when idle and not playing.
    If (e.Button And MouseButtons.Left) <> 0 Then
      ' Do nothing
    ElseIf (e.Button And MouseButtons.Right) <> 0 Then
      If IsPlaying Then Exit Sub
      Select Case ToolState
        Case ToolStates.Pencil
          Select Case MouseState
            Case MouseStates.Normal
              SetTrackEndMarker(e.Location, False)
          End Select
      End Select
    End If
  End Sub

  Private Sub TimeBar_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
  End Sub

  Private Sub TimeBar_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    TimebarStatus()
  End Sub

  Private Sub TimeBar_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
  End Sub

  Private Sub TimeBar_MouseEnter()
    DOCL("TimeBar_MouseEnter: LocalCursor = Cursors.Default", TraceCategories.Cursor) : LocalCursor = Cursors.Default
  End Sub

  Private Sub TimeBar_MouseLeave()
    StatusBar()
  End Sub

  Private Sub TimeBar_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
  End Sub

#End Region

#Region "Note label panel"

  Private Sub NoteLabelPanel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    ' During playback the note label panel ignores all presses.
    If IsPlaying Then Exit Sub
    If (e.Button And MouseButtons.Left) <> 0 Then
      Select Case MouseState
        Case MouseStates.Normal
          ' A left press while idle starts playing a note label. All_MouseUp calls
          ' EndPlayingNoteLabel on left release when MouseState is PlayingNote.
          BeginPlayingNoteLabel(e.Location)
      End Select
    ElseIf (e.Button And MouseButtons.Middle) <> 0 Then
      ' Do nothing
    ElseIf (e.Button And MouseButtons.Right) <> 0 Then
      ' Do nothing
    End If
  End Sub

  Private Sub NoteLabelPanel_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
  End Sub

  Private Sub NoteLabelPanel_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    NoteLabelStatus()
  End Sub

  Private Sub NoteLabelPanel_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
  End Sub

  Private Sub NoteLabelPanel_MouseEnter()
    DOCL("NoteLabelPanel_MouseEnter: LocalCursor = Cursors.Default", TraceCategories.Cursor) : LocalCursor = Cursors.Default
  End Sub

  Private Sub NoteLabelPanel_MouseLeave()
    StatusBar()
  End Sub

  Private Sub NoteLabelPanel_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
  End Sub

#End Region

#Region "Horizontal scrollbar"

  ''' <summary>
  ''' This scrollbar handler is wired by a Handles clause.
  ''' </summary>
  Private Sub HorzScrollbar_MouseEnter() Handles HorzScrollbar.MouseEnter
    DOCL("HorzScrollbar_MouseEnter: LocalCursor = Cursors.Default", TraceCategories.Cursor) : LocalCursor = Cursors.Default
  End Sub

  Private Sub HorzScrollbar_MouseLeave() Handles HorzScrollbar.MouseLeave
  End Sub

#End Region

#Region "Vertical scrollbar"

  Private Sub VertScrollbar_MouseEnter()
    DOCL("VertScrollbar_MouseEnter: LocalCursor = Cursors.Default", TraceCategories.Cursor) : LocalCursor = Cursors.Default
  End Sub

  Private Sub VertScrollbar_MouseLeave()
  End Sub

#End Region

#Region "Nose cone"

  Private Sub UnusedNE_MouseEnter()
    DOCL("UnusedNE_MouseEnter: LocalCursor = Cursors.Default", TraceCategories.Cursor) : LocalCursor = Cursors.Default
  End Sub

  Private Sub UnusedNE_MouseLeave()
  End Sub

  Private Sub UnusedNW_MouseEnter()
    DOCL("UnusedNW_MouseEnter: LocalCursor = Cursors.Default", TraceCategories.Cursor) : LocalCursor = Cursors.Default
  End Sub

  Private Sub UnusedNW_MouseLeave()
  End Sub

  Private Sub UnusedSE_MouseEnter()
    DOCL("UnusedSE_MouseEnter: LocalCursor = Cursors.Default", TraceCategories.Cursor) : LocalCursor = Cursors.Default
  End Sub

  Private Sub UnusedSE_MouseLeave()
  End Sub

#End Region

#End Region

#Region "Interface-required methods/properties"

  ''' <summary>
  ''' Keys carries modifier flags, so each case needs an exact match. Ctrl+A matches, but
  ''' Ctrl+Shift+A falls to Case Else. The result is True for a recognised key and False otherwise.
  ''' </summary>
  Public Function ProcessKeys(ByVal Keys As Keys) As Boolean Implements Interfaces.IKeyProcessor.ProcessKeys
    Select Case Keys
      Case Windows.Forms.Keys.Escape
        CancelMouseOperation()
      Case Windows.Forms.Keys.Control Or Windows.Forms.Keys.A
        ' Select All is ignored during a mouse operation, but Delete and the playback keys are not
        ' gated on MouseState.
        If MouseState = MouseStates.Normal Then CmdSelectAll()
      Case Windows.Forms.Keys.Delete
        CmdDelete()
      Case Windows.Forms.Keys.Space
        CmdTogglePlayback()
      ' Space with Shift is a separate value from plain Space, so it toggles playback for all
      ' patterns and plain Space toggles only this one.
      Case Windows.Forms.Keys.Space Or Windows.Forms.Keys.Shift
        CmdTogglePlaybackAll()
      Case Else
        Return False
    End Select
    Return True
  End Function

#End Region

#Region "Accessory functions"

#Region "Layout metrics"

#Region "Frame metrics"

  <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
  <ComponentModel.Browsable(False)> _
  Private ReadOnly Property NonClientSize() As Size
    Get
      ' The difference between Size and ClientSize is the border and other non-client area.
      ' Example: Size 400×300 and ClientSize 396×296 give 4×4.
      Return New Size(Size.Width - ClientSize.Width, Size.Height - ClientSize.Height)
    End Get
  End Property

  <ComponentModel.Browsable(False)> _
  <Obsolete("Not used. Not needed?")> _
  <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Private ReadOnly Property ControlRect() As Rectangle
    Get
      ' This rectangle covers the whole control, non-client area included, with its origin at 0,0.
      Return New Rectangle(0, 0, Size.Width, Size.Height)
    End Get
  End Property

  <ComponentModel.Browsable(False)> _
  <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Private ReadOnly Property ClientAreaRect() As Rectangle
    Get
      ' The origin is 0,0 because client coordinates start at the client area's top-left corner.
      Return New Rectangle(0, 0, ClientSize.Width, ClientSize.Height)
    End Get
  End Property

#End Region

#Region "Roll layout"

  <ComponentModel.Browsable(False)> _
  <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Private Property OuterRollRect() As Rectangle
    Get
      ' These layout rectangles pass straight through to backing fields, with no validation and no
      ' invalidation, so assigning one does not cause a repaint by itself.
      Return _OuterRollRect
    End Get
    Set(ByVal value As Rectangle)
      _OuterRollRect = value
    End Set
  End Property

  <ComponentModel.Browsable(False)> _
  <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Private Property OuterRollNoScrollRect() As Rectangle
    Get
      Return _OuterRollNoScrollRect
    End Get
    Set(ByVal value As Rectangle)
      _OuterRollNoScrollRect = value
    End Set
  End Property

  <ComponentModel.Browsable(False)> _
  <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Private Property TimebarRect() As Rectangle
    Get
      Return _TimebarRect
    End Get
    Set(ByVal value As Rectangle)
      _TimebarRect = value
    End Set
  End Property

  <ComponentModel.Browsable(False)> _
  <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Private Property NoteLabelPanelRect() As Rectangle
    Get
      Return _NoteLabelPanelRect
    End Get
    Set(ByVal value As Rectangle)
      _NoteLabelPanelRect = value
    End Set
  End Property

  <ComponentModel.Browsable(False)> _
  <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Private Property RollViewRect() As Rectangle
    Get
      Return _RollViewRect
    End Get
    Set(ByVal value As Rectangle)
      _RollViewRect = value
    End Set
  End Property

  <ComponentModel.Browsable(False)> _
  <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Private Property NotesAndRollRect() As Rectangle
    Get
      Return _NotesAndRollRect
    End Get
    Set(ByVal value As Rectangle)
      _NotesAndRollRect = value
    End Set
  End Property

  <ComponentModel.Browsable(False)> _
  <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Private Property EventsAndRollRect() As Rectangle
    Get
      Return _EventsAndRollRect
    End Get
    Set(ByVal value As Rectangle)
      _EventsAndRollRect = value
    End Set
  End Property

  <ComponentModel.Browsable(False)> _
  <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Private Property EventsTimeAndRollRect() As Rectangle
    Get
      Return _EventsTimeAndRollRect
    End Get
    Set(ByVal value As Rectangle)
      _EventsTimeAndRollRect = value
    End Set
  End Property

#End Region

#Region "Piano/drum mode"

#End Region

#End Region

#End Region

End Class
End Namespace
