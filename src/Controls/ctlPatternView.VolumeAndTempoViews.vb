' Implements the song-volume and tempo lanes of the pattern view's event area. Each event is drawn
' as a bar whose height shows its 0–255 Param1 value and whose width runs to the next event's X.
' Mouse handlers pass through MouseActionAtLocation, which uses the hit test, the pencil tool and
' the IsMouseMod flags to add an event, change its value, remove it or open its dialog. Adding or
' changing an event sets MouseState to SettingEventValue, so later mouse moves keep dragging
' values. YToValue and ValueToY are inverse mappings used by both editing and painting, and hit
' testing and painting derive the same X spans from Tick, TickWidth and ScrollX. Key handlers
' recheck the cursor so that the pencil variant follows the modifier keys.
#Region "Option Statements"

Option Explicit On
Option Infer Off

#End Region

#Region "Imports Statements"

Imports SMME.Interfaces
Imports NAudio.Midi
Imports System.ComponentModel

#End Region

Namespace Controls

    Partial Public Class ctlPatternView
        Inherits System.Windows.Forms.Control

#Region "Fields"

#Region "For 'Volume' Events"

#End Region

#Region "For 'Template' Events"

#End Region

#Region "For 'Tempo' Events"

#End Region

        'Required by the Windows Form Designer

#End Region

#Region "Private Methods"

#Region "For 'Volume' Events"

        ''' <summary>
        ''' Picks the pencil cursor variant from the modifier key state, but only in the Normal
        ''' mouse state. In any other state LocalCursor is left unchanged. Each branch logs its
        ''' choice under the cursor trace category before assigning it.
        ''' </summary>
        Private Sub EventView_SongVolume_CursorHitTest(ByVal Location As Point)
            If MouseState = ctlPatternView.MouseStates.Normal Then
                Select Case GetModKeyState()
                    Case ModKeyStates.Ctrl
                        DOCL("EventView_SongVolume_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilPlus", TraceCategories.Cursor)
                        LocalCursor = PatternViewCursors.Cur_PencilPlus
                    Case ModKeyStates.Shift
                        DOCL("EventView_SongVolume_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilMinus", TraceCategories.Cursor)
                        LocalCursor = PatternViewCursors.Cur_PencilMinus
                    Case ModKeyStates.Alt
                        DOCL("EventView_SongVolume_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilEllipsis", TraceCategories.Cursor)
                        LocalCursor = PatternViewCursors.Cur_PencilEllipsis
                    Case Else
                        DOCL("EventView_SongVolume_CursorHitTest: LocalCursor = PatternViewCursors.Cur_Pencil", TraceCategories.Cursor)
                        LocalCursor = PatternViewCursors.Cur_Pencil
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Finds the volume event whose horizontal strip contains Location. Each event owns a
        ''' full-height strip from its own X up to the next event's X in list order, so the lane
        ''' acts as a step graph. Example: EventViewRect.X 40, TickWidth 2, ScrollX 100, events at
        ''' ticks 60 and 80. The first strip starts at 40+120-100+1 = 61 and ends before 101, and
        ''' the second starts at 101. A point at X 120 returns the tick-80 event.
        ''' </summary>
        Private Function EventView_SongVolume_EventHitTest(ByVal Location As Point) As EventObject
            Dim X As Integer
            Dim EvtRect As Rectangle
            Dim NextX As Integer
            Dim EvtObjs As EventObject()
            Dim CurEvtObj As EventObject
            Dim I As Integer

            ' A point outside EventViewRect counts as a miss, the same as empty space before the
            ' first event.
            If EventViewRect.Contains(Location) = False Then Return Nothing

            ' An indexed array is used because each strip's right edge comes from element I+1.
            EvtObjs = EventObjects_SongVolume.ToArray
            For I = 0 To EvtObjs.Length - 1
                CurEvtObj = EvtObjs(I)
                ' This is the inverse of the pixel-to-tick formula in AddEvent: tick times
                ' TickWidth, shifted by the lane's left edge and the scroll offset, plus one
                ' pixel.
                X = CInt(EventViewRect.X + (CurEvtObj.Tick * TickWidth) - ScrollX + 1)
                'The horizontal location of the event is smaller than normal because there is not enough space to begin the event at the left location. Return nothing.
                If I = 0 AndAlso Location.X < X Then Return Nothing
                'We use this instead of X because we need to subtract from VirtualRollRect.Right, not from X. VirtualRollRect.Right isn't to the left side of the event, it is "the location after the last tick in the pattern"
                If I = EvtObjs.Count - 1 Then
                    NextX = VirtualRollRect.Right + EventViewRect.Left - 1
                Else
                    NextX = CInt(EventViewRect.X + (EvtObjs(I + 1).Tick * TickWidth) - ScrollX + 1)
                End If
                EvtRect.X = X
                EvtRect.Width = NextX - X
                EvtRect.Y = EventViewRect.Y
                EvtRect.Height = EventViewRect.Height
                ' Rectangle.Contains includes the left edge and excludes the right one, so a point
                ' exactly on a boundary belongs to the later event.
                If EvtRect.Contains(Location) Then
                    Return CurEvtObj
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Overload for callers that have no mouse event arguments, such as the key handlers. It
        ''' converts the current screen mouse position to client coordinates.
        ''' </summary>
        Private Sub EventView_SongVolume_CheckCursor()
            EventView_SongVolume_CheckCursor(PointToClient(Control.MousePosition))
        End Sub

        Private Sub EventView_SongVolume_CheckCursor(ByVal Location As Point)
            ' Outside EventViewOuterRect this method does nothing, so the cursor is only chosen
            ' here while the pointer is over the lane.
            If EventViewOuterRect.Contains(Location) = False Then Exit Sub

            Select Case MouseState
                Case ctlPatternView.MouseStates.Normal
                    If ToolState = ctlPatternView.ToolStates.Pencil Then
                        EventView_SongVolume_CursorHitTest(Location)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Add an event to the event list and project pattern at the specified location.
        ''' </summary>
        ''' <param name="Location"></param>
        ''' <remarks></remarks>
        Private Sub EventView_SongVolume_AddEvent(ByVal Location As Point)
            Dim Tick As Integer

            ' Turns the pixel X back into a tick by reversing the hit-test formula, then snaps it.
            ' Example: EventViewRect.X 40, ScrollX 100, TickWidth 2, Location.X 91 gives
            ' (91+100-40-1)/2 = 75 before snapping. CInt rounds to the nearest integer, and halves
            ' go to the even number.
            Tick = GetSnappedValue(CInt((Location.X + ScrollX - EventViewRect.X - 1) / TickWidth), False)
            ' Only one volume event is allowed per snapped tick. If the tick is taken, the click
            ' does nothing and MouseState is not changed.
            For Each CurEvtObj As EventObject In EventObjects_SongVolume
                If CurEvtObj.Tick = Tick Then
                    Exit Sub
                End If
            Next

            ' Setting SettingEventValue makes MouseMove keep calling MouseActionAtLocation, so a
            ' drag that begins with this click goes on setting values.
            MouseState = ctlPatternView.MouseStates.SettingEventValue
            Dim NewEvt As New SMME.Project.Event(ProjectPattern)
            NewEvt.EventType = SMME.Project.EventTypes.SongVolume
            NewEvt.Tick = Tick
            ' The starting value comes from the click height, so a click near the top of the lane
            ' gives a value near 255.
            NewEvt.Param1 = EventView_SongVolume_YToValue(Location.Y)
            ' The event goes into the project pattern and also into the view's own list as an
            ' EventObject. Both are re-sorted afterward because the hit test and painter take each
            ' event's width from the next entry in list order.
            ProjectPattern.AddEvent(NewEvt)
            Dim NewEvtObj As New EventObject(NewEvt)
            AddEventObject(NewEvtObj)
            ProjectPattern.SortItems()
            SortItems()
            InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Only DeleteEventObject and a repaint happen here. MouseState is not changed, so a remove
        ''' click never starts a value drag.
        ''' </summary>
        Private Sub EventView_SongVolume_RemoveEvent(ByVal evt As EventObject)
            DeleteEventObject(evt)
            InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Writes the value through the EventObject and switches to SettingEventValue, so the same
        ''' drag can go on to adjust whichever event is under the pointer.
        ''' </summary>
        Private Sub EventView_SongVolume_ChangeEvent(ByVal evt As EventObject, ByVal NewValue As Byte)
            MouseState = ctlPatternView.MouseStates.SettingEventValue
            evt.Param1 = NewValue
            InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Maps a client Y to 0..255: the top of EventViewRect gives 255 and the baseline gives 0.
        ''' PixelHeight is the baseline's y coordinate (Bottom minus the minimum height), not a
        ''' height. Example: Y 100, Bottom 200, minimum 4: baseline 196 and RelativeHeight 96. Y 148
        ''' gives 48/96 = 0.5, which times 255 is 127.5 and rounds to 128. Points below the baseline
        ''' give 0 through Math.Max. Points above the top give a ratio over 1, and that result
        ''' passes through Clamp together with CV, which is returned.
        ''' </summary>
        Private Function EventView_SongVolume_YToValue(ByVal Y As Integer) As Byte
            Dim OffsetY As Integer
            Dim PixelHeight As Integer
            Dim RelativeHeight As Integer
            Dim RelativeY As Integer
            Dim CRF As Double
            Dim CRV As Double
            Dim CV As Byte

            OffsetY = EventViewRect.Y
            PixelHeight = EventViewRect.Bottom - EventView_SongVolume_MinHeight
            RelativeHeight = PixelHeight - OffsetY
            RelativeY = Math.Max(0, PixelHeight - Y)

            CRF = RelativeY / RelativeHeight
            CRV = CRF * 255
            Clamp(CV, CInt(CRV))
            Return CV
        End Function

        ''' <summary>
        ''' Inverse of YToValue using the same baseline and span. With the numbers above, 128/255*96
        ''' = 48.19 rounds to 48, and 196-48 = 148, so the value round-trips to the same Y.
        ''' </summary>
        Private Function EventView_SongVolume_ValueToY(ByVal CV As Byte) As Integer
            Dim OffsetY As Integer
            Dim PixelHeight As Integer
            Dim RelativeHeight As Integer
            Dim CRF As Double
            Dim CRV As Integer

            OffsetY = EventViewRect.Y
            PixelHeight = EventViewRect.Bottom - EventView_SongVolume_MinHeight
            RelativeHeight = PixelHeight - OffsetY
            CRF = CV / 255
            CRV = CInt(CRF * RelativeHeight)

            Return PixelHeight - CRV
        End Function

        ''' <summary>
        ''' <para>This sub handles creating events, changing event values, and removing events depending on what tool istates set.</para>
        ''' </summary>
        ''' <param name="Location"></param>
        ''' <remarks></remarks>
        Private Sub EventView_SongVolume_MouseActionAtLocation(ByVal Location As Point)
            ' Only the pencil tool edits this lane. With any other tool, mouse actions here are
            ' ignored.
            If ToolState <> ctlPatternView.ToolStates.Pencil Then
                Exit Sub
            End If

            If MouseState = ctlPatternView.MouseStates.Normal Then
                Dim CurEvt As EventObject = EventView_SongVolume_EventHitTest(Location)

                ' On a miss, add or neutral mode creates an event; remove and change modes have
                ' nothing to act on and do nothing. If none of the four flags is set, an exception
                ' is thrown.
                If CurEvt Is Nothing Then
                    If IsMouseModAdd OrElse IsMouseModNeutral Then
                        EventView_SongVolume_AddEvent(Location)
                    ElseIf IsMouseModRemove Then

                    ElseIf IsMouseModChange Then

                    Else
                        Throw New Exception("Unexpected combination of IsMouseMod property values")
                    End If
                Else
                    ' On a hit, add mode still calls AddEvent. That inserts a new event at the
                    ' snapped tick inside this event's strip, unless that tick already has one.
                    If IsMouseModAdd Then
                        EventView_SongVolume_AddEvent(Location)
                    ElseIf IsMouseModNeutral Then
                        ' A neutral click on an existing event sets its value to the click height
                        ' and starts a value drag.
                        EventView_SongVolume_ChangeEvent(CurEvt, EventView_SongVolume_YToValue(Location.Y))
                    ElseIf IsMouseModRemove Then
                        EventView_SongVolume_RemoveEvent(CurEvt)
                    ElseIf IsMouseModChange Then
                        EventView_SongVolume_OpenDialog(CurEvt)
                    Else
                        Throw New Exception("Unexpected combination of IsMouseMod property values")
                    End If
                End If
            ElseIf MouseState = ctlPatternView.MouseStates.SettingEventValue Then
                ' During a drag, only neutral mode changes values. Each move hit-tests again, so
                ' sweeping across the lane rewrites every event the pointer passes over. Points
                ' before the first event or outside the lane are ignored.
                Dim CurEvt As EventObject = EventView_SongVolume_EventHitTest(Location)

                If CurEvt IsNot Nothing Then
                    If IsMouseModNeutral Then
                        EventView_SongVolume_ChangeEvent(CurEvt, EventView_SongVolume_YToValue(Location.Y))
                    Else

                    End If
                End If
            Else

            End If
        End Sub

#End Region

#End Region

#Region "Public Methods"

#Region "For 'Volume' Events"

        ''' <summary>
        ''' Opens the 'volume' event value dialog to edit any aspect of the provided 'volume'event.
        ''' </summary>
        ''' <param name="EvtObj"></param>
        ''' <remarks></remarks>
        Public Sub EventView_SongVolume_OpenDialog(ByVal EvtObj As EventObject)
            ' EventByteValueForm is one shared form. CUShort and CByte throw OverflowException
            ' when Tick is outside 0..65535 or Param1 is outside 0..255.
            EventByteValueForm.Time = CUShort(EvtObj.Tick)
            EventByteValueForm.Value = CByte(EvtObj.Param1)
            ' On OK, the tick and value are written back and both lists are re-sorted, since the
            ' tick may have moved. The pattern then raises its content-changed notification. Any
            ' other dialog result leaves the event untouched.
            If EventByteValueForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                EvtObj.Tick = EventByteValueForm.Time
                EvtObj.Param1 = EventByteValueForm.Value
                ProjectPattern.SortItems()
                SortItems()
                ProjectPattern.RaiseContentChanged()
                InvalidateEventView()
            End If
        End Sub

#End Region

#End Region

#Region "Private Methods"

#Region "For 'Volume' Events"

        ''' <summary>
        ''' Paints each volume event as a filled, outlined bar from its value height down to the
        ''' lane bottom, as wide as its strip in the hit test, with its value as a label.
        ''' </summary>
        Private Sub EventView_SongVolume_DoPaint(ByVal g As Drawing.Graphics)
            Dim LocalColors As NoteColors = ChannelNoteColors(CurrentChannel)
            Dim LocalNoteLabelFont As Font = NoteLabelFont

            ' Clipping to EventViewRect trims bars that start left of the view or run to the end
            ' of the virtual roll.
            g.SetClip(EventViewRect)

            Dim SongVolumeEvents As New List(Of EventObject)
            For Each EvtObj As EventObject In EventObjects
                ' Events whose left edge is past the view's right edge are skipped. Events left of
                ' the view are kept because their bar may reach into it. Once later events are
                ' skipped, the last kept bar runs to the roll's end and is trimmed by the clip.
                If EventViewRect.X + (EvtObj.Tick * TickWidth) - ScrollX > EventViewRect.Right Then
                    Continue For
                Else
                    If EvtObj.EventType = SMME.Project.EventTypes.SongVolume Then
                        SongVolumeEvents.Add(EvtObj)
                    End If
                End If
            Next

            Dim CurChordValue As Double

            Dim CurEvtObj As EventObject
            Dim PixelHeight As Integer
            Dim PixelWidth As Integer
            Dim X As Integer
            Dim NextX As Integer
            Dim Y As Integer
            Dim I As Integer
            Dim TextX As Integer
            Dim TextY As Integer
            Dim IsDrawnInside As Boolean
            Dim CurEvtByteValue As Byte
            Dim CurByteValueSize As SizeF
            Dim CurByteValueString As String


            For I = 0 To SongVolumeEvents.Count - 1
                CurEvtObj = SongVolumeEvents(I)

                ' Uses the same X and NextX formulas as the hit test, so the painted bars match
                ' the clickable strips.
                X = CInt(EventViewRect.X + (CurEvtObj.Tick * TickWidth) - ScrollX + 1)
                If I = SongVolumeEvents.Count - 1 Then
                    NextX = VirtualRollRect.Right + EventViewRect.Left - 1
                Else
                    NextX = CInt(EventViewRect.X + (SongVolumeEvents(I + 1).Tick * TickWidth) - ScrollX + 1)
                End If
                PixelWidth = NextX - X

                ' The label text comes from the clamped Param1, while the bar height uses
                ' CByte(Param1) directly.
                Clamp(CurEvtByteValue, CurEvtObj.Param1)
                CurChordValue = 0
                Y = EventView_SongVolume_ValueToY(CByte(CurEvtObj.Param1))
                ' The bar runs to EventViewRect.Bottom, not to the baseline, so a value of 0 still
                ' shows a bar as tall as the lane's minimum height.
                PixelHeight = EventViewRect.Bottom - Y
                CurByteValueString = CurEvtByteValue.ToString
                CurByteValueSize = g.MeasureString(CurByteValueString, LocalNoteLabelFont)

                ' The label needs 3 pixels of padding on each side plus one more pixel, both
                ' vertically and horizontally. Example: for a 20×12 label, the bar must be taller
                ' than 19 and wider than 27. Otherwise IsDrawnInside is True and the label sits
                ' above the bar's top in DarkSlateGray. If it fits, the label is drawn inside with
                ' a one-pixel shadow.
                IsDrawnInside = CBool(If(PixelHeight <= CurByteValueSize.Height + 6 + 1 OrElse PixelWidth <= CurByteValueSize.Width + 3 * 2 + 1, 1, 0))

                TextX = X + 3

                If IsDrawnInside Then
                    TextY = CInt(Y - (3 + CurByteValueSize.Height))
                Else
                    TextY = Y + 3
                End If

                ' Fill, then text, then outline, so the border is drawn over both the fill and the
                ' label.
                g.FillRectangle(LocalColors.FillBrush, X, Y, PixelWidth, PixelHeight)
                If IsDrawnInside Then
                    g.DrawString(CurByteValueString, LocalNoteLabelFont, Brushes.DarkSlateGray, TextX, TextY)
                Else
                    g.DrawString(CurByteValueString, LocalNoteLabelFont, LocalColors.TextShadowBrush, TextX + 1, TextY + 1)
                    g.DrawString(CurByteValueString, LocalNoteLabelFont, LocalColors.TextBrush, TextX, TextY)
                End If
                g.DrawRectangle(LocalColors.BorderPen, X, Y, PixelWidth, PixelHeight)
            Next

            g.ResetClip()
        End Sub

#End Region

#End Region

#Region "Event Handlers"

#Region "For 'Volume' Events"

        ''' <summary>
        ''' Mouse down goes straight to the dispatcher, which decides what to do from MouseState,
        ''' the tool and the modifier flags.
        ''' </summary>
        Private Sub EventView_SongVolume_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            EventView_SongVolume_MouseActionAtLocation(e.Location)
        End Sub

        Private Sub EventView_SongVolume_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

        End Sub

        ''' <summary>
        ''' The cursor is updated first. The action is repeated at the new point only while a value
        ''' drag is active.
        ''' </summary>
        Private Sub EventView_SongVolume_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            EventView_SongVolume_CheckCursor(e.Location)

            If MouseState = ctlPatternView.MouseStates.SettingEventValue Then
                EventView_SongVolume_MouseActionAtLocation(e.Location)
            End If
        End Sub

        Private Sub EventView_SongVolume_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)

        End Sub

        Private Sub EventView_SongVolume_MouseEnter()

        End Sub

        Private Sub EventView_SongVolume_MouseLeave()

        End Sub

        Private Sub EventView_SongVolume_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)

        End Sub

        Private Sub EventView_SongVolume_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)

        End Sub

        Private Sub EventView_SongVolume_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)

        End Sub

        Private Sub EventView_SongVolume_DragLeave(ByVal sender As Object, ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Key events carry no pointer location, so the overload that reads the current mouse
        ''' position is used. Pressing or releasing a modifier then swaps the pencil variant without
        ''' moving the mouse.
        ''' </summary>
        Private Sub EventView_SongVolume_NotifyKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            EventView_SongVolume_CheckCursor()
        End Sub

        Private Sub EventView_SongVolume_NotifyKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            EventView_SongVolume_CheckCursor()
        End Sub

#End Region

#End Region

#Region "For 'Template' Events"

#Region "Properties"

        ''' <summary>
        ''' <para>The list of EventObjects associated with every 'template' event that should be displayed on the screen.</para>
        ''' </summary>
        ''' <remarks></remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Private ReadOnly Property EventObjects_Template As List(Of EventObject)
            Get
                ' One list instance is created lazily and reused. Each read clears it, so a
                ' reference kept from an earlier read changes on the next one.
                If _EventObjects_Template Is Nothing Then
                    _EventObjects_Template = New List(Of EventObject)
                Else
                    _EventObjects_Template.Clear()
                End If

                For Each CurEvtObj As EventObject In EventObjects

                Next

                Return _EventObjects_Template
            End Get
        End Property

#End Region

#Region "Methods"

        Public Sub EventView_Template_Init()

        End Sub

        Private Sub EventView_Template_DoPaint(ByVal g As Drawing.Graphics)
            g.SetClip(EventViewRect)

            g.ResetClip()
        End Sub

#End Region

#Region "Event Handlers"

        Private Sub EventView_Template_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

        End Sub

        Private Sub EventView_Template_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

        End Sub

        Private Sub EventView_Template_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

        End Sub

        Private Sub EventView_Template_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)

        End Sub

        Private Sub EventView_Template_MouseEnter()

        End Sub

        Private Sub EventView_Template_MouseLeave()

        End Sub

        Private Sub EventView_Template_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)

        End Sub

        Private Sub EventView_Template_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)

        End Sub

        Private Sub EventView_Template_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)

        End Sub

        Private Sub EventView_Template_DragLeave(ByVal sender As Object, ByVal e As EventArgs)

        End Sub

#End Region

#End Region

#Region "For 'Tempo' Events"

#Region "Properties"

        ''' <summary>
        ''' <para>The list of EventObjects associated with every 'tempo' event that should be displayed on the screen.</para>
        ''' </summary>
        ''' <remarks></remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Private ReadOnly Property EventObjects_Tempo As List(Of EventObject)
            Get
                ' Rebuilt on every read from EventObjects, keeping only tempo events, in
                ' EventObjects order. The instance is shared across reads, so the loop in AddEvent
                ' and the snapshot in the hit test each cause a fresh rebuild.
                If _EventObjects_Tempo Is Nothing Then
                    _EventObjects_Tempo = New List(Of EventObject)
                Else
                    _EventObjects_Tempo.Clear()
                End If

                For Each CurEvtObj As EventObject In EventObjects
                    If CurEvtObj.EventType = SMME.Project.EventTypes.Tempo Then
                        _EventObjects_Tempo.Add(CurEvtObj)
                    End If
                Next

                Return _EventObjects_Tempo
            End Get
        End Property

#End Region

#Region "Methods"

        Public Sub EventView_Tempo_Init()

        End Sub

        ''' <summary>
        ''' Uses the same modifier-to-pencil mapping as the volume lane, logged under the tempo
        ''' name.
        ''' </summary>
        Private Sub EventView_Tempo_CursorHitTest(ByVal Location As Point)
            If MouseState = ctlPatternView.MouseStates.Normal Then
                Select Case GetModKeyState()
                    Case ModKeyStates.Ctrl
                        DOCL("EventView_Tempo_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilPlus", TraceCategories.Cursor)
                        LocalCursor = PatternViewCursors.Cur_PencilPlus
                    Case ModKeyStates.Shift
                        DOCL("EventView_Tempo_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilMinus", TraceCategories.Cursor)
                        LocalCursor = PatternViewCursors.Cur_PencilMinus
                    Case ModKeyStates.Alt
                        DOCL("EventView_Tempo_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilEllipsis", TraceCategories.Cursor)
                        LocalCursor = PatternViewCursors.Cur_PencilEllipsis
                    Case Else
                        DOCL("EventView_Tempo_CursorHitTest: LocalCursor = PatternViewCursors.Cur_Pencil", TraceCategories.Cursor)
                        LocalCursor = PatternViewCursors.Cur_Pencil
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Same step-graph strips as the volume hit test, over tempo events only. A point left of
        ''' the first tempo event's X returns Nothing.
        ''' </summary>
        Private Function EventView_Tempo_EventHitTest(ByVal Location As Point) As EventObject
            Dim X As Integer
            Dim EvtRect As Rectangle
            Dim NextX As Integer
            Dim EvtObjs As EventObject()
            Dim CurEvtObj As EventObject
            Dim I As Integer

            If EventViewRect.Contains(Location) = False Then Return Nothing

            EvtObjs = EventObjects_Tempo.ToArray
            For I = 0 To EvtObjs.Length - 1
                CurEvtObj = EvtObjs(I)
                X = CInt(EventViewRect.X + (CurEvtObj.Tick * TickWidth) - ScrollX + 1)
                If I = 0 AndAlso Location.X < X Then Return Nothing
                If I = EvtObjs.Count - 1 Then
                    NextX = VirtualRollRect.Right + EventViewRect.Left - 1
                Else
                    NextX = CInt(EventViewRect.X + (EvtObjs(I + 1).Tick * TickWidth) - ScrollX + 1)
                End If
                EvtRect.X = X
                EvtRect.Width = NextX - X
                EvtRect.Y = EventViewRect.Y
                EvtRect.Height = EventViewRect.Height
                If EvtRect.Contains(Location) Then
                    Return CurEvtObj
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Overload for the key handlers, using the current mouse position in client coordinates.
        ''' </summary>
        Private Sub EventView_Tempo_CheckCursor()
            EventView_Tempo_CheckCursor(PointToClient(Control.MousePosition))
        End Sub

        Private Sub EventView_Tempo_CheckCursor(ByVal Location As Point)
            If EventViewOuterRect.Contains(Location) = False Then Exit Sub

            Select Case MouseState
                Case ctlPatternView.MouseStates.Normal
                    If ToolState = ctlPatternView.ToolStates.Pencil Then
                        EventView_Tempo_CursorHitTest(Location)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Add an event to the event list and project pattern at the specified location.
        ''' </summary>
        ''' <param name="Location"></param>
        ''' <remarks></remarks>
        Private Sub EventView_Tempo_AddEvent(ByVal Location As Point)
            Dim Tick As Integer

            ' Same pixel-to-tick inversion and snapping as the volume lane. The following loop
            ' keeps tempo events to one per tick.
            Tick = GetSnappedValue(CInt((Location.X + ScrollX - EventViewRect.X - 1) / TickWidth), False)
            For Each CurEvtObj As EventObject In EventObjects_Tempo
                If CurEvtObj.Tick = Tick Then
                    Exit Sub
                End If
            Next

            ' Starts a value drag, so MouseMove keeps editing after the click.
            MouseState = ctlPatternView.MouseStates.SettingEventValue
            Dim NewEvt As New SMME.Project.Event(ProjectPattern)
            NewEvt.EventType = SMME.Project.EventTypes.Tempo
            NewEvt.Tick = Tick
            ' The tempo lane stores the same 0..255 byte scale as the volume lane, taken from the
            ' click height.
            NewEvt.Param1 = EventView_Tempo_YToValue(Location.Y)
            ProjectPattern.AddEvent(NewEvt)
            Dim NewEvtObj As New EventObject(NewEvt)
            AddEventObject(NewEvtObj)
            ProjectPattern.SortItems()
            SortItems()
            InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Removal does not change MouseState, so no drag follows.
        ''' </summary>
        Private Sub EventView_Tempo_RemoveEvent(ByVal evt As EventObject)
            DeleteEventObject(evt)
            InvalidateEventView()
        End Sub

        Private Sub EventView_Tempo_ChangeEvent(ByVal evt As EventObject, ByVal NewValue As Byte)
            MouseState = ctlPatternView.MouseStates.SettingEventValue
            evt.Param1 = NewValue
            InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Same mapping as the volume version, except the baseline uses EventView_Tempo_MinHeight,
        ''' so the two lanes can have different floors.
        ''' </summary>
        Private Function EventView_Tempo_YToValue(ByVal Y As Integer) As Byte
            Dim OffsetY As Integer
            Dim PixelHeight As Integer
            Dim RelativeHeight As Integer
            Dim RelativeY As Integer
            Dim CRF As Double
            Dim CRV As Double
            Dim CV As Byte

            OffsetY = EventViewRect.Y
            PixelHeight = EventViewRect.Bottom - EventView_Tempo_MinHeight
            RelativeHeight = PixelHeight - OffsetY
            RelativeY = Math.Max(0, PixelHeight - Y)

            CRF = RelativeY / RelativeHeight
            CRV = CRF * 255
            Clamp(CV, CInt(CRV))
            Return CV
        End Function

        ''' <summary>
        ''' Inverse of EventView_Tempo_YToValue, using the same baseline, so Y and value round-trip.
        ''' </summary>
        Private Function EventView_Tempo_ValueToY(ByVal CV As Byte) As Integer
            Dim OffsetY As Integer
            Dim PixelHeight As Integer
            Dim RelativeHeight As Integer
            Dim CRF As Double
            Dim CRV As Integer

            OffsetY = EventViewRect.Y
            PixelHeight = EventViewRect.Bottom - EventView_Tempo_MinHeight
            RelativeHeight = PixelHeight - OffsetY
            CRF = CV / 255
            CRV = CInt(CRF * RelativeHeight)

            Return PixelHeight - CRV
        End Function

        ''' <summary>
        ''' <para>This sub handles creating events, changing event values, and removing events depending on what tool istates set.</para>
        ''' </summary>
        ''' <param name="Location"></param>
        ''' <remarks></remarks>
        Private Sub EventView_Tempo_MouseActionAtLocation(ByVal Location As Point)
            ' Mirrors the volume dispatcher: pencil tool only, the same miss and hit rules, and
            ' the same exception when no IsMouseMod flag is set.
            If ToolState <> ctlPatternView.ToolStates.Pencil Then
                Exit Sub
            End If

            If MouseState = ctlPatternView.MouseStates.Normal Then
                Dim CurEvt As EventObject = EventView_Tempo_EventHitTest(Location)

                If CurEvt Is Nothing Then
                    If IsMouseModAdd OrElse IsMouseModNeutral Then
                        EventView_Tempo_AddEvent(Location)
                    ElseIf IsMouseModRemove Then

                    ElseIf IsMouseModChange Then

                    Else
                        Throw New Exception("Unexpected combination of IsMouseMod property values")
                    End If
                Else
                    If IsMouseModAdd Then
                        EventView_Tempo_AddEvent(Location)
                    ElseIf IsMouseModNeutral Then
                        EventView_Tempo_ChangeEvent(CurEvt, EventView_Tempo_YToValue(Location.Y))
                    ElseIf IsMouseModRemove Then
                        EventView_Tempo_RemoveEvent(CurEvt)
                    ElseIf IsMouseModChange Then
                        EventView_Tempo_OpenDialog(CurEvt)
                    Else
                        Throw New Exception("Unexpected combination of IsMouseMod property values")
                    End If
                End If
            ElseIf MouseState = ctlPatternView.MouseStates.SettingEventValue Then
                ' While dragging, a neutral-mode move rewrites the value of whichever tempo event
                ' is under the pointer.
                Dim CurEvt As EventObject = EventView_Tempo_EventHitTest(Location)

                If CurEvt IsNot Nothing Then
                    If IsMouseModNeutral Then
                        EventView_Tempo_ChangeEvent(CurEvt, EventView_Tempo_YToValue(Location.Y))
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Opens the 'tempo' event value dialog to edit any aspect of the provided 'tempo' event.
        ''' </summary>
        ''' <param name="EvtObj"></param>
        ''' <remarks></remarks>
        Public Sub EventView_Tempo_OpenDialog(ByVal EvtObj As EventObject)
            ' Shares EventByteValueForm with the volume dialog, with the same Tick and Param1
            ' overflow limits.
            EventByteValueForm.Time = CUShort(EvtObj.Tick)
            EventByteValueForm.Value = CByte(EvtObj.Param1)
            If EventByteValueForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                EvtObj.Tick = EventByteValueForm.Time
                EvtObj.Param1 = EventByteValueForm.Value
                ProjectPattern.SortItems()
                SortItems()
                ProjectPattern.RaiseContentChanged()
                InvalidateEventView()
            End If
        End Sub

        ''' <summary>
        ''' Filters tempo events straight from EventObjects with the same off-right culling as the
        ''' volume painter, then draws bars whose spans match the tempo hit test.
        ''' </summary>
        Private Sub EventView_Tempo_DoPaint(ByVal g As Drawing.Graphics)
            Dim LocalColors As NoteColors = ChannelNoteColors(CurrentChannel)
            Dim LocalNoteLabelFont As Font = NoteLabelFont

            g.SetClip(EventViewRect)

            Dim TempoEvents As New List(Of EventObject)
            For Each EvtObj As EventObject In EventObjects
                If EventViewRect.X + (EvtObj.Tick * TickWidth) - ScrollX > EventViewRect.Right Then
                    Continue For
                Else
                    If EvtObj.EventType = SMME.Project.EventTypes.Tempo Then
                        TempoEvents.Add(EvtObj)
                    End If
                End If
            Next

            Dim CurChordValue As Double

            Dim CurEvtObj As EventObject
            Dim PixelHeight As Integer
            Dim PixelWidth As Integer
            Dim X As Integer
            Dim NextX As Integer
            Dim Y As Integer
            Dim I As Integer
            Dim TextX As Integer
            Dim TextY As Integer
            Dim IsDrawnInside As Boolean
            Dim CurEvtByteValue As Byte
            Dim CurByteValueSize As SizeF
            Dim CurByteValueString As String


            For I = 0 To TempoEvents.Count - 1
                CurEvtObj = TempoEvents(I)

                X = CInt(EventViewRect.X + (CurEvtObj.Tick * TickWidth) - ScrollX + 1)
                If I = TempoEvents.Count - 1 Then
                    NextX = VirtualRollRect.Right + EventViewRect.Left - 1
                Else
                    NextX = CInt(EventViewRect.X + (TempoEvents(I + 1).Tick * TickWidth) - ScrollX + 1)
                End If
                PixelWidth = NextX - X

                Clamp(CurEvtByteValue, CurEvtObj.Param1)
                CurChordValue = 0
                ' A value of 0 still draws a bar as tall as the tempo minimum height, because the
                ' bar runs to EventViewRect.Bottom.
                Y = EventView_Tempo_ValueToY(CByte(CurEvtObj.Param1))
                PixelHeight = EventViewRect.Bottom - Y
                CurByteValueString = CurEvtByteValue.ToString
                CurByteValueSize = g.MeasureString(CurByteValueString, LocalNoteLabelFont)

                ' Same fit test as the volume painter: a label that would not fit with padding is
                ' drawn above the bar.
                IsDrawnInside = CBool(If(PixelHeight <= CurByteValueSize.Height + 6 + 1 OrElse PixelWidth <= CurByteValueSize.Width + 3 * 2 + 1, 1, 0))

                TextX = X + 3

                If IsDrawnInside Then
                    TextY = CInt(Y - (3 + CurByteValueSize.Height))
                Else
                    TextY = Y + 3
                End If

                g.FillRectangle(LocalColors.FillBrush, X, Y, PixelWidth, PixelHeight)
                If IsDrawnInside Then
                    g.DrawString(CurByteValueString, LocalNoteLabelFont, Brushes.DarkSlateGray, TextX, TextY)
                Else
                    g.DrawString(CurByteValueString, LocalNoteLabelFont, LocalColors.TextShadowBrush, TextX + 1, TextY + 1)
                    g.DrawString(CurByteValueString, LocalNoteLabelFont, LocalColors.TextBrush, TextX, TextY)
                End If
                g.DrawRectangle(LocalColors.BorderPen, X, Y, PixelWidth, PixelHeight)
            Next

            g.ResetClip()
        End Sub

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' Routes the press into the tempo dispatcher.
        ''' </summary>
        Private Sub EventView_Tempo_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            EventView_Tempo_MouseActionAtLocation(e.Location)
        End Sub

        Private Sub EventView_Tempo_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

        End Sub

        ''' <summary>
        ''' Updates the cursor, then continues a value drag if one is active.
        ''' </summary>
        Private Sub EventView_Tempo_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            EventView_Tempo_CheckCursor(e.Location)

            If MouseState = ctlPatternView.MouseStates.SettingEventValue Then
                EventView_Tempo_MouseActionAtLocation(e.Location)
            End If
        End Sub

        Private Sub EventView_Tempo_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)

        End Sub

        Private Sub EventView_Tempo_MouseEnter()

        End Sub

        Private Sub EventView_Tempo_MouseLeave()

        End Sub

        Private Sub EventView_Tempo_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)

        End Sub

        Private Sub EventView_Tempo_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)

        End Sub

        Private Sub EventView_Tempo_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)

        End Sub

        Private Sub EventView_Tempo_DragLeave(ByVal sender As Object, ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Rechecks the cursor at the current mouse position so modifier changes show at once.
        ''' </summary>
        Private Sub EventView_Tempo_NotifyKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            EventView_Tempo_CheckCursor()
        End Sub

        Private Sub EventView_Tempo_NotifyKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            EventView_Tempo_CheckCursor()
        End Sub

#End Region

#End Region

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' components is disposed only when disposing is True, while DisposeDisposables runs in
            ' both cases. The Finally block makes sure the base Dispose runs even if either call
            ' throws.
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
                DisposeDisposables()
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

    End Class

End Namespace
