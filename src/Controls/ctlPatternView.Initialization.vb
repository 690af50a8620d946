' Sets up, resets and wires the pattern-editing control. It also picks the cursor, steps the zoom,
' edits ticks per beat through a toolbar text box, toggles read-only mode and disposes tracked
' resources. On the first HandleCreated, InitGlobals and the fixed Init_* sequence run, and Load
' is raised. Reset and RefreshItemData rerun that same sequence later, so each step must be safe
' to repeat. The shared state includes IsInited, ZoomLevel, ScrollX/ScrollY, Dirty and the
' Disposables list. Most event handlers do no work themselves: they forward sender and args to
' matching On* methods of this class.
#Region "Imports"

Imports System.ComponentModel

Imports SMME.Project

#End Region

Namespace Controls
    Partial Public Class ctlPatternView
        Inherits System.Windows.Forms.Control
        Implements Interfaces.IProjectItemView
        Implements Interfaces.IKeyProcessor

#Region "Events"

        ''' <summary>
        ''' A window handle can be created more than once for the same control. The IsInited guard
        ''' keeps InitGlobals, Init and the Load event to the first creation, while the tool choice
        ''' below runs on every creation.
        ''' </summary>
        Private Sub ctlPatternView_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
            If Not IsInited Then
                InitGlobals()
                Init()
                IsInited = True
                ' Load is raised only after IsInited is set, so a Load handler sees a control that
                ' has finished Init.
                RaiseEvent Load(sender, e)
            End If

            ' A read-only view starts on the Select tool, because Pencil would allow edits; an
            ' editable view starts on Pencil.
            If ReadOnlyMode Then
                ChangeActiveTool(Tools.Select)
            Else
                ChangeActiveTool(Tools.Pencil)
            End If
        End Sub

#End Region ' Events

#Region "Initialization"

        Public Sub New()
            InitializeComponent()

            ' The list exists from construction onward, so DisposeDisposables finds it even when
            ' no handle was ever created.
            Disposables = New List(Of IDisposable)

            DoubleBuffered = True
        End Sub

        ''' <summary>
        ''' Init_Main runs first: it clears scroll, zoom and the in-progress note and performs
        ''' initial layout. Init_Binding then marks the view clean. Reset calls this whole sequence
        ''' again, so no step may assume it runs only once.
        ''' </summary>
        Private Sub Init()
            Init_Main()
            Init_Binding()
            Init_Commands()
            Init_Events()
            Init_FontsColors()
            Init_Interaction()
            Init_Layout()
            Init_Data()
            Init_Paint()
            Init_Pattern()
            Init_Playback()
            Init_EventView()
        End Sub

        ''' <summary>
        ''' Each call rebuilds the starting view state: Pattern mode, scroll at 0,0, zoom 1 and no
        ''' note being changed, followed by layout and a repaint.
        ''' </summary>
        Private Sub Init_Main()
            SetDebugControls()

            ' A new properties form is created on every Init, so a Reset replaces the instance
            ' held from the previous Init.
            NotePropertiesForm = New frmNoteProperties

            Mode = Modes.Pattern

            ScrollX = 0
            ScrollY = 0

            ' Clearing the field stops a note edit that was under way before a Reset from carrying
            ' into the reinitialized view.
            _ChangingNote = Nothing

            ZoomLevel = 1

            ' tract scrollbar arrows for debug tooltip
            ' fades in and out, but we do not want that
            HorzScrollbar.Cursor = Cursors.Arrow
            VertScrollbar.Cursor = Cursors.Arrow

            ' initialize the control to a state viable for display
            OneTimeLayout()
            ' OneTimeLayout runs before LayoutForNewClientSize, so the size-dependent layout works
            ' on a control already in its base arrangement.
            LayoutForNewClientSize()

            Invalidate()
        End Sub

        ''' <summary>
        ''' Playback is stopped before Init runs again, so nothing keeps playing against a view
        ''' being rebuilt. InitGlobals is not called and Load is not raised here. Setting IsInited
        ''' keeps a later HandleCreated from running Init a second time.
        ''' </summary>
        Public Sub Reset()
            If IsPlaying Then
                StopPlayback()
            End If

            Init()

            IsInited = True
        End Sub

        ''' <summary>
        ''' The zoom is read before Reset because Init_Main forces ZoomLevel to 1. For example, at
        ''' zoom 2 with SaveZoomLevel True the view returns to 2; with False it stays at 1.
        ''' </summary>
        Public Sub Reset(ByVal SaveZoomLevel As Boolean)
            Dim tmpZoom = ZoomLevel
            Reset()

            If SaveZoomLevel Then ZoomLevel = tmpZoom
        End Sub

        <Obsolete()> Private Sub TestInit()


        End Sub

#Region "Debug"
        ''' <summary>
        ''' Each Init hides the four debug labels and the two debug picture boxes, whatever state
        ''' they were left in.
        ''' </summary>
        Private Sub SetDebugControls()
            Me.lblDebug1.Visible = False
            Me.lblDebug2.Visible = False
            Me.lblDebug3.Visible = False
            Me.lblDebug4.Visible = False

            Me.pbDebug1.Visible = False
            Me.pbDebug2.Visible = False
        End Sub
#End Region ' Debug

        ' Moves the test for which cursor to use from ctlPatternView_MouseMove()
        '   so we can set it on keyboard events that affect the selection
        Private Sub CursorHitTest(ByVal Location As Point)
            ' The cursor changes only in the Normal mouse state, so a drag in progress keeps its
            ' cursor. Notes are tested before events, so a note that overlaps an event wins.
            ' Within a hit, the size test comes before the move test, so the resize cursor takes
            ' priority where both regions apply.
            If MouseState = MouseStates.Normal Then
                ' Set cursor based on hit test under it
                Dim Hit As NoteObject = NoteHitTest(Location)

                If Not Hit Is Nothing Then
                    If NoteSizeHitTest(Hit, Location) Then
                        DOCL("CursorHitTest: LocalCursor = Cursors.SizeWE", TraceCategories.Cursor)
                        LocalCursor = Cursors.SizeWE
                    ElseIf NoteMoveHitTest(Hit, Location) Then
                        DOCL("CursorHitTest: LocalCursor = Cursors.SizeAll", TraceCategories.Cursor)
                        LocalCursor = Cursors.SizeAll
                    Else
                        DOCL("CursorHitTest: LocalCursor = PatternViewCursors.Cur_Pencil", TraceCategories.Cursor)
                        LocalCursor = PatternViewCursors.Cur_Pencil
                    End If
                Else
                    ' Events are hit-tested only when no note lies under the point.
                    Dim EventHit As EventObject = EventHitTest(Location)

                    If Not EventHit Is Nothing Then
                        If EventSizeHitTest(EventHit, Location) Then
                            DOCL("CursorHitTest: LocalCursor = Cursors.SizeWE", TraceCategories.Cursor)
                            LocalCursor = Cursors.SizeWE
                        ElseIf EventMoveHitTest(EventHit, Location) Then
                            DOCL("CursorHitTest: LocalCursor = Cursors.SizeAll", TraceCategories.Cursor)
                            LocalCursor = Cursors.SizeAll
                        Else
                            DOCL("CursorHitTest: LocalCursor = PatternViewCursors.Cur_Pencil", TraceCategories.Cursor)
                            LocalCursor = PatternViewCursors.Cur_Pencil
                        End If
                    Else
                        ' Empty space gets the pencil cursor, the same as the body of a note or
                        ' event.
                        DOCL("CursorHitTest: LocalCursor = PatternViewCursors.Cur_Pencil", TraceCategories.Cursor)
                        LocalCursor = PatternViewCursors.Cur_Pencil
                    End If
                End If
            End If
        End Sub ' CursorHitTest

#Region "Utility Methods"
        ''' <summary>
        ''' Scans from index 1 for the first level at or above the current zoom and returns the
        ''' level just before it. With levels 0.5, 1, 2, 4: a current zoom of 1 gives 0.5, and 1.5
        ''' gives 1. A zoom below the first level gives the first level. A zoom above every level
        ''' falls through to the line below.
        ''' </summary>
        Private Function GetPrevZoomLevel(ByVal CurrentZoom As Double) As Double
            For ZoomIdx As Integer = 1 To ZoomLevels.Length - 1
                If CurrentZoom <= ZoomLevels(ZoomIdx) Then
                    Return ZoomLevels(ZoomIdx - 1)
                End If
            Next
            ' Reached when the current zoom exceeds every level, or when the array has one
            ' element; the largest (last) level is returned.
            Return ZoomLevels(ZoomLevels.Length - 1)
        End Function

        ''' <summary>
        ''' Scans up to the second-to-last index for the first level at or above the current zoom
        ''' and returns the level after it. With levels 0.5, 1, 2, 4: a zoom of 1 gives 2, and 0.7
        ''' also gives 2 because 1 is the first level at or above 0.7. A zoom of 3 or more finds no
        ''' match and returns 4.
        ''' </summary>
        Private Function GetNextZoomLevel(ByVal CurrentZoom As Double) As Double
            For ZoomIdx As Integer = 0 To ZoomLevels.Length - 2
                If CurrentZoom <= ZoomLevels(ZoomIdx) Then
                    Return ZoomLevels(ZoomIdx + 1)
                End If
            Next
            Return ZoomLevels(ZoomLevels.Length - 1)
        End Function

        ''' <summary>
        ''' The current pattern is held in a local because Reset reruns every Init step. LoadPattern
        ''' then puts that same pattern back into the freshly initialized view.
        ''' </summary>
        Public Sub RefreshItemData() Implements Interfaces.IProjectItemView.RefreshItemData
            Dim tmpPattern As Pattern = ProjectPattern
            Reset()
            LoadPattern(tmpPattern, True, 0, True)
        End Sub

#End Region ' Utility Methods

#End Region ' Initialization

#Region "TicksPerBeat Selection"

        ''' <summary>
        ''' Writes the sheet's stored TicksPerBeat back into the box, or empties the box when no
        ''' pattern is loaded. After an edit is applied, the box therefore shows the value actually
        ''' in use, for example the old value again after a rejected 0.
        ''' </summary>
        Private Sub ReformatTPB()
            If Not ProjectPattern Is Nothing Then
                Me.txtTsTpb.Text = Val(ProjectPattern.Sheet.TicksPerBeat)
            Else
                txtTsTpb.Text = ""
            End If
        End Sub

        ''' <summary>
        ''' Val reads only the leading number, so "12abc" gives 12 and empty text gives 0. Val
        ''' returns a Double, and converting it to Integer rounds any fraction. Only results above
        ''' zero reach SetTicksPerBeat; zero, negative or unparsable input changes nothing.
        ''' </summary>
        Private Sub ApplyTPB()
            If Not ProjectPattern Is Nothing Then
                Dim value As Integer = Val(txtTsTpb.Text)

                If value > 0 Then
                    SetTicksPerBeat(value)
                End If
            End If
        End Sub ' ApplyTPB

        ' Fixes the bug for mouse scroll wheel not working when the ticks/beat text box
        '   is focused
        Private Sub IncrementTPB()
            ' Stepping up needs a positive number already in the box; blank text or 0 leaves the
            ' box untouched. The new text is applied at once.
            Dim value As Integer = Val(txtTsTpb.Text)

            If value > 0 Then
                Me.txtTsTpb.Text = (value + 1).ToString
                ApplyTPB()
            End If
        End Sub

        Private Sub DecrementTPB()
            Dim value As Integer = Val(txtTsTpb.Text)

            ' The value must be greater than 1 to step down, so 2 becomes 1 and 1 stays 1.
            ' Stepping never reaches the 0 that ApplyTPB would reject.
            If value > 1 Then
                Me.txtTsTpb.Text = (value - 1).ToString
                ApplyTPB()
            End If
        End Sub
#End Region ' TPB_Selection

#Region "Read-Only Mode"
        ''' <summary>
        ''' Called when the read-only setting changes, and dispatches to whichever of the two
        ''' methods below matches the new value.
        ''' </summary>
        Private Sub OnReadOnlyModeChange()
            If ReadOnlyMode Then
                SetReadOnlyMode()
            Else
                ResetReadOnlyMode()
            End If
        End Sub

        ''' <summary>
        ''' Only the Pencil tool is swapped out for Select; other tools stay active. Every control
        ''' in EditingControls and every item in EditingToolStripItems is then disabled.
        ''' </summary>
        Private Sub SetReadOnlyMode()
            If ToolState = ToolStates.Pencil Then
                ChangeActiveTool(Tools.Select)
            End If

            Dim oControl As Control
            For Each oControl In EditingControls
                oControl.Enabled = False
            Next
            Dim oToolStripItem As ToolStripItem
            For Each oToolStripItem In EditingToolStripItems
                oToolStripItem.Enabled = False
            Next
        End Sub ' SetReadOnlyMode

        ''' <summary>
        ''' Every editing control and tool strip item is re-enabled, but the active tool is not
        ''' switched back to Pencil.
        ''' </summary>
        Private Sub ResetReadOnlyMode()
            Dim oControl As Control
            For Each oControl In EditingControls
                oControl.Enabled = True
            Next
            Dim oToolStripItem As ToolStripItem
            For Each oToolStripItem In EditingToolStripItems
                oToolStripItem.Enabled = True
            Next
        End Sub ' ResetReadOnlyMode
#End Region ' Read-Only Mode

        ''' <summary>
        ''' The loop runs over an array copy, so removing entries from Disposables inside the loop
        ''' does not disturb the enumeration. Null entries are skipped. Each Dispose sits in its own
        ''' Try, so one that throws does not stop the others; that item stays in the list until
        ''' Clear. The list is then set to Nothing, so a second call returns at once.
        ''' </summary>
        Private Sub DisposeDisposables()
            If Disposables Is Nothing Then Return

            Dim arrDisposables() As IDisposable = Disposables.ToArray

            For Each oDisposable As IDisposable In arrDisposables
                If oDisposable Is Nothing Then
                    Continue For
                End If

                Try
                    oDisposable.Dispose()
                    Disposables.Remove(oDisposable)
                Catch ex As Exception

                Finally

                End Try
            Next

            Try
                Disposables.Clear()
                Disposables = Nothing
            Catch ex As Exception

            End Try
        End Sub

#Region "Raise Un-Overridden Events"
        '''<summary>
        '''Is called when mouse button is pressed.
        '''</summary>
        Private Sub ctlPatternView_MouseDown(ByVal sender As System.Object, _
                                             ByVal e As System.Windows.Forms.MouseEventArgs) _
                                        Handles Me.MouseDown
            ' This and the handlers below catch the control's own events and forward the unchanged
            ' sender and args to the same-named On* methods, which take (sender, e).
            OnMouseDown(sender, e)
        End Sub
        '''<summary>
        '''Is called when mouse button is released.
        '''</summary>
        Private Sub ctlPatternView_MouseUp(ByVal sender As System.Object, _
                                           ByVal e As System.Windows.Forms.MouseEventArgs) _
                                      Handles Me.MouseUp
            OnMouseUp(sender, e)
        End Sub
        '''<summary>
        '''Is called when the pointer moves.
        '''</summary>
        Private Sub ctlPatternView_MouseMove(ByVal sender As System.Object, _
                                             ByVal e As System.Windows.Forms.MouseEventArgs) _
                                        Handles Me.MouseMove
            OnMouseMove(sender, e)
        End Sub
        '''<summary>
        '''Is called when the mouse wheel moves while the control has focus.
        '''</summary>
        Private Sub ctlPatternView_MouseWheel(ByVal sender As System.Object, _
                                              ByVal e As System.Windows.Forms.MouseEventArgs) _
                                         Handles Me.MouseWheel
            OnMouseWheel(sender, e)
        End Sub
        Private Sub ctlPatternView_MouseEnter(ByVal sender As System.Object, _
                                              ByVal e As System.EventArgs) _
                                         Handles Me.MouseEnter
            OnMouseEnter(sender, e)
        End Sub
        '''<summary>
        '''Is called when the pointer leaves the control's border.
        '''</summary>
        Private Sub ctlPatternView_MouseLeave(ByVal sender As System.Object, _
                                              ByVal e As System.EventArgs) _
                                         Handles Me.MouseLeave
            OnMouseLeave(sender, e)
        End Sub
        '''<summary>
        '''Is called when a key is pressed and the control has focus.
        '''</summary>
        Private Sub ctlPatternView_KeyDown(ByVal sender As System.Object, _
                                           ByVal e As System.Windows.Forms.KeyEventArgs) _
                                      Handles Me.KeyDown
            OnKeyDown(sender, e)
        End Sub
        ''' <summary>
        ''' One method serves both interfaces' key-down members. The args are rebuilt from KeyValue,
        ''' which holds only the key code. Shift, Ctrl and Alt flags are therefore dropped, and
        ''' setting Handled or SuppressKeyPress on the new args does not reach the caller's e.
        ''' </summary>
        Public Sub NotifyKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Implements Interfaces.IKeyProcessor.OnKeyDown, Interfaces.IProjectItemView.NotifyKeyDown
            OnNotifyKeyDown(sender, New KeyEventArgs(e.KeyValue))
        End Sub
        Public Sub NotifyKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Implements Interfaces.IKeyProcessor.OnKeyUp, Interfaces.IProjectItemView.NotifyKeyUp
            ' Key-up is handled the same way: a fresh KeyEventArgs built from the key code alone,
            ' with no modifier flags.
            OnNotifyKeyUp(sender, New KeyEventArgs(e.KeyValue))
        End Sub
        '''<summary>
        '''Is called when the ClientSize property changes.
        '''</summary>
        Private Sub ctlPatternView_ClientSizeChanged(ByVal sender As System.Object, _
                                                     ByVal e As System.EventArgs) _
                                                Handles Me.ClientSizeChanged
            OnClientSizeChanged(sender, e)
        End Sub
        '''<summary>
        '''Is called whenever the client area needs to be repainted.
        '''</summary>
        Private Sub ctlPatternView_Paint(ByVal sender As System.Object, _
                                         ByVal e As System.Windows.Forms.PaintEventArgs) _
                                    Handles Me.Paint
            OnPaint(sender, e)
        End Sub
        '''<summary>
        '''Is called when the control receives focus.
        '''</summary>
        Private Sub ctlPatternView_GotFocus(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) _
                                       Handles Me.GotFocus
            OnGotFocus(sender, e)
        End Sub
        '''<summary>
        '''Is called when the control loses focus.
        '''</summary>
        Private Sub ctlPatternView_LostFocus(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) _
                                        Handles Me.LostFocus
            OnLostFocus(sender, e)
        End Sub
        '''<summary>
        '''Is called when control is double-clicked by the mouse.
        '''</summary>
        Private Sub ctlPatternView_DoubleClick(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) _
                                          Handles Me.DoubleClick
            OnDoubleClick(sender, e)
        End Sub
        '''<summary>
        '''Is called when control is double-clicked by the mouse.
        '''</summary>
        Private Sub ctlPatternView_MouseDoubleClick(ByVal sender As Object, _
                                                    ByVal e As System.Windows.Forms.MouseEventArgs) _
                                               Handles Me.MouseDoubleClick
            OnMouseDoubleClick(sender, e)
        End Sub
        Private Sub ctlPatternView_Validated(ByVal sender As Object, _
                                             ByVal e As System.EventArgs) _
                                        Handles Me.Validated
            OnValidated(sender, e)
        End Sub
        Private Sub ctlPatternView_DragDrop(ByVal sender As System.Object, _
                                            ByVal e As System.Windows.Forms.DragEventArgs) _
                                       Handles Me.DragDrop
            OnDragDrop(sender, e)
        End Sub
        Private Sub ctlPatternView_DragEnter(ByVal sender As System.Object, _
                                             ByVal e As System.Windows.Forms.DragEventArgs) _
                                       Handles Me.DragEnter
            OnDragEnter(sender, e)
        End Sub
        '''<summary>
        '''Is called when the mouse pointer is wandered out of drop area.
        '''</summary>
        Private Sub ctlPatternView_DragLeave(ByVal sender As Object, _
                                             ByVal e As System.EventArgs) _
                                        Handles Me.DragLeave
            OnDragLeave(sender, e)
        End Sub
        '''<summary>
        '''Is called while an item is being dragged over the control's view while the
        '''control is enabled, the location is the same, or the AllowDrop property changes.
        '''</summary>
        Private Sub ctlPatternView_DragOver(ByVal sender As System.Object, _
                                            ByVal e As System.Windows.Forms.DragEventArgs) _
                                       Handles Me.DragOver
            OnDragOver(sender, e)
        End Sub
#End Region ' Raise Un-Overridden Events

#Region "Raise Overridden Events"
        Private Sub HorzScrollbar_MouseHover(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) _
                                        Handles HorzScrollbar.MouseHover
        End Sub

        Private Sub HorzScrollbar_MouseEnter(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) _
                                        Handles HorzScrollbar.MouseEnter
        End Sub

        Private Sub HorzScrollbar_MouseLeave(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) _
                                        Handles HorzScrollbar.MouseLeave
        End Sub

        Private Sub HorzScrollbar_ValueChanged(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) _
                                          Handles HorzScrollbar.ValueChanged
            ' The horizontal offset tracks the scrollbar value directly; only the outer roll area
            ' is invalidated. This handler also raises DebugUpdate, which the vertical one does
            ' not.
            ScrollX = HorzScrollbar.Value

            InvalidateOuterRoll()

            RaiseEvent DebugUpdate(Me, EventArgs.Empty)
        End Sub

        Private Sub VertScrollbar_MouseHover(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) _
                                        Handles VertScrollbar.MouseHover
        End Sub


        Private Sub VertScrollbar_ValueChanged(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) _
                                          Handles VertScrollbar.ValueChanged
            ' The vertical offset follows the scrollbar the same way as the horizontal one,
            ' without raising DebugUpdate.
            ScrollY = VertScrollbar.Value
            InvalidateOuterRoll()
        End Sub
#End Region ' Raise Overridden Events

#Region "Host Form Event Handlers"

        ''' <summary>
        ''' The host-form handlers have no Handles clause, so they run only once attached to a
        ''' form's events with AddHandler.
        ''' </summary>
        Private Sub HostForm_Activated(ByVal sender As Object, _
                                       ByVal e As System.EventArgs)
            OnActivated(sender, e)
        End Sub

        Private Sub HostForm_Deactivate(ByVal sender As Object, _
                                        ByVal e As System.EventArgs)
            OnDeactivate(sender, e)
        End Sub
#End Region ' Host Form Event Handlers

#Region "Toolstrip Event Handlers"

        Private Sub MainToolStrip_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MainToolStrip.ItemClicked
            OnToolStripButtonClick(sender, e)
        End Sub


        ''' <summary>
        ''' The wheel adjusts ticks per beat only when the item under the pointer is the
        ''' ticks-per-beat box; over any other item it does nothing. A negative delta steps down and
        ''' a positive one steps up; a delta of zero changes nothing.
        ''' </summary>
        Private Sub MainToolStrip_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MainToolStrip.MouseWheel
            If Object.ReferenceEquals(MainToolStrip.GetItemAt(e.X, e.Y), txtTsTpb) Then
                If e.Delta < 0 Then
                    DecrementTPB()
                ElseIf e.Delta > 0 Then
                    IncrementTPB()
                End If
            End If
        End Sub
#End Region

#Region "Timer Event Handlers"
        Private Sub timDragScrollTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timDragScrollTimer.Tick
            OnDragScrollTimerTick(sender, e)
        End Sub
#End Region 'TimerEventHandlers

#Region "Context Menus"
        Private Sub ctxEventViewMode_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ctxEventViewMode.ItemClicked
            OnEventViewModeMenu_ItemClicked(sender, e)
        End Sub
#End Region ' Context Menus

#Region "Numeric Textboxes"

        Private Sub txtTsTpb_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTsTpb.KeyDown
            ' The Static array is built once and then reused on later key presses. Any key whose
            ' code is not in it has its character suppressed, which limits typing to digits,
            ' Enter, arrows, Delete and Backspace. KeyCode carries no modifiers, so Shift with a
            ' digit key is not suppressed.
            Static arrKeysToIgnore As Keys() = {Keys.D0,
                                                Keys.D1,
                                                Keys.D2,
                                                Keys.D3,
                                                Keys.D4,
                                                Keys.D5,
                                                Keys.D6,
                                                Keys.D7,
                                                Keys.D8,
                                                Keys.D9,
                                                Keys.NumPad0,
                                                Keys.NumPad1,
                                                Keys.NumPad2,
                                                Keys.NumPad3,
                                                Keys.NumPad4,
                                                Keys.NumPad5,
                                                Keys.NumPad6,
                                                Keys.NumPad7,
                                                Keys.NumPad8,
                                                Keys.NumPad9,
                                                Keys.Enter,
                                                Keys.Left,
                                                Keys.Right,
                                                Keys.Up,
                                                Keys.Down,
                                                Keys.Delete,
                                                Keys.Back}

            If Not arrKeysToIgnore.Contains(e.KeyCode) Then
                e.SuppressKeyPress = True
            End If

            ' Enter commits the text and then reformats it, so invalid input reverts to the stored
            ' value. Up and Down step by one and commit at once.
            Select Case e.KeyCode
                Case Keys.Enter
                    ApplyTPB()
                    ReformatTPB()
                Case Keys.Up
                    IncrementTPB()
                Case Keys.Down
                    DecrementTPB()
            End Select ' Key
        End Sub ' KeyDown

        Private Sub txtTsTpb_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTsTpb.GotFocus
            ' Selecting all the text on focus means the first digit typed replaces the old value
            ' instead of adding to it.
            txtTsTpb.SelectAll()
        End Sub ' GotFocus

        Private Sub txtTsTpb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTsTpb.LostFocus
            ' Leaving the box commits whatever was typed, then shows the value actually in effect.
            ApplyTPB()
            ReformatTPB()
        End Sub ' LostFocus
#End Region ' Numeric Textboxes

#Region "Tool Notifications"
        ''' <summary>
        ''' Actives deactivation, we will handle it (stop playback, save, etc)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub NotifyDeactivate() Implements Interfaces.IProjectItemView.NotifyDeactivate
            ' The sound player is unloaded on every deactivation, whether or not playback was
            ' running.
            If IsPlaying Then
                StopPlayback()
            End If

            SoundPlayer.Unload()
        End Sub ' NotifyDeactivate
#End Region ' Tool Notifications 

#Region "Dirty Tracking"
        ''' <summary>
        ''' Hidden from designer serialization and the property grid. Setting it only stores the
        ''' flag; nothing is raised or redrawn.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public Property Dirty As Boolean
            Get
                Return _Dirty
            End Get
            Set(value As Boolean)
                _Dirty = value
            End Set
        End Property

        Private Sub Init_Binding()
            ' Each Init clears the flag, so Reset and RefreshItemData both leave the view marked
            ' clean.
            Dirty = False
        End Sub

#End Region ' Dirty 

#Region "File Save Methods"
        <Obsolete("Not used. remove obsolete when used.")>
        Public Function PromptToSave() As Boolean
            ' A Yes answer calls Save and a No answer returns True without saving; every other
            ' result returns False.
            Select Case MsgBox("Save changes?", vbYesNo)
                Case vbYes
                    Save()
                    Return True
                Case vbNo
                    Return True
                Case vbCancel
                    Return False
                Case Else
                    Return False
            End Select
        End Function

        <Obsolete("Not implemented.")>
        Public Sub Save()
            Me.Dirty = False
            Throw New System.NotImplementedException
        End Sub
#End Region ' File Save Methods

        ''' <summary>
        ''' One handler serves all seven snap menu items and maps the sender, by reference, to a
        ''' SnapModes value. A sender that matches none of them leaves SnapMode unchanged.
        ''' </summary>
        Private Sub OnSnapToMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSnapToBar.Click, mnuSnapToBeat.Click, mnuSnapToHalfBeat.Click, mnuSnapToThirdBeat.Click, mnuSnapToQuarterBeat.Click, mnuSnapToSixthBeat.Click, mnuSnapToEighthBeat.Click
            If Object.ReferenceEquals(sender, Me.mnuSnapToBar) Then
                SnapMode = SnapModes.Bar
            ElseIf Object.ReferenceEquals(sender, Me.mnuSnapToBeat) Then
                SnapMode = SnapModes.Beat
            ElseIf Object.ReferenceEquals(sender, Me.mnuSnapToHalfBeat) Then
                SnapMode = SnapModes.HalfBeat
            ElseIf Object.ReferenceEquals(sender, Me.mnuSnapToThirdBeat) Then
                SnapMode = SnapModes.ThirdBeat
            ElseIf Object.ReferenceEquals(sender, Me.mnuSnapToQuarterBeat) Then
                SnapMode = SnapModes.QuarterBeat
            ElseIf Object.ReferenceEquals(sender, Me.mnuSnapToSixthBeat) Then
                SnapMode = SnapModes.SixthBeat
            ElseIf Object.ReferenceEquals(sender, Me.mnuSnapToEighthBeat) Then
                SnapMode = SnapModes.EighthBeat
            End If
        End Sub
    End Class ' ctlPatternView
End Namespace
