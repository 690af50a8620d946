' Implements the instrument-change lane, the legacy event lane, and the note ring and volume
' editors of the pattern view's event strip. The instrument lane stores a pixel width in each
' SetInstrument event's UiLength and paints with the same rule: the label is trimmed so its box
' does not pass the next later instrument event. Mouse, double-click and drag-drop handlers move,
' edit, delete or create those events, and they recompute the widths afterwards. The ring and
' volume editors turn the mouse Y inside EventViewRect into 8 or 16 levels and write that level to
' the selected notes or to the note under the cursor. All views share EventObjects, Notes,
' SelectedNotes, MouseState, ToolState and the drag-preview fields.
Imports SMME.Common
Imports SMME.Helpers
Imports SMME.My.Resources
Imports SMME.Project

Namespace Controls
    Partial Public Class ctlPatternView
        Inherits Control

#Region "Constants"

#End Region

#Region "Properties"

        <Obsolete("Unused")>
        Private Property EVNV_ClickLocation As Point
            Get
                Return _EVNV_ClickLocation
            End Get
            Set(value As Point)
                _EVNV_ClickLocation = value
            End Set
        End Property

#End Region

#Region "Instrument Event View"

        ''' <summary>
        ''' Gathers the SetInstrument events first and then writes each one's UiLength. Each width
        ''' depends on the next instrument event's tick, so call this after any instrument event is
        ''' added, removed, moved or relabelled, as the dialog, delete and drop paths do.
        ''' </summary>
        Private Sub EventView_Instrument_CalcUiLengths()
            Dim InstEvents As New List(Of EventObject)
            Dim g As Graphics
            Dim EvtObj As EventObject
            Dim i As Integer

            For Each EvtObj In EventObjects
                If EvtObj.EventType = EventTypes.SetInstrument Then
                    InstEvents.Add(EvtObj)
                End If
            Next

            g = CreateGraphics()
            For i = 0 To InstEvents.Count - 1
                InstEvents(i).UiLength = EventView_Instrument_GetEventUiLength(InstEvents(i))
            Next
            g.Dispose()
        End Sub

        ''' <summary>
        ''' Returns the box width in pixels: the measured label width, trimmed to fit when needed,
        ''' plus 7 px of padding. Example: TickWidth 4 and a next instrument event 12 ticks later
        ''' give MaxWidth 48 and MaxTextWidth 41. A 60 px label is then measured with TrimFormat in
        ''' a 41 px layout, so the result is at most 48 and the box ends at the next event.
        ''' </summary>
        Private Function EventView_Instrument_GetEventUiLength(e As EventObject) As Integer
            Dim EventRect As Rectangle
            Dim Text As String
            Dim TextWidth As Integer
            Dim g As Graphics
            Dim Label As String
            Dim TextSize As Size
            Dim MaxTextWidth, MaxWidth As Integer
            Dim NextTick As Integer = -1
            Dim NeedsTrim As Boolean
            Dim TickDistance As Integer
            Dim OtherEvt As EventObject

            ' Searches every EventObject, not just the visible ones, for the smallest
            ' SetInstrument tick strictly after this one. An event on the same tick never counts,
            ' and -1 means none was found.
            For Each OtherEvt In EventObjects
                If OtherEvt.EventType = EventTypes.SetInstrument AndAlso OtherEvt.Tick > e.Tick Then
                    If NextTick = -1 OrElse OtherEvt.Tick < NextTick Then
                        NextTick = OtherEvt.Tick
                    End If
                End If
            Next

            TickDistance = -1
            If NextTick <> -1 Then
                TickDistance = NextTick - e.Tick
            End If

            g = CreateGraphics()

            ' Without a resolved instrument, the label is Param1 as two uppercase hex digits. For
            ' example, 10 becomes "0A".
            If e.InstRef Is Nothing Then
                Label = e.Param1.ToString("X2")
            Else
                Label = e.InstRef.GlobalName
            End If

            ' When no later instrument event exists, the cap is unlimited, so the label is never
            ' trimmed. Integer.MaxValue minus 7 cannot overflow.
            If TickDistance = -1 Then
                MaxWidth = Integer.MaxValue
            Else
                MaxWidth = CInt(TickDistance * TickWidth)
            End If

            Text = Label
            ' The 7 px taken off here is the padding added back to the returned width.
            MaxTextWidth = MaxWidth - 7
            TextWidth = CInt(g.MeasureString(Text, EventTextFont).Width)
            NeedsTrim = TextWidth > MaxTextWidth

            ' The trimmed measurement uses the same font, layout width and TrimFormat that the
            ' paint code uses, so the stored width matches the drawn box.
            If NeedsTrim Then
                TextSize = g.MeasureString(Text, EventTextFont, MaxTextWidth, TrimFormat).ToSize()
            Else
                TextSize = g.MeasureString(Text, EventTextFont).ToSize()
            End If

            EventRect.X = CInt(EventViewRect.X + e.Tick * TickWidth - ScrollX + 1)
            EventRect.Y = EventViewRect.Y + 1 + 3
            EventRect.Width = TextSize.Width + 7
            EventRect.Height = EventRowHeight

            g.Dispose()
            Return TextSize.Width + 7
        End Function

        ''' <summary>
        ''' The combo box is loaded from the pattern before the current instrument and time are
        ''' assigned, so the form can select among the pattern's instruments. The tick must fit 0 to
        ''' 65535, or CUShort throws.
        ''' </summary>
        Private Sub EventView_Instrument_OpenDialog(EvtObj As EventObject)
            SetInstrumentForm.LoadComboBox(ProjectPattern)
            SetInstrumentForm.Instrument = EvtObj.InstRef
            SetInstrumentForm.Time = CUShort(EvtObj.Tick)

            ' On OK, the instrument is written to the view object and, as InstrumentId, to the
            ' underlying project event. Widths are then recomputed, because the new tick or name
            ' changes this event's cap and its neighbours' caps. Content-changed is raised before
            ' the repaint.
            If SetInstrumentForm.ShowDialog() = DialogResult.OK Then
                EvtObj.InstRef = SetInstrumentForm.Instrument
                EvtObj.ProjectEvent.InstrumentId = SetInstrumentForm.Instrument.InstrumentId
                EvtObj.Tick = SetInstrumentForm.Time
                EventView_Instrument_CalcUiLengths()
                ProjectPattern.RaiseContentChanged()
                InvalidateEventView()
            End If
        End Sub

        ''' <summary>
        ''' For each visible SetInstrument event, and for the drop preview if there is one, this
        ''' paints a filled box at the event's tick. The box holds the label, trimmed to the gap
        ''' before the next event. A right-pointing arrow is added when there is room, and a black
        ''' tick mark sits on the left edge. The clip keeps drawing inside EventViewRect until the
        ''' reset at the end.
        ''' </summary>
        Private Sub EventView_Instrument_DoPaint(g As Graphics)
            g.SetClip(EventViewRect)

            Dim VisibleEvents As New List(Of EventObject)
            Dim DropColors As NoteColors
            Dim DropIndex As Integer
            Dim Evt As EventObject
            Dim ArrowWidth As Integer
            Dim EvtObj As EventObject
            Dim EventRect As Rectangle
            Dim Text As String
            Dim TextWidth, i, j, NextTick As Integer
            Dim Label As String
            Dim IsDropObject As Boolean
            Dim TextRect, ShadowRect As Rectangle
            Dim TextSize As Size
            Dim TrimmedWidth, MaxTextWidth, MaxWidth As Integer
            Dim Colors As NoteColors
            Dim NeedsTrim As Boolean
            Dim TextOffsetY, TickDistance As Integer
            Dim ArrowTop, ArrowTip, ArrowBottom As Point

            For Each Evt In EventObjects
                If Evt.EventType = EventTypes.SetInstrument Then
                    If Not IsEventVisible(Evt) Then Continue For
                    VisibleEvents.Add(Evt)
                End If
            Next

            ' The preview uses a half-transparent copy of the pattern channel's colours, so it
            ' reads as not yet placed.
            DropColors = ChannelNoteColors(CInt(ProjectPattern.Channel)).MakeAlphaCopy(0.5F)

            If DropTeleObject Is Nothing Then
                DropIndex = -1
            Else
                ' DropIndex is the count before the append, so it points at the preview. The
                ' preview is capped by the nearest later event like any other event.
                DropIndex = VisibleEvents.Count
                VisibleEvents.Add(DropTeleObject)
            End If

            For i = 0 To VisibleEvents.Count - 1
                IsDropObject = (i = DropIndex)
                EvtObj = VisibleEvents(i)

                ' The drop preview passes through this same type and visibility test, so it is
                ' drawn only when it is a SetInstrument event within view.
                If EvtObj.EventType = EventTypes.SetInstrument Then
                    If Not IsEventVisible(EvtObj) Then Continue For

                    If EvtObj.InstRef Is Nothing Then
                        Label = EvtObj.Param1.ToString("X2")
                    Else
                        Label = EvtObj.InstRef.GlobalName
                    End If

                    NextTick = -1
                    ' Only strictly later ticks count, so two events on one tick do not cap each
                    ' other. Each is drawn at its full label width, starting at the same X.
                    For j = 0 To VisibleEvents.Count - 1
                        If VisibleEvents(j).Tick > EvtObj.Tick AndAlso (NextTick = -1 OrElse VisibleEvents(j).Tick < NextTick) Then
                            NextTick = VisibleEvents(j).Tick
                        End If
                    Next

                    If NextTick = -1 Then
                        MaxWidth = Integer.MaxValue
                    Else
                        ' The width cap uses the nearest later tick in VisibleEvents, which
                        ' includes the drop preview, so a preview can cap a real event.
                        TickDistance = NextTick - EvtObj.Tick
                        MaxWidth = CInt(TickDistance * TickWidth)
                    End If

                    Text = Label
                    MaxTextWidth = MaxWidth - 7
                    TextWidth = CInt(g.MeasureString(Text, EventTextFont).Width)
                    NeedsTrim = TextWidth > MaxTextWidth
                    ' The box is sized from the trimmed text when trimming applies, the same way
                    ' as the stored UiLength.
                    If NeedsTrim Then
                        TextSize = g.MeasureString(Text, EventTextFont, MaxTextWidth, TrimFormat).ToSize()
                    Else
                        TextSize = g.MeasureString(Text, EventTextFont).ToSize()
                    End If

                    ' Screen X is the view's left edge plus the tick's pixel offset, minus the
                    ' scroll position, plus 1. Example: EventViewRect.X 40, tick 96, TickWidth 2
                    ' and ScrollX 100 give 40 + 192 - 100 + 1 = 133.
                    EventRect.X = CInt(EventViewRect.X + EvtObj.Tick * TickWidth - ScrollX + 1)
                    EventRect.Y = EventViewRect.Y + 1 + 4
                    EventRect.Width = TextSize.Width + 7
                    EventRect.Height = 16

                    ' Colour priority: the drop preview first, then selected or
                    ' rubber-band-selected events, then the pattern's channel colours. Channel 0
                    ' is used when no pattern is loaded.
                    If IsDropObject Then
                        Colors = DropColors
                    ElseIf EvtObj.IsSelected OrElse EvtObj.IsInSelectRect Then
                        Colors = SelectedNoteColors
                    ElseIf ProjectPattern IsNot Nothing Then
                        Colors = ChannelNoteColors(CInt(ProjectPattern.Channel))
                    Else
                        Colors = ChannelNoteColors(0)
                    End If

                    g.FillRectangle(Colors.FillBrush, EventRect)

                    ArrowWidth = 7
                    ' The 7 px arrow is drawn only when box plus arrow fits under the cap.
                    ' Example: a cap of 48 and a 34 px label give a 41 px box, and 41 + 7 = 48
                    ' fits. A label trimmed to 41 px gives a 48 px box, so the arrow is skipped.
                    ' With no later event, the arrow is always drawn.
                    If EventRect.Width + ArrowWidth <= MaxWidth Then
                        ArrowTop = New Point(EventRect.Right, EventRect.Top)
                        ' The tip sits at the box's vertical middle. For example, top 5 and bottom
                        ' 21 give Y 13. CInt rounds halves to the nearest even number.
                        ArrowTip = New Point(EventRect.Right + ArrowWidth, CInt((EventRect.Top + EventRect.Bottom) / 2))
                        ArrowBottom = New Point(EventRect.Right, EventRect.Bottom)
                        g.FillPolygon(Colors.FillBrush, New Point() {ArrowTop, ArrowTip, ArrowBottom})
                    End If

                    ' The one-pixel black line marks the exact start tick. Height - 1 keeps the
                    ' line inside the box.
                    g.DrawLine(Pens.Black, EventRect.X, EventRect.Y, EventRect.X, EventRect.Y + EventRect.Height - 1)

                    ' The text is centred vertically in the 16 px box, and the X inset is 3 px.
                    ' The shadow copy is offset 1 px right and down and is drawn first, so the
                    ' main text lands on top of it.
                    TextOffsetY = CInt((EventRect.Height - TextSize.Height) / 2)
                    TextRect = New Rectangle(EventRect.X + 3, EventRect.Y + TextOffsetY, EventRect.Width, EventRect.Height)
                    ShadowRect = New Rectangle(TextRect.X + 1, TextRect.Y + 1, TextRect.Width, TextRect.Height)
                    TrimmedWidth = CInt(g.MeasureString(Text, EventTextFont, MaxTextWidth, TrimFormat).Width)

                    ' The trimmed branch draws with TrimFormat, so the text is cut at the same
                    ' place as in the measurement that sized the box.
                    If NeedsTrim Then
                        g.DrawString(Text, EventTextFont, Colors.TextShadowBrush, ShadowRect, TrimFormat)
                        g.DrawString(Text, EventTextFont, Colors.TextBrush, TextRect, TrimFormat)
                    Else
                        g.DrawString(Text, EventTextFont, Colors.TextShadowBrush, ShadowRect)
                        g.DrawString(Text, EventTextFont, Colors.TextBrush, TextRect)
                    End If
                End If
            Next

            g.ResetClip()
        End Sub

        ''' <summary>
        ''' The left button wins over the right when both are pressed, because it is tested first. A
        ''' left press in the normal state with the pencil starts dragging the event under the
        ''' cursor. A right press in the normal state deletes the hit event and recomputes widths,
        ''' since that event may have capped the previous one. A right press in any other state
        ''' cancels the operation in progress.
        ''' </summary>
        Private Sub EventView_Instrument_MouseDown(sender As Object, e As MouseEventArgs)
            Dim HitObj, DeleteObj As EventObject

            If (e.Button And MouseButtons.Left) <> 0 Then
                Select Case MouseState
                    Case MouseStates.Normal
                        HitObj = EventView_Instrument_EventHitTest(e.Location)
                        If HitObj IsNot Nothing Then
                            Select Case ToolState
                                Case ToolStates.Pencil
                                    EventView_Instrument_BeginDragEvent(HitObj, e.Location)
                            End Select
                        End If
                End Select
            ElseIf (e.Button And MouseButtons.Middle) <> 0 Then
            ElseIf (e.Button And MouseButtons.Right) <> 0 Then
                Select Case MouseState
                    Case MouseStates.Normal
                        DeleteObj = EventView_Instrument_EventHitTest(e.Location)
                        If DeleteObj IsNot Nothing Then
                            DeleteEventObject(DeleteObj)
                            EventView_Instrument_CalcUiLengths()
                        End If
                    Case Else
                        CancelMouseOperation()
                End Select
            End If
        End Sub

        Private Sub EventView_Instrument_MouseUp(sender As Object, e As MouseEventArgs)
        End Sub

        ''' <summary>
        ''' In the normal state with the pencil, this only updates cursor feedback from the hit
        ''' test. Other states are ignored here.
        ''' </summary>
        Private Sub EventView_Instrument_MouseMove(sender As Object, e As MouseEventArgs)
            Select Case MouseState
                Case MouseStates.Normal
                    If ToolState = ToolStates.Pencil Then
                        EventView_Instrument_CursorHitTest(e.Location)
                    End If
            End Select
        End Sub

        Private Sub EventView_Instrument_MouseWheel(sender As Object, e As MouseEventArgs)
        End Sub

        Private Sub EventView_Instrument_MouseEnter()
        End Sub

        Private Sub EventView_Instrument_MouseLeave()
        End Sub

        ''' <summary>
        ''' A double-click is preceded by a MouseDown, which under the pencil may already have
        ''' started a drag of the same event. Cancelling first ends that before the dialog opens.
        ''' </summary>
        Private Sub EventView_Instrument_MouseDoubleClick(sender As Object, e As MouseEventArgs)
            CancelMouseOperation()

            If ToolState <> ToolStates.Pencil Then
                Return
            End If

            Dim HitObj As EventObject = EventView_Instrument_EventHitTest(e.Location)
            If HitObj IsNot Nothing Then
                EventView_Instrument_OpenDialog(HitObj)
            End If
        End Sub

        ''' <summary>
        ''' This accepts only an Instrument payload whose collection matches the pattern's, or that
        ''' is shared, which is the same test DragOver uses. The new event is added to the project
        ''' pattern first and then wrapped in an EventObject for the view. Its zero length and
        ''' snapped tick come from the current cursor position. The drag fields are cleared on every
        ''' drop, accepted or not, so the preview disappears.
        ''' </summary>
        Private Sub EventView_Instrument_DragDrop(sender As Object, e As DragEventArgs)
            Dim DropFormat As DragDropModule.DragDropFormats = GetDragDropFormat(e.Data)
            Dim Inst As Instrument = Nothing

            If DropFormat = DragDropModule.DragDropFormats.Instrument Then
                Inst = CType(GetDragDropObject(e.Data), Instrument)
            End If

            Dim NewEvent As [Event]
            Dim NewEvtObj As EventObject

            If DropFormat = DragDropModule.DragDropFormats.Instrument Then
                If Inst.Collection = ProjectPattern.Collection OrElse Inst.IsShared Then
                    NewEvent = New [Event](ProjectPattern)
                    NewEvent.EventType = EventTypes.SetInstrument
                    ' MousePosition is in screen coordinates, like DragEventArgs.X/Y in DragOver.
                    ' Converting to client space and snapping gives the same tick the preview
                    ' showed.
                    NewEvent.Tick = GetSnappedValue(ClientXToTick(PointToClient(MousePosition).X), False)
                    NewEvent.Length = 0
                    NewEvent.InstRef = Inst
                    NewEvent.InstrumentId = Inst.InstrumentId
                    ProjectPattern.AddEvent(NewEvent)

                    NewEvtObj = New EventObject(NewEvent)
                    AddEventObject(NewEvtObj)
                    EventView_Instrument_CalcUiLengths()
                End If
            End If

            DropTeleTick = Nothing
            DraggedInstrument = Nothing
            InvalidateEventView()
        End Sub

        ''' <summary>
        ''' For an accepted instrument, this sets the Link effect, records the snapped tick and
        ''' dragged instrument, and repaints on every move. For other payloads, e.Effect is left
        ''' unchanged.
        ''' </summary>
        Private Sub EventView_Instrument_DragOver(sender As Object, e As DragEventArgs)
            Dim DropFormat As DragDropModule.DragDropFormats = GetDragDropFormat(e.Data)
            Dim Inst As Instrument = Nothing

            If DropFormat = DragDropModule.DragDropFormats.Instrument Then
                Inst = CType(GetDragDropObject(e.Data), Instrument)
            End If

            If DropFormat = DragDropModule.DragDropFormats.Instrument Then
                If Inst.Collection = ProjectPattern.Collection OrElse Inst.IsShared Then
                    e.Effect = DragDropEffects.Link
                    DropTeleTick = GetSnappedValue(ClientXToTick(PointToClient(New Point(e.X, e.Y)).X), False)
                    DraggedInstrument = Inst
                    InvalidateEventView()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Clears the preview state and repaints, so nothing stays drawn after the drag leaves the
        ''' control.
        ''' </summary>
        Private Sub EventView_Instrument_DragLeave(sender As Object, e As EventArgs)
            DropTeleTick = Nothing
            DraggedInstrument = Nothing
            InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Writes the view object's parameters (the A keys) beside the underlying project event's
        ''' parameters (the B keys) so the two can be compared. Both branches write the same set of
        ''' InstRef keys, with Nothing when the event has no instrument, so the key list is the same
        ''' for every event.
        ''' </summary>
        Private Sub DebugDumpEvent(evtobj As EventObject)
            DebugWindow_SetValue("SIE.Channel", evtobj.Channel)
            DebugWindow_SetValue("SIE.Description", evtobj.Description)
            DebugWindow_SetValue("SIE.Param1A", evtobj.Param1)
            DebugWindow_SetValue("SIE.Param2A", evtobj.Param2)
            DebugWindow_SetValue("SIE.Param3A", evtobj.Param3)
            DebugWindow_SetValue("SIE.Param1B", evtobj.ProjectEvent.Param1)
            DebugWindow_SetValue("SIE.Param2B", evtobj.ProjectEvent.Param2)
            DebugWindow_SetValue("SIE.Param3B", evtobj.ProjectEvent.Param3)
            DebugWindow_SetValue("SIE.IndexRefForCopy", evtobj.ProjectEvent.IndexRefForCopy)
            DebugWindow_SetValue("SIE.InstIndex", evtobj.ProjectEvent.InstIndex)
            DebugWindow_SetValue("SIE.InstIsCommon", evtobj.ProjectEvent.InstIsCommon)
            DebugWindow_SetValue("SIE.InstOrigAddress", evtobj.ProjectEvent.InstOrigAddress)
            DebugWindow_SetValue("SIE.InstRef", evtobj.ProjectEvent.InstRef)

            If evtobj.ProjectEvent.InstRef Is Nothing Then
                DebugWindow_SetValue("SIE.InstRef.InstrumentId", Nothing)
                DebugWindow_SetValue("SIE.InstRef.NspcIndex", Nothing)
                DebugWindow_SetValue("SIE.InstRef.ItemIndex", Nothing)
                DebugWindow_SetValue("SIE.InstRef.FileIndex", Nothing)
                DebugWindow_SetValue("SIE.InstRef.OriginalRomAddress", Nothing)
                DebugWindow_SetValue("SIE.InstRef.Creation", Nothing)
                DebugWindow_SetValue("SIE.InstRef.FullItemPath", Nothing)
                DebugWindow_SetValue("SIE.InstRef.GlobalName", Nothing)
                DebugWindow_SetValue("SIE.InstRef.IsCommonItem", Nothing)
                DebugWindow_SetValue("SIE.InstRef.IsShared", Nothing)
                DebugWindow_SetValue("SIE.InstRef.ShouldPreserve", Nothing)
                DebugWindow_SetValue("SIE.InstRef.WrittenFromCommon", Nothing)
            Else
                DebugWindow_SetValue("SIE.InstRef.InstrumentId", evtobj.ProjectEvent.InstRef.InstrumentId)
                DebugWindow_SetValue("SIE.InstRef.NspcIndex", evtobj.ProjectEvent.InstRef.NspcIndex)
                DebugWindow_SetValue("SIE.InstRef.ItemIndex", evtobj.ProjectEvent.InstRef.ItemIndex)
                DebugWindow_SetValue("SIE.InstRef.FileIndex", evtobj.ProjectEvent.InstRef.FileIndex)
                DebugWindow_SetValue("SIE.InstRef.OriginalRomAddress", evtobj.ProjectEvent.InstRef.OriginalRomAddress)
                DebugWindow_SetValue("SIE.InstRef.Creation", evtobj.ProjectEvent.InstRef.Creation)
                DebugWindow_SetValue("SIE.InstRef.FullItemPath", evtobj.ProjectEvent.InstRef.FullItemPath)
                DebugWindow_SetValue("SIE.InstRef.GlobalName", evtobj.ProjectEvent.InstRef.GlobalName)
                DebugWindow_SetValue("SIE.InstRef.IsCommonItem", evtobj.ProjectEvent.InstRef.IsCommonItem)
                DebugWindow_SetValue("SIE.InstRef.IsShared", evtobj.ProjectEvent.InstRef.IsShared)
                DebugWindow_SetValue("SIE.InstRef.ShouldPreserve", evtobj.ProjectEvent.InstRef.ShouldPreserve)
                DebugWindow_SetValue("SIE.InstRef.WrittenFromCommon", evtobj.ProjectEvent.InstRef.WrittenFromCommon)
            End If
        End Sub

#End Region

#Region "Legacy Event View"

        ''' <summary>
        ''' First, the left panel is filled and labelled with one row name per EventRowHeight: nine
        ''' names in pattern mode and six in sheet mode. Then the clip switches to the event area,
        ''' and only events whose IsGlobalEvent matches sheet mode are drawn. Sheet mode shows
        ''' global events, and pattern mode shows the rest.
        ''' </summary>
        Private Sub DoPaint_EventView_Legacy(g As Graphics)
            g.Clip = New Region(EventViewLeftPanelRect)
            g.FillRectangle(UnusedFillBrush, EventViewLeftPanelRect)

            Dim Labels, PatternLabels, SheetLabels As String()
            Dim i As Integer
            Dim LabelSize As SizeF
            Dim LabelX, LabelY, OffsetY As Integer
            Dim EvtObj As EventObject

            PatternLabels = {"Inst", "Vol", "Pan", "Length", "Trem", "Vib", "Pitch", "Tune", "Other"}
            SheetLabels = {"Echo", "Perc", "Tempo", "Volume", "Pitch", "Other"}

            If Mode = Modes.Pattern Then
                Labels = PatternLabels
            Else
                Labels = SheetLabels
            End If

            For i = 0 To Labels.Length - 1
                LabelSize = g.MeasureString(Labels(i), NoteLabelFont)
                ' Each label is centred in a 14 px band and right-aligned 3 px from the panel's
                ' edge. For example, a 12 px tall label gets an offset of 1, and row i starts at i
                ' * EventRowHeight + 3.
                OffsetY = CInt((14.0F - LabelSize.Height) / 2.0F)
                LabelX = CInt(EventViewLeftPanelRect.Right - (LabelSize.Width + 3.0F))
                LabelY = EventViewLeftPanelRect.Y + i * EventRowHeight + OffsetY + 3
                g.DrawString(Labels(i), NoteLabelFont, Brushes.SlateGray, LabelX, LabelY)
            Next

            g.ResetClip()
            g.Clip = New Region(EventViewRect)

            ' One try surrounds the whole loop, so an exception in DrawEvent is logged and the
            ' remaining events for this paint are skipped rather than failing the paint.
            Try
                For Each EvtObj In EventObjects
                    If IsEventVisible(EvtObj) AndAlso EvtObj.IsGlobalEvent = (Mode = Modes.Sheet) Then
                        DrawEvent(g, EvtObj)
                    End If
                Next
            Catch ex As Exception
                Globals.DOCL("DRAW EVENT VIEW FAILED!", TraceCategories.Exceptions)
            End Try

            g.ResetClip()
        End Sub

        ''' <summary>
        ''' Under the pencil, the size test runs before the move test, so the resize zone wins where
        ''' the two overlap. A click on empty space creates a ChannelVolume event. A right click
        ''' deletes the hit event; this lane keeps no instrument widths, so nothing is recomputed.
        ''' </summary>
        Private Sub EventView_Legacy_MouseDown(sender As Object, e As MouseEventArgs)
            Dim HitObj, DeleteObj As EventObject

            If (e.Button And MouseButtons.Left) <> 0 Then
                Select Case MouseState
                    Case MouseStates.Normal
                        HitObj = EventHitTest(e.Location)
                        If HitObj IsNot Nothing Then
                            Select Case ToolState
                                Case ToolStates.Pencil
                                    If EventSizeHitTest(HitObj, e.Location) Then
                                        BeginSizeEvent(HitObj, e.Location)
                                    ElseIf EventMoveHitTest(HitObj, e.Location) Then
                                        BeginDragEvent(HitObj, e.Location)
                                    End If
                            End Select
                        Else
                            Select Case ToolState
                                Case ToolStates.Pencil
                                    CreateNewEvent(e.Location, EventTypes.ChannelVolume, False, -1)
                            End Select
                        End If
                End Select
            ElseIf (e.Button And MouseButtons.Middle) <> 0 Then
            ElseIf (e.Button And MouseButtons.Right) <> 0 Then
                Select Case MouseState
                    Case MouseStates.Normal
                        DeleteObj = EventHitTest(e.Location)
                        If DeleteObj IsNot Nothing Then
                            DeleteEventObject(DeleteObj)
                        End If
                    Case Else
                        CancelMouseOperation()
                End Select
            End If
        End Sub

        Private Sub EventView_Legacy_MouseUp(sender As Object, e As MouseEventArgs)
        End Sub

        Private Sub EventView_Legacy_MouseMove(sender As Object, e As MouseEventArgs)
            Select Case MouseState
                Case MouseStates.Normal
                    If ToolState = ToolStates.Pencil Then
                        CursorHitTest(e.Location)
                    End If
            End Select
        End Sub

        Private Sub EventView_Legacy_MouseWheel(sender As Object, e As MouseEventArgs)
        End Sub

        Private Sub EventView_Legacy_MouseEnter()
        End Sub

        Private Sub EventView_Legacy_MouseLeave()
        End Sub

        Private Sub EventView_Legacy_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        End Sub

#End Region

#Region "Note Ring Event View"

        Public Sub EventView_NoteRing_Init()
        End Sub

        ''' <summary>
        ''' The event view is split into 8 equal rows, and the top row maps to ring 7. Example:
        ''' EventViewHeight 80 gives 10 px rows, so offset 25 gives floor 2.5 = 2 and ring 5. The
        ''' clamp maps points above the view to 7 and points below it to 0. The value goes to all
        ''' selected notes if there are any, otherwise to the hit note. LastNoteRing is updated even
        ''' when no note is hit.
        ''' </summary>
        Private Sub EVNV_SetNoteRingByMouse(Location As Point)
            Dim OffsetY As Integer
            Dim Ring As Byte
            Dim RowHeight As Single = CSng(EventViewHeight / 8)

            OffsetY = Location.Y - EventViewRect.Y
            Ring = CByte(7 - Math.Min(7.0, Math.Max(0.0, Math.Floor(OffsetY / RowHeight))))

            Dim Note, HitNote As NoteObject

            If SelectedNotes.Count > 0 Then
                For Each Note In SelectedNotes
                    Note.Ring = Ring
                Next
            Else
                HitNote = NoteEventHitTest(Location)
                If HitNote IsNot Nothing Then
                    HitNote.Ring = Ring
                End If
            End If

            LastNoteRing = Ring
            InvalidateEventView()
        End Sub

        ''' <summary>
        ''' For each note visible in time, draws a bar under the note's X span, anchored to the
        ''' bottom. Its height is (ring + 1) rows, so ring 0 still shows one row, and values above 7
        ''' draw full height. Example: height 80 and ring 5 give a 60 px bar starting 20 px down.
        ''' </summary>
        Private Sub DoPaint_EventView_NoteRing(g As Graphics)
            g.SetClip(EventViewRect)

            Dim Note As NoteObject
            Dim Colors As NoteColors
            Dim NoteRect As Rectangle
            Dim BarHeight As Integer
            Dim BarRect As Rectangle
            Dim RowHeight As Single
            Dim RingLevel As Byte

            For Each Note In Notes
                If IsNoteTimeVisible(Note) Then
                    RingLevel = CByte(Math.Min(7, CInt(Note.Ring)) + 1)
                    NoteRect = GetNoteClientRect(Note)
                    RowHeight = CSng(EventViewHeight / 8)
                    BarHeight = CInt(Math.Floor(RingLevel * RowHeight))
                    BarRect = New Rectangle(NoteRect.X, EventViewRect.Y + (EventViewHeight - BarHeight), NoteRect.Width, BarHeight)

                    If Note.IsSelected OrElse Note.IsInSelectRect Then
                        Colors = SelectedNoteColors
                    Else
                        Colors = ChannelNoteColors(Note.Channel)
                    End If

                    g.FillRectangle(Colors.FillBrush, BarRect)
                    g.DrawRectangle(Colors.BorderPen, BarRect)
                End If
            Next

            g.ResetClip()
        End Sub

        ''' <summary>
        ''' Enters the value-setting state only when there is something to edit, that is, a
        ''' selection or a note under the cursor. It then applies the level at once, so a plain
        ''' click sets it.
        ''' </summary>
        Private Sub EventView_NoteRing_MouseDown(sender As Object, e As MouseEventArgs)
            If (e.Button And MouseButtons.Left) <> 0 Then
                If ToolState = ToolStates.Pencil Then
                    If SelectedNotes.Count > 0 OrElse NoteEventHitTest(e.Location) IsNot Nothing Then
                        MouseState = MouseStates.SettingEventValue
                        EVNV_SetNoteRingByMouse(e.Location)
                    End If
                End If
            End If
        End Sub

        Private Sub EventView_NoteRing_MouseUp(sender As Object, e As MouseEventArgs)
        End Sub

        ''' <summary>
        ''' In the normal state, the pencil cursor appears only over a note. While setting a value,
        ''' dragging keeps applying the level, but only while the cursor is over a note, even when a
        ''' selection exists.
        ''' </summary>
        Private Sub EventView_NoteRing_MouseMove(sender As Object, e As MouseEventArgs)
            Select Case MouseState
                Case MouseStates.Normal
                    Select Case ToolState
                        Case ToolStates.Pencil
                            If NoteEventHitTest(e.Location) IsNot Nothing Then
                                Globals.DOCL("EventView_NoteRing_MouseMove: LocalCursor = PatternViewCursors.Cur_Pencil", TraceCategories.Cursor)
                                LocalCursor = PatternViewCursors.Cur_Pencil
                            Else
                                Globals.DOCL("EventView_NoteRing_MouseMove: LocalCursor = Cursors.Default", TraceCategories.Cursor)
                                LocalCursor = Cursors.Default
                            End If
                    End Select
                Case MouseStates.SettingEventValue
                    Select Case ToolState
                        Case ToolStates.Pencil
                            If NoteEventHitTest(e.Location) IsNot Nothing Then
                                EVNV_SetNoteRingByMouse(e.Location)
                            End If
                    End Select
            End Select
        End Sub

        Private Sub EventView_NoteRing_MouseWheel(sender As Object, e As MouseEventArgs)
        End Sub

        Private Sub EventView_NoteRing_MouseEnter()
        End Sub

        Private Sub EventView_NoteRing_MouseLeave()
        End Sub

        Private Sub EventView_NoteRing_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        End Sub

#End Region

#Region "Note Volume Event View"

        Public Sub EventView_NoteVolume_Init()
        End Sub

        ''' <summary>
        ''' Same mapping as the ring editor but with 16 rows, giving volumes 0 to 15 with 15 at the
        ''' top. Example: EventViewHeight 80 gives 5 px rows, so offset 12 gives floor 2.4 = 2 and
        ''' volume 13.
        ''' </summary>
        Private Sub EVNV_SetNoteVolByMouse(Location As Point)
            Dim OffsetY As Integer
            Dim Volume As Byte
            Dim RowHeight As Single = CSng(EventViewHeight / 16)

            OffsetY = Location.Y - EventViewRect.Y
            Volume = CByte(15 - Math.Min(15.0, Math.Max(0.0, Math.Floor(OffsetY / RowHeight))))

            Dim Note, HitNote As NoteObject

            If SelectedNotes.Count > 0 Then
                For Each Note In SelectedNotes
                    Note.Volume = Volume
                Next
            Else
                HitNote = NoteEventHitTest(Location)
                If HitNote IsNot Nothing Then
                    HitNote.Volume = Volume
                End If
            End If

            LastNoteVolume = Volume
            InvalidateEventView()
        End Sub

#End Region

    End Class
End Namespace
