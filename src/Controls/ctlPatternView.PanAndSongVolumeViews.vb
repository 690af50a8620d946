' Draws and edits the note-volume, pan, percussion-base and song-volume pages of the pattern
' view's event area, which sits below the notes. Each page filters the shared EventObjects list
' down to one event type. Mouse and key handlers read the shared ToolState and MouseState to
' decide what to do. Pan edits go through EventView_Pan_MouseActionAtLocation, which adds, changes
' or removes Project.Event items. After an edit the pattern and view are re-sorted and the event
' view is invalidated, so the matching DoPaint routine redraws it. A pan value is stored in an
' event's Param1 byte: the value plus 10 sits in the low five bits, and two higher bits hold the
' invert-left and invert-right flags.
Imports System.ComponentModel
Imports SMME.Interfaces
Imports SMME.ScriptEnvironment

Namespace Controls
    Partial Public Class ctlPatternView
        Inherits Control
        Implements IProjectItemView, IKeyProcessor


#Region "Event View - Note Volume page"
        ''' <summary>
        ''' Draws one bar under each note whose time is on screen, with the bar's height showing the
        ''' note's volume; drawing is clipped to the event view rectangle until the loop ends.
        ''' </summary>
        Private Sub DoPaint_EventView_NoteVolume(ByVal g As System.Drawing.Graphics)
            g.SetClip(EventViewRect)

            For Each n As NoteObject In Notes
                If Not Me.IsNoteTimeVisible(n) Then
                    Continue For
                End If

                Dim note_rect As Rectangle = GetNoteClientRect(n)
                ' Volume is capped at 15 and then raised by one, giving 1..16 units, so even
                ' volume 0 shows a one-unit bar. Example: EventViewHeight 160 gives 10 px per
                ' unit; volume 7 becomes 8 units, so the bar is 80 px tall and its top is at
                ' EventViewRect.Y + 80.
                Dim toMinus1 = CByte(Math.Min(15, n.Volume) + 1)
                Dim one_val_px = CSng(EventViewHeight / 16)
                Dim height_px As Integer = Math.Floor(toMinus1 * one_val_px)

                ' The bar is anchored to the bottom of the event view and uses the note's X and
                ' Width, so it lines up under the note above it.
                Dim val_rect As New Rectangle( _
                    note_rect.X, Me.EventViewRect.Y + (Me.EventViewHeight - height_px), _
                    note_rect.Width, height_px)

                Dim note_colors As NoteColors
                ' Selection colours win over channel colours, and this includes notes that are
                ' only inside the rubber-band rectangle.
                If n.IsSelected OrElse n.IsInSelectRect Then
                    note_colors = Me.SelectedNoteColors
                Else
                    note_colors = Me.ChannelNoteColors(n.Channel)
                End If

                g.FillRectangle(note_colors.FillBrush, val_rect)
                g.DrawRectangle(note_colors.BorderPen, val_rect)
            Next

            g.ResetClip()
        End Sub

        Private Sub EventView_NoteVolume_MouseDown( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            ' e.Button is masked with each flag, and the nonzero result is taken as True, so the
            ' left button is checked before the right.
            If e.Button()And System.Windows.Forms.MouseButtons.Left Then
                If ToolState = ToolStates.Pencil Then
                    ' Left-button editing starts only when notes are selected or the pointer is
                    ' over a note's bar; otherwise MouseState stays Normal and later moves do
                    ' nothing.
                    If SelectedNotes.Count > 0 OrElse Not NoteEventHitTest(e.Location) Is Nothing Then
                        MouseState = MouseStates.SettingEventValue
                        EVNV_SetNoteVolByMouse(e.Location)
                    End If
                End If
            ElseIf e.Button()And System.Windows.Forms.MouseButtons.Middle Then

            ElseIf e.Button()And System.Windows.Forms.MouseButtons.Right Then
                ' With the right button, the line-draw state is entered whether or not a note is
                ' under the pointer.
                If ToolState = ToolStates.Pencil Then
                    MouseState = MouseStates.SettingEventValueLineDraw
                    EVNV_SetNoteVolByMouse(e.Location)
                End If
            End If
        End Sub

        Private Sub EventView_NoteVolume_MouseUp( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        End Sub

        Private Sub EventView_NoteVolume_MouseMove( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            ' In Normal state this only switches the cursor to the pencil over a note bar; while
            ' dragging in SettingEventValue it keeps writing volumes.
            Select Case MouseState
                Case MouseStates.Normal
                    Select Case ToolState
                        Case ToolStates.Pencil
                            Dim hover_note As NoteObject = NoteEventHitTest(e.Location)
                            If Not hover_note Is Nothing Then
                                DOCL("EventView_NoteVolume_MouseMove: LocalCursor = PatternViewCursors.Cur_Pencil", TraceCategories.Cursor)
                                LocalCursor = PatternViewCursors.Cur_Pencil
                            Else
                                DOCL("EventView_NoteVolume_MouseMove: LocalCursor = Cursors.Default", TraceCategories.Cursor)
                                LocalCursor = Cursors.Default
                            End If
                    End Select
                Case MouseStates.SettingEventValue
                    Select Case ToolState
                        Case ToolStates.Pencil
                            ' During a drag the volume is set only while the pointer is over a
                            ' note, so moving across gaps between notes changes nothing.
                            If Not Me.NoteEventHitTest(e.Location) Is Nothing Then
                                EVNV_SetNoteVolByMouse(e.Location)
                            End If
                    End Select
                Case MouseStates.SettingEventValueLineDraw

            End Select
        End Sub

        Private Sub EventView_NoteVolume_MouseWheel( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        End Sub

        Private Sub EventView_NoteVolume_MouseEnter()

        End Sub

        Private Sub EventView_NoteVolume_MouseLeave()

        End Sub

        Private Sub EventView_NoteVolume_MouseDoubleClick( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        End Sub

#End Region

#Region "Event View - Pan page"

        ''' <summary>
        ''' The same list instance is cleared and refilled on every read, so a reference kept from
        ''' an earlier read changes the next time the property is read. Entries keep the order they
        ''' have in EventObjects.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property EventObjects_Pan() As List(Of EventObject)
            Get
                If _EventObjects_Pan Is Nothing Then
                    _EventObjects_Pan = New List(Of EventObject)
                Else
                    _EventObjects_Pan.Clear()
                End If

                For Each evt As EventObject In EventObjects
                    If evt.EventType = Project.EventTypes.ChannelPan Then
                        _EventObjects_Pan.Add(evt)
                    End If
                Next

                Return _EventObjects_Pan
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property EventView_Pan_MidY() As Integer
            Get
                ' Integer division result is rounded on conversion; example: Top 10 and Bottom 115
                ' give 62.5, which rounds to 62.
                Return (Me.EventViewRect.Bottom + Me.EventViewRect.Top) / 2
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property EventView_Pan_HalfCenterWorkHeight() As Integer
            Get
                ' The odd remainder is dropped before halving, so the centre band is always an
                ' even number of pixels centred on MidY. Example: a work height of 9 gives 4, so
                ' with MidY 62 the band runs from 58 to 66.
                Return (Me.EventView_Pan_CenterWorkHeight - (Me.EventView_Pan_CenterWorkHeight Mod 2)) / 2
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property EventView_Pan_HalfCenterDrawHeight() As Integer
            Get
                Return (Me.EventView_Pan_CenterDrawHeight - (Me.EventView_Pan_CenterDrawHeight Mod 2)) / 2
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property EventView_Pan_CenterAreaTop() As Integer
            Get
                ' Y values from CenterAreaTop to CenterAreaBottom, both included, count as centre
                ' (pan 0) in EventView_Pan_YToPanValue.
                Return Me.EventView_Pan_MidY - Me.EventView_Pan_HalfCenterWorkHeight
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property EventView_Pan_CenterAreaBottom() As Integer
            Get
                Return Me.EventView_Pan_MidY + Me.EventView_Pan_HalfCenterWorkHeight
            End Get
        End Property

        ''' <summary>
        ''' Creates the dialog used by EventView_Pan_OpenDialog, so this must run before any
        ''' change-modifier click on an existing pan event.
        ''' </summary>
        Public Sub EventView_Pan_Init()
            Me.PanForm = New frmPan
        End Sub

        ''' <summary>
        ''' Picks the pencil cursor variant from the held modifier key (Ctrl plus, Shift minus, Alt
        ''' ellipsis). It only acts while no drag is in progress.
        ''' </summary>
        Private Sub EventView_Pan_CursorHitTest(ByVal Location As System.Drawing.Point)
            If Not Me.MouseState = MouseStates.Normal Then
                Return
            End If

            Select Case GetModKeyState()
                Case ModKeyStates.Ctrl
                    DOCL("EventView_Pan_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilPlus", TraceCategories.Cursor)
                    Me.LocalCursor = PatternViewCursors.Cur_PencilPlus
                Case ModKeyStates.Shift
                    DOCL("EventView_Pan_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilMinus", TraceCategories.Cursor)
                    Me.LocalCursor = PatternViewCursors.Cur_PencilMinus
                Case ModKeyStates.Alt
                    DOCL("EventView_Pan_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilEllipsis", TraceCategories.Cursor)
                    Me.LocalCursor = PatternViewCursors.Cur_PencilEllipsis
                Case Else
                    DOCL("EventView_Pan_CursorHitTest: LocalCursor = PatternViewCursors.Cur_Pencil", TraceCategories.Cursor)
                    Me.LocalCursor = PatternViewCursors.Cur_Pencil
            End Select
        End Sub

        ''' <summary>
        ''' Each pan event owns a vertical strip from its own tick's x up to the next event's x.
        ''' Strips are built from consecutive list entries, so the list is expected in tick order,
        ''' which the callers restore with SortItems after edits.
        ''' </summary>
        Private Function EventView_Pan_EventHitTest(ByVal Location As System.Drawing.Point) As EventObject
            If Not Me.EventViewRect.Contains(Location) Then
                Return Nothing
            End If

            Dim evt_list() As EventObject = Me.EventObjects_Pan.ToArray()

            Dim x, next_x As Integer
            Dim evt_rect As Rectangle

            For i As Integer = 0 To evt_list.Length - 1
                Dim this_evt As EventObject = evt_list(i)
                ' Example: EventViewRect.X 40, Tick 96, TickWidth 2 and ScrollX 50 give 40 + 192 −
                ' 50 + 1 = 183.
                x = Me.EventViewRect.X + (this_evt.Tick * Me.TickWidth) - Me.ScrollX + 1

                ' A point left of the first event belongs to no strip, so clicks there count as
                ' empty space.
                If i = 0 AndAlso Location.X < x Then
                    Return Nothing
                End If

                ' The last event's strip runs to the end of the virtual roll, shifted into
                ' event-view coordinates.
                If i = evt_list.Count - 1 Then
                    next_x = Me.VirtualRollRect.Right + Me.EventViewRect.Left - 1
                Else
                    next_x = Me.EventViewRect.X + (evt_list(i + 1).Tick * Me.TickWidth) - Me.ScrollX + 1
                End If

                evt_rect.X = x
                evt_rect.Width = next_x - x
                evt_rect.Y = Me.EventViewRect.Y
                evt_rect.Height = Me.EventViewRect.Height

                If evt_rect.Contains(Location) Then
                    Return this_evt
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the current mouse position converted to client coordinates, so the key handlers can
        ''' refresh the cursor when a modifier changes without the mouse moving.
        ''' </summary>
        Private Sub EventView_Pan_CheckCursor()
            EventView_Pan_CheckCursor(Me.PointToClient(MousePosition))
        End Sub

        Private Sub EventView_Pan_CheckCursor(ByVal Location As System.Drawing.Point)
            ' Points outside the outer event-view rectangle, which includes the left label panel,
            ' leave the cursor unchanged.
            If Not Me.EventViewOuterRect.Contains(Location) Then
                Return
            End If

            Select Case Me.MouseState
                Case MouseStates.Normal
                    If Me.ToolState = ToolStates.Pencil Then
                        EventView_Pan_CursorHitTest(Location)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Adds a pan event at the snapped tick under the pointer, with a value taken from the
        ''' pointer's height.
        ''' </summary>
        Private Sub EventView_Pan_AddEvent(ByVal Location As System.Drawing.Point)
            Dim xLocation As Integer = Location.X + Me.ScrollX
            ' This is the inverse of the x formula used for hit-testing and painting: scroll is
            ' added back, the view offset and the 1 px shift are removed, and the result is
            ' divided by TickWidth before snapping.
            Dim tick As Integer = Me.GetSnappedValue(CInt((xLocation - Me.EventViewRect.X - 1) / Me.TickWidth), False)

            ' If a pan event already sits on the snapped tick, nothing is added and MouseState is
            ' left unchanged.
            For Each e As EventObject In Me.EventObjects_Pan
                If e.Tick = tick Then
                    Return
                End If
            Next

            ' Entering SettingEventValue makes later mouse moves change whichever event is under
            ' the pointer, so a click-drag adds an event and then shapes it.
            Me.MouseState = MouseStates.SettingEventValue

            Dim newEvent As New Project.Event(Me.ProjectPattern)
            newEvent.EventType = Project.EventTypes.ChannelPan
            newEvent.Tick = tick
            ' A new event starts with both invert flags clear.
            newEvent.Param1 = EventView_Pan_ValuesToRawValue(EventView_Pan_YToPanValue(Location.Y), False, False)
            Me.ProjectPattern.AddEvent(newEvent)

            Dim newEvtObj As New EventObject(newEvent)
            Me.AddEventObject(newEvtObj)

            ' Both the pattern and the view are re-sorted because the hit test and the painter
            ' treat the next list entry as the next event in time.
            Me.ProjectPattern.SortItems()
            Me.SortItems()
            Me.InvalidateEventView()
        End Sub

        Private Sub EventView_Pan_RemoveEvent(ByVal evt As EventObject)
            Me.DeleteEventObject(evt)
            Me.InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Sets a new pan value on an existing event and keeps its invert flags (&amp;H60).
        ''' Example: NewValue 4 and Param1 &amp;H25 give 14 Or &amp;H20 = &amp;H2E.
        ''' </summary>
        Private Sub EventView_Pan_ChangeEvent(ByVal evt As EventObject, ByVal NewValue As SByte)
            Me.MouseState = MouseStates.SettingEventValue
            Dim invert_bits As Byte = evt.Param1 And &H60
            Dim newVal As Byte = CByte(Globals.ClampTo(NewValue + 10, 0, 20))
            evt.Param1 = newVal Or invert_bits
            Me.InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Maps a Y coordinate to pan −10..10. The band around MidY gives 0, points above it give
        ''' positive values (drawn as L), and points below it give negative values (drawn as R).
        ''' </summary>
        Private Function EventView_Pan_YToPanValue(ByVal Y As Integer) As SByte
            'a = (c - MidToCenterVal) / (d - MidToCenterVal)
            'a = (c - MidToCenterVal) / (House)
            'a * House = c - MidToCenterVal
            '-c = -MidToCenterVal - (a * House)
            'c = (a * House) + MidToCenterVal
            If Y >= Me.EventView_Pan_CenterAreaTop AndAlso Y <= Me.EventView_Pan_CenterAreaBottom Then
                Return 0
            ElseIf Y < Me.EventView_Pan_CenterAreaTop Then
                Dim House = (Me.EventView_Pan_CenterAreaTop - Me.EventViewRect.Top)
                ' Example: CenterAreaTop 100 and Top 0 give House 100; Y 30 gives a = 0.7 and a
                ' pan of 7. Because of the clamp to 1..10, a point just outside the band already
                ' gives 1, never 0.
                Dim a = (Me.EventView_Pan_CenterAreaTop - Y) / House
                Dim c = CSByte(ClampTo(Math.Round(a * 10), 1, 10))
                Return c
            Else
                Dim House = (Me.EventViewRect.Bottom - Me.EventView_Pan_CenterAreaBottom)
                ' This mirrors the branch above it, measured down from CenterAreaBottom, and the
                ' result is negated. Example: CenterAreaBottom 66, Bottom 120 and Y 93 give a =
                ' 0.5, which becomes −5.
                Dim a = (Y - Me.EventView_Pan_CenterAreaBottom) / House
                Dim c = CSByte(-ClampTo(Math.Round(a * 10), 1, 10))
                Return c
            End If
        End Function

        ''' <summary>
        ''' This is the inverse of EventView_Pan_YToPanValue. Example: PanValue 7 with House 100
        ''' gives 70, so Y is CenterAreaTop − 70; pan 0 returns MidY itself rather than a band edge.
        ''' </summary>
        Private Function EventView_Pan_PanValueToY(ByVal PanValue As SByte) As Integer
            'a = PanValue / 10
            'a = (c - Mid) / (d - Mid)
            'a = (c - Mid) / House
            'a * House = c - Mid
            'c = (a * House) + Mid
            If PanValue = 0 Then
                Return Me.EventView_Pan_MidY
            ElseIf PanValue > 0 Then
                Dim House = (Me.EventView_Pan_CenterAreaTop - Me.EventViewRect.Top)
                Dim a As Integer = CInt(Math.Abs((-PanValue) * House) / 10)
                Return Me.EventView_Pan_CenterAreaTop - a
            Else
                Dim House = (Me.EventViewRect.Bottom - Me.EventView_Pan_CenterAreaBottom)
                Dim a As Integer = CInt(Math.Abs((-PanValue) * House) / 10)
                Return Me.EventView_Pan_CenterAreaBottom + a
            End If
        End Function

        ''' <summary>
        ''' Central pan-edit dispatcher, shared by mouse-down and mouse-move. The result depends on
        ''' the tool, the drag state, whether a strip was hit, and which modifier flag (add,
        ''' neutral, remove, change) is active.
        ''' </summary>
        Private Sub EventView_Pan_MouseActionAtLocation(ByVal Location As System.Drawing.Point)
            Select Case Me.ToolState
                Case ToolStates.Pencil
                    Select Case Me.MouseState
                        Case MouseStates.Normal
                            Dim hitObj As EventObject = Me.EventView_Pan_EventHitTest(Location)
                            If hitObj Is Nothing Then
                                ' On empty space only add or neutral creates an event; the remove
                                ' and change modifiers have nothing to act on.
                                If Me.IsMouseModAdd OrElse Me.IsMouseModNeutral Then
                                    'add event
                                    Me.EventView_Pan_AddEvent(Location)
                                ElseIf Me.IsMouseModRemove Then
                                    'remove event
                                    Return
                                ElseIf Me.IsMouseModChange Then
                                    'change event
                                    Return
                                Else
                                    ' The four IsMouseMod flags are expected to cover every
                                    ' modifier state, so reaching here raises an error instead of
                                    ' silently ignoring the click.
                                    Throw New Exception("Unexpected combination of IsMouseMod property values")
                                End If
                            Else
                                ' On an existing strip, the add modifier still calls AddEvent,
                                ' which creates an event only when the snapped tick differs from
                                ' every existing pan tick.
                                If Me.IsMouseModAdd Then
                                    'add event
                                    Me.EventView_Pan_AddEvent(Location)
                                ElseIf Me.IsMouseModNeutral Then
                                    'change event
                                    Me.EventView_Pan_ChangeEvent(hitObj, Me.EventView_Pan_YToPanValue(Location.Y))
                                ElseIf Me.IsMouseModRemove Then
                                    'remove event
                                    Me.EventView_Pan_RemoveEvent(hitObj)
                                ElseIf Me.IsMouseModChange Then
                                    'change event
                                    Me.EventView_Pan_OpenDialog(hitObj)
                                Else
                                    Throw New Exception("Unexpected combination of IsMouseMod property values")
                                End If
                            End If
                        ' While dragging, only the neutral modifier rewrites values, so sweeping
                        ' across strips sets each event under the pointer to the pointer's height.
                        Case MouseStates.SettingEventValue
                            Dim hitObj As EventObject = Me.EventView_Pan_EventHitTest(Location)
                            If Not hitObj Is Nothing Then
                                If Me.IsMouseModNeutral Then
                                    'change event
                                    Me.EventView_Pan_ChangeEvent(hitObj, Me.EventView_Pan_YToPanValue(Location.Y))
                                End If
                            End If
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Edits an event's tick and raw value in the modal pan dialog. Changes are written back
        ''' only when the dialog returns OK.
        ''' </summary>
        Public Sub EventView_Pan_OpenDialog(ByVal EvtObj As EventObject)
            PanForm.Time = EvtObj.Tick
            PanForm.RawValue = EvtObj.Param1

            If PanForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                EvtObj.Tick = PanForm.Time
                EvtObj.Param1 = PanForm.RawValue
                ' The tick may have moved, so both lists are re-sorted to keep the strip order
                ' right before the content-changed notice and repaint.
                Me.ProjectPattern.SortItems()
                Me.SortItems()
                Me.ProjectPattern.RaiseContentChanged()
                Me.InvalidateEventView()
            End If
        End Sub

        ''' <summary>
        ''' Packs the pan value and flags into one byte: pan + 10 in bits 0–4, invert-right in
        ''' &amp;H20, invert-left in &amp;H40. Example: pan −3 with invert-left gives 7 Or &amp;H40
        ''' = &amp;H47.
        ''' </summary>
        Public Shared Function EventView_Pan_ValuesToRawValue(ByVal Pan As SByte, ByVal InvertLeft As Boolean, ByVal InvertRight As Boolean) As Byte
            Dim bVal As Byte = CByte((ClampTo(Pan, -10, 10) + 10) And &H1F)
            If InvertLeft Then
                bVal = bVal Or &H40
            End If
            If InvertRight Then
                bVal = bVal Or &H20
            End If
            EventView_Pan_ValidateRawValue(bVal)
            Return bVal
        End Function

        ''' <summary>
        ''' Reverses the packing after validation. Example: &amp;H47 And &amp;H1F = 7, so the pan is
        ''' −3.
        ''' </summary>
        Public Shared Function EventView_Pan_RawValueToPanValue(ByVal RawValue As Byte) As SByte
            EventView_Pan_ValidateRawValue(RawValue)
            Return CType(RawValue And &H1F, SByte) - 10
        End Function

        ''' <summary>
        ''' Reads bit &amp;H40 after the same validation the other decoders use.
        ''' </summary>
        Public Shared Function EventView_Pan_RawValueToInvertLeft(ByVal RawValue As Byte) As Boolean
            EventView_Pan_ValidateRawValue(RawValue)
            Return Not ((RawValue And &H40) = 0)
        End Function

        Public Shared Function EventView_Pan_RawValueToInvertRight(ByVal RawValue As Byte) As Boolean
            EventView_Pan_ValidateRawValue(RawValue)
            Return Not ((RawValue And &H20) = 0)
        End Function

        ''' <summary>
        ''' Rejects bytes with &amp;H80 set, and bytes whose low five bits are 21..31, since those
        ''' decode above +10; the encoder's clamp keeps its own output within 0..20.
        ''' </summary>
        Public Shared Sub EventView_Pan_ValidateRawValue(ByVal RawValue As Byte)
            If CType(RawValue And &H80, Boolean) Then
                Throw New Exception("Set high bit of pan value was unexpected")
            End If

            Dim svv As SByte = CType(RawValue And &H1F, SByte) - 10

            If svv < -10 OrElse svv > 10 Then
                Throw New Exception("Pan value outside expected range")
            End If
        End Sub

        ''' <summary>
        ''' Paints the pan page: L and R labels in the left panel, a centre line, then one bar per
        ''' pan event. Each bar grows up from the middle for positive values and down for negative
        ''' ones, and spans from its tick to the next event.
        ''' </summary>
        Private Sub EventView_Pan_DoPaint(ByVal g As System.Drawing.Graphics)
            Dim chan_colors As NoteColors = Me.ChannelNoteColors(Me.CurrentChannel)
            Dim label_font As Font = Me.NoteLabelFont
            Dim HouseLeft As Integer, HouseRight As Integer
            Dim LeftSize As SizeF = g.MeasureString("L", label_font)
            Dim RightSize As SizeF = g.MeasureString("R", label_font)
            ' Half the wider letter's size is used as padding, so L sits above the centre line and
            ' R below it, both against the panel's right edge.
            Dim hspace As Integer = CInt(Math.Max(LeftSize.Width, RightSize.Width) / 2)
            Dim vspace As Integer = CInt(Math.Max(LeftSize.Height, RightSize.Height) / 2)

            HouseLeft = Me.EventView_Pan_CenterAreaTop - Me.EventViewRect.Top
            HouseRight = Me.EventViewRect.Bottom - Me.EventView_Pan_CenterAreaBottom

            g.SetClip(Me.EventViewLeftPanelRect)
            g.DrawString("L", label_font, Brushes.DarkSlateGray, _
                         Me.EventViewLeftPanelRect.Right - hspace - (LeftSize.Width / 2), _
                         Me.EventView_Pan_MidY - vspace - (LeftSize.Height / 2))
            g.DrawString("R", label_font, Brushes.DarkSlateGray, _
                         Me.EventViewLeftPanelRect.Right - hspace - (RightSize.Width / 2), _
                         Me.EventView_Pan_MidY + vspace - (RightSize.Height / 2))
            g.DrawLine(Pens.LightGray, Me.EventViewLeftPanelRect.Left - 1, Me.EventView_Pan_MidY, Me.EventViewLeftPanelRect.Right - 1, Me.EventView_Pan_MidY)
            g.ResetClip()

            g.SetClip(Me.EventViewRect)
            g.DrawLine(Pens.LightGray, Me.EventViewRect.Left, Me.EventView_Pan_MidY, Math.Min(Me.VirtualRollRect.Right + Me.EventViewRect.Left - 1, Me.EventViewRect.Right), Me.EventView_Pan_MidY)

            Dim evtList As New List(Of EventObject)

            ' Only events starting past the right edge are skipped; events scrolled off to the
            ' left are kept, so the event that starts before the visible area still draws its bar
            ' into view.
            For Each n As EventObject In Me.EventObjects
                Dim x As Double = Me.EventViewRect.X + (n.Tick * Me.TickWidth) - Me.ScrollX
                If x > Me.EventViewRect.Right Then
                    Continue For
                End If

                If n.EventType = Project.EventTypes.ChannelPan Then
                    evtList.Add(n)
                End If
            Next

            Dim x0 As Integer, x1 As Integer, width As Integer
            Dim y0 As Integer, y1 As Integer, height As Integer
            Dim hasRoom As Boolean
            Dim sz As SizeF, text As String

            For i As Integer = 0 To evtList.Count - 1
                Dim e As EventObject = evtList(i)

                Dim svv As SByte, normVal As Double

                ' Uses the same x formula as EventView_Pan_EventHitTest, so painted bars and
                ' clickable strips match.
                x0 = CInt(Me.EventViewRect.X + (e.Tick * Me.TickWidth) - Me.ScrollX + 1)

                If i = evtList.Count - 1 Then
                    x1 = Me.VirtualRollRect.Right + Me.EventViewRect.Left - 1
                Else
                    x1 = CInt(Me.EventViewRect.X + (evtList(i + 1).Tick * Me.TickWidth) - Me.ScrollX + 1)
                End If

                width = x1 - x0
                svv = EventView_Pan_RawValueToPanValue(CByte(e.Param1))
                normVal = 0

                ' Negative (R) bars start at MidY and end below the centre band. Example: Bottom
                ' 121, CenterAreaBottom 66 and svv −5 give (120 − 66) × 0.5 = 27, so y1 = 93; with
                ' MidY 62 the height is 31.
                If svv < 0 Then
                    normVal = svv / -10.0R
                    Clamp(normVal, 0.0R, 1.0R)

                    height = (Me.EventViewRect.Bottom - 1) - Me.EventView_Pan_CenterAreaBottom
                    height = CInt(Math.Round(height * normVal))
                    y1 = Me.EventView_Pan_CenterAreaBottom + (height)
                    y0 = Me.EventView_Pan_MidY
                    height = y1 - y0

                    text = "R" & Math.Abs(svv).ToString()
                ElseIf svv > 0 Then
                    ' Positive (L) bars mirror the negative case: y0 is lifted above CenterAreaTop
                    ' in proportion to the value, and the bar ends at MidY.
                    normVal = svv / 10.0R
                    Clamp(normVal, 0.0R, 1.0R)

                    height = Me.EventView_Pan_CenterAreaTop - (Me.EventViewRect.Top + 1)
                    height = CInt(Math.Round(height * normVal))
                    y0 = Me.EventView_Pan_CenterAreaTop - height
                    y1 = Me.EventView_Pan_MidY
                    height = y1 - y0

                    text = "L" & Math.Abs(svv).ToString()
                Else
                    ' A centre value draws only the centre band, using the draw height instead of
                    ' the larger work height used for hit-testing.
                    normVal = 0
                    height = Me.EventView_Pan_CenterDrawHeight
                    y0 = Me.EventView_Pan_MidY - Me.EventView_Pan_HalfCenterDrawHeight
                    y1 = Me.EventView_Pan_MidY + Me.EventView_Pan_HalfCenterDrawHeight

                    text = "CTR"
                End If

                ' Adds invert markers to the label. Example: pan −3 with only invert-left set
                ' reads "R3 (!L)".
                Dim invert_left As Boolean = EventView_Pan_RawValueToInvertLeft(CByte(e.Param1))
                Dim invert_right As Boolean = EventView_Pan_RawValueToInvertRight(CByte(e.Param1))

                If invert_left And invert_right Then
                    text &= " (!L,!R)"
                ElseIf invert_left And Not invert_right Then
                    text &= " (!L)"
                ElseIf Not invert_left And invert_right Then
                    text &= " (!R)"
                End If

                sz = g.MeasureString(text, label_font)

                ' hasRoom is True when the bar is no taller than the text height + 7 or no wider
                ' than the text width + 7. In that case the label is drawn outside the bar in
                ' plain grey; otherwise it is drawn inside the bar with a shadow.
                hasRoom = (height <= sz.Height + 6 + 1) OrElse (width <= sz.Width + 6 + 1)

                ' x1 is reused here as the label's x, 3 px in from the bar's left edge. y1 becomes
                ' the label's top: below or inside the bottom end for R bars, and above or inside
                ' the top end for L and centre bars.
                x1 = x0 + 3
                If svv < 0 Then
                    If hasRoom Then
                        y1 = y1 + 3
                    Else
                        y1 = CInt(y1 - (3 + sz.Height + 1))
                    End If
                Else
                    If hasRoom Then
                        y1 = CInt(y0 - (3 + sz.Height))
                    Else
                        y1 = y0 + 3
                    End If
                End If

                ' The fill is drawn first and the border last, so the border stays visible over
                ' the label's shadow and text.
                g.FillRectangle(chan_colors.FillBrush, x0, y0, width, height)
                If hasRoom Then
                    g.DrawString(text, label_font, Brushes.DarkSlateGray, x1, y1)
                Else
                    g.DrawString(text, label_font, chan_colors.TextShadowBrush, x1 + 1, y1 + 1)
                    g.DrawString(text, label_font, chan_colors.TextBrush, x1, y1)
                End If
                g.DrawRectangle(chan_colors.BorderPen, x0, y0, width, height)
            Next

            g.ResetClip()
        End Sub

        Private Sub EventView_Pan_MouseDown( _
           ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            Me.EventView_Pan_MouseActionAtLocation(e.Location)
        End Sub

        Private Sub EventView_Pan_MouseUp( _
           ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        End Sub

        Private Sub EventView_Pan_MouseMove( _
           ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            ' The cursor is refreshed first; then, during a drag only, the same dispatcher used on
            ' mouse-down keeps editing events under the pointer.
            EventView_Pan_CheckCursor(e.Location)

            If Me.MouseState = MouseStates.SettingEventValue Then
                EventView_Pan_MouseActionAtLocation(e.Location)
            End If
        End Sub

        Private Sub EventView_Pan_MouseWheel( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        End Sub

        Private Sub EventView_Pan_MouseEnter()

        End Sub

        Private Sub EventView_Pan_MouseLeave()

        End Sub

        Private Sub EventView_Pan_MouseDoubleClick( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        End Sub

        Private Sub EventView_Pan_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        End Sub

        Private Sub EventView_Pan_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        End Sub

        Private Sub EventView_Pan_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        End Sub

        ''' <summary>
        ''' Pressing or releasing a modifier changes the pencil cursor variant without waiting for
        ''' the mouse to move.
        ''' </summary>
        Private Sub EventView_Pan_NotifyKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            Me.EventView_Pan_CheckCursor()
        End Sub

        Private Sub EventView_Pan_NotifyKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            Me.EventView_Pan_CheckCursor()
        End Sub
#End Region

#Region "Event View - Percussion Base page"

        ''' <summary>
        ''' This follows the same pattern as the pan list: one reused list instance, cleared and
        ''' refilled with the PercussionBase events on each read.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property EventObjects_PercussionBase() As List(Of EventObject)
            Get
                If _EventObjects_PercussionBase Is Nothing Then
                    _EventObjects_PercussionBase = New List(Of EventObject)
                Else
                    _EventObjects_PercussionBase.Clear()
                End If

                For Each evt As EventObject In EventObjects
                    If evt.EventType = Project.EventTypes.PercussionBase Then
                        _EventObjects_PercussionBase.Add(evt)
                    End If
                Next

                Return _EventObjects_PercussionBase
            End Get
        End Property

        Public Sub EventView_PercussionBase_Init()

        End Sub

        ''' <summary>
        ''' Sets and then clears the clip without drawing, so this page paints nothing beyond the
        ''' shared event view background.
        ''' </summary>
        Private Sub EventView_PercussionBase_DoPaint(ByVal g As System.Drawing.Graphics)
            g.SetClip(Me.EventViewRect)
            g.ResetClip()
        End Sub

        Private Sub EventView_PercussionBase_MouseDown( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        End Sub

        Private Sub EventView_PercussionBase_MouseUp( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        End Sub

        Private Sub EventView_PercussionBase_MouseMove( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        End Sub

        Private Sub EventView_PercussionBase_MouseWheel( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        End Sub

        Private Sub EventView_PercussionBase_MouseEnter()

        End Sub

        Private Sub EventView_PercussionBase_MouseLeave()

        End Sub

        Private Sub EventView_PercussionBase_MouseDoubleClick( _
            ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        End Sub

        Private Sub EventView_PercussionBase_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        End Sub

        Private Sub EventView_PercussionBase_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        End Sub

        Private Sub EventView_PercussionBase_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        End Sub
#End Region

#Region "Event View - Song Volume page"

        ''' <summary>
        ''' This follows the same pattern as the pan list: one reused list instance, cleared and
        ''' refilled with the SongVolume events on each read.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property EventObjects_SongVolume() As List(Of EventObject)
            Get
                If _EventObjects_SongVolume Is Nothing Then
                    _EventObjects_SongVolume = New List(Of EventObject)
                Else
                    _EventObjects_SongVolume.Clear()
                End If

                For Each evt As EventObject In EventObjects
                    If evt.EventType = Project.EventTypes.SongVolume Then
                        _EventObjects_SongVolume.Add(evt)
                    End If
                Next

                Return _EventObjects_SongVolume
            End Get
        End Property

        Public Sub EventView_SongVolume_Init()

        End Sub
#End Region

    End Class
End Namespace
