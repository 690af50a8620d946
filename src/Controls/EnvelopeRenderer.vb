' Paints an envelope as a blue filled shape on a white background, from either four ADSR table
' indices or a gain mode and level. LoadADSR or LoadGain stores the values, sets UseADSR to choose
' the model, marks IsDataLoaded and invalidates. The Paint handler then turns the indices into
' milliseconds and levels through the shared tables and scales them to the client size. Nothing
' but the white clear is drawn until the Load event has set IsLoaded and one load method has run.
' Indices must stay inside their tables (Attack 0–15, Decay and Sustain 0–7, Release 0–31,
' GainLevel 0–31 in gain modes 1 and 2), or the lookups throw.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing

Namespace Controls
<Docking(DockingBehavior.Ask)> _
Public Class EnvelopeRenderer
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Attack durations in milliseconds by index: 16 entries (upper bound 15), from 4100 ms at
    ''' index 0 down to 0 ms, an instant rise, at index 15.
    ''' </summary>
    Private Shared AttackTimes As Integer() = New Integer(15) {4100, 2600, 1500, 1000, 640, 380, 260, 160, 96, 64, 40, 24, 16, 10, 6, 0}
    Private Shared DecayTimes As Integer() = New Integer(7) {1200, 740, 440, 290, 180, 110, 74, 37}
    ''' <summary>
    ''' Release durations by index. Entry 0 is -1, which Paint reads as a release that never ends
    ''' and draws as a held sustain level.
    ''' </summary>
    Private Shared ReleaseTimes As Integer() = New Integer(31) {-1, 38000, 28000, 24000, 19000, 14000, 12000, 9400, 7100, 5900, 4700, 3500, 2900, 2400, 1800, 1500, 1200, 880, 740, 590, 440, 370, 290, 220, 180, 150, 110, 92, 74, 55, 37, 28}
    Private Shared SustainLevels As Double() = New Double(7) {0.125, 0.25, 0.375, 0.5, 0.625, 0.75, 0.875, 1}
    ''' <summary>
    ''' Floor on the drawn timeline length. Attack and decay points keep their real millisecond
    ''' scale, and the release slope stretches to the right edge. Attack index 15 (0 ms), decay
    ''' index 7 (37 ms) and release index 31 (28 ms) sum to 65, which is raised to 500, so decay
    ''' ends at 37/500, 7.4% of the width.
    ''' </summary>
    Private Const MinTotalMsec As Integer = 500
    Private Const InfRelWidthPct As Double = 0.2
    ''' <summary>
    ''' Gain ramp durations in milliseconds, indexed by GainLevel for modes 1 and 2. Entry 0 is -1,
    ''' which makes those modes draw nothing. GainTimeBent below has the same layout with longer
    ''' times.
    ''' </summary>
    Private Shared GainTimeLinear As Double() = New Double(31) {-1, 4100, 3100, 2600, 2000, 1500, 1300, 1000, 770, 640, 510, 380, 320, 260, _
        190, 160, 130, 96, 80, 64, 48, 40, 32, 24, 20, 16, 12, 10, 8, 6, _
        4, 2}
    ' Attempt to build a "log" scale
    Private Shared GainTimeBent As Double() = New Double(31) {-1, 7200, 5400, 4600, 3500, 2600, 2300, 1800, 1300, 1100, 900, 670, 560, 450, _
        340, 280, 220, 170, 140, 110, 84, 70, 56, 42, 35, 28, 21, 18, 14, 11, _
        7, 3.5}

    ''' <summary>
    ''' Browsable(False) with Hidden serialization keeps this and the following runtime values out
    ''' of the property grid and out of designer-generated code.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property UseADSR As Boolean
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Attack As Byte
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Decay As Byte
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Sustain As Byte
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Release As Byte
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property AttackMs As Integer
        Get
            Return AttackTimes(Attack)
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DecayMs As Integer
        Get
            Return DecayTimes(Decay)
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property SustainPct As Double
        Get
            Return SustainLevels(Sustain)
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReleaseMs As Integer
        Get
            Return ReleaseTimes(Release)
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property GainLevel As Byte
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property GainMode As Byte
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property IsLoaded As Boolean = False
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property IsDataLoaded As Boolean = False

    Private Sub EnvelopeRenderer_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        IsLoaded = True
    End Sub

    ''' <summary>
    ''' The parameters share the property names, so the Me qualifier is what writes the properties
    ''' rather than the arguments.
    ''' </summary>
    Public Sub LoadADSR(Attack As Byte, Decay As Byte, Sustain As Byte, Release As Byte)
        UseADSR = True
        Me.Attack = Attack
        Me.Decay = Decay
        Me.Sustain = Sustain
        Me.Release = Release
        IsDataLoaded = True
        Me.Invalidate()
    End Sub

    Public Sub LoadGain(Mode As Byte, Level As Byte)
        UseADSR = False
        GainMode = Mode
        GainLevel = Level
        IsDataLoaded = True
        Me.Invalidate()
    End Sub

    Private Sub EnvelopeRenderer_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        e.Graphics.Clear(Color.White)
        If (IsLoaded AndAlso IsDataLoaded) Then
            If UseADSR Then
                Dim bottom As Integer, sustainlvl As Double, totalms As Integer
                Dim pixsperms As Double, pixsperunit As Double, points As List(Of Point)
                ' Adjust release time if infinite
                ' Scale by attack & decay
                Dim ar As Integer = ReleaseMs
                ' Height of the last timeline point. It is 0 for a finite release, so the shape
                ' falls back to the baseline, and it is the sustain level only when release is
                ' infinite.
                sustainlvl = 0.0
                If ar = -1 Then
                    ' Infinite release gets a synthetic width. Attack index 10 (40 ms) and decay
                    ' index 0 (1200 ms) give 1240 × 0.2 = 248 ms, so totalms becomes 1488.
                    ar = (AttackMs + DecayMs) * InfRelWidthPct
                    sustainlvl = SustainPct
                End If
                totalms = Math.Max(MinTotalMsec, AttackMs + DecayMs + ar)
                ' Maps totalms onto the full client width, so the point placed at totalms always
                ' lands on the right edge.
                pixsperms = Me.ClientSize.Width / totalms
                ' A level of 1.0 spans the full height; y is bottom minus level × height because
                ' screen y grows downward.
                pixsperunit = Me.ClientSize.Height
                bottom = Me.ClientSize.Height
                points = New List(Of Point) From {New Point(pixsperms * 0, bottom - pixsperunit * 0.0)}
                If AttackMs + DecayMs > 0 Then points.Add(New Point(pixsperms * AttackMs, bottom - pixsperunit * 1.0))
                points.Add(New Point(pixsperms * (AttackMs + DecayMs), bottom - pixsperunit * SustainPct))
                points.Add(New Point(pixsperms * totalms, bottom - pixsperunit * sustainlvl))
                ' With infinite release the last point sits at sustain height on the right edge,
                ' so a bottom-right corner closes the shape along the baseline. A finite release
                ' already ends on the baseline, and FillPolygon closes back to the start.
                If sustainlvl <> 0.0 Then
                    points.Add(New Point(Me.ClientSize.Width, bottom - 0))
                End If
                e.Graphics.FillPolygon(Brushes.Blue, points.ToArray())
            Else
                ' No decay
                ' Stable
                Dim mdl As Integer = 7200
                ' mdl (7200 ms) is the common time span for modes 1 and 2. It equals the largest
                ' GainTimeBent entry, so every computed x stays within the client width.
                Select Case GainMode
                    Case 0
                        ' Mode 0 draws a flat level. GainLevel 64 on a 100-pixel-high control
                        ' gives 64/127 ≈ 0.504 and ht ≈ 50.4, and y1 rounds to 50, filling the
                        ' lower half.
                        Dim pct As Double = (GainLevel / 127)
                        Dim ht As Double = Me.ClientSize.Height * pct
                        Dim x1 As Integer = 0
                        Dim x2 As Integer = Me.ClientSize.Width
                        Dim y1 As Integer = Me.ClientSize.Height - ht
                        Dim y2 As Integer = Me.ClientSize.Height
                        e.Graphics.FillRectangle(Brushes.Blue, x1, y1, x2 - x1, y2 - y1)
                    Case 1
                        ' Linear
                        Dim ms As Double = GainTimeLinear(GainLevel)
                        If ms = -1 Then Exit Select
                        Dim msPct As Double = ms / mdl
                        ' Level 9 is 640 ms, and 640/7200 ≈ 0.089. On a 300-pixel width the ramp
                        ' therefore reaches full height at x = 27 and stays flat to the right
                        ' edge.
                        Dim w As Integer = Me.ClientSize.Width * msPct
                        Dim pts As New List(Of Point)
                        pts.Add(New Point(0, Me.ClientSize.Height))
                        pts.Add(New Point(w, 0))
                        pts.Add(New Point(Me.ClientSize.Width, 0))
                        pts.Add(New Point(Me.ClientSize.Width, Me.ClientSize.Height))
                        e.Graphics.FillPolygon(Brushes.Blue, pts.ToArray())
                    Case 2
                        ' Transient
                        Dim msl As Double = GainTimeLinear(GainLevel)
                        If msl = -1 Then Exit Select
                        ' Mode 2 bends the ramp. At 0.75 of the linear time it reaches the point a
                        ' quarter of the height below the top, then full height at the
                        ' GainTimeBent time. For level 9 on 300 pixels, 480 ms gives x = 20 and
                        ' 1100 ms gives x ≈ 46.
                        Dim msbentl As Double = msl * 0.75
                        Dim msbentlPct As Double = msbentl / mdl
                        Dim msbent As Double = GainTimeBent(GainLevel)
                        Dim msbentPct As Double = msbent / mdl
                        Dim wbl As Integer = Me.ClientSize.Width * msbentlPct
                        Dim wb As Integer = Me.ClientSize.Width * msbentPct
                        Dim ht As Integer = Me.ClientSize.Height * 0.25
                        Dim pts As New List(Of Point)
                        pts.Add(New Point(0, Me.ClientSize.Height))
                        pts.Add(New Point(wbl, ht))
                        pts.Add(New Point(wb, 0))
                        pts.Add(New Point(Me.ClientSize.Width, 0))
                        pts.Add(New Point(Me.ClientSize.Width, Me.ClientSize.Height))
                        e.Graphics.FillPolygon(Brushes.Blue, pts.ToArray())
                    Case 3
                    Case 4
                End Select
            End If
        End If
    End Sub
End Class
End Namespace
