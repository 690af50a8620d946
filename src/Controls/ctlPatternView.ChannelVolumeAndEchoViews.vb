' Implements pencil editing and drawing for several event lanes of the pattern view: channel
' volume, fine tune, echo, and the drag support for the instrument lane. Mouse down, and mouse
' move during an edit, go to a MouseActionAtLocation dispatcher for each lane. It hit-tests the
' column under the cursor and, depending on the modifier flags, adds, changes, removes or opens a
' dialog for an event. In the fine-tune lane, adding or changing an event puts MouseState into
' SettingEventValue, so later moves keep setting values. Painters draw each event as a column from
' its tick to the next event's tick, with a height taken from Param1. Instrument drags keep their
' state in ChangingEvent, SavedEventState and the grab offset between BeginDragEvent and
' EndDragEvent.
Imports System.ComponentModel
Imports SMME.Project

Namespace Controls

    Partial Public Class ctlPatternView
        Inherits Control
        Implements SMME.Interfaces.IProjectItemView
        Implements SMME.Interfaces.IKeyProcessor

#Region "Event View - Channel Volume"

        ''' <summary>
        ''' Only the pencil tool edits here. In Normal state an empty spot gets a new event with the
        ''' add or neutral modifier, while remove and change do nothing there. Over an existing
        ''' column, add still adds at the cursor tick, neutral sets the value from Y, remove deletes
        ''' the event and change opens the dialog. In SettingEventValue state only a neutral drag
        ''' acts, and it sets whichever column lies under the cursor, so one drag can sweep values
        ''' across several columns. Any other combination of modifier flags throws.
        ''' </summary>
        Private Sub EventView_ChannelVolume_MouseActionAtLocation(ByVal Location As Point)
            If ToolState <> ToolStates.Pencil Then Return
            If MouseState = MouseStates.Normal Then
                Dim EventAtCursor As EventObject = EventView_ChannelVolume_EventHitTest(Location)

                If EventAtCursor Is Nothing Then
                    If IsMouseModAdd OrElse IsMouseModNeutral Then
                        EventView_ChannelVolume_AddEvent(Location)
                    ElseIf IsMouseModRemove Then
                    ElseIf IsMouseModChange Then
                    Else : Throw New Exception("Unexpected combination of IsMouseMod property values")
                    End If
                Else
                    If IsMouseModAdd Then
                        EventView_ChannelVolume_AddEvent(Location)
                    ElseIf IsMouseModNeutral Then
                        EventView_ChannelVolume_ChangeEvent(EventAtCursor, EventView_ChannelVolume_YToValue(Location.Y))
                    ElseIf IsMouseModRemove Then
                        EventView_ChannelVolume_RemoveEvent(EventAtCursor)
                    ElseIf IsMouseModChange Then
                        EventView_ChannelVolume_OpenDialog(EventAtCursor)
                    Else : Throw New Exception("Unexpected combination of IsMouseMod property values")
                    End If
                End If
            ElseIf MouseState = MouseStates.SettingEventValue Then
                ' A drag that leaves every column, for example to the left of the first event,
                ' changes nothing until the cursor enters a column again.
                Dim EventAtCursor As EventObject = EventView_ChannelVolume_EventHitTest(Location)
                If EventAtCursor Is Nothing Then
                Else
                    If IsMouseModNeutral Then EventView_ChannelVolume_ChangeEvent(EventAtCursor, EventView_ChannelVolume_YToValue(Location.Y))
                End If
            Else
            End If
        End Sub

        ''' <summary>
        ''' Loads the event's tick and value into the shared byte-value dialog. CUShort and CByte
        ''' throw OverflowException if Tick is outside 0 to 65535 or Param1 is outside 0 to 255.
        ''' Changes are written back only when the dialog returns OK, and Cancel leaves the event
        ''' untouched.
        ''' </summary>
        Public Sub EventView_ChannelVolume_OpenDialog(ByVal EvtObj As EventObject)
            EventByteValueForm.Time = CUShort(EvtObj.Tick)
            EventByteValueForm.Value = CByte(EvtObj.Param1)

            If EventByteValueForm.ShowDialog = DialogResult.OK Then
                EvtObj.Tick = EventByteValueForm.Time
                EvtObj.Param1 = EventByteValueForm.Value
                ' The dialog may have moved the tick, so both the project pattern and the view's
                ' objects are re-sorted before the content-changed notification and the repaint.
                ProjectPattern.SortItems()
                SortItems()
                ProjectPattern.RaiseContentChanged()
                InvalidateEventView()
            End If
        End Sub

        ''' <summary>
        ''' Draws each volume event as a filled column that runs from its tick to the next volume
        ''' event's tick; the last column runs to the right edge of the virtual roll. Example: with
        ''' EventViewRect.X 10, TickWidth 2 and ScrollX 0, events at ticks 0 and 48 give a first
        ''' column from x 11 to x 107, which is 96 px wide.
        ''' </summary>
        Private Sub EventView_ChannelVolume_DoPaint(ByVal g As Graphics)
            Dim clr As NoteColors = ChannelNoteColors(CurrentChannel)
            Dim f As Font = NoteLabelFont

            ' The clip keeps columns that extend past the lane, such as the open-ended last one,
            ' from drawing over neighbouring areas.
            g.SetClip(EventViewRect)

            Dim vols As New List(Of EventObject)
            For Each evt In EventObjects
                ' Only events that start beyond the right edge are skipped. Events to the left of
                ' the view are kept, so a column that starts off-screen and runs into view is
                ' still drawn. Columns are built from consecutive list entries, so EventObjects
                ' must be in tick order for the widths to come out positive.
                If EventViewRect.X + (evt.Tick * TickWidth) - ScrollX > EventViewRect.Right Then Continue For

                If evt.EventType = EventTypes.ChannelVolume Then
                    vols.Add(evt)
                End If
            Next

            For i = 0 To vols.Count - 1
                Dim cur As EventObject = vols(i)
                Dim CurLeft As Integer
                Dim CurRight As Integer
                Dim CurWidth As Integer
                CurLeft = CInt(EventViewRect.X + (cur.Tick * TickWidth) - ScrollX + 1)
                If i = vols.Count - 1 Then
                    ' The last column has no following event, so it is stretched to the end of the
                    ' virtual roll in the same way the fine-tune hit test does it.
                    CurRight = CInt(VirtualRollRect.Right + EventViewRect.Left - 1)
                Else
                    CurRight = CInt(EventViewRect.X + (vols(i + 1).Tick * TickWidth) - ScrollX + 1)
                End If
                CurWidth = CurRight - CurLeft

                Dim Vol As Byte
                Clamp(Vol, cur.Param1)

                Dim VolFrac As Double = 0
                ' The column top comes from the value-to-Y mapping, and the column fills down to
                ' the bottom of the event view.
                Dim CurTop As Integer = EventView_ChannelVolume_ValueToY(CByte(cur.Param1))
                Dim CurHeight As Integer = EventViewRect.Bottom - CurTop
                Dim text As String = Vol.ToString
                Dim textsize As SizeF = g.MeasureString(text, f)
                ' A column counts as tiny when it is no taller, or no wider, than the label plus 3
                ' px padding on each side plus 1. Example: a label 12 px high needs a column more
                ' than 19 px tall. A tiny column gets its label above the column top in a fixed
                ' dark colour, because the label would not fit inside with a shadow.
                Dim tinyColumn As Boolean = (CurHeight <= textsize.Height + 6 + 1) OrElse (CurWidth <= textsize.Width + 6 + 1)
                Dim LabelX As Integer = CurLeft + 3
                Dim labelY As Integer
                If tinyColumn Then
                    labelY = CInt(CurTop - (3 + textsize.Height))
                Else
                    labelY = CurTop + 3
                End If

                ' The fill is drawn first, then the label, then the border, so the outline stays
                ' visible over the fill.
                g.FillRectangle(clr.FillBrush, CurLeft, CurTop, CurWidth, CurHeight)

                If tinyColumn Then
                    g.DrawString(text, f, Brushes.DarkSlateGray, LabelX, labelY)
                Else
                    g.DrawString(text, f, clr.TextShadowBrush, LabelX + 1, labelY + 1)
                    g.DrawString(text, f, clr.TextBrush, LabelX, labelY)
                End If

                g.DrawRectangle(clr.BorderPen, CurLeft, CurTop, CurWidth, CurHeight)
            Next

            g.ResetClip()
        End Sub

        Private Sub EventView_ChannelVolume_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            EventView_ChannelVolume_MouseActionAtLocation(e.Location)
        End Sub

        Private Sub EventView_ChannelVolume_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        End Sub

        ''' <summary>
        ''' The cursor is refreshed on every move. Editing continues only while an earlier add or
        ''' change has left the view in SettingEventValue, which turns press-and-drag into
        ''' continuous value setting.
        ''' </summary>
        Private Sub EventView_ChannelVolume_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            EventView_ChannelVolume_CheckCursor(e.Location)
            If MouseState = MouseStates.SettingEventValue Then
                EventView_ChannelVolume_MouseActionAtLocation(e.Location)
            End If
        End Sub

        Private Sub EventView_ChannelVolume_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
        End Sub

        Private Sub EventView_ChannelVolume_MouseEnter()
        End Sub

        Private Sub EventView_ChannelVolume_MouseLeave()
        End Sub

        Private Sub EventView_ChannelVolume_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        End Sub

        Private Sub EventView_ChannelVolume_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        End Sub

        Private Sub EventView_ChannelVolume_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        End Sub

        Private Sub EventView_ChannelVolume_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        ''' <summary>
        ''' The modifier keys decide which pencil cursor applies, so pressing or releasing a key
        ''' re-checks the cursor at the current mouse position without waiting for a mouse move.
        ''' </summary>
        Private Sub EventView_ChannelVolume_NotifyKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            EventView_ChannelVolume_CheckCursor()
        End Sub

        Private Sub EventView_ChannelVolume_NotifyKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            EventView_ChannelVolume_CheckCursor()
        End Sub

#End Region

#Region "Event View - Echo"

        ''' <summary>
        ''' Rebuilt on every read: the one cached list is cleared and refilled from EventObjects, in
        ''' the same order, with the EchoOff, EchoParams and EchoSources events. Each read returns
        ''' the same list instance, so a list held from an earlier read changes when the property is
        ''' read again.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private ReadOnly Property EventObjects_Echo() As List(Of EventObject)
            Get
                If _EventObjects_Echo Is Nothing Then
                    _EventObjects_Echo = New List(Of EventObject)
                Else
                    _EventObjects_Echo.Clear()
                End If
                For Each [Event] In EventObjects
                    If [Event].EventType = EventTypes.EchoOff OrElse [Event].EventType = EventTypes.EchoParams OrElse [Event].EventType = EventTypes.EchoSources Then _EventObjects_Echo.Add([Event])
                Next
                Return _EventObjects_Echo
            End Get
        End Property

        Public Sub EventView_Echo_Init()
        End Sub

        Private Sub EventView_Echo_DoPaint(ByVal g As Graphics)
            g.SetClip(EventViewRect)

            g.ResetClip()
        End Sub

        Private Sub EventView_Echo_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        End Sub

        Private Sub EventView_Echo_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        End Sub

        Private Sub EventView_Echo_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        End Sub

        Private Sub EventView_Echo_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
        End Sub

        Private Sub EventView_Echo_MouseEnter()
        End Sub

        Private Sub EventView_Echo_MouseLeave()
        End Sub

        Private Sub EventView_Echo_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        End Sub

        Private Sub EventView_Echo_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        End Sub

        Private Sub EventView_Echo_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        End Sub

        Private Sub EventView_Echo_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

#End Region

#Region "Event View - Fine Tune"

        ''' <summary>
        ''' Rebuilt on every read in the same way as the echo list, keeping only FineTune events in
        ''' EventObjects order and reusing one list instance.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private ReadOnly Property EventObjects_FineTune As List(Of EventObject)
            Get
                If _EventObjects_FineTune Is Nothing Then
                    _EventObjects_FineTune = New List(Of EventObject)
                Else
                    _EventObjects_FineTune.Clear()
                End If
                For Each [Event] In EventObjects
                    If [Event].EventType = EventTypes.FineTune Then _EventObjects_FineTune.Add([Event])
                Next
                Return _EventObjects_FineTune
            End Get
        End Property

        Public Sub EventView_FineTune_Init()
        End Sub

        ''' <summary>
        ''' Picks the pencil variant from the modifier key alone, not from what lies under the
        ''' mouse: Ctrl gives plus, Shift gives minus, Alt gives the ellipsis pencil, and any other
        ''' GetModKeyState value gives the plain pencil. The cursor is set only in Normal state, so
        ''' it does not change during a value drag.
        ''' </summary>
        Private Sub EventView_FineTune_CursorHitTest(ByVal Location As Point)
            If MouseState = MouseStates.Normal Then
                Dim ks As ModKeyStates = GetModKeyState()

                If ks = ModKeyStates.Ctrl Then
                    DOCL("EventView_FineTune_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilPlus", TraceCategories.Cursor)
                    LocalCursor = PatternViewCursors.Cur_PencilPlus
                ElseIf ks = ModKeyStates.Shift Then
                    DOCL("EventView_FineTune_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilMinus", TraceCategories.Cursor)
                    LocalCursor = PatternViewCursors.Cur_PencilMinus
                ElseIf ks = ModKeyStates.Alt Then
                    DOCL("EventView_FineTune_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilEllipsis", TraceCategories.Cursor)
                    LocalCursor = PatternViewCursors.Cur_PencilEllipsis
                Else
                    DOCL("EventView_FineTune_CursorHitTest: LocalCursor = PatternViewCursors.Cur_Pencil", TraceCategories.Cursor)
                    LocalCursor = PatternViewCursors.Cur_Pencil
                End If
            End If
        End Sub

        ''' <summary>
        ''' Treats each fine-tune event as a full-height column from its tick to the next fine-tune
        ''' event's tick, with the last column running to the virtual roll's right edge. This
        ''' matches the painter's layout, so the column that was drawn is the column that gets hit.
        ''' Returns the first column that contains the point, and Nothing for points outside
        ''' EventViewRect.
        ''' </summary>
        Private Function EventView_FineTune_EventHitTest(ByVal Location As Point) As EventObject
            If EventViewRect.Contains(Location) = False Then Return Nothing

            ' EventObjects_FineTune rebuilds its list on each read, so it is read once into an
            ' array instead of once per index.
            Dim evts As EventObject() = EventObjects_FineTune.ToArray
            For i = 0 To evts.Length - 1
                Dim cur As EventObject = evts(i)
                Dim CurX As Integer = CInt(EventViewRect.X + (cur.Tick * TickWidth) - ScrollX + 1)
                ' A point to the left of the first event belongs to no column, so the search ends
                ' at once.
                If i = 0 AndAlso Location.X < CurX Then Return Nothing
                Dim CurRight As Integer
                If i = evts.Count - 1 Then
                    CurRight = CInt(VirtualRollRect.Right + EventViewRect.Left - 1)
                Else
                    CurRight = CInt(EventViewRect.X + (evts(i + 1).Tick * TickWidth) - ScrollX + 1)
                End If
                Dim CurWidth As Integer = CurRight - CurX

                Dim EventColumnRect As New Rectangle
                EventColumnRect.X = CurX
                EventColumnRect.Width = CurWidth
                EventColumnRect.Y = EventViewRect.Y
                EventColumnRect.Height = EventViewRect.Height

                If EventColumnRect.Contains(Location) Then Return cur
            Next

            Return Nothing
        End Function

        Private Sub EventView_FineTune_CheckCursor()
            ' Key handlers have no mouse coordinates, so the current screen mouse position is
            ' converted to client coordinates.
            EventView_FineTune_CheckCursor(PointToClient(MousePosition))
        End Sub

        Private Sub EventView_FineTune_CheckCursor(ByVal Location As Point)
            ' Acts only inside the outer event-view rectangle, and only in Normal state with the
            ' pencil tool, so cursors set elsewhere or during drags are left alone.
            If EventViewOuterRect.Contains(Location) = False Then Return

            Select Case MouseState
                Case MouseStates.Normal
                    Select Case ToolState
                        Case ToolStates.Pencil
                            Call EventView_FineTune_CursorHitTest(Location)
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Converts X to a tick: it subtracts the view's left edge and the 1 px column offset, adds
        ''' the scroll, divides by TickWidth, rounds with CInt (halves go to even) and then snaps
        ''' through GetSnappedValue. Example: X 111, ScrollX 0, view X 10 and TickWidth 2 give (111
        ''' - 10 - 1) / 2 = 50 before snapping.
        ''' </summary>
        Private Sub EventView_FineTune_AddEvent(ByVal Location As Point)
            'First, check if we actually need to add an event here...
            Dim LocTick As Integer = GetSnappedValue(CInt((Location.X + ScrollX - EventViewRect.X - 1) / TickWidth), False)
            ' If a fine-tune event already sits on that tick, nothing is added. This keeps
            ' repeated clicks, or the add modifier over an existing column, from stacking two
            ' events on one tick.
            For Each xevt In EventObjects_FineTune
                If xevt.Tick = LocTick Then
                    Return
                End If
            Next

            ' The state is switched before the event is created, so the mouse moves that follow
            ' this press keep setting values.
            MouseState = MouseStates.SettingEventValue

            ' The new event goes into the project pattern first and is then wrapped in an
            ' EventObject for the view. Both collections are re-sorted afterwards, so painting and
            ' hit testing can rely on tick order.
            Dim tmpEvt As New Project.Event(ProjectPattern)
            tmpEvt.EventType = EventTypes.FineTune
            tmpEvt.Tick = LocTick
            tmpEvt.Param1 = EventView_FineTune_YToValue(Location.Y)
            ProjectPattern.AddEvent(tmpEvt)

            Dim evtNew As New EventObject(tmpEvt)
            AddEventObject(evtNew)

            ProjectPattern.SortItems()
            SortItems()
            InvalidateEventView()
        End Sub

        Private Sub EventView_FineTune_RemoveEvent(ByVal evt As EventObject)
            DeleteEventObject(evt)
            InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Writes the value straight into Param1 and repaints. Unlike the dialog, this path does no
        ''' re-sort and raises no content-changed notification here, since the tick does not change.
        ''' It also enters SettingEventValue, so a press on an existing column becomes a value drag.
        ''' </summary>
        Private Sub EventView_FineTune_ChangeEvent(ByVal evt As EventObject, ByVal NewValue As Byte)
            MouseState = MouseStates.SettingEventValue

            evt.Param1 = NewValue

            InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Maps Y linearly onto 0 to 255 over a band from EventViewRect.Y (255) down to
        ''' EventViewRect.Bottom minus EventView_FineTune_MinHeight (0). Points below the band's
        ''' base give 0 through Math.Max, and points above the top give more than 255 before Clamp.
        ''' Example: top 100, bottom 200, MinHeight 4 give a base of 196 and a height of 96; Y 148
        ''' gives 48 / 96 × 255 = 127.5, which CInt rounds to 128.
        ''' </summary>
        Private Function EventView_FineTune_YToValue(ByVal Y As Integer) As Byte
            Dim yAbsTop As Integer = EventViewRect.Y
            Dim yValTop As Integer = EventViewRect.Bottom - EventView_FineTune_MinHeight
            Dim yValHeight As Integer = yValTop - yAbsTop

            Dim curh As Integer = Math.Max(0, yValTop - Y)
            Dim valFrac As Double = CDbl(curh) / yValHeight
            Dim val As Double = valFrac * 255

            Dim Value As Byte
            Clamp(Value, CInt(val))
            Return Value
        End Function

        ''' <summary>
        ''' Does the reverse of YToValue over the same band. Example with the same rectangle: FT 128
        ''' gives 128 / 255 × 96 ≈ 48.19, which rounds to 48, so Y is 148. A value of 0 maps to the
        ''' band's base, so even a zero column is drawn MinHeight pixels tall.
        ''' </summary>
        Private Function EventView_FineTune_ValueToY(ByVal FT As Byte) As Integer
            Dim yAbsTop As Integer = EventViewRect.Y
            Dim yValTop As Integer = EventViewRect.Bottom - EventView_FineTune_MinHeight
            Dim yValHeight As Integer = yValTop - yAbsTop

            Dim valFrac As Double = FT / 255
            Dim curh As Integer = CInt(valFrac * yValHeight)

            Return yValTop - curh
        End Function

        ''' <summary>
        ''' Uses the same dispatch rules as the channel-volume lane, but with the fine-tune hit
        ''' test, value mapping, add, remove and dialog.
        ''' </summary>
        Private Sub EventView_FineTune_MouseActionAtLocation(ByVal Location As Point)
            If ToolState <> ToolStates.Pencil Then Return
            If MouseState = MouseStates.Normal Then
                Dim EventAtCursor As EventObject = EventView_FineTune_EventHitTest(Location)

                If EventAtCursor Is Nothing Then
                    If IsMouseModAdd OrElse IsMouseModNeutral Then
                        EventView_FineTune_AddEvent(Location)
                    ElseIf IsMouseModRemove Then
                    ElseIf IsMouseModChange Then
                    Else : Throw New Exception("Unexpected combination of IsMouseMod property values")
                    End If
                Else
                    If IsMouseModAdd Then
                        EventView_FineTune_AddEvent(Location)
                    ElseIf IsMouseModNeutral Then
                        EventView_FineTune_ChangeEvent(EventAtCursor, EventView_FineTune_YToValue(Location.Y))
                    ElseIf IsMouseModRemove Then
                        EventView_FineTune_RemoveEvent(EventAtCursor)
                    ElseIf IsMouseModChange Then
                        EventView_FineTune_OpenDialog(EventAtCursor)
                    Else : Throw New Exception("Unexpected combination of IsMouseMod property values")
                    End If
                End If
            ElseIf MouseState = MouseStates.SettingEventValue Then
                Dim EventAtCursor As EventObject = EventView_FineTune_EventHitTest(Location)
                If EventAtCursor Is Nothing Then
                Else
                    If IsMouseModNeutral Then EventView_FineTune_ChangeEvent(EventAtCursor, EventView_FineTune_YToValue(Location.Y))
                End If
            Else
            End If
        End Sub

        ''' <summary>
        ''' Works like the channel-volume dialog: the shared byte-value form is filled, and only OK
        ''' writes the tick and value back. This is followed by a re-sort of both collections, the
        ''' content-changed notification and a repaint. CUShort and CByte throw if Tick or Param1
        ''' are outside their ranges.
        ''' </summary>
        Public Sub EventView_FineTune_OpenDialog(ByVal EvtObj As EventObject)
            EventByteValueForm.Time = CUShort(EvtObj.Tick)
            EventByteValueForm.Value = CByte(EvtObj.Param1)

            If EventByteValueForm.ShowDialog = DialogResult.OK Then
                EvtObj.Tick = EventByteValueForm.Time
                EvtObj.Param1 = EventByteValueForm.Value
                ProjectPattern.SortItems()
                SortItems()
                ProjectPattern.RaiseContentChanged()
                InvalidateEventView()
            End If
        End Sub

        ''' <summary>
        ''' Uses the same column layout and tiny-label rule as the volume painter, and the same
        ''' geometry as EventView_FineTune_EventHitTest.
        ''' </summary>
        Private Sub EventView_FineTune_DoPaint(ByVal g As Graphics)
            Dim clr As NoteColors = ChannelNoteColors(CurrentChannel)
            Dim f As Font = NoteLabelFont

            g.SetClip(EventViewRect)

            Dim FTs As New List(Of EventObject)
            For Each evt In EventObjects
                If EventViewRect.X + (evt.Tick * TickWidth) - ScrollX > EventViewRect.Right Then Continue For

                If evt.EventType = EventTypes.FineTune Then
                    FTs.Add(evt)
                End If
            Next

            For i = 0 To FTs.Count - 1
                Dim cur As EventObject = FTs(i)
                Dim CurLeft As Integer
                Dim CurRight As Integer
                Dim CurWidth As Integer
                CurLeft = CInt(EventViewRect.X + (cur.Tick * TickWidth) - ScrollX + 1)
                If i = FTs.Count - 1 Then
                    CurRight = CInt(VirtualRollRect.Right + EventViewRect.Left - 1)
                Else
                    CurRight = CInt(EventViewRect.X + (FTs(i + 1).Tick * TickWidth) - ScrollX + 1)
                End If
                CurWidth = CurRight - CurLeft

                Dim FT As Byte
                Clamp(FT, cur.Param1)

                Dim FTFrac As Double = 0
                Dim CurTop As Integer = EventView_FineTune_ValueToY(CByte(cur.Param1))
                Dim CurHeight As Integer = EventViewRect.Bottom - CurTop
                ' The label carries a leading plus sign, so its width, and with it the tiny-column
                ' test, is a little larger than for the same value in the volume lane.
                Dim text As String = "+" & FT.ToString
                Dim textsize As SizeF = g.MeasureString(text, f)
                Dim tinyColumn As Boolean = (CurHeight <= textsize.Height + 6 + 1) OrElse (CurWidth <= textsize.Width + 6 + 1)
                Dim LabelX As Integer = CurLeft + 3
                Dim labelY As Integer
                If tinyColumn Then
                    labelY = CInt(CurTop - (3 + textsize.Height))
                Else
                    labelY = CurTop + 3
                End If

                g.FillRectangle(clr.FillBrush, CurLeft, CurTop, CurWidth, CurHeight)

                If tinyColumn Then
                    g.DrawString(text, f, Brushes.DarkSlateGray, LabelX, labelY)
                Else
                    g.DrawString(text, f, clr.TextShadowBrush, LabelX + 1, labelY + 1)
                    g.DrawString(text, f, clr.TextBrush, LabelX, labelY)
                End If

                g.DrawRectangle(clr.BorderPen, CurLeft, CurTop, CurWidth, CurHeight)
            Next

            g.ResetClip()
        End Sub

        Private Sub EventView_FineTune_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            EventView_FineTune_MouseActionAtLocation(e.Location)
        End Sub

        Private Sub EventView_FineTune_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        End Sub

        ''' <summary>
        ''' As in the volume lane, moves only keep editing once a press has entered
        ''' SettingEventValue through AddEvent or ChangeEvent.
        ''' </summary>
        Private Sub EventView_FineTune_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            EventView_FineTune_CheckCursor(e.Location)
            If MouseState = MouseStates.SettingEventValue Then
                EventView_FineTune_MouseActionAtLocation(e.Location)
            End If
        End Sub

        Private Sub EventView_FineTune_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
        End Sub

        Private Sub EventView_FineTune_MouseEnter()
        End Sub

        Private Sub EventView_FineTune_MouseLeave()
        End Sub

        Private Sub EventView_FineTune_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        End Sub

        Private Sub EventView_FineTune_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        End Sub

        Private Sub EventView_FineTune_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        End Sub

        Private Sub EventView_FineTune_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        ''' <summary>
        ''' Modifier keys change the pencil variant, so key down and key up refresh the cursor at
        ''' once.
        ''' </summary>
        Private Sub EventView_FineTune_NotifyKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            EventView_FineTune_CheckCursor()
        End Sub

        Private Sub EventView_FineTune_NotifyKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            EventView_FineTune_CheckCursor()
        End Sub

#End Region

#Region "Event View - Instruments"

        ''' <summary>
        ''' A shared StringFormat created on first read: bottom-aligned lines, no wrapping, and an
        ''' ellipsis when the text overflows its layout rectangle. All instances share it, and
        ''' assigning Nothing makes the next read rebuild these settings.
        ''' </summary>
        Private Shared _TrimFormat As StringFormat = Nothing
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private Shared Property TrimFormat As StringFormat
            Get
                If _TrimFormat Is Nothing Then
                    _TrimFormat = New StringFormat
                    _TrimFormat.LineAlignment = StringAlignment.Far
                    _TrimFormat.FormatFlags = StringFormatFlags.FitBlackBox Or StringFormatFlags.NoWrap
                    _TrimFormat.Trimming = StringTrimming.EllipsisCharacter
                End If
                Return _TrimFormat
            End Get
            Set(value As StringFormat)
                _TrimFormat = value
            End Set
        End Property


        ''' <summary>
        ''' Rebuilt on every read from the SetInstrument events in EventObjects, reusing one list
        ''' instance, so the hit test below sees events in EventObjects order.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private ReadOnly Property EventObjects_Instrument As List(Of EventObject)
            Get
                If _EventObjects_Instrument Is Nothing Then
                    _EventObjects_Instrument = New List(Of EventObject)
                Else
                    _EventObjects_Instrument.Clear()
                End If
                For Each [Event] In EventObjects
                    If [Event].EventType = EventTypes.SetInstrument Then _EventObjects_Instrument.Add([Event])
                Next
                Return _EventObjects_Instrument
            End Get
        End Property

        ''' <summary>
        ''' Setting the tick throws away the cached preview object, so the next DropTeleObject read
        ''' builds one at the new tick.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private Property DropTeleTick As Integer?
            Get
                Return _DropTeleTick
            End Get
            Set(value As Integer?)
                _DropTeleTick = value
                _DropTeleObject = Nothing
            End Set
        End Property

        ''' <summary>
        ''' Changing the dragged instrument also throws away the cached preview, so the preview
        ''' never shows a stale instrument.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private Property DraggedInstrument As Project.Instrument
            Get
                Return _DraggedInstrument
            End Get
            Set(value As Project.Instrument)
                _DraggedInstrument = value
                _DropTeleObject = Nothing
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private ReadOnly Property DropTeleObject As EventObject
            Get
                ' There is no preview unless both a drop tick and a dragged instrument are set.
                If Not DropTeleTick.HasValue OrElse DraggedInstrument Is Nothing Then Return Nothing

                ' The preview TeleEventObject is built once and then reused until either setter
                ' clears it, so repeated reads at one drag position return the same object.
                If _DropTeleObject Is Nothing Then _DropTeleObject = New TeleEventObject(EventTypes.SetInstrument, DropTeleTick.Value, 0, ProjectPattern.Channel, DraggedInstrument, 0, 0, 0)

                Return _DropTeleObject
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private Property SetInstrumentForm() As frmSetInstrument
            Get
                Return _SetInstrumentForm
            End Get
            Set(ByVal value As frmSetInstrument)
                _SetInstrumentForm = value
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private Property EventByteValueForm() As frmEventByteValue
            Get
                Return _EventByteValueForm
            End Get
            Set(ByVal value As frmEventByteValue)
                _EventByteValueForm = value
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private Property PanForm As frmPan
            Get
                Return _PanForm
            End Get
            Set(value As frmPan)
                _PanForm = value
            End Set
        End Property

        ''' <summary>
        ''' Creates the set-instrument dialog and clears any pending drop preview before the UI
        ''' lengths are calculated.
        ''' </summary>
        Public Sub EventView_Instrument_Init()
            SetInstrumentForm = New frmSetInstrument
            DropTeleTick = Nothing

            EventView_Instrument_CalcUiLengths()
        End Sub

        ''' <summary>
        ''' Shows the move cursor over an instrument block and the pencil elsewhere, and only in
        ''' Normal state, so the cursor set by a drag is left alone.
        ''' </summary>
        Private Sub EventView_Instrument_CursorHitTest(ByVal Location As Point)
            If MouseState = MouseStates.Normal Then
                Dim evtH As EventObject = EventView_Instrument_EventHitTest(Location)

                If evtH IsNot Nothing Then
                    DOCL("EventView_Instrument_CursorHitTest: LocalCursor = Cursors.SizeAll", TraceCategories.Cursor)
                    LocalCursor = Cursors.SizeAll
                Else
                    DOCL("EventView_Instrument_CursorHitTest: LocalCursor = PatternViewCursors.Cur_Pencil", TraceCategories.Cursor)
                    LocalCursor = PatternViewCursors.Cur_Pencil
                End If
            End If
        End Sub

        Private Function EventView_Instrument_GetEventClientRect(ByVal [Event] As EventObject) As Rectangle
            ' The row comes from EventView_Instrument_GetEventRow and is narrowed with CByte,
            ' which throws for rows above 255.
            Return EventView_Instrument_GetEventClientRect([Event], CByte(EventView_Instrument_GetEventRow([Event])))
        End Function

        ''' <summary>
        ''' Instrument events are blocks 16 px high, placed 4 px below the top of their row. They
        ''' start at the tick's x without the 1 px offset the column lanes use, and they are
        ''' UiLength wide. Example: view X 10, TickWidth 2, ScrollX 20, tick 30 and row 0 give x 10
        ''' + 60 - 20 = 50 and y EventViewRect.Y + 4.
        ''' </summary>
        Private Function EventView_Instrument_GetEventClientRect(ByVal evt As EventObject, ByVal iRow As Byte) As Rectangle
            Dim r As New Rectangle
            r.X = CInt(EventViewRect.X + (evt.Tick * TickWidth) - ScrollX)
            r.Y = EventViewRect.Y + (iRow * EventRowHeight_Instrument) + 4
            r.Width = evt.UiLength
            r.Height = 16

            Return r
        End Function

        <Obsolete("Unused")> _
        Private Function EventView_Instrument_IsEventVisible(ByVal [Event] As EventObject) As Boolean
            ' An event counts as visible when its block rectangle overlaps the event view at all,
            ' even partly.
            Return EventView_Instrument_GetEventClientRect([Event], CByte(EventView_Instrument_GetEventRow([Event]))).IntersectsWith(EventViewRect)
        End Function

        ''' <summary>
        ''' Walks the instrument events from last to first, so when blocks overlap, the event later
        ''' in list order wins. An empty list, or a point outside every block, returns Nothing.
        ''' </summary>
        Private Function EventView_Instrument_EventHitTest(ByVal Location As Point) As EventObject
            Dim evts As List(Of EventObject) = EventObjects_Instrument
            For i = 1 To evts.Count
                If EventView_Instrument_EventHitTest(evts(evts.Count - i), Location) Then _
                    Return evts(evts.Count - i)
            Next

            Return Nothing
        End Function

        Private Function EventView_Instrument_EventHitTest(ByVal [Event] As EventObject, ByVal Location As Point) As Boolean
            Return EventView_Instrument_GetEventClientRect([Event], CByte(EventView_Instrument_GetEventRow([Event]))).Contains(Location)
        End Function

        ''' <summary>
        ''' Returns row 0 for every event, so all instrument blocks share the top row and the row
        ''' term in the rectangle maths is always zero.
        ''' </summary>
        Private Function EventView_Instrument_GetEventRow(ByVal [Event] As EventObject) As Integer
            Return 0
        End Function

        ''' <summary>
        ''' Records the screen position where the drag started and the cursor's offset inside the
        ''' block, so the block can follow the cursor without jumping to its grab point. Example:
        ''' cursor (55, 110) over a block at (50, 104) gives an offset of (5, 6). Pressing an
        ''' unselected event clears the selection first; pressing a selected event keeps the
        ''' existing selection.
        ''' </summary>
        Private Sub EventView_Instrument_BeginDragEvent(ByVal [Event] As EventObject, ByVal CursorLocation As Point)
            DragStartLocation = MousePosition
            DragHasMoved = False

            If Not [Event].IsSelected Then SelectedEvents.Clear()

            EventGrabOffset = Point.Subtract(CursorLocation, New Size(EventView_Instrument_GetEventClientRect([Event]).Location))

            MouseState = MouseStates.DraggingEvent

            [Event].State = EventObject.EventStates.Dragging
            ChangingEvent = [Event]
            ' SavedEventState holds a backup copy taken before any movement, and LastEventLength
            ' starts as the event's current length.
            SavedEventState = [Event].MakeBackupCopy
            LastEventLength = [Event].Length

            ' The cursor is set globally rather than locally, so it stays as the move cursor even
            ' if the pointer leaves this lane during the drag.
            GlobalCursor = Cursors.SizeAll
        End Sub

        ''' <summary>
        ''' Must follow BeginDragEvent, because it reads ChangingEvent, and that would be Nothing
        ''' without a drag in progress. It returns the event and the mouse to Normal, records the
        ''' final length, clears the drag fields and the grab offset, and releases the global
        ''' cursor.
        ''' </summary>
        Private Sub EventView_Instrument_EndDragEvent()
            DragStartLocation = Nothing
            DragHasMoved = False

            ChangingEvent.State = EventObject.EventStates.Normal
            MouseState = MouseStates.Normal
            LastEventLength = ChangingEvent.Length
            ChangingEvent = Nothing
            SavedEventState = Nothing

            _EventGrabOffset.X = 0
            _EventGrabOffset.Y = 0

            GlobalCursor = Nothing

            ' Scrollbars are recalculated and the outer roll is repainted once the drag fields are
            ' cleared, so the new position is drawn in its normal state.
            AdjustScrollbars()
            InvalidateOuterRoll()
        End Sub

#End Region

    End Class

End Namespace
