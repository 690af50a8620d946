' Lays out the pattern view's regions and drives its scrolling. LayoutForNewClientSize splits the
' client area into a timebar strip, a note label column, the roll view, an event view strip, two
' scrollbars and filler corners. AdjustScrollbars then sizes the scrollbars against the virtual
' roll, whose size comes from pattern length, zoom and note range. ScrollX and ScrollY expose the
' scrollbar Values as pixel offsets, and VirtualRollRect turns those offsets into coordinates.
' After a resize the steps run in this order: layout, then scrollbar ranges, then repaint.
Imports SMME.Toolbox
Imports System.Windows.Forms
Imports SMME.Graphics
Imports SMME.Project
Imports System.ComponentModel


Namespace Controls
Partial Public Class ctlPatternView
    Inherits Control
    Implements Interfaces.IProjectItemView, Interfaces.IKeyProcessor

    ''' <summary>
    ''' Bottom strip below the roll view that shares its left edge and width. LayoutForNewClientSize
    ''' writes its backing field directly.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property EventViewRect() As Rectangle
        Get
            Return _EventViewRect
        End Get
        Set(ByVal value As Rectangle)
            _EventViewRect = value
        End Set
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property EventViewLeftPanelRect() As Rectangle
        Get
            Return _EventViewLeftPanelRect
        End Get
        Set(ByVal value As Rectangle)
            _EventViewLeftPanelRect = value
        End Set
    End Property
    ''' <summary>
    ''' Bounding box of the event view and its left panel. The panel's height includes
    ''' ScrollbarThickness, so the box spans from the label column to the event view's right edge
    ''' and reaches down to the bottom of the scrollbar band.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property EventViewOuterRect() As Rectangle
        Get
            Return Rectangle.Union(EventViewRect, EventViewLeftPanelRect)
        End Get
    End Property
    ''' <summary>
    ''' Read from the live control Bounds, so it reflects wherever LayoutForNewClientSize last
    ''' placed the scrollbar.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property HorzScrollbarRect() As Rectangle
        Get
            Return HorzScrollbar.Bounds
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property VertScrollbarRect() As Rectangle
        Get
            Return VertScrollbar.Bounds
        End Get
    End Property
    ''' <summary>
    ''' Corner left of the timebar, above the note label column; LayoutForNewClientSize sizes it to
    ''' NoteLabelPanelWidth by 24.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property UnusedNWRect() As Rectangle
        Get
            Return _UnusedNWRect
        End Get
        Set(ByVal value As Rectangle)
            _UnusedNWRect = value
        End Set
    End Property
    ''' <summary>
    ''' Corner right of the timebar, directly above the vertical scrollbar.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property UnusedNERect() As Rectangle
        Get
            Return _UnusedNERect
        End Get
        Set(ByVal value As Rectangle)
            _UnusedNERect = value
        End Set
    End Property
    ''' <summary>
    ''' Column right of the event view, running down through the horizontal scrollbar band.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property UnusedSERect() As Rectangle
        Get
            Return _UnusedSERect
        End Get
        Set(ByVal value As Rectangle)
            _UnusedSERect = value
        End Set
    End Property

    ''' <summary>
    ''' Whole roll in control pixels, shifted left and up by the scroll offsets so that its origin
    ''' lands where the visible part starts. For example, RollLength 1536 at ZoomLevel 2 gives
    ''' TickWidth 2 and a width of 3072; with ScrollX 500 the rectangle starts at X = -500.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property VirtualRollRect() As Rectangle
        Get
            Dim x As Integer = 0 - ScrollX
            Dim y As Integer = 0 - ScrollY
            Dim r As Rectangle = New Rectangle(x, y, CInt(RollLength * TickWidth), CInt(NumNotesOnRoll * NoteHeight))
            Return r
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <System.Obsolete("not used. not tested. involves VirtualRollRect.")> _
    Private ReadOnly Property VirtualRollRectInView() As Rectangle
        Get
            Return New Rectangle() With {
                .X = ScrollX,
                .Y = ScrollY,
                .Width = Math.Min(RollViewRect.Width, VirtualRollRect.Width - ScrollX),
                .Height = Math.Min(RollViewRect.Height, VirtualRollRect.Height - ScrollY)
            }
        End Get
    End Property
    ''' <summary>
    ''' Horizontal scroll offset in pixels, stored as the horizontal scrollbar's Value rather than
    ''' in a separate field.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ScrollX() As Integer
        Get
            Return HorzScrollbar.Value
        End Get
        Set(ByVal value As Integer)
            ' The clamp keeps the value within 0 and Maximum - (LargeChange - 1), the largest
            ' Value a scrollbar reaches by user input. With Maximum 1000 and LargeChange 300, a
            ' request of 900 becomes 701. The comparison uses the unclamped request, so an
            ' out-of-range request still writes and repaints.
            If value <> HorzScrollbar.Value Then
                'this is working for now, but this can lead to a bad position if the Minimum or SmallChange properties are changed.
                HorzScrollbar.Value = Math.Max(Math.Min(value, HorzScrollbar.Maximum - (HorzScrollbar.LargeChange - 1)), 0)
                InvalidateOuterRoll()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Vertical scroll offset in pixels, kept in the vertical scrollbar's Value with the same
    ''' clamping rule as ScrollX.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ScrollY() As Integer
        Get
            Return VertScrollbar.Value
        End Get
        Set(ByVal value As Integer)
            If value <> VertScrollbar.Value Then
                'this is working for now, but this can lead to a bad position if the Minimum or SmallChange properties are changed.
                VertScrollbar.Value = Math.Max(Math.Min(value, VertScrollbar.Maximum - (VertScrollbar.LargeChange - 1)), 0)
                InvalidateOuterRoll()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The "/" is floating division, and the product is converted to Integer on return. With
    ''' TicksPerMeasure 96 this gives 32 * 6 = 192, in the same units as SheetLength.
    ''' </summary>
    Private ReadOnly Property TrackExtraLength() As Integer
        'The number of beats to add to the roll length when the roll is extended.
        Get
            Return 32 * (TicksPerMeasure / 16)
        End Get
    End Property

    ''' <summary>
    ''' Total length drawn, which can be longer than the pattern itself. With SheetLength 384 and an
    ''' extra 192, the result is 576 unless SheetExtent is larger. With no pattern loaded, only the
    ''' extra length is returned.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property RollLength() As Integer
        'set different from pattern length. So you can drop clips on the went end
        'and change the pattern length with sizing it.
        Get
            If ProjectPattern Is Nothing Then
                Return TrackExtraLength
            End If
            Return Math.Max(ProjectPattern.SheetExtent, ProjectPattern.SheetLength + TrackExtraLength)
        End Get
    End Property

    ''' <summary>
    ''' Reads 0 when no pattern is loaded. Setting it with no pattern throws.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property PatternLength() As Integer
        Get
            If ProjectPattern Is Nothing Then
                Return 0
            End If
            Return ProjectPattern.SheetLength
        End Get
        Set(ByVal value As Integer)
            If ProjectPattern Is Nothing Then
                Throw (New Exception("Project pattern not set"))
            End If
            ProjectPattern.SheetLength = value
            ' RollLength depends on SheetLength, so the scrollbar ranges must be refit before the
            ' full repaint.
            AdjustScrollbars()
            Me.Invalidate()
        End Set
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property PanClickOrigin() As Point
        Get
            Return _PanClickOrigin
        End Get
        Set(ByVal value As Point)
            _PanClickOrigin = value
        End Set
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property PanRollOrigin() As Point
        Get
            Return _PanRollOrigin
        End Get
        Set(ByVal value As Point)
            _PanRollOrigin = value
        End Set
    End Property
    ''' <summary>
    ''' Pixels per tick, inversely proportional to ZoomLevel: ZoomLevel 1 gives 4 pixels and
    ''' ZoomLevel 4 gives 1.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property TickWidth() As Double
        Get
            Return 4 * (1 / ZoomLevel)
        End Get
    End Property
    ''' <summary>
    ''' Minor grid spacing is one sixteenth of a measure. The setter rewrites TicksPerMeasure, so it
    ''' also changes TimeGridMajorTicks: setting 6 gives TicksPerMeasure 96 and a major spacing of
    ''' 24. The Double quotient is rounded when returned as Integer, so TicksPerMeasure 100 yields
    ''' 6.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property TimeGridMinorTicks() As Integer
        Get
            Return TicksPerMeasure / 16
        End Get
        Set(ByVal value As Integer)
            TicksPerMeasure = value * 16
        End Set
    End Property
    ''' <summary>
    ''' Major spacing is a quarter measure. Its setter overwrites the same TicksPerMeasure that the
    ''' minor setter uses, so whichever setter runs last wins.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property TimeGridMajorTicks() As Integer
        Get
            'Grid numbering/labeling
            Return TicksPerMeasure / 4
        End Get
        Set(ByVal value As Integer)
            TicksPerMeasure = value * 4
        End Set
    End Property
    ''' <summary>
    ''' Rounds up so that a partial interval at the end still gets a line: RollLength 576 / 24 gives
    ''' 24, while 580 / 24 gives 25.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property LastMajorGrid() As Integer
        'The highest gridline number that needs to be drawn
        Get
            Return Math.Ceiling(Me.RollLength / TimeGridMajorTicks)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property LastMinorGrid() As Integer
        'The highest gridline number that needs to be drawn
        Get
            Return Math.Ceiling(Me.RollLength / TimeGridMinorTicks)
        End Get
    End Property
    ''' <summary>
    ''' Height of the bottom event strip. LayoutForNewClientSize reads it, so changing it takes
    ''' effect only on the next layout.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property EventViewHeight() As Integer
        Get
            Return _EventViewHeight
        End Get
        Set(ByVal value As Integer)
            _EventViewHeight = value
        End Set
    End Property
    ''' <summary>
    ''' Order matters here: layout sets RollViewRect, which AdjustScrollbars reads for LargeChange,
    ''' and the repaint must come after both.
    ''' </summary>
    Private Sub OnClientSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        LayoutForNewClientSize()
        AdjustScrollbars()
        InvalidateOuterRoll()
    End Sub
    ''' <summary>
    ''' EventViewHeight has to hold its initial value before the first LayoutForNewClientSize call,
    ''' because every vertical split is derived from it.
    ''' </summary>
    Private Sub Init_Layout()
        'Set layout properties to initial values
        Me.ScrollX = 0
        Me.ScrollY = 0
        Me.EventViewHeight = Init_EventViewHeight
    End Sub
    ''' <summary>
    ''' One arrow click scrolls one tick horizontally and one note row vertically. The scrollbar
    ''' controls must already exist when this runs. TickWidth is taken at the current zoom.
    ''' </summary>
    Private Sub OneTimeLayout()
        'These settings depend on the NoteView control being instantiated
        HorzScrollbar.SmallChange = TickWidth
        VertScrollbar.SmallChange = NoteHeight
    End Sub
    ''' <summary>
    ''' Every region is computed from ClientSize, with a 24-pixel top strip, NoteLabelPanelWidth on
    ''' the left, EventViewHeight plus ScrollbarThickness at the bottom and ScrollbarThickness on
    ''' the right. For example, with client height 400, EventViewHeight 80 and ScrollbarThickness
    ''' 17, the roll view runs from Y 24 with height 279 and the event view starts at Y 303.
    ''' </summary>
    Private Sub LayoutForNewClientSize()

        '
        'Compute outer rectangles
        '
        _OuterRollRect.X = 0
        _OuterRollRect.Y = 0
        _OuterRollRect.Width = ClientSize.Width
        _OuterRollRect.Height = Math.Max(0, ClientSize.Height)

        _OuterRollNoScrollRect.X = 0
        _OuterRollNoScrollRect.Y = 0
        _OuterRollNoScrollRect.Width = Math.Max(0, (ClientSize.Width - ScrollbarThickness))
        _OuterRollNoScrollRect.Height = Math.Max(0, (ClientSize.Height - ScrollbarThickness))


        '
        'Compute inner areas
        '
        _TimebarRect.X = NoteLabelPanelWidth + OuterRollRect.X
        _TimebarRect.Y = OuterRollRect.Y
        _TimebarRect.Width = OuterRollRect.Width - 65
        _TimebarRect.Height = 24

        _NoteLabelPanelRect.X = OuterRollRect.X
        _NoteLabelPanelRect.Y = OuterRollRect.Y + 24
        _NoteLabelPanelRect.Width = NoteLabelPanelWidth
        _NoteLabelPanelRect.Height = OuterRollRect.Height - (24 + EventViewHeight + ScrollbarThickness)

        _RollViewRect.X = OuterRollRect.X + NoteLabelPanelWidth
        _RollViewRect.Y = OuterRollRect.Y + 24
        _RollViewRect.Width = OuterRollRect.Width - 65
        _RollViewRect.Height = OuterRollRect.Height - (24 + EventViewHeight + ScrollbarThickness)

        _EventViewRect.X = OuterRollRect.X + NoteLabelPanelWidth
        _EventViewRect.Y = OuterRollRect.Y + (OuterRollRect.Height - (EventViewHeight + ScrollbarThickness))
        _EventViewRect.Width = OuterRollRect.Width - 65
        _EventViewRect.Height = EventViewHeight

        '
        '  Overlapping Rectangles
        _NotesAndRollRect.X = OuterRollRect.X
        _NotesAndRollRect.Y = OuterRollRect.Y + 24
        _NotesAndRollRect.Width = OuterRollRect.Width - ScrollbarThickness
        _NotesAndRollRect.Height = OuterRollRect.Height - (24 + EventViewHeight + ScrollbarThickness)

        _EventsAndRollRect.X = OuterRollRect.X + NoteLabelPanelWidth
        _EventsAndRollRect.Y = OuterRollRect.Y + 24
        _EventsAndRollRect.Width = OuterRollRect.Width - 65
        _EventsAndRollRect.Height = OuterRollRect.Height - 41

        _EventsTimeAndRollRect.X = OuterRollRect.X + NoteLabelPanelWidth
        _EventsTimeAndRollRect.Y = OuterRollRect.Y
        _EventsTimeAndRollRect.Width = OuterRollRect.Width - 65
        _EventsTimeAndRollRect.Height = OuterRollRect.Height - ScrollbarThickness

        '
        'Compute scrollbar areas
        '
        HorzScrollbar.Left = OuterRollRect.X + NoteLabelPanelWidth + 1
        HorzScrollbar.Top = OuterRollRect.Y + (OuterRollRect.Height - ScrollbarThickness) + 1
        HorzScrollbar.Width = OuterRollRect.Width - 65 - 1
        HorzScrollbar.Height = 16
        VertScrollbar.Left = OuterRollRect.X + (OuterRollRect.Width - ScrollbarThickness) + 1
        VertScrollbar.Top = OuterRollRect.Y + 24 + 1
        VertScrollbar.Width = 16
        VertScrollbar.Height = OuterRollRect.Height - (24 + EventViewHeight + ScrollbarThickness) - 1

        '
        ' Compute unused area rectangles
        '
        _UnusedNWRect.X = OuterRollRect.X
        _UnusedNWRect.Y = OuterRollRect.Y
        _UnusedNWRect.Width = NoteLabelPanelWidth
        _UnusedNWRect.Height = 24

        _UnusedNERect.X = OuterRollRect.X + (OuterRollRect.Width - ScrollbarThickness)
        _UnusedNERect.Y = OuterRollRect.Y
        _UnusedNERect.Width = ScrollbarThickness
        _UnusedNERect.Height = 24

        _EventViewLeftPanelRect.X = OuterRollRect.X
        _EventViewLeftPanelRect.Y = OuterRollRect.Y + (OuterRollRect.Height - (EventViewHeight + ScrollbarThickness))
        _EventViewLeftPanelRect.Width = NoteLabelPanelWidth
        _EventViewLeftPanelRect.Height = EventViewHeight + ScrollbarThickness

        _UnusedSERect.X = OuterRollRect.X + (OuterRollRect.Width - ScrollbarThickness)
        _UnusedSERect.Y = OuterRollRect.Y + (OuterRollRect.Height - (EventViewHeight + ScrollbarThickness))
        _UnusedSERect.Width = ScrollbarThickness
        _UnusedSERect.Height = EventViewHeight + ScrollbarThickness

        ' Enforces a floor on the control size so that the bottom and top bands always fit.
        ' Without it, the roll view and label panel heights above would go negative. NonClientSize
        ' converts client size to outer size.
        Me.MinimumSize = New Size(65 + Me.NonClientSize.Width, 24 + EventViewHeight + ScrollbarThickness + Me.NonClientSize.Height)
    End Sub
    <Obsolete("not needed???")> _
    Private Function ConvertCoords(ByVal FromComp As LayoutComponents, ByVal ToComp As LayoutComponents, ByVal Point As Point) As Point
        ConvertCoords = Globals.SubPts(GetComponentRect(FromComp).Location, GetComponentRect(ToComp).Location)
    End Function
    <Obsolete()> _
    Private Function GetComponentName(ByVal Component As LayoutComponents) As String
        Select Case Component
            Case LayoutComponents.ClientArea
                Return "ClientArea"
            Case LayoutComponents.OuterRoll
                Return "OuterRoll"
            Case LayoutComponents.TimeBar
                Return "TimeBar"
            Case LayoutComponents.NoteLabelPanel
                Return "NoteLabelPanel"
            Case LayoutComponents.RollView
                Return "RollView"
            Case LayoutComponents.EventView
                Return "EventView"
            Case LayoutComponents.HorzScrollbar
                Return "HorzScrollbar"
            Case LayoutComponents.VertScrollbar
                Return "VertScrollbar"
            Case LayoutComponents.UnusedNW
                Return "UnusedNW"
            Case LayoutComponents.UnusedNE
                Return "UnusedNE"
            Case LayoutComponents.EventViewLeftPanel
                Return "EventViewLeftPanel"
            Case LayoutComponents.UnusedSE
                Return "UnusedSE"
            Case LayoutComponents.Unknown
                Return "(unknown)"
            Case Else
                Return Component.ToString
        End Select
    End Function
    ''' <summary>
    ''' Maps a layout component to its current rectangle. Unknown yields a -1 sentinel rectangle,
    ''' and None or any unlisted value throws ArgumentException.
    ''' </summary>
    Private Function GetComponentRect(ByVal Component As LayoutComponents) As Rectangle
        Select Case Component
            Case LayoutComponents.ClientArea
                Return ClientAreaRect
            Case LayoutComponents.OuterRoll
                Return OuterRollRect
            Case LayoutComponents.TimeBar
                Return TimebarRect
            Case LayoutComponents.NoteLabelPanel
                Return NoteLabelPanelRect
            Case LayoutComponents.RollView
                Return RollViewRect
            Case LayoutComponents.EventView
                Return EventViewRect
            Case LayoutComponents.HorzScrollbar
                Return HorzScrollbarRect
            Case LayoutComponents.VertScrollbar
                Return VertScrollbarRect
            Case LayoutComponents.UnusedNW
                Return UnusedNWRect
            Case LayoutComponents.UnusedNE
                Return UnusedNERect
            Case LayoutComponents.EventViewLeftPanel
                Return EventViewLeftPanelRect
            Case LayoutComponents.UnusedSE
                Return UnusedSERect
            Case LayoutComponents.Unknown
                Return New Rectangle(-1, -1, -1, -1)
            Case LayoutComponents.None
                Throw (New ArgumentException)
            Case Else
                Throw (New ArgumentException)
        End Select
    End Function
    ''' <summary>
    ''' Hit test in which the first match wins. Rectangle.Contains includes the left and top edges
    ''' and excludes the right and bottom, so a point on a shared border belongs to only one region.
    ''' Points covered by no listed rectangle return None.
    ''' </summary>
    Private Function ComponentFromPoint(ByVal Location As Point) As LayoutComponents
        If GetComponentRect(LayoutComponents.RollView).Contains(Location) Then Return LayoutComponents.RollView
        If GetComponentRect(LayoutComponents.EventView).Contains(Location) Then Return LayoutComponents.EventView
        If GetComponentRect(LayoutComponents.NoteLabelPanel).Contains(Location) Then Return LayoutComponents.NoteLabelPanel
        If GetComponentRect(LayoutComponents.TimeBar).Contains(Location) Then Return LayoutComponents.TimeBar
        If GetComponentRect(LayoutComponents.VertScrollbar).Contains(Location) Then Return LayoutComponents.VertScrollbar
        If GetComponentRect(LayoutComponents.HorzScrollbar).Contains(Location) Then Return LayoutComponents.HorzScrollbar
        If GetComponentRect(LayoutComponents.UnusedNE).Contains(Location) Then Return LayoutComponents.UnusedNE
        If GetComponentRect(LayoutComponents.UnusedNW).Contains(Location) Then Return LayoutComponents.UnusedNW
        If GetComponentRect(LayoutComponents.UnusedSE).Contains(Location) Then Return LayoutComponents.UnusedSE
        If GetComponentRect(LayoutComponents.EventViewLeftPanel).Contains(Location) Then Return LayoutComponents.EventViewLeftPanel

        Return LayoutComponents.None
    End Function
    <System.Obsolete("not used. not sure what was originally intended here.")> _
    Private Function ComponentFromPointForCursor(ByVal Location As Point) As LayoutComponents
        If GetComponentRect(LayoutComponents.RollView).Contains(Location) Then Return LayoutComponents.RollView
        If GetComponentRect(LayoutComponents.EventView).Contains(Location) Then Return LayoutComponents.EventView
        If GetComponentRect(LayoutComponents.NoteLabelPanel).Contains(Location) Then Return LayoutComponents.NoteLabelPanel
        If GetComponentRect(LayoutComponents.TimeBar).Contains(Location) Then Return LayoutComponents.TimeBar

        Return LayoutComponents.ClientArea
    End Function
    ''' <summary>
    ''' Both axes must be refit whenever the roll size or the view size changes.
    ''' </summary>
    Private Sub AdjustScrollbars()
        AdjustHorzScrollbar()
        AdjustVertScrollbar()
    End Sub
    ''' <summary>
    ''' Maximum is the full content width and LargeChange is one visible page. When the page would
    ''' run past the end, the position is pulled back. For example, with content 3072, view 800 and
    ''' Value 2500, 3300 exceeds 3072, so Value becomes 2272.
    ''' </summary>
    Private Sub AdjustHorzScrollbar()
        With HorzScrollbar
            .Maximum = VirtualRollRect.Width
            .LargeChange = Math.Max(0, RollViewRect.Width)
            If ((.Value + RollViewRect.Width) > VirtualRollRect.Width) Then
                .Value = Math.Max(0, VirtualRollRect.Width - RollViewRect.Width)
                ScrollX = .Value
            End If
        End With
    End Sub
    ''' <summary>
    ''' Vertical counterpart of AdjustHorzScrollbar: range is content height, page is view height,
    ''' and the position is pulled back when the page overruns the end.
    ''' </summary>
    Private Sub AdjustVertScrollbar(Optional ByVal DontAdjustPosition As Boolean = False)
        With VertScrollbar
            .Maximum = VirtualRollRect.Height
            .LargeChange = Math.Max(0, RollViewRect.Height)

            If (.Value + RollViewRect.Height) > VirtualRollRect.Height Then
                .Value = Math.Max(0, VirtualRollRect.Height - RollViewRect.Height)
                ScrollY = .Value
            End If
        End With
    End Sub
    ''' <summary>
    ''' Refits the range first, then moves to the requested offset through ScrollY, which clamps it
    ''' and repaints. If the page would still run past the content, the offset is pulled back to
    ''' content height minus view height.
    ''' </summary>
    Private Sub AdjustVertScrollbar(ByVal Value As Integer)
        With VertScrollbar
            .Maximum = VirtualRollRect.Height
            .LargeChange = Math.Max(0, RollViewRect.Height)
            ScrollY = Value
            If (.Value + RollViewRect.Height) > VirtualRollRect.Height Then
                ScrollY = Math.Max(0, VirtualRollRect.Height - RollViewRect.Height)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Updates the note range, which changes the virtual roll height, and then refits the vertical
    ''' scrollbar.
    ''' </summary>
    Private Sub ChangeNoteRangeAndAdjustScrollbar(ByVal LowestNoteOnRoll As Integer, ByVal HighestNoteOnRoll As Integer, Optional ByVal DontAdjustPosition As Boolean = False)
        Me.LowestNoteOnRoll = CType(LowestNoteOnRoll, Short)
        Me.HighestNoteOnRoll = CType(HighestNoteOnRoll, Short)
        ' When DontAdjustPosition is set, only the range is refit and the current offset is kept
        ' where it still fits.
        If DontAdjustPosition Then
            'adjust after properties are set
            AdjustVertScrollbar()
        Else
            Dim ydiff As Integer = HighestNoteOnRoll - Me.HighestNoteOnRoll
            Dim newYvalue As Integer = ydiff * NoteHeight
            AdjustVertScrollbar(ScrollY + newYvalue)
        End If
        Dim HoverNoteValue As Integer = ClientYToNoteValue(Me.PointToClient(MousePosition).Y)

    End Sub
    ''' <summary>
    ''' Scrolls vertically so the used note range is in view. When the range is shorter than the
    ''' view, it is centered. Does nothing when NoteRange is Nothing.
    ''' </summary>
    Public Sub ScrollToNotes()
        If NoteRange Is Nothing Then Exit Sub

        Dim LowNoteOnRoll, HighNoteOnRoll, vbl, maxrollheight, widerView As Integer
        Dim theNoteRange As Integer() = NoteRange
        ' NoteRange holds the lowest note at index 0 and the highest at index 1.
        LowNoteOnRoll = theNoteRange(0)
        HighNoteOnRoll = theNoteRange(1)
        Dim NumNotesOnRoll As Integer = HighNoteOnRoll - LowNoteOnRoll
        Dim theRollLength = NumNotesOnRoll * NoteHeight
        widerView = 0
        ' Half the spare height is subtracted from the offset below, which centers a short range.
        ' For example, with a view of 400, NoteHeight 10 and a span of 20 notes (200 pixels), the
        ' offset moves up by 100.
        If theRollLength < RollViewRect.Height Then
            Dim viewSpace = RollViewRect.Height - theRollLength
            widerView = Math.Max(viewSpace / 2, 0)
        End If

        ' Pixel distance from the roll's top note down to the row above HighNoteOnRoll, minus the
        ' centering margin. For example, with HighestNoteOnRoll 127, HighNoteOnRoll 72 and
        ' NoteHeight 10, this gives 540 - widerView.
        vbl = ((HighestNoteOnRoll - (HighNoteOnRoll + 1)) * NoteHeight) - widerView

        ' The largest Value the scrollbar reaches by user input. The clamp on the next line keeps
        ' the target between 0 and this limit.
        maxrollheight = VertScrollbar.Maximum - VertScrollbar.Minimum - VertScrollbar.LargeChange + 1

        VertScrollbar.Value = Math.Max(Math.Min(vbl, maxrollheight), 0)

        InvalidateRollView()
    End Sub


    ''' <summary>
    ''' Returns the position of the visible page's center as a fraction of the scroll range, clamped
    ''' to 0..1. For example, with Minimum 0, Maximum 1000, LargeChange 200 and Value 300, the
    ''' result is (300 + 100) / 1000 = 0.4.
    ''' </summary>
    Public Function GetVertScrollCenterPct() As Double
        Dim rng As Double = VertScrollbar.Maximum - VertScrollbar.Minimum
        Dim val As Double = VertScrollbar.Value + (VertScrollbar.LargeChange / 2) - VertScrollbar.minimum
        Return Math.Min(1, Math.Max(0, val / rng))
    End Function
    ''' <summary>
    ''' Horizontal counterpart of GetVertScrollCenterPct, using the same formula.
    ''' </summary>
    Public Function GetHorzScrollCenterPct() As Double
        Dim rng As Double = HorzScrollbar.Maximum - HorzScrollbar.Minimum
        Dim val As Double = HorzScrollbar.Value + (HorzScrollbar.LargeChange / 2) - HorzScrollbar.minimum
        Return Math.Min(1, Math.Max(0, val / rng))
    End Function
    ''' <summary>
    ''' Inverse of GetVertScrollCenterPct: 0.4 on a range of 1000 with a page of 200 gives 400 - 100
    ''' = 300. The result is clamped between Minimum and Maximum minus LargeChange. It writes the
    ''' scrollbar directly rather than through ScrollY, so it repaints on its own.
    ''' </summary>
    Public Sub SetVertScrollCenterPct(ByVal Amount As Double)
        Amount = Math.Min(1, Math.Max(0, Amount))
        Dim rng As Double = VertScrollbar.Maximum - VertScrollbar.Minimum
        Dim val As Double = (Amount * rng) + VertScrollbar.minimum - (VertScrollbar.LargeChange / 2)
        VertScrollbar.Value = CInt(Math.Max(VertScrollbar.minimum, Math.Min(VertScrollbar.Maximum - VertScrollbar.LargeChange, Math.Round(val))))
        InvalidateOuterRoll()
    End Sub
    ''' <summary>
    ''' Horizontal counterpart of SetVertScrollCenterPct, with the same clamping and repaint.
    ''' </summary>
    Public Sub SetHorzScrollCenterPct(ByVal Amount As Double)
        Amount = Math.Min(1, Math.Max(0, Amount))
        Dim rng As Double = HorzScrollbar.Maximum - HorzScrollbar.Minimum
        Dim val As Double = (Amount * rng) + HorzScrollbar.minimum - (HorzScrollbar.LargeChange / 2)
        HorzScrollbar.Value = CInt(Math.Max(HorzScrollbar.minimum, Math.Min(HorzScrollbar.Maximum - HorzScrollbar.LargeChange, Math.Round(val))))
        InvalidateOuterRoll()
    End Sub

    ''' <summary>
    ''' Runs on PatternLoaded so the note range is checked each time a pattern arrives.
    ''' </summary>
    Private Sub Layout_OnPatternLoaded(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PatternLoaded
        CheckNoteRange()
    End Sub

    ''' <summary>
    ''' Storing the flag also keeps the toolbar button image in step with it. The button check skips
    ''' this when the button does not exist yet. The roll view is repainted in both cases.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ShowGhostNotes() As Boolean
        Get
            Return _ShowGhostNotes
        End Get
        Set(ByVal value As Boolean)
            _ShowGhostNotes = value
            If btnTsGhostNotes IsNot Nothing Then
                If _ShowGhostNotes Then
                    btnTsGhostNotes.Image = SMME.Resources.Global_Resources.TB_ShowGhostNotes
                Else
                    btnTsGhostNotes.Image = SMME.Resources.Global_Resources.TB_HideGhostNotes
                End If
            End If
            InvalidateRollView()
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property PrevLineCursorX() As Integer
        Get
            Return _PrevLineCursorX
        End Get
        Set(ByVal value As Integer)
            _PrevLineCursorX = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property LineCursorToPaintX() As Integer
        Get
            Return _LineCursorToPaintX
        End Get
        Set(ByVal value As Integer)
            _LineCursorToPaintX = value
        End Set
    End Property
    ''' <summary>
    ''' Forwards painting to DoPaint with the Graphics from the paint event.
    ''' </summary>
    Private Sub OnPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        DoPaint(e.Graphics)
    End Sub


    Private Sub OnValidated(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
End Class
End Namespace
