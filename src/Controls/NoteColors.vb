' Builds a note drawing palette from one base color. The color is converted to HSL, and its
' lightness is clamped and reshaped into midtone, shadow and highlight levels while hue and
' saturation are kept. Each level then becomes a brush or pen. The second constructor does the
' same and then replaces the alpha of the three colors with a caller factor; MakeAlphaCopy reruns
' it from the stored base color, and every instance creates its own brush and pen objects.
Namespace Controls
Public Class NoteColors

#Region " Constants "

    ''' <summary>
    ''' Lightness bounds for the midtone (M), shadow (L) and highlight (H) levels, each on the 0-1
    ''' HSL scale.
    ''' </summary>
    Private Const MinLM As Double = 0.25
    Private Const MaxLM As Double = 0.75
    Private Const MinLL As Double = 0
    Private Const MaxLL As Double = 0.35
    Private Const MinLH As Double = 0.65
    Private Const MaxLH As Double = 1

    ''' <summary>
    ''' The shadow is the midtone lightness scaled down by L1Factor; the highlight moves L3Factor of
    ''' the remaining distance from the midtone toward full lightness.
    ''' </summary>
    Private Const L1Factor As Double = 0.6
    Private Const L3Factor As Double = 0.85

#End Region

#Region " Variables "

    Private _FillBrush As Brush
    Private _GhostFillBrush As Brush
    Private _BorderPen As Pen
    Private _TextBrush As Brush
    Private _TextShadowBrush As Brush
    Private _BaseColor As Color

#End Region

    Public Property FillBrush() As Brush
        Get
            Return _FillBrush
        End Get
        Set(ByVal value As Brush)
            _FillBrush = value
        End Set
    End Property
    Public Property GhostFillBrush() As Brush
        Get
            Return _GhostFillBrush
        End Get
        Set(ByVal value As Brush)
            _GhostFillBrush = value
        End Set
    End Property
    Public Property BorderPen() As Pen
        Get
            Return _BorderPen
        End Get
        Set(ByVal value As Pen)
            _BorderPen = value
        End Set
    End Property
    Public Property TextBrush() As Brush
        Get
            Return _TextBrush
        End Get
        Set(ByVal value As Brush)
            _TextBrush = value
        End Set
    End Property
    Public Property TextShadowBrush() As Brush
        Get
            Return _TextShadowBrush
        End Get
        Set(ByVal value As Brush)
            _TextShadowBrush = value
        End Set
    End Property
    Public Property BaseColor() As Color
        Get
            Return _BaseColor
        End Get
        Set(ByVal value As Color)
            _BaseColor = value
        End Set
    End Property

#Region " Constructors "

    Public Sub New(ByVal Color As Color)
        Me.BaseColor = Color
        Dim text_hsl As New HSL(Color)
        Dim midtone_hsl, shadow_hsl, hilight_hsl As HSL
        Dim midtone, shadow, hilight As Color
        ' Worked example: base lightness 0.9 gives L2 = 0.75 (capped), L1 = min(0.35, 0.45) = 0.35
        ' and L3 = 0.75 + 0.85 * 0.25 = 0.9625. Base lightness 0.1 gives L2 = 0.25, L1 = 0.15 and
        ' L3 = 0.8875, so the shadow is always at or below 0.35 and the highlight at or above
        ' 0.65.
        Dim L2 As Double = Math.Min(MaxLM, Math.Max(MinLM, text_hsl.L))
        Dim L1 As Double = Math.Min(MaxLL, Math.Max(MinLL, L2 * L1Factor))
        Dim L3 As Double = Math.Min(MaxLH, Math.Max(MinLH, L2 + (L3Factor) * (1 - L2)))
        ' The base color's hue, saturation and alpha are passed to all three levels; only
        ' lightness differs.
        midtone_hsl = New HSL(text_hsl.H, text_hsl.S, L2, text_hsl.A)
        shadow_hsl = New HSL(text_hsl.H, text_hsl.S, L1, text_hsl.A)
        hilight_hsl = New HSL(text_hsl.H, text_hsl.S, L3, text_hsl.A)
        midtone = midtone_hsl.ToColor
        shadow = shadow_hsl.ToColor
        hilight = hilight_hsl.ToColor
        Me.FillBrush = New SolidBrush(midtone)
        Me.BorderPen = New Pen(shadow)
        Me.TextBrush = New SolidBrush(hilight)
        Me.TextShadowBrush = New SolidBrush(shadow)
        ' The ghost fill sets the midtone's alpha to 24 out of 255, giving a faint version of the
        ' fill.
        Me.GhostFillBrush = New SolidBrush(Color.FromArgb(24, midtone))
    End Sub

    Public Sub New(ByVal Color As Color, ByVal AlphaFactor As Single)
        Me.BaseColor = Color
        ' The factor is clamped to 0-1 before scaling, so 0.5 gives Floor(127.5) = 127 and any
        ' factor above 1 gives 255.
        AlphaFactor = Math.Min(1.0, Math.Max(0.0, AlphaFactor))
        Dim Alpha As Byte = Math.Floor(AlphaFactor * 255.0)
        Dim text_hsl As New HSL(Color)
        Dim midtone_hsl, shadow_hsl, hilight_hsl As HSL
        Dim midtone, shadow, hilight As Color
        Dim final_midtone, final_shadow, final_hilight As Color
        Dim L2 As Double = Math.Min(MaxLM, Math.Max(MinLM, text_hsl.L))
        Dim L1 As Double = Math.Min(MaxLL, Math.Max(MinLL, L2 * L1Factor))
        Dim L3 As Double = Math.Min(MaxLH, Math.Max(MinLH, L2 + (L3Factor) * (1 - L2)))
        midtone_hsl = New HSL(text_hsl.H, text_hsl.S, L2, text_hsl.A)
        shadow_hsl = New HSL(text_hsl.H, text_hsl.S, L1, text_hsl.A)
        hilight_hsl = New HSL(text_hsl.H, text_hsl.S, L3, text_hsl.A)
        midtone = midtone_hsl.ToColor
        shadow = shadow_hsl.ToColor
        hilight = hilight_hsl.ToColor
        final_midtone = Color.FromArgb(Alpha, midtone.R, midtone.G, midtone.B)
        final_shadow = Color.FromArgb(Alpha, shadow.R, shadow.G, shadow.B)
        final_hilight = Color.FromArgb(Alpha, hilight.R, hilight.G, hilight.B)
        Me.FillBrush = New SolidBrush(final_midtone)
        Me.BorderPen = New Pen(final_shadow)
        Me.TextBrush = New SolidBrush(final_hilight)
        Me.TextShadowBrush = New SolidBrush(final_shadow)
        ' FromArgb(24, ...) overrides Alpha here, so the ghost fill stays at 24 whatever
        ' AlphaFactor is.
        Me.GhostFillBrush = New SolidBrush(Color.FromArgb(24, final_midtone))
    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds from BaseColor rather than from the current brushes, so fading does not compound: a
    ''' 0.5 copy made from a 0.2 copy is simply at 0.5.
    ''' </summary>
    Public Function MakeAlphaCopy(ByVal AlphaFactor As Single) As NoteColors
        Return New NoteColors(Me.BaseColor, AlphaFactor)
    End Function

End Class
End Namespace
