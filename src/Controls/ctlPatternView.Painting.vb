#Region "Imports"

Imports System.ComponentModel
Imports SMME.Project

#End Region

Namespace Controls
Partial Public Class ctlPatternView
    Inherits Control
    Implements Interfaces.IProjectItemView, Interfaces.IKeyProcessor

#Region "Paint Cached Variables"

    ''' <summary>
    ''' Draws the contents of the piano roll control.  
    ''' </summary>
    ''' <param name="g">The graphics to paint on.</param>
    ''' <remarks></remarks>
    Private Sub DoPaint(g As Graphics)

        g.Clear(SystemColors.Control)

        Dim RollRect As Rectangle
        Dim SelectRect As Rectangle

        Dim FirstGridStartX As Integer
        Dim LastGridEndX As Integer
        Dim SheetLengthGridEndX As Integer
        Dim ThirdUnusedRect As Rectangle

        FirstGridStartX = OuterRollRect.X - ScrollX

        If ProjectPattern Is Nothing Then
            ' Without a pattern, a sheet length of 384 ticks is assumed. Example: RollViewRect.X
            ' 40, TickWidth 0.5, ScrollX 0 puts the end at 40 + 192 = 232.
            SheetLengthGridEndX = RollViewRect.X + 384 * TickWidth - ScrollX
        Else
            SheetLengthGridEndX = RollViewRect.X + ProjectPattern.SheetLength * TickWidth - ScrollX
        End If

        LastGridEndX = RollViewRect.X + RollLength * TickWidth - ScrollX

        ' The roll is split into three bands: up to the sheet length (roll background), from there
        ' to RollLength (control colour), and beyond RollLength (dark gray).
        RollRect = Rectangle.Intersect(OuterRollRect, New Rectangle(FirstGridStartX, OuterRollRect.Y, SheetLengthGridEndX - FirstGridStartX, OuterRollRect.Height))

        SelectRect = Rectangle.Intersect(OuterRollRect, New Rectangle(SheetLengthGridEndX, OuterRollRect.Y, LastGridEndX - SheetLengthGridEndX, OuterRollRect.Height))

        ThirdUnusedRect = Rectangle.Intersect(OuterRollRect, New Rectangle(LastGridEndX, OuterRollRect.Y, OuterRollRect.Right - LastGridEndX, OuterRollRect.Height))

        Dim VisibleRoll As Rectangle = Rectangle.Union(RollRect, SelectRect)

        g.FillRectangle(RollBgBrush, Rectangle.Intersect(OuterRollRect, RollRect))

        g.FillRectangle(SystemBrushes.Control, Rectangle.Intersect(OuterRollRect, SelectRect))

        g.FillRectangle(Brushes.DarkGray, Rectangle.Intersect(OuterRollRect, ThirdUnusedRect))

        If ShowGhostNotes Then

            'Paint the ghost notes
            g.Clip = New Region(RollViewRect)

            For Each Note In GhostNotes
                If IsGhostNoteVisible(Note) Then
                    DrawGhostNote(g, Note) 'Call DrawGhostNote method to paint ghost note in the Ghost Note list if is on screen
                End If
            Next Note

            g.ResetClip()

        End If

        'Paint the highlighted note
        If NoteValueBeingPlayed IsNot Nothing AndAlso IsNoteValueVisible(NoteValueBeingPlayed) Then

            ' Shades the row of the note value being played under the grid lines drawn after it.
            g.Clip = New Region(NotesAndRollRect)

            g.FillRectangle(NoteBeingPlayedShadingBrush, GetNoteValueClientRect(NoteValueBeingPlayed))

            g.ResetClip()

        End If

        'Paint the minor grid
        g.Clip = New Region(Rectangle.Intersect(EventsTimeAndRollRect, VisibleRoll))
        Dim LengthDrawnX As Single
        Dim TimeSigLineWidth As Double = TickWidth * TimeGridMinorTicks 'Ticks per minor grid line multiplied by the tick width
        ' Spacing of 2 px or less is skipped, so zoomed-out views do not draw a line every pixel
        ' or two.
        If TimeSigLineWidth > 2 Then 'If the length of the lines drawn apart from each other is more than 2, then draw grid lines
            ' Starts at the phase of the scroll offset, so grid lines stay fixed to tick positions
            ' while scrolling. Example: X = -50 with 24 px spacing gives -50 Mod 24 = -2,
            ' corrected to 22.
            LengthDrawnX = VirtualRollRect.X Mod TimeSigLineWidth 'The X to be drawn
            If LengthDrawnX < 0 Then LengthDrawnX += TimeSigLineWidth 'Code for maintaining positive X values...
            While LengthDrawnX <= VirtualRollRect.Width
                Dim GridLineStartX As Integer
                Dim GridLineY As Integer
                Dim GridLineEndX As Integer
                Dim GridLineEndY As Integer
                ' Minor lines span only the events lane and roll. Major lines use
                ' EventsTimeAndRollRect, so only they also cross the timebar.
                GridLineStartX = EventsAndRollRect.X + LengthDrawnX
                GridLineY = EventsAndRollRect.Y
                GridLineEndX = EventsAndRollRect.X + LengthDrawnX
                GridLineEndY = EventsAndRollRect.Y + EventsAndRollRect.Height
                g.DrawLine(TimeGridMinorPen, GridLineStartX, GridLineY, GridLineEndX, GridLineEndY)
                LengthDrawnX += TimeSigLineWidth
            End While
        End If

        'Paint the major grid
        Dim MinorLineWidth As Double = TickWidth * TimeGridMajorTicks 'Ticks per major grid line multiplied by the tick width
        If MinorLineWidth > 2 Then 'If the length of the lines drawn apart from each other is more than 2, then draw grid lines
            LengthDrawnX = VirtualRollRect.X Mod MinorLineWidth 'The X to be drawn
            If LengthDrawnX < 0 Then LengthDrawnX += MinorLineWidth 'Code for maintaining positive X values...
            While LengthDrawnX <= VirtualRollRect.Width
                Dim GridLineStartX As Integer
                Dim GridLineY As Integer
                Dim GridLineEndX As Integer
                Dim GridLineEndY As Integer
                GridLineStartX = EventsTimeAndRollRect.X + LengthDrawnX
                GridLineY = EventsTimeAndRollRect.Y
                GridLineEndX = EventsTimeAndRollRect.X + LengthDrawnX
                GridLineEndY = EventsTimeAndRollRect.Y + EventsTimeAndRollRect.Height
                g.DrawLine(TimeGridMajorPen, GridLineStartX, GridLineY, GridLineEndX, GridLineEndY)
                LengthDrawnX += MinorLineWidth
            End While
        End If
        g.ResetClip()


        'Draw horizontal grid lines
        g.Clip = New Region(Rectangle.Intersect(NotesAndRollRect, VisibleRoll))
        Dim LineYDrawn As Single = VirtualRollRect.Y Mod NoteHeight
        If LineYDrawn < 0 Then LineYDrawn += NoteHeight ' Code to always keep positive Y values
        While LineYDrawn <= VirtualRollRect.Height
            Dim GridLineStartX As Integer
            Dim GridLineY As Integer
            Dim GridLineEndX As Integer
            GridLineStartX = NotesAndRollRect.X
            ' Limits the horizontal lines to the used roll width plus the label panel.
            GridLineEndX = Math.Min(NotesAndRollRect.Width, VirtualRollRect.Width + NoteLabelPanelWidth)
            GridLineY = NotesAndRollRect.Y + LineYDrawn
            g.DrawLine(NoteGridPen, GridLineStartX, GridLineY, GridLineEndX, GridLineY)
            LineYDrawn += NoteHeight
        End While
        g.ResetClip()

        Dim PaintLine As Boolean
        ' The cursor line is hidden during playback.
        PaintLine = IsPlaying = False AndAlso ShowLineAtCursor

        'Paints the straight line at the cursor position
        If PaintLine AndAlso Not LineCursorToPaintX = -1 Then
            g.Clip = New Region(EventsTimeAndRollRect)
            g.DrawLine(CursorLinePen, LineCursorToPaintX, EventsTimeAndRollRect.Top, LineCursorToPaintX, EventsTimeAndRollRect.Bottom)
            g.ResetClip()
            ' Remembers where the line was drawn, so InvalidateLineAtCursor can repaint that strip
            ' to erase it. -1 means no line is currently drawn.
            PrevLineCursorX = LineCursorToPaintX
        Else
            PrevLineCursorX = -1
            LineCursorToPaintX = -1
        End If

        'Draw all of the numbers on the timebar
        g.Clip = New Region(Rectangle.Intersect(TimebarRect, VisibleRoll))

        Dim BeatNumber As Integer 'The number of the major grid line being labelled

        LengthDrawnX = VirtualRollRect.X Mod MinorLineWidth 'The X of the first label
        ' The first label number follows the horizontal scroll, so the labels keep the numbers of
        ' their major grid lines.
        BeatNumber = ScrollX \ MinorLineWidth

        'While LengthDrawnX goes less than the right side of the roll
        While BeatNumber < LastMajorGrid AndAlso LengthDrawnX <= VirtualRollRect.Width

            'Number and Position
            Dim BeatText As String 'The text displayed in the time bar (It says the beat number)
            Dim BeatLocation As Size 'The measured size of the text, used to center it vertically

            BeatText = BeatNumber.ToString
            BeatLocation = g.MeasureString(BeatText, TimeLabelFont).ToSize

            Dim ActualY As Single
            Dim ActualX As Integer
            Dim ActualY2 As Integer

            'Sets the actual position of the text/numbers in the X & Y
            ActualY = (TimebarRect.Height - BeatLocation.Height) / 2 'Used /2 to actually stay in the middle of the time bar
            ' The +3 px keeps the number off its grid line.
            ActualX = TimebarRect.X + LengthDrawnX + 3 'Length drawn x sets the x pos of the beat in timebar and the +3 is a constant
            ActualY2 = Math.Round(TimebarRect.Y + ActualY)

            g.DrawString(BeatNumber.ToString, TimeLabelFont, TimeLabelBrush, CType(ActualX, Single), CType(ActualY2, Single))

            LengthDrawnX += MinorLineWidth
            BeatNumber += 1
        End While
        g.ResetClip()

        'Paints red sheet length marker

        g.Clip = New Region(Rectangle.Intersect(TimebarRect, VisibleRoll))

        Dim SheetLengthMarkerX As Single 'Finds the actual x value of the marker
        If ProjectPattern Is Nothing Then
            SheetLengthMarkerX = Math.Round(RollViewRect.X + 384 * TickWidth - ScrollX)
        Else
            SheetLengthMarkerX = Math.Round(RollViewRect.X + ProjectPattern.SheetLength * TickWidth - ScrollX)
        End If

        Dim SheetLengthMarkerY As Single
        ' The vertex sits 2 px above the timebar bottom.
        SheetLengthMarkerY = TimebarRect.Bottom - 2 'Puts it at the bottom with a small space (2 px)

        Dim TriangleWidth As Integer 'The width of the triangle
        Dim TriangleHeight As Integer 'The height of the triangle
        Dim SheetLengthMarkerVertex As Point 'These three points down here are to draw the triangle
        Dim SheetLengthMarkerTopLeft As Point
        Dim SheetLengthMarkerTopRight As Point

        'These numbers are just parameters for the triangle
        TriangleWidth = 8 'Sets the width 8
        TriangleHeight = 10 'Sets the height 10

        'Calculates the X and Y values of the triangle's points around the marker position
        SheetLengthMarkerVertex = New Point(SheetLengthMarkerX, SheetLengthMarkerY) 'The bottom vertex of the triangle
        ' The triangle points down onto the marker line. Example: marker X 232 gives top corners
        ' at 228 and 236, 10 px above the vertex.
        SheetLengthMarkerTopLeft = New Point(SheetLengthMarkerX - TriangleWidth / 2, SheetLengthMarkerY - TriangleHeight)
        SheetLengthMarkerTopRight = New Point(SheetLengthMarkerX + TriangleWidth / 2, SheetLengthMarkerY - TriangleHeight)

        'Paints the marker
        g.DrawLine(Pens.Red, CType(Math.Round(SheetLengthMarkerX), Integer), TimebarRect.Top, CType(Math.Round(SheetLengthMarkerX), Integer), TimebarRect.Bottom)
        g.FillPolygon(Brushes.Red, {SheetLengthMarkerVertex, SheetLengthMarkerTopLeft, SheetLengthMarkerTopRight}) 'Draws the red traingle
        g.DrawPolygon(Pens.DarkRed, {SheetLengthMarkerVertex, SheetLengthMarkerTopLeft, SheetLengthMarkerTopRight}) 'Draws the dark red border of the triangle
        g.ResetClip()

        g.Clip = New Region(Rectangle.Intersect(NoteLabelPanelRect, VisibleRoll))

        'Texts on the left panel
        Dim HighestNoteNumber As Double = (ScrollY + NoteLabelPanelRect.Height) / NoteHeight
        Dim LowestNoteNumber As Integer 'Just the lowest note number in the labels
        Dim UpperCeilNoteValue As Integer = Math.Ceiling(HighestNoteNumber)
        Dim HigherNoteValue As Integer 'The highest note number in the labels
        ' Lowest label is the note at the bottom edge of the panel, clamped to the roll's range.
        ' Example: HighestNoteOnRoll 128, NoteHeight 10, ScrollY 300, panel height 200 gives
        ' ceiling(50) = 50, so 128 - 50 = 78.
        LowestNoteNumber = Math.Min(HighestNoteOnRoll, Math.Max(LowestNoteOnRoll, HighestNoteOnRoll - UpperCeilNoteValue))
        HighestNoteNumber = ScrollY / NoteHeight
        UpperCeilNoteValue = Math.Floor(HighestNoteNumber)
        ' Highest label is the note at the top edge. In the same example, floor(300 / 10) = 30, so
        ' 128 - 30 = 98, and rows 78 to 98 are labelled.
        HigherNoteValue = Math.Max(LowestNoteOnRoll, Math.Min(HighestNoteOnRoll, HighestNoteOnRoll - UpperCeilNoteValue))

        For NoteNumber As Integer = LowestNoteNumber To HigherNoteValue
            Dim CLabelRect As Rectangle
            CLabelRect.X = NoteLabelPanelRect.X
            ' Higher note values sit higher on screen. In the example, note 98 lands at (128 - 98
            ' - 1) * 10 - 300 = -10, which is partly above the panel and cut off by the clip.
            CLabelRect.Y = (HighestNoteOnRoll - NoteNumber - 1) * NoteHeight - ScrollY + NoteLabelPanelRect.Y
            CLabelRect.Width = NoteLabelPanelRect.Width
            CLabelRect.Height = NoteHeight

            Dim NoteText As String
            NoteText = GetNoteName(NoteNumber)
            Dim NoteSize As Size
            NoteSize = g.MeasureString(NoteText, NoteLabelFont).ToSize


            Dim NoteXPos As Integer
            Dim NoteYPos As Integer
            NoteYPos = (CLabelRect.Height - NoteSize.Height) / 2
            NoteXPos = CLabelRect.Width - (NoteSize.Width + 5)

            g.DrawString(NoteText, NoteLabelFont, NoteLabelBrush, CType(CLabelRect.X + NoteXPos, Single), CType(CLabelRect.Y + NoteYPos, Single))

        Next
        g.ResetClip()

        DoPaint_EventView(g)

        DoPaint_EventViewLeftPanel(g)

        'Draws the notes
        g.Clip = New Region(RollViewRect)
        ' Notes are painted after the grid and event view, so they are drawn on top of them.
        For Each Note In Notes
            If IsNoteVisible(Note) Then
                DrawNote(g, Note)
            End If
        Next Note
        g.ResetClip()

        'Draws the select rectangle when selecting
        If MouseState = MouseStates.SelectingNotes Then

            g.Clip = New Region(RollViewRect)

            Dim MouseClientPos As Point = PointToClient(MousePosition)
            Dim ActualRectFromSelection As Rectangle

            ' Normalises the drag so width and height are never negative, whichever way the mouse
            ' moved from SelectionOrigin.
            If MouseClientPos.X > SelectionOrigin.X Then

                ActualRectFromSelection.X = SelectionOrigin.X
                ActualRectFromSelection.Width = MouseClientPos.X - SelectionOrigin.X

            Else

                ActualRectFromSelection.X = MouseClientPos.X
                ActualRectFromSelection.Width = SelectionOrigin.X - MouseClientPos.X

            End If

            If MouseClientPos.Y > SelectionOrigin.Y Then

                ActualRectFromSelection.Y = SelectionOrigin.Y
                ActualRectFromSelection.Height = MouseClientPos.Y - SelectionOrigin.Y

            Else

                ActualRectFromSelection.Y = MouseClientPos.Y
                ActualRectFromSelection.Height = SelectionOrigin.Y - MouseClientPos.Y

            End If

            g.FillRectangle(SelectionBrush, ActualRectFromSelection)
            g.DrawRectangle(SelectionBorderPen, ActualRectFromSelection)

            g.ResetClip()

        End If

        'Draws the playback marker
        If PlaybackMarkerVisible Then
            g.Clip = New Region(EventsTimeAndRollRect)
            ' DestinationInvert ignores the screen source and inverts the pixels already painted
            ' in PlaybackMarkerRect. The marker therefore has to be drawn after the notes and
            ' grid, or it would invert an unfinished picture.
            ' Mono's X11 graphics have no raster operations, so there the marker is filled instead.
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                g.CopyFromScreen(PlaybackMarkerRect.Location, PlaybackMarkerRect.Location, PlaybackMarkerRect.Size, CopyPixelOperation.DestinationInvert)
            Else
                g.FillRectangle(Brushes.Black, PlaybackMarkerRect)
            End If
            g.ResetClip()
        End If

        ' Panel fills and borders are drawn last, so no content is painted over the frame.
        g.FillRectangle(UnusedFillBrush, UnusedNWRect)
        g.FillRectangle(UnusedFillBrush, UnusedNERect)
        g.FillRectangle(UnusedFillBrush, UnusedSERect)

        g.DrawRectangle(ComponentBorderPen, UnusedNWRect)
        g.DrawRectangle(ComponentBorderPen, UnusedNERect)
        g.DrawRectangle(ComponentBorderPen, EventViewLeftPanelRect)
        g.DrawRectangle(ComponentBorderPen, UnusedSERect)
        g.DrawRectangle(ComponentBorderPen, TimebarRect)
        g.DrawRectangle(ComponentBorderPen, NoteLabelPanelRect)
        g.DrawRectangle(ComponentBorderPen, RollViewRect)
        g.DrawRectangle(ComponentBorderPen, EventViewRect)
        g.DrawRectangle(ComponentBorderPen, OuterRollRect)

    End Sub

    ''' <summary>
    ''' Sets up brushes for painting
    ''' </summary>
    Private Sub Init_Paint()
        RollBgBrush = New SolidBrush(Color.White)
        NoteGridPen = New Pen(Color.Gainsboro)
        TimeGridMinorPen = New Pen(Color.LightGray)
        TimeGridMajorPen = New Pen(Color.DarkGray)
        ComponentBorderPen = New Pen(SystemColors.ControlDark)
        UnusedFillBrush = New SolidBrush(SystemColors.Control)
        SelectionBrush = New SolidBrush(Color.FromArgb(64, SystemColors.Highlight))
        SelectionBorderPen = New Pen(SystemColors.Highlight)
        NoteBeingPlayedShadingBrush = New SolidBrush(Color.FromArgb(64, Color.Gold))
        NoteLabelBrush = New SolidBrush(SystemColors.ControlText)
        TimeLabelBrush = New SolidBrush(SystemColors.ControlText)
        CursorLinePen = New Pen(Color.Gray)
        NoteLabelFont = New Font(SystemFonts.DialogFont.FontFamily.Name, 9, GraphicsUnit.Pixel)
        NoteTextFont = NoteLabelFont
        TimeLabelFont = NoteLabelFont
        EventModeButtonFont = NoteLabelFont
    End Sub

#Region "Note Paint Utilities"

    ''' <summary>
    ''' Draws a <see cref="NoteObject"/> onto the roll.
    ''' </summary>
    ''' <param name="g">The graphics to draw on.</param>
    ''' <param name="Note">The <see cref="NoteObject"/> to draw.</param>
    ''' <remarks>
    ''' If the <paramref name="Note"/> is being played, draws it in the playing colors. If the <paramref name="Note"/> is selected, draws it in the selected colors. Otherwise draws it in the colors of its channel.
    ''' </remarks>
    Private Sub DrawNote(g As Graphics, Note As NoteObject)

        Dim _m As Size
        Dim _alen As Integer

        Dim CircleRect As RectangleF
        ' Precedence: the note playing during playback, then selected or inside the select
        ' rectangle, then the channel colour.
        Dim NoteColor As NoteColors
        Dim TextPosition As Point

        CircleRect.X = RollViewRect.X + Note.Tick * TickWidth - ScrollX
        CircleRect.Y = ((HighestNoteOnRoll - Note.NoteValue - 1) * NoteHeight) - ScrollY + RollViewRect.Y
        CircleRect.Width = Math.Round(Note.Length * TickWidth)
        CircleRect.Height = NoteHeight

        If IsPlaying AndAlso Note Is PlayedNote Then

            NoteColor = PlayingNoteColors

        ElseIf Note.IsSelected OrElse Note.IsInSelectRect Then

            NoteColor = SelectedNoteColors

        Else

            NoteColor = ChannelNoteColors(Note.Channel)

        End If

        g.FillRectangle(NoteColor.FillBrush, Rectangle.Round(CircleRect))
        g.DrawRectangle(NoteColor.BorderPen, Rectangle.Round(CircleRect))

        Dim NoteText As String
        NoteText = GetNoteName(Note.NoteValue)
        _m = g.MeasureString(NoteText, NoteTextFont).ToSize
        _alen = _m.Width + NoteTextPadding * 2
        ' The name is drawn only when the note is wide enough for the text plus padding on both
        ' sides.
        If CircleRect.Width >= _alen Then

            Dim NoteSpace As Integer

            NoteSpace = (CircleRect.Height - _m.Height) / 2

            ' The shadow goes first, offset by NoteTextShadowAdjust, so the main text is drawn
            ' over it.
            TextPosition.X = CircleRect.X + NoteTextPadding + NoteTextShadowAdjust
            TextPosition.Y = CircleRect.Y + NoteSpace + NoteTextShadowAdjust
            g.DrawString(NoteText, NoteTextFont, NoteColor.TextShadowBrush, TextPosition)

            TextPosition.X = CircleRect.X + NoteTextPadding
            TextPosition.Y = CircleRect.Y + NoteSpace
            g.DrawString(NoteText, NoteTextFont, NoteColor.TextBrush, TextPosition)

        End If

    End Sub

    ''' <summary>
    ''' Draws an event in the event view.
    ''' </summary>
    ''' <param name="g">The graphics to be drawn on</param>
    ''' <param name="evt">The event object to be drawn</param>
    ''' <remarks>
    ''' The Event view has an identical set of drawing functions as the roll in order to correspond to the notes in the roll
    ''' </remarks>
    Private Sub DrawEvent(g As Graphics, evt As EventObject)

        Dim _ViewRow As Integer

        Dim _buffer As Integer

        _ViewRow = GetEventRow(evt)

        Dim EventRect As Rectangle
        EventRect.X = EventViewRect.X + evt.Tick * TickWidth - ScrollX + 1
        EventRect.Y = EventViewRect.Y + _ViewRow * EventRowHeight + 1 + 3
        _buffer = 5

        Dim actualXWidth As Integer

        Dim DrawXWidth As Boolean
        ' A zero-length event gets a fixed 23 px body plus a 5 px arrow tip. actualXWidth counts
        ' the tip, so text may extend into it.
        If evt.Length = 0 Then

            '---no tail---
            EventRect.Width = 23
            DrawXWidth = True
            actualXWidth = EventRect.Width + _buffer

        Else

            ' The -1 leaves a 1 px gap between events that touch.
            EventRect.Width = evt.Length * TickWidth - 1
            actualXWidth = EventRect.Width

        End If
        EventRect.Height = 11

        Dim Color As NoteColors
        If evt.IsSelected = True OrElse evt.IsInSelectRect Then
            Color = SelectedNoteColors
        Else
            Color = ChannelNoteColors(evt.Channel)
        End If
        g.FillRectangle(Color.FillBrush, EventRect)

        If DrawXWidth Then

            Dim XEventType1 As Point
            Dim XEventType2 As Point
            Dim XEventType3 As Point

            XEventType1 = New Point(EventRect.Right, EventRect.Top)
            XEventType2 = New Point(EventRect.Right + _buffer, (EventRect.Top + EventRect.Bottom) / 2)
            XEventType3 = New Point(EventRect.Right, EventRect.Bottom)

            g.FillPolygon(Color.FillBrush, {XEventType1, XEventType2, XEventType3})

        End If

        ' The black line marks the event's start tick.
        g.DrawLine(Pens.Black, EventRect.X, EventRect.Y, EventRect.X, EventRect.Y + EventRect.Height - 1)

        Dim EventText As String
        Dim _m0 As Size
        Dim _m1 As Integer
        Dim EventNoteYSpace As Integer

        EventText = evt.GetShortName
        _m0 = g.MeasureString(EventText, EventTextFont).ToSize
        EventNoteYSpace = (EventRect.Height - _m0.Height) / 2
        _m1 = g.MeasureString(EventText, EventTextFont).Width
        ' The text needs padding on both sides plus 1 px for the shadow offset.
        If actualXWidth > _m1 + NoteTextPadding * 2 + 1 Then

            Dim EventTextPos As Point

            EventTextPos.X = EventRect.X + NoteTextPadding + 1
            EventTextPos.Y = EventRect.Y + EventNoteYSpace + 1
            g.DrawString(EventText, EventTextFont, Color.TextShadowBrush, EventTextPos)

            EventTextPos.X = EventRect.X + NoteTextPadding
            EventTextPos.Y = EventRect.Y + EventNoteYSpace
            g.DrawString(EventText, EventTextFont, Color.TextBrush, EventTextPos)

        End If

    End Sub

    ''' <summary>
    ''' Draws a <see cref="GhostNote"/>.  
    ''' </summary>
    ''' <param name="g">The graphics to draw on.</param>
    ''' <param name="Note">The <see cref="GhostNote"/> to draw.</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub DrawGhostNote(g As Graphics, Note As GhostNote)

        Dim CircleRect As RectangleF
        CircleRect.X = RollViewRect.X + Note.Tick * TickWidth - ScrollX
        CircleRect.Y = ((HighestNoteOnRoll - Note.NoteValue - 1) * NoteHeight) - ScrollY + RollViewRect.Y
        CircleRect.Width = Math.Round(Note.Length * TickWidth)
        CircleRect.Height = NoteHeight

        Dim NoteColor As NoteColors = ChannelNoteColors(Note.Channel)

        g.FillRectangle(NoteColor.GhostFillBrush, Rectangle.Round(CircleRect))

    End Sub

#End Region

    'Following region contains paint invalidation methods.  These should be called to invalidate the relevant portions of the control rather than calling Invalidate (which invalidates everything).

#Region "InvalidationMethods"

    Private Sub InvalidateRollView()

        Invalidate(RollViewRect)

    End Sub

    Private Sub InvalidateOuterRoll()

        Invalidate(OuterRollRect)

    End Sub


    Private Sub InvalidateEventView()

        Invalidate(EventViewRect)

    End Sub

    Private Sub InvalidateEventViewLeftPanel()

        Invalidate(EventViewLeftPanelRect)

    End Sub

    Private Sub InvalidateOuterEventView()

        Invalidate(EventViewOuterRect)

    End Sub

    ''' <summary>
    ''' Invalidates the rectangle that wraps the line
    ''' </summary>
    ''' <remarks>
    ''' Invalidates both the previous line position and the line at the current cursor position.
    ''' </remarks>
    Private Sub InvalidateLineAtCursor()

        Dim Pt As Point = PointToClient(MousePosition)
        Dim ptInBounds As Boolean = EventsTimeAndRollRect.Contains(Pt)

        If PrevLineCursorX <> -1 Then

            Dim RectPrev As Rectangle
            ' A 10 px strip centred on the old X, wide enough to cover the drawn line.
            RectPrev = New Rectangle(PrevLineCursorX - 5, EventsTimeAndRollRect.Y, 10, EventsTimeAndRollRect.Height)
            Invalidate(RectPrev)

        End If

        If ShowLineAtCursor AndAlso ptInBounds Then

            ' DoPaint reads this X to draw the line. -1 tells it not to draw.
            LineCursorToPaintX = Pt.X

            Dim RectCur As Rectangle
            RectCur = New Rectangle(LineCursorToPaintX - 5, EventsTimeAndRollRect.Y, 10, EventsTimeAndRollRect.Height)
            Invalidate(RectCur)

        Else

            LineCursorToPaintX = -1

        End If

    End Sub

#End Region

#End Region

#Region "Variables"
    ''' <summary>
    ''' A reference to the pattern being edited.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ProjectPattern As Pattern

    ''' <summary>
    ''' Gets the sheet that contains the <see cref="Pattern"/>.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ProjectSheet As Sheet
        Get

            ' In Pattern mode the sheet always comes from the pattern, and is Nothing when no
            ' pattern is loaded.
            If Mode = Modes.Pattern Then

                If ProjectPattern IsNot Nothing Then Return ProjectPattern.Sheet

                Return Nothing

            ElseIf Mode = Modes.Sheet Then

                Return _ProjectSheet

            End If

            ' Any mode other than Pattern or Sheet throws from both the getter and the setter.
            Throw New NotSupportedException("invalid mode")

        End Get
        Set(value As Sheet)

            If Mode = Modes.Pattern Then

                ' In Pattern mode with no pattern loaded, the value is ignored without an error.
                If ProjectPattern IsNot Nothing Then Throw New Exception("cannot set sheet while in project mode")

            ElseIf Mode = Modes.Sheet Then

                _ProjectSheet = value

            Else
                Throw New Exception("invalid mode")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Specifies the current mode the controls is in.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property Mode As Modes

    ''' <summary>
    ''' The number of ticks per measure.  
    ''' </summary>
    ''' <value>The number of ticks per measure. </value>
    ''' <returns>The number of ticks per measure.  </returns>
    ''' <remarks>Invoking this function invalidates the outer rect.  </remarks>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property TicksPerMeasure As Integer
        Get

            Return _TicksPerMeasure

        End Get
        Set(value As Integer)

            ' The outer roll is repainted only when SetWithDiff returns True.
            If SetWithDiff(_TicksPerMeasure, value) Then

                InvalidateOuterRoll()

            End If

        End Set
    End Property

    ''' <summary>
    ''' The number of ticks per beat.  
    ''' </summary>
    ''' <value>The number of ticks per beat.  </value>
    ''' <returns>The number of ticks per beat.  </returns>
    ''' <remarks>
    ''' Stored as <see cref="TicksPerMeasure"/> * 1/16 and vice versa.  
    ''' </remarks>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property TicksPerBeat As Integer
        Get
            ' Sixteen times TicksPerBeat is stored as TicksPerMeasure. CInt rounds half to even,
            ' so 200 / 16 = 12.5 reads back as 12.
            Return CInt(TicksPerMeasure / 16)
        End Get
        Set(value As Integer)
            ' Goes through TicksPerMeasure, so it also invalidates the outer roll.
            TicksPerMeasure = value * 16
        End Set
    End Property

    ''' <summary>
    ''' The list of ghost notes.  
    ''' </summary>
    ''' <value>The list of ghost notes.  </value>
    ''' <returns>The list of ghost notes. </returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Private Property GhostNotes As List(Of GhostNote)

    ''' <summary>
    ''' A boolean value that represents whether or not Pattern doesn't or does overlap each other.  
    ''' </summary>
    ''' <value>Boolean value representing if Pattern does or doesn't overlap each other.  </value>
    ''' <returns>Boolean value representing if Pattern does or doesn't overlap each other.  </returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property AllowOverlap As Boolean
        ' Gets the value based on whether Patterns overlap each other.  
        Get

            ' The value lives in GlobalConfig, so it is shared with everything that reads
            ' "PatternOverlap", not held per control.
            Return CBool(GlobalConfig("PatternOverlap"))

        End Get
        ' Sets the patterns to overlap if Diff returns true.  
        Set(value As Boolean)

            If Diff(GlobalConfig("PatternOverlap"), value) Then

                GlobalConfig("PatternOverlap") = value

            End If

        End Set
    End Property

#End Region

#Region "Subs and Functions"

#Region "Init"

    ''' <summary>
    ''' Sets up defaults and creates the <see cref="GhostNotes"/> List.
    ''' </summary>
    Private Sub Init_Pattern()

        ProjectPattern = Nothing
        ' LoadPattern and ClearPatternNew call Add and Clear on this list, so it must exist before
        ' either runs.
        GhostNotes = New List(Of GhostNote)

    End Sub

#End Region

#Region "Pattern Loading"

    ''' <summary>
    ''' Loads a <see cref="Pattern"/>
    ''' </summary>
    ''' <param name="Pattern">The pattern to load.</param>
    ''' <param name="ClearExisting">Whether or not to clear the existing <see cref="Pattern"/> before loading the new <paramref name="Pattern"/>.</param>
    ''' <param name="Channel">The channel of the pattern.  When <i>not</i> <paramref name="ClearExisting"/>, this is the targetted channel to load the <paramref name="Pattern"/> onto.</param>
    ''' <param name="Invalidate">Whether or not the graphics should be redrawn or not.  </param>
    ''' <remarks></remarks>
    Public Sub LoadPattern(Pattern As Pattern, Optional ClearExisting As Boolean = True, Optional Channel As Integer = 0,
                  Optional Invalidate As Boolean = True)

        ' The pattern is not loaded until it is sucessfully loaded.  
        GlobalLoaded = False

        ' Clear existing data.  
        If ClearExisting Then ClearPatternNew(False, False)
        ' Mode must be Pattern before ProjectPattern is used, so the ProjectSheet getter resolves
        ' the sheet through the pattern. _ProjectSheet is cleared so no sheet from Sheet mode is
        ' left behind.
        Mode = Modes.Pattern
        ProjectPattern = Pattern
        _ProjectSheet = Nothing
        CurrentChannel = Channel

        ' Notes are tagged with the Channel argument, not with the pattern's own channel.
        For Each _ProjectNote As Project.Note In Pattern.Notes
            Dim note As NoteObject = New NoteObject(_ProjectNote, Channel)
            AddNote(note, False)
        Next _ProjectNote

        For Each _ProjectEvent As Project.Event In Pattern.Events
            Dim evt As EventObject = New EventObject(_ProjectEvent, Channel)
            AddEventObject(evt)
        Next 'Adds the Event object to the list

        ' Ghost notes come from every other pattern on the same sheet whose channel differs from
        ' this pattern's. Pattern.Sheet must not be Nothing here.
        For Each Pttrn In Pattern.Sheet.Patterns
            If Not Pttrn.Channel = Pattern.Channel Then
                For Each _note In Pttrn.Notes
                    Dim note As New GhostNote
                    note.Channel = Pttrn.Channel
                    note.NoteValue = _note.NoteValue
                    note.Tick = _note.Tick
                    note.Length = _note.Length
                    GhostNotes.Add(note)
                Next
            End If
        Next
        ' Reverses the whole list, including ghost notes kept from an earlier load when
        ' ClearExisting was False. This changes which ghost notes are drawn last and so end up on
        ' top.
        GhostNotes.Reverse()

        'Set the ticks per measure to be the same as the sheet.
        TicksPerMeasure = Pattern.SheetTicksPerMeasure
        ' Init_Data ran before the sheet's measure was known: new notes and events start one
        ' minor grid division of this sheet long.
        LastNoteLength = TimeGridMinorTicks
        LastEventLength = TimeGridMinorTicks

        'Find the highest and lowest notes and set the range of the roll to include all notes by default.
        CheckNoteRange()

        'Adjust the zoom.
        ZoomBestFit()

        If Invalidate Then
            ' Scrolls to the notes only on a fresh load, so an added pattern keeps the current
            ' view.
            If ClearExisting Then ScrollToNotes()
            InvalidateOuterRoll()
        End If

        InitViewMode(EventViewMode)

        ' Needs ProjectPattern.Sheet to be set.
        txtTsTpb.Text = ProjectPattern.Sheet.TicksPerBeat

        ReadOnlyMode = Pattern.IsReadOnly

        'Set GlobalLoaded to true.  
        GlobalLoaded = True

        RaiseEvent PatternLoaded(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Gives the view a "best fit look" it fits the whole 4 measures on screen 
    ''' </summary>
    ''' <remarks>
    ''' Picks the first zoom level at which four times the sheet length fits into the roll view.  
    ''' </remarks>
    Public Sub ZoomBestFit()

        For zoomIndex As Integer = 0 To ZoomLevels.Length - 1

            ' Pixel width of four sheet lengths at this zoom level. Example: SheetLength 384 at
            ' zoom 8 gives (4 / 8) * 384 = 192 px, which fits a roll view 200 px wide.
            ' ProjectPattern must not be Nothing.
            Dim PatternLength As Double = (4 / ZoomLevels(zoomIndex)) * ProjectPattern.SheetLength
            If PatternLength < RollViewRect.Width Then

                ' Takes the lowest index that fits. If no level fits, ZoomLevel stays unchanged.
                ZoomLevel = ZoomLevels(zoomIndex)
                Exit For

            End If
        Next

    End Sub

    ''' <summary>
    ''' Clears a pattern and repaints all componants. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearPatternNew()

        ClearPatternNew(True, True)

    End Sub

    ''' <summary>
    ''' Clears a pattern, optionally adjusting the scrollbars and repainting.
    ''' </summary>
    ''' <param name="Invalidate">Whether or not to repaint the components.  </param>
    ''' <param name="AdjustScrollbars">Whether or not to adjust the scrollbar.</param>
    ''' <remarks></remarks>
    Public Sub ClearPatternNew(Invalidate As Boolean, AdjustScrollbars As Boolean)

        ' Only the view's lists are emptied; the pattern keeps its notes and events.
        Notes.Clear()
        EventObjects.Clear()
        SelectedNotes.Clear()
        SelectedEvents.Clear()
        GhostNotes.Clear()

        'Adjust the scrollbars.
        If AdjustScrollbars Then Me.AdjustScrollbars()
        If Invalidate Then InvalidateOuterRoll()

    End Sub

    ''' <summary>
    ''' Sets the ticks per beat.  
    ''' </summary>
    ''' <param name="TPB">The new amount of ticks per beat.  </param>
    ''' <remarks></remarks>
    Public Sub SetTicksPerBeat(TPB As Integer)

        ' The sheet is updated first when there is one. Otherwise only this view's TicksPerMeasure
        ' changes, set to TPB * 16.
        If ProjectPattern IsNot Nothing AndAlso ProjectPattern.Sheet IsNot Nothing Then

            ProjectPattern.Sheet.TicksPerBeat = TPB

        End If

        TicksPerBeat = TPB

    End Sub

#End Region

#End Region

End Class
End Namespace
