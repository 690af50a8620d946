''' <summary>
''' Edits a 16-entry note volume table and an 8-entry note ring table, where each entry is a
''' trackbar paired with an up-down control, and draws both tables as line curves on the form. Load
''' builds the control arrays first, because the value properties and handlers index into them, and
''' then loads the default tables. The two handlers copy a changed value to its partner control by
''' the sender's Tag. A shared flag stops each copy from re-entering the other handler. Each change
''' invalidates the curve areas, and Paint then redraws both curves from the current trackbar
''' positions.
''' </summary>
Public Class frmNoteVolRing

    ''' <summary>
    ''' Re-entrancy guard: while True, both ValueChanged handlers exit at once, so values the code
    ''' writes into controls are not echoed back.
    ''' </summary>
    Private Property IsProgSettingControls() As Boolean = False
    ''' <summary>
    ''' Combined arrays indexed by each control's Tag: volume controls occupy 0 to 15 and ring
    ''' controls 16 to 23, so Tags must follow that numbering.
    ''' </summary>
    Private Property Trackbars() As TrackBar()
    Private Property Updowns() As NumericUpDown()
    Private Property VolumeTrackbars() As TrackBar()
    Private Property VolumeUpdowns() As NumericUpDown()
    Private Property RingTrackbars() As TrackBar()
    Private Property RingUpdowns() As NumericUpDown()
    Private _ShowDots As Boolean
    ''' <summary>
    ''' The setter invalidates the curve areas so a toggle shows on the next repaint; Load resets
    ''' the backing field to False.
    ''' </summary>
    Public Property ShowDots() As Boolean
        Get
            Return _ShowDots
        End Get
        Set(ByVal value As Boolean)
            _ShowDots = value
            InvalidateCurves()
        End Set
    End Property
    Private _ShowGrid As Boolean
    Public Property ShowGrid() As Boolean
        Get
            Return _ShowGrid
        End Get
        Set(ByVal value As Boolean)
            _ShowGrid = value
            InvalidateCurves()
        End Set
    End Property

    ''' <summary>
    ''' No separate copy of the table is kept; the getter rebuilds a new 16-byte array from the
    ''' trackbar positions on every call, including every Paint.
    ''' </summary>
    Public Property VolumeValues() As Byte()
        Get
            Dim i As Integer
            Dim ret(0 To 15) As Byte
            For i = 0 To 15
                ret(i) = CByte(VolumeTrackbars(i).Value)
            Next
            Return ret
        End Get
        Set(ByVal value As Byte())
            ' The previous flag value is saved and restored rather than cleared, so a caller that
            ' already set it keeps it set. Trackbar events exit early, so the up-down is written
            ' here explicitly. The array needs at least 16 elements, and each value must lie
            ' within the controls' ranges or the assignment throws.
            Dim ipsc As Boolean
            ipsc = IsProgSettingControls
            IsProgSettingControls = True
            Dim i As Integer
            For i = 0 To 15
                VolumeTrackbars(i).Value = CInt(value(i))
                VolumeUpdowns(i).Value = CInt(value(i))
            Next
            InvalidateCurves()
            IsProgSettingControls = ipsc
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as VolumeValues, but over the 8 ring controls, so the array needs at least 8
    ''' elements.
    ''' </summary>
    Public Property RingValues() As Byte()
        Get
            Dim i As Integer
            Dim ret(0 To 7) As Byte
            For i = 0 To 7
                ret(i) = CByte(RingTrackbars(i).Value)
            Next
            Return ret
        End Get
        Set(ByVal value As Byte())
            Dim ipsc As Boolean
            ipsc = IsProgSettingControls
            IsProgSettingControls = True
            Dim i As Integer
            For i = 0 To 7
                RingTrackbars(i).Value = CInt(value(i))
                RingUpdowns(i).Value = CInt(value(i))
            Next
            InvalidateCurves()
            IsProgSettingControls = ipsc
        End Set
    End Property

    ''' <summary>
    ''' The panel's Location is relative to grpCurves, so offsetting by the group box's location
    ''' converts it to form client coordinates. For example, a panel at (10, 20) in a group at (300,
    ''' 5) gives (310, 25). This holds when grpCurves sits directly on the form.
    ''' </summary>
    Private ReadOnly Property VolCurvePaintRect() As Rectangle
        Get
            Dim Rect As New Rectangle(pnlVolumeCurve.Location, pnlVolumeCurve.Size)
            Rect.Offset(grpCurves.Location)
            Return Rect
        End Get
    End Property

    Private ReadOnly Property RingCurvePaintRect() As Rectangle
        Get
            Dim Rect As New Rectangle(pnlRingCurve.Location, pnlRingCurve.Size)
            Rect.Offset(grpCurves.Location)
            Return Rect
        End Get
    End Property

    ''' <summary>
    ''' Order matters here: the arrays must exist before LoadValues, because the value setters index
    ''' them.
    ''' </summary>
    Private Sub frmNoteVolRing_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        IsProgSettingControls = False
        _ShowDots = False
        _ShowGrid = True
        SetControlArrays()
        LoadValues(NSPC.NspcGlobals.DefaultNoteVolumeTable, NSPC.NspcGlobals.DefaultNoteRingTable)
    End Sub

    Private Sub SetControlArrays()
        Trackbars = New TrackBar() {tbVolume0, tbVolume1, tbVolume2, tbVolume3, _
           tbVolume4, tbVolume5, tbVolume6, tbVolume7, _
           tbVolume8, tbVolume9, tbVolume10, tbVolume11, _
           tbVolume12, tbVolume13, tbVolume14, tbVolume15, _
           tbRing0, tbRing1, tbRing2, tbRing3, _
           tbRing4, tbRing5, tbRing6, tbRing7}
        Updowns = New NumericUpDown() {nudVolume0, nudVolume1, nudVolume2, nudVolume3, _
           nudVolume4, nudVolume5, nudVolume6, nudVolume7, _
           nudVolume8, nudVolume9, nudVolume10, nudVolume11, _
           nudVolume12, nudVolume13, nudVolume14, nudVolume15, _
           nudRing0, nudRing1, nudRing2, nudRing3, _
           nudRing4, nudRing5, nudRing6, nudRing7}
        VolumeTrackbars = New TrackBar() {tbVolume0, tbVolume1, tbVolume2, tbVolume3, _
           tbVolume4, tbVolume5, tbVolume6, tbVolume7, _
           tbVolume8, tbVolume9, tbVolume10, tbVolume11, _
           tbVolume12, tbVolume13, tbVolume14, tbVolume15}
        VolumeUpdowns = New NumericUpDown() {nudVolume0, nudVolume1, nudVolume2, nudVolume3, _
           nudVolume4, nudVolume5, nudVolume6, nudVolume7, _
           nudVolume8, nudVolume9, nudVolume10, nudVolume11, _
           nudVolume12, nudVolume13, nudVolume14, nudVolume15}
        RingTrackbars = New TrackBar() {tbRing0, tbRing1, tbRing2, tbRing3, _
           tbRing4, tbRing5, tbRing6, tbRing7}
        RingUpdowns = New NumericUpDown() {nudRing0, nudRing1, nudRing2, nudRing3, _
           nudRing4, nudRing5, nudRing6, nudRing7}
    End Sub

    ''' <summary>
    ''' Only the two curve areas are invalidated; the actual drawing happens later in the Paint
    ''' handler.
    ''' </summary>
    Private Sub InvalidateCurves()
        Me.Invalidate(VolCurvePaintRect)
        Me.Invalidate(RingCurvePaintRect)
    End Sub

    ''' <summary>
    ''' Clips to the panel area and paints over it. Rect1 is one pixel smaller so the right and
    ''' bottom border lines stay inside the clip.
    ''' </summary>
    Private Sub DrawCurve(ByVal g As Graphics, ByVal rect As Rectangle, ByVal values() As Byte)
        g.SetClip(rect)
        g.Clear(Color.White)
        Dim Rect1 As New Rectangle(rect.X, rect.Y, rect.Width - 1, rect.Height - 1)

        ' Horizontal spacing between points. For example, with a Rect1 width of 150 and 16 values,
        ' points are 10 px apart; with 8 values, about 21.4 px.
        Dim xpercol As Single = CSng(Rect1.Width) / (values.Length - 1)
        Dim ypercol As Single = Rect1.Height / 255.0F
        If ShowGrid Then
            ' Only interior columns get grid lines, because the first and last points fall on the
            ' border.
            For i1 As Integer = 1 To values.Length - 2
                Dim fx As Single = Rect1.Left + xpercol * i1
                ' Clamping keeps every grid and curve pixel at least one pixel inside the frame,
                ' so nothing overdraws the border.
                Dim x As Integer = CInt(Math.Max(Rect1.Left + 1, Math.Min(Rect1.Right - 1, Math.Round(fx))))
                g.DrawLine(Pens.LightGray, x, Rect1.Top, x, Rect1.Bottom)
            Next
            ' Eight bands of 32 units each. With a height of 255, ypercol is 1, so lines fall at
            ' Top+32, Top+64, up to Top+224.
            Dim rows As Integer = 8
            For i1 As Integer = 1 To rows - 1
                Dim fy As Single = Rect1.Top + i1 * (256.0F / rows) * ypercol
                Dim y As Integer = CInt(Math.Max(Rect1.Top + 1, Math.Min(Rect1.Bottom - 1, Math.Round(fy))))
                g.DrawLine(Pens.LightGray, Rect1.Left, y, Rect1.Right, y)
            Next
        End If
        Dim fx1 As Single = Rect1.Left
        Dim x1 As Integer
        ' Y is inverted so that 0 sits at the bottom and 255 at the top. For example, with a
        ' height of 255, the value 128 lands at Bottom-128.
        Dim fy1 As Single = Rect1.Bottom - ((values(0)) * ypercol)
        Dim y1 As Integer
        x1 = CInt(Math.Max(Rect1.Left + 1, Math.Min(Rect1.Right - 1, Math.Round(fx1))))
        y1 = CInt(Math.Max(Rect1.Top + 1, Math.Min(Rect1.Bottom - 1, Math.Round(fy1))))
        If ShowDots Then
            ' A 3x3 square centred on the point.
            g.FillRectangle(Brushes.Blue, x1 - 1, y1 - 1, 3, 3)
        End If
        ' Each segment runs from the previous clamped point to the current one, and the current
        ' point is then carried forward as the next start.
        For co As Integer = 1 To values.Length - 1
            Dim fx2 As Single = Rect1.Left + xpercol * co
            Dim fy2 As Single = Rect1.Bottom - ((values(co)) * ypercol)
            Dim x2 As Integer = CInt(Math.Max(Rect1.Left + 1, Math.Min(Rect1.Right - 1, Math.Round(fx2))))
            Dim y2 As Integer = CInt(Math.Max(Rect1.Top + 1, Math.Min(Rect1.Bottom - 1, Math.Round(fy2))))
            g.DrawLine(Pens.Blue, x1, y1, x2, y2)
            If ShowDots Then
                g.FillRectangle(Brushes.Blue, x2 - 1, y2 - 1, 3, 3)
            End If
            fx1 = fx2
            fy1 = fy2
            x1 = x2
            y1 = y2
        Next
        ' The frame is drawn last so it sits on top of the grid line ends.
        g.DrawRectangle(Pens.Black, Rect1)
        ' Resets the clip so later drawing in the same Paint is not confined to this rectangle.
        g.ResetClip()
    End Sub

    ''' <summary>
    ''' Loads the values into the form
    ''' </summary>
    ''' <param name="NoteVol">Byte array containing the note volumes (Function #1) to load in</param>
    ''' <param name="NoteRing">Byte array containing the note ring (Function #2) to load in</param>
    Public Sub LoadValues(ByVal NoteVol() As Byte, ByVal NoteRing() As Byte)
        ' Assigning through the properties updates both control sets and invalidates the curves.
        VolumeValues = NoteVol
        RingValues = NoteRing
    End Sub

    ''' <summary>
    ''' Each curve is redrawn from the live trackbar values, so it always matches the controls.
    ''' </summary>
    Private Sub frmNoteVolRing_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        DrawCurve(e.Graphics, VolCurvePaintRect, VolumeValues)
        DrawCurve(e.Graphics, RingCurvePaintRect, RingValues)
    End Sub

    ''' <summary>
    ''' Complete all updates regarding change in value on a trackbar
    ''' </summary>
    Private Sub OnTrackBarValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                                tbVolume0.ValueChanged, tbVolume1.ValueChanged, tbVolume2.ValueChanged, _
                                tbVolume3.ValueChanged, tbVolume4.ValueChanged, tbVolume5.ValueChanged, _
                                tbVolume6.ValueChanged, tbVolume7.ValueChanged, tbVolume8.ValueChanged, _
                                tbVolume9.ValueChanged, tbVolume10.ValueChanged, tbVolume11.ValueChanged, _
                                tbVolume12.ValueChanged, tbVolume13.ValueChanged, tbVolume14.ValueChanged, _
                                tbVolume15.ValueChanged, tbRing0.ValueChanged, tbRing1.ValueChanged, _
                                tbRing2.ValueChanged, tbRing3.ValueChanged, tbRing4.ValueChanged, _
                                tbRing5.ValueChanged, tbRing6.ValueChanged, tbRing7.ValueChanged

        'make sure that it only executes if the value is not set by
        'the program, e.g. as part of the OnUpdownValueChanged
        'events, or else can cause a stack overflow (infinite
        'update loop)
        If IsProgSettingControls Then Exit Sub
        ' The flag is set before writing the up-down, so that control's ValueChanged handler
        ' returns without writing back.
        IsProgSettingControls = True

        Dim i As Integer
        Dim tb As TrackBar = CType(sender, TrackBar)
        'copy trackbar position into the numericupdown
        i = CInt(tb.Tag)
        ' The Tag gives the shared index, so a volume trackbar maps to 0 to 15 and a ring trackbar
        ' to 16 to 23.
        Updowns(i).Value = tb.Value
        'redraw curves
        InvalidateCurves()
        ' The flag is cleared rather than restored; this is fine only because the early exit above
        ' guarantees it was False on entry.
        IsProgSettingControls = False
    End Sub

    ''' <summary>
    ''' Complete all updates regarding a change in value on
    ''' an updown control
    ''' </summary>
    Private Sub OnUpdownValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                                nudVolume0.ValueChanged, nudVolume1.ValueChanged, nudVolume2.ValueChanged, _
                                nudVolume3.ValueChanged, nudVolume4.ValueChanged, nudVolume5.ValueChanged, _
                                nudVolume6.ValueChanged, nudVolume7.ValueChanged, nudVolume8.ValueChanged, _
                                nudVolume9.ValueChanged, nudVolume10.ValueChanged, nudVolume11.ValueChanged, _
                                nudVolume12.ValueChanged, nudVolume13.ValueChanged, nudVolume14.ValueChanged, _
                                nudVolume15.ValueChanged, nudRing0.ValueChanged, nudRing1.ValueChanged, _
                                nudRing2.ValueChanged, nudRing3.ValueChanged, nudRing4.ValueChanged, _
                                nudRing5.ValueChanged, nudRing6.ValueChanged, nudRing7.ValueChanged
        'make sure it only executes if the value is not set by
        'the program, e.g. as part of the OnTrackBarValueChanged
        'events, or else a stack overflow (infinite update loop) may
        'occur
        If IsProgSettingControls Then Exit Sub
        IsProgSettingControls = True

        'copy value to trackbar then redraw
        Dim i As Integer
        Dim ud As NumericUpDown = CType(sender, NumericUpDown)
        ' The Tag must hold the same index as the matching trackbar's Tag.
        i = CInt(ud.Tag)
        ' Convert.ToInt32 rounds a fractional Decimal to the nearest integer, so the trackbar
        ' receives a whole number.
        Trackbars(i).Value = Convert.ToInt32(ud.Value)
        InvalidateCurves()
        ' Same reasoning as the trackbar handler: the flag was False on entry, so clearing it
        ' returns to normal user-driven updates.
        IsProgSettingControls = False
    End Sub
End Class
