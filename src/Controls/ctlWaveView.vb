' Draws an array of 16-bit samples as a waveform in a Windows Forms control and adds zoom,
' horizontal scrolling, a loop marker and a playback marker. The zoom level is a multiple of the
' fit-to-width scale. BaseSamplesPerPixel spreads the whole array across the control width, and
' SamplesPerPixel divides that by ZoomLevel. The paint code, the coordinate conversions and the
' scrollbar ranges are all derived from that pair. Setting WaveData resets the loop and the zoom.
' Every zoom change goes through SetZoom, which clamps, rebuilds the scrollbar with
' CheckForScrollbar and then restores the scroll position. The mouse wheel zooms around the
' cursor, and the right button sets or clears a loop point snapped to a multiple of 16.
Imports System.ComponentModel
Imports SMME.Globals
Imports SMME.Common

Namespace Controls
Public Class ctlWaveView

    ''' <summary>
    ''' DataChanged fires after WaveData is assigned, ZoomChanged when SetZoom changes the level,
    ''' LoopChanged from the LoopSample setter and from a Ctrl right-click, ScrollChanged at the end
    ''' of every CheckForScrollbar, ScrollValueChanged when the scrollbar moves, WaveClick on a left
    ''' mouse press, and WaveRefresh at the end of RefreshWave.
    ''' </summary>
    Public Event DataChanged As DataChangedEventHandler
    Public Event ZoomChanged As ZoomChangedEventHandler
    Public Event LoopChanged As LoopChangedEventHandler
    Public Event ScrollChanged As ScrollChangedEventHandler
    Public Event ScrollValueChanged As ScrollValueChangedEventHandler
    Public Event WaveClick As WaveClickEventHandler
    Public Event WavePaint As WavePaintEventHandler
    Public Event WaveRefresh As WaveRefreshEventHandler

    Public Delegate Sub DataChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub ZoomChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub LoopChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub ScrollChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub ScrollValueChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub WaveClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub WavePaintEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub WaveRefreshEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' A zoom of 1 fits every sample into the control width, and ClampZoom never lets the level
    ''' drop below it.
    ''' </summary>
    Private Const MinZoom As Single = 1.0F
    ''' <summary>
    ''' This caps zooming in at 32 screen pixels per sample, because MaxZoom is BaseSamplesPerPixel
    ''' times this value.
    ''' </summary>
    Private Const MaxPixelsPerSample As Single = 32.0F
    ''' <summary>
    ''' From this many pixels per sample upward, the zoomed-in paint path marks each sample with a
    ''' small square.
    ''' </summary>
    Private Const DotThreshold As Single = 8.0F
    ''' <summary>
    ''' Scrollbar arrow step, in wave pixels.
    ''' </summary>
    Private Const ScrollPixels As Integer = 5

    Private _WaveData() As Short

    Private _WavePen As Pen = New Pen(Color.Blue)
    Private _CenterLinePen As Pen = New Pen(Color.LightGray)
    Private _LoopLinePen As Pen = New Pen(Color.Red)
    Private _PlaybackLinePen As Pen = New Pen(Color.DarkGreen)

    Private _SkipFirstBlock As Boolean = False

    ''' <summary>
    ''' -1 means no loop point. Any other stored value is expected to be a multiple of 16, and the
    ''' LoopSample getter throws if it is not.
    ''' </summary>
    Private _LoopSample As Integer = -1
    ''' <summary>
    ''' -1 hides the playback line. Otherwise this is a sample index, converted to a client column
    ''' when painting.
    ''' </summary>
    Private _PlaybackSample As Integer = -1

    ''' <summary>
    ''' Multiplier over the fit-to-width scale. For example, 10000 samples in a 500-pixel control
    ''' give 20 samples per pixel at zoom 1 and 5 samples per pixel at zoom 4.
    ''' </summary>
    Private _ZoomLevel As Single = 1.0F
    Public Sub New()
        InitializeComponent()
        ' With double buffering, each paint is composed off screen before it is shown.
        Me.DoubleBuffered = True
    End Sub


    Private Sub ctlWaveView2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sets the scrollbar range and visibility once the control is loaded, before the first
        ' paint.
        CheckForScrollbar()
    End Sub

    ''' <summary>
    ''' Paints the center line, then the waveform in one of two modes, then the loop and playback
    ''' lines. Nothing is drawn while there is no sample data.
    ''' </summary>
    Private Sub DoPaint(ByVal g As Graphics)
        Dim LoopXIn, PlaybackXIn As Integer
        LoopXIn = -1
        PlaybackXIn = -1


        If Not IsWaveDataPresent Then
            Exit Sub
        End If

        ' The center line sits halfway down the wave area, which excludes the scrollbar. This is
        ' roughly where a sample of 0 is drawn.
        Dim mid As Integer = CInt((WaveClientRect.Top + WaveClientRect.Bottom) / 2)
        g.DrawLine(CenterLinePen, WaveClientRect.Left, mid, WaveClientRect.Right, mid)

        ' When one pixel covers one or more samples, each column gets a vertical min-to-max line.
        ' When zoomed in further, the samples are joined point to point.
        If SamplesPerPixel >= 1 Then
            Dim firstX As Integer
            If ScrollbarVisible Then
                ' Despite its name, firstX holds a sample index. The scroll value is a wave pixel,
                ' and XToSample converts it. With 5 samples per pixel and scroll 100, drawing
                ' starts at sample 500.
                firstX = XToSample(HorzScrollbar.Value)
            Else
                firstX = 0
            End If
            Dim lastX As Integer = CInt(Math.Min(Math.Ceiling(firstX + SamplesVisible), NumSamples - 1))
            Dim lastScreenX As Integer = (lastX - firstX) + 1

            Dim StartSample, EndSample As Integer
            Dim StartX, EndX As Integer
            Dim Min, Max As Short
            Dim MinF, MaxF As Single
            Dim xPos As Single = firstX
            Dim LineHeight As Integer
            ' Walks the columns of the wave area left to right. xPos advances by SamplesPerPixel
            ' each column, so fractional widths are spread evenly across the columns.
            For x As Integer = WaveClientRect.X To WaveClientRect.Right - 1
                ' Min and Max start at 0, so each column's line always reaches the zero level even
                ' if all its samples have the same sign.
                Min = 0
                Max = 0
                ' With 2.5 samples per pixel, the column at xPos 0 covers samples 0 to 1, and the
                ' next one, at xPos 2.5, covers samples 2 to 4. The floors keep columns from
                ' overlapping or leaving gaps.
                StartX = CInt(Math.Floor(xPos))
                EndX = CInt(Math.Floor(xPos + SamplesPerPixel)) - 1
                LineHeight = EndX - StartX + 1
                If LineHeight <= 0 Then Exit For
                If x = WaveClientRect.Right - 3 Then EndSample = 1
                For i As Integer = 0 To LineHeight - 1
                    StartSample = StartX + i
                    ' Stops at the end of the array so the last column does not read past
                    ' NumSamples - 1.
                    If StartSample >= NumSamples Then Exit For
                    If StartSample = Me.PlaybackSample Then PlaybackXIn = x
                    ' Records the column that contains the loop sample. A loop point that is
                    ' scrolled off screen leaves LoopXIn at -1, so no loop line is drawn.
                    If StartSample = Me.LoopSample Then LoopXIn = x
                    Dim data As Short = WaveData(StartSample)
                    If data < Min Then Min = data
                    If data > Max Then Max = data
                Next i
                xPos += SamplesPerPixel
                ' Maps a sample onto 0 to 1 across the full Short range. -32768 gives 0, 32767
                ' gives 1, and 0 gives about 0.5.
                MinF = ((CSng(Min) - Short.MinValue) / UShort.MaxValue)
                MaxF = ((CSng(Max) - Short.MinValue) / UShort.MaxValue)
                ' Y is flipped, so 1 lands at the top and 0 at the bottom. With a wave height of
                ' 200, the sample 32767 is drawn at y 0.
                g.DrawLine(WavePen, x, WaveClientSize.Height - (WaveClientSize.Height * MinF), x, WaveClientSize.Height - (WaveClientSize.Height * MaxF))
            Next x
        Else

            Dim StartSample, EndSample As Integer
            ' The visible sample range comes from the scroll value and the window width
            ' (LargeChange). At 10 pixels per sample, scroll 95 and width 400, samples 9 through
            ' 50 are drawn, capped at the last index.
            StartSample = CInt(Math.Max(0, Math.Floor(HorzScrollbar.Value / PixelsPerSample)))
            EndSample = CInt(Math.Min(NumSamples - 1, Math.Ceiling((HorzScrollbar.Value + HorzScrollbar.LargeChange) / PixelsPerSample)))
            ' Seeds the previous point with the first visible sample, so each loop pass only has
            ' to draw one segment ending at sample i.
            Dim LastSampleX As Integer = SampleToClientX(StartSample)
            Dim LastSampleF As Single = ((CSng(WaveData(StartSample)) - Short.MinValue) / UShort.MaxValue)
            Dim LastSampleY As Integer = CInt(WaveClientSize.Height - (WaveClientSize.Height * LastSampleF))

            ' The pass for i = EndSample + 1 has no sample to read. It draws a final segment one
            ' sample to the right, down to the center height (0.5).
            For i As Integer = StartSample + 1 To EndSample + 1
                ' The loop line is placed at the x of the segment's left end, which is the sample
                ' i - 1.
                If LoopSample = (i - 1) Then LoopXIn = LastSampleX
                Dim CurSampleX As Integer = SampleToClientX(i)
                Dim CurSampleF As Single
                If i = EndSample + 1 Then
                    CurSampleF = 0.5F
                Else
                    CurSampleF = ((CSng(WaveData(i)) - Short.MinValue) / UShort.MaxValue)
                End If
                Dim CurSampleY As Integer = CInt(WaveClientSize.Height - (WaveClientSize.Height * CurSampleF))
                g.DrawLine(WavePen, LastSampleX, LastSampleY, CurSampleX, CurSampleY)
                ' At 8 or more pixels per sample, a 4x4 square marks each real sample. The first
                ' pass also marks the starting sample, and the extra pass at the end is skipped.
                If PixelsPerSample >= DotThreshold Then
                    If i = StartSample + 1 Then
                        g.DrawRectangle(WavePen, LastSampleX - 2, LastSampleY - 2, 4, 4)
                    End If
                    If i < EndSample + 1 Then
                        g.DrawRectangle(WavePen, CurSampleX - 2, CurSampleY - 2, 4, 4)
                    End If
                End If
                LastSampleX = CurSampleX
                LastSampleY = CurSampleY
            Next i
        End If

        ' The loop line uses the column found while drawing. The playback line is always
        ' positioned here from SampleToClientX, whatever the loops recorded.
        If LoopXIn <> -1 Then g.DrawLine(LoopLinePen, LoopXIn, WaveClientRect.Top, LoopXIn, WaveClientRect.Bottom)
        If PlaybackSample <> -1 Then
            PlaybackXIn = SampleToClientX(PlaybackSample)
            g.DrawLine(PlaybackLinePen, PlaybackXIn, WaveClientRect.Top, PlaybackXIn, WaveClientRect.Bottom)
        End If
    End Sub

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property WaveData() As Short()
        Set(ByVal value() As Short)
            ' Assigning new data runs RefreshWave before DataChanged, so listeners see zoom 1, no
            ' loop, and a rebuilt scrollbar.
            _WaveData = value
            RefreshWave()
            RaiseEvent DataChanged(Me, EventArgs.Empty)
        End Set
        Get
            Return _WaveData
        End Get
    End Property

    ''' <summary>
    ''' Keeps the sample under client column ClientX fixed while zooming. FixedSample is taken
    ''' before the zoom changes, because XToSample reads the current SamplesPerPixel. With 10
    ''' samples per pixel, scroll 100 and ClientX 50, the fixed sample is 1500. After doubling the
    ''' zoom it sits at x 300, so the scroll becomes 300 - 50 = 250.
    ''' </summary>
    Private Sub SetZoom(ByVal value As Single, ByVal ClientX As Integer)
        Dim OldZoomLevel As Single
        Dim FixedSample As Integer
        Dim NewScrollValue As Integer

        OldZoomLevel = _ZoomLevel
        FixedSample = XToSample(HorzScrollbar.Value + ClientX)

        ' A True from SetWithDiff means the level changed. The scrollbar has to be rebuilt before
        ' the new scroll value is set, because Maximum depends on the zoom, and a Windows Forms
        ' scrollbar rejects a Value above its Maximum.
        If SetWithDiff(_ZoomLevel, value) Then
            ClampZoom()
            CheckForScrollbar()
            NewScrollValue = SampleToX(FixedSample) - ClientX
            ' Clamped to 0 through MaxScroll, so zooming near either end of the wave never scrolls
            ' past the data.
            HorzScrollbar.Value = Math.Max(0, Math.Min(MaxScroll, NewScrollValue))
            Me.Invalidate()
            RaiseEvent ZoomChanged(Me, EventArgs.Empty)
        Else
            ' Even when the zoom does not change, the scrollbar's visibility is brought back in
            ' line with the current level.
            If ZoomLevel <= 1 Then
                HorzScrollbar.Visible = False
            Else
                HorzScrollbar.Visible = True
            End If
        End If

        DebugWindow_SetValue("WVZoom", _ZoomLevel)
    End Sub

    ''' <summary>
    ''' Setting _LoopSample directly clears the loop without raising LoopChanged. Going through the
    ''' ZoomLevel property resets the zoom by way of SetZoom with column 0.
    ''' </summary>
    Private Sub RefreshWave()
        _LoopSample = -1

        ZoomLevel = MinZoom
        CheckForScrollbar()

        Me.Invalidate()
        RaiseEvent WaveRefresh(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The scrollbar works in wave pixels. Maximum is the last pixel of the wave at the current
    ''' zoom, and LargeChange is one screen width.
    ''' </summary>
    Public Sub CheckForScrollbar()
        If ScrollbarVisible <> HorzScrollbar.Visible Then
            If ScrollbarVisible Then
                HorzScrollbar.Visible = True

            Else
                HorzScrollbar.Visible = False
            End If
        End If

        ' With 10000 samples, a width of 500 and zoom 4, there are 5 samples per pixel. The wave
        ' is then 2000 pixels wide, so Maximum is 1999 and LargeChange is 500.
        HorzScrollbar.Maximum = Math.Max(0, WavePixelWidth - 1)
        HorzScrollbar.LargeChange = WaveClientSize.Width
        HorzScrollbar.SmallChange = ScrollPixels
        ' Pulls Value back so the view cannot start past the last full screen. In the example
        ' above, a value over 1499 becomes 1499.
        If IsWaveDataPresent AndAlso HorzScrollbar.Value > HorzScrollbar.Maximum - HorzScrollbar.LargeChange Then
            HorzScrollbar.Value = Math.Max(0, HorzScrollbar.Maximum - HorzScrollbar.LargeChange)
        End If

        RaiseEvent ScrollChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub ClampZoom()
        ' MaxZoom scales with BaseSamplesPerPixel, so any change to the sample count or the
        ' control width changes the upper bound.
        _ZoomLevel = Math.Max(MinZoom, Math.Min(MaxZoom, _ZoomLevel))
        DebugWindow_SetValue("WVZoom", _ZoomLevel)
    End Sub

    ''' <summary>
    ''' Doubles the zoom around column 0. If doubling would pass the one-sample-per-pixel level, it
    ''' stops exactly there first. With a base of 20, zoom 16 goes to 20 and then to 40.
    ''' </summary>
    Public Sub ZoomIn()
        If ZoomLevel = MaxZoom Then Exit Sub
        If ZoomLevel < ZoomAtOneSamplePerPixel AndAlso ZoomLevel * 2 > ZoomAtOneSamplePerPixel Then
            ZoomLevel = ZoomAtOneSamplePerPixel
        Else
            ZoomLevel *= 2
        End If
    End Sub

    ''' <summary>
    ''' The mirror of ZoomIn. With a base of 20, zoom 32 goes to 20 rather than 16, and then halves
    ''' from there.
    ''' </summary>
    Public Sub ZoomOut()
        If ZoomLevel = MinZoom Then Exit Sub
        If ZoomLevel > ZoomAtOneSamplePerPixel AndAlso ZoomLevel / 2 < ZoomAtOneSamplePerPixel Then
            ZoomLevel = ZoomAtOneSamplePerPixel
        Else
            ZoomLevel /= 2
        End If
    End Sub

    Public Sub ZoomAll()
        ZoomLevel = MinZoom
    End Sub

    Public Sub Zoom100Percent()
        ZoomLevel = ZoomAtOneSamplePerPixel
    End Sub

    ''' <summary>
    ''' Same steps as ZoomIn, but through the indexed ZoomLevel, so the sample under client column
    ''' ClientX stays put.
    ''' </summary>
    Public Sub ZoomIn(ByVal ClientX As Integer)
        If ZoomLevel = MaxZoom Then Exit Sub
        If ZoomLevel < ZoomAtOneSamplePerPixel AndAlso ZoomLevel * 2 > ZoomAtOneSamplePerPixel Then
            ZoomLevel(ClientX) = ZoomAtOneSamplePerPixel
        Else
            ZoomLevel(ClientX) = ZoomLevel * 2
        End If
    End Sub

    Public Sub ZoomOut(ByVal ClientX As Integer)
        If ZoomLevel = MinZoom Then Exit Sub
        If ZoomLevel > ZoomAtOneSamplePerPixel AndAlso ZoomLevel / 2 < ZoomAtOneSamplePerPixel Then
            ZoomLevel(ClientX) = ZoomAtOneSamplePerPixel
        Else
            ZoomLevel(ClientX) = ZoomLevel / 2
        End If
    End Sub

    Public Sub Zoom100Percent(ByVal ClientX As Integer)
        ZoomLevel(ClientX) = ZoomAtOneSamplePerPixel
    End Sub

    ''' <summary>
    ''' When True, right clicks no longer set or clear the loop point. Left clicks still raise
    ''' WaveClick.
    ''' </summary>
    Private _ReadOnlyMode As Boolean
    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property ReadOnlyMode() As Boolean
        Get
            Return _ReadOnlyMode
        End Get
        Set(ByVal value As Boolean)
            ' The change handler runs only when the value actually differs.
            If SetWithDiff(_ReadOnlyMode, value) Then OnReadOnlyModeChange()
        End Set
    End Property

    Private Sub OnReadOnlyModeChange()
        If ReadOnlyMode Then
            SetReadOnlyMode()
        Else
            ResetReadOnlyMode()
        End If
    End Sub

    Private Sub SetReadOnlyMode()
    End Sub

    Private Sub ResetReadOnlyMode()
    End Sub

    ''' <summary>
    ''' Rounds to the nearest multiple of 16 with Math.Round's default midpoint-to-even rule. 7
    ''' gives 0, 9 gives 16, 8 gives 0 (0.5 rounds to 0), and 24 gives 32 (1.5 rounds to 2). -1
    ''' passes through unchanged.
    ''' </summary>
    Private Function GetNearestLoopPoint(ByVal X As Integer) As Integer
        If X = -1 Then Return -1

        Dim xL As Double = X
        xL /= 16
        Dim r As Integer = Math.Round(xL)
        r *= 16
        Return r
    End Function

    Private Function IsValidLoopPoint(ByVal X As Integer) As Boolean
        ' Under implicit conversion, a nonzero remainder counts as True. The result is that only
        ' -1 and multiples of 16 count as valid.
        If X <> -1 AndAlso X Mod 16 Then Return False
        Return True
    End Function

    Private Sub ctlWaveView_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        DoPaint(e.Graphics)
    End Sub

    Private Sub ctlWaveView_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClientSizeChanged
        ' Resizing changes BaseSamplesPerPixel and MaxZoom, so the zoom is clamped again and the
        ' scrollbar rebuilt before repainting.
        ClampZoom()
        CheckForScrollbar()
        Me.Invalidate()
    End Sub

    Private Sub ctlWaveView_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

    End Sub

    Private Sub ctlWaveView_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick

    End Sub

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    <Browsable(True)> _
    <DefaultValue(True)> _
    Public Property CanSetLoopPoint() As Boolean = True

    Private Sub ctlWaveView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Right click sets the loop point only when that is allowed and the control is not
        ' read-only. A right click that fails these checks falls through and does nothing, because
        ' the ElseIf only accepts the left button.
        If CanSetLoopPoint AndAlso e.Button = System.Windows.Forms.MouseButtons.Right AndAlso Not ReadOnlyMode Then
            If Keyboard.CtrlKeyDown Then
                ' IsLooped writes the field directly and raises nothing, so the Invalidate and
                ' LoopChanged that follow cover this path.
                IsLooped = False
                Me.Invalidate()
                RaiseEvent LoopChanged(Me, EventArgs.Empty)
            Else
                ' The click column is rounded to the nearest sample, and the LoopSample setter
                ' then snaps it to a multiple of 16.
                LoopSample = ClientXToSample(e.Location.X, True)
            End If
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Left Then
            RaiseEvent WaveClick(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub ctlWaveView_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        ' Clamps the pointer into the wave width, so the column handed to SetZoom always lies on
        ' screen.
        Dim Location As Integer = Math.Max(0, Math.Min(WaveClientSize.Width - 1, e.Location.X))
        If e.Delta > 0 Then
            ZoomIn(Location)
        ElseIf e.Delta < 0 Then
            ZoomOut(Location)
        End If
    End Sub

    Private Sub ctlWaveView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

    End Sub

    Private Sub HorzScrollbar_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HorzScrollbar.ValueChanged
        ' Every scroll repaints, because DoPaint reads the scroll value directly.
        Me.Invalidate()
        RaiseEvent ScrollValueChanged(Me, EventArgs.Empty)
    End Sub

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property WavePen() As Pen
        Set(ByVal value As Pen)
            _WavePen = value
            Me.Invalidate()
        End Set
        Get
            Return _WavePen
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property CenterLinePen() As Pen
        Set(ByVal value As Pen)
            _CenterLinePen = value
            Me.Invalidate()
        End Set
        Get
            Return _CenterLinePen
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property LoopLinePen() As Pen
        Set(ByVal value As Pen)
            _LoopLinePen = value
            Me.Invalidate()
        End Set
        Get
            Return _LoopLinePen
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property PlaybackLinePen() As Pen
        Set(ByVal value As Pen)
            _PlaybackLinePen = value
            Me.Invalidate()
        End Set
        Get
            Return _PlaybackLinePen
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property WaveColor() As Color
        Set(ByVal value As Color)
            ' The existing pen is disposed and replaced only when the color really changes.
            ' Assigning through WavePen also repaints.
            If WavePen IsNot Nothing Then
                If WavePen.Color <> value Then
                    WavePen.Dispose()
                    WavePen = New Pen(value)
                End If
            Else
                WavePen = New Pen(value)
            End If
        End Set
        Get
            ' With no pen, the getter falls through to the default Color value.
            If WavePen IsNot Nothing Then
                Return WavePen.Color
            End If
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property CenterLineColor() As Color
        Set(ByVal value As Color)
            If CenterLinePen IsNot Nothing Then
                If CenterLinePen.Color <> value Then
                    CenterLinePen.Dispose()
                    CenterLinePen = New Pen(value)
                End If
            Else
                CenterLinePen = New Pen(value)
            End If
        End Set
        Get
            If CenterLinePen IsNot Nothing Then
                Return CenterLinePen.Color
            End If
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property LoopLineColor() As Color
        Set(ByVal value As Color)
            If LoopLinePen IsNot Nothing Then
                If LoopLinePen.Color <> value Then
                    LoopLinePen.Dispose()
                    LoopLinePen = New Pen(value)
                End If
            Else
                LoopLinePen = New Pen(value)
            End If
        End Set
        Get
            If LoopLinePen IsNot Nothing Then
                Return LoopLinePen.Color
            End If
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property PlaybackLineColor() As Color
        Set(ByVal value As Color)
            If PlaybackLinePen IsNot Nothing Then
                If PlaybackLinePen.Color <> value Then
                    PlaybackLinePen.Dispose()
                    PlaybackLinePen = New Pen(value)
                End If
            Else
                PlaybackLinePen = New Pen(value)
            End If
        End Set
        Get
            If PlaybackLinePen IsNot Nothing Then
                Return PlaybackLinePen.Color
            End If
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property SkipFirstBlock() As Boolean
        Set(ByVal value As Boolean)
            _SkipFirstBlock = value
            Me.Invalidate()
        End Set
        Get
            Return _SkipFirstBlock
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property LoopSample() As Integer
        Set(ByVal value As Integer)
            ' -1 is kept as the "no loop" value, and every other value is snapped to a multiple of
            ' 16. An unchanged result neither repaints nor raises LoopChanged.
            Dim NewValue As Integer = GetNearestLoopPoint(value)
            If value = -1 Then
                NewValue = -1
            Else
                NewValue = GetNearestLoopPoint(value)
            End If
            If SetWithDiff(_LoopSample, NewValue) Then
                If Not IsValidLoopPoint(NewValue) Then Throw New NotSupportedException("Not a valid loop point")
                Me.Invalidate()
                RaiseEvent LoopChanged(Me, EventArgs.Empty)
            End If
        End Set
        Get
            ' Reading throws if the stored value is neither -1 nor a multiple of 16.
            If Not IsValidLoopPoint(_LoopSample) Then Throw New NotSupportedException("Not a valid loop point")
            Return _LoopSample
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property IsLooped() As Boolean
        Set(ByVal value As Boolean)
            ' True places the loop at sample 0 and False clears it. The field is written directly,
            ' with no repaint or event.
            If value Then
                _LoopSample = 0
            Else
                _LoopSample = -1
            End If
        End Set
        Get
            Return (_LoopSample <> -1)
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property PlaybackSample() As Integer
        Set(ByVal value As Integer)
            ' Only repaints on a real change. No event is raised, so updating the playback
            ' position often costs only an invalidate.
            If Diff(_PlaybackSample, value) Then
                _PlaybackSample = value
                Me.Invalidate()
            End If
        End Set
        Get
            Return _PlaybackSample
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property IsPlaying() As Boolean
        Set(ByVal value As Boolean)
            ' Writes the field directly. True moves the playback line to sample 0 and False hides
            ' it, with no repaint.
            If value Then
                _PlaybackSample = 0
            Else
                _PlaybackSample = -1
            End If
        End Set
        Get
            Return (_PlaybackSample <> -1)
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property ZoomLevel() As Single
        Set(ByVal value As Single)
            ' The plain setter keeps the sample under client column 0, which is the left edge,
            ' fixed.
            SetZoom(value, 0)
        End Set
        Get
            Return _ZoomLevel
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Private ReadOnly Property MaxZoom() As Single
        Get
            ' At this level PixelsPerSample equals 32. With a base of 20 samples per pixel, that
            ' is zoom 640.
            Return BaseSamplesPerPixel * MaxPixelsPerSample
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public WriteOnly Property ZoomLevel(ByVal ClientX As Integer) As Single
        Set(ByVal value As Single)
            ' Keeps the sample under ClientX in place, which is what the mouse-wheel zoom relies
            ' on.
            SetZoom(value, ClientX)
        End Set
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Private ReadOnly Property ZoomAtOneSamplePerPixel() As Single
        Get
            ' At this zoom SamplesPerPixel is exactly 1, and DoPaint still draws column envelopes
            ' there.
            Return BaseSamplesPerPixel
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property SamplesPerPixel() As Single
        Get
            Return BaseSamplesPerPixel / ZoomLevel
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property BaseSamplesPerPixel() As Single
        Get
            If IsWaveDataPresent Then
                ' Uses the full client width, not the wave area, so zoom 1 fits every sample
                ' across the control. With 10000 samples and a width of 500, the base is 20.
                Return (NumSamples / Me.ClientSize.Width)
            Else
                Return 1
            End If
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property PixelsPerSample() As Single
        Get
            ' The inverse of SamplesPerPixel. With a base of 20 and zoom 80, each sample spans 4
            ' pixels.
            Return (ZoomLevel / BaseSamplesPerPixel)
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property ScrollbarVisible() As Boolean
        Get
            ' The scrollbar shows only when there is data and the zoom is above 1. At zoom 1 the
            ' whole wave already fits.
            Return (IsWaveDataPresent AndAlso ZoomLevel > MinZoom)
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Private ReadOnly Property WaveClientSize() As Size
        Get
            If ScrollbarVisible Then
                ' Takes the scrollbar's height off the drawing area while the scrollbar is shown,
                ' so the wave is not painted under it.
                Return New Size(Me.ClientSize.Width, Me.ClientSize.Height - HorzScrollbar.Height)
            Else
                Return Me.ClientSize
            End If
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Private ReadOnly Property WaveClientRect() As Rectangle
        Get
            If ScrollbarVisible Then
                Return New Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y, Me.ClientRectangle.Width, Me.ClientRectangle.Height - HorzScrollbar.Height)
            Else
                Return Me.ClientRectangle
            End If
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Private ReadOnly Property IsWaveDataPresent() As Boolean
        Get
            Return (WaveData IsNot Nothing AndAlso NumSamples > 0)
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property NumSamples() As Integer
        Get
            If _WaveData IsNot Nothing Then Return (_WaveData.Length)
            Return 0
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property SamplesVisible() As Single
        Get
            Return (SamplesPerPixel * WaveClientSize.Width)
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property WavePixelWidth() As Integer
        Get
            ' Full width of the wave in pixels at the current zoom. This is the range the
            ' scrollbar covers.
            Return Math.Floor(NumSamples / SamplesPerPixel)
        End Get
    End Property

    ''' <summary>
    ''' Converts between wave pixels and samples without the scroll offset. At 5 samples per pixel,
    ''' pixel 120 maps to sample 600.
    ''' </summary>
    Public ReadOnly Property XToSample(ByVal X As Integer) As Integer
        Get
            Return Math.Floor(X * SamplesPerPixel)
        End Get
    End Property

    Public ReadOnly Property SampleToX(ByVal Sample As Integer) As Integer
        Get
            Return Math.Floor(Sample / SamplesPerPixel)
        End Get
    End Property

    Public ReadOnly Property ClientXToSample(ByVal X As Integer, Optional ByVal Round As Boolean = False) As Integer
        Get
            ' Adds the scroll offset first. At 5 samples per pixel and scroll 100, client x 20
            ' maps to sample 600, and SampleToClientX(600) gives 20 back.
            If Round Then Return Math.Round((X + HorzScrollbar.Value) * SamplesPerPixel)
            Return Math.Floor((X + HorzScrollbar.Value) * SamplesPerPixel)
        End Get
    End Property

    Public ReadOnly Property SampleToClientX(ByVal Sample As Integer, Optional ByVal Round As Boolean = False) As Integer
        Get
            ' Round uses the midpoint-to-even rule. Without it, Floor puts a sample in the column
            ' that contains it.
            If Round Then Return Math.Round(Sample / SamplesPerPixel) - HorzScrollbar.Value
            Return Math.Floor(Sample / SamplesPerPixel) - HorzScrollbar.Value
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property WavePixelWidthF() As Single
        Get
            ' Unrounded variants for callers that need fractional positions. They follow the same
            ' formulas as the integer versions above.
            Return (NumSamples / SamplesPerPixel)
        End Get
    End Property

    Public ReadOnly Property XToSampleF(ByVal X As Single) As Single
        Get
            Return X * SamplesPerPixel
        End Get
    End Property

    Public ReadOnly Property SampleToXF(ByVal Sample As Single) As Single
        Get
            Return Sample / SamplesPerPixel
        End Get
    End Property

    Public ReadOnly Property ClientXToSampleF(ByVal X As Single) As Single
        Get
            Return (X + HorzScrollbar.Value) * SamplesPerPixel
        End Get
    End Property

    Public ReadOnly Property SampleToClientXF(ByVal Sample As Single) As Single
        Get
            Return (Sample / SamplesPerPixel) - HorzScrollbar.Value
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property MaxScroll() As Integer
        Get
            ' This is the largest scroll value a user can reach, since a Windows Forms scrollbar
            ' stops at Maximum - LargeChange + 1. With Maximum 1999 and LargeChange 500, that is
            ' 1500.
            Return Math.Min(HorzScrollbar.Maximum, (HorzScrollbar.Maximum - HorzScrollbar.LargeChange) + 1)
        End Get
    End Property

End Class
End Namespace
