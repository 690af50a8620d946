' Holds a colour as hue, saturation, lightness and alpha and converts it to and from
' System.Drawing.Color. The Color constructor and the FromRGB overloads derive H, S and L from the
' RGB bytes. ToColor rebuilds RGB, and the string methods format the components as degrees and
' percent or on a 0–240 scale. H is a fraction of a turn, not degrees, so 0.5 means 180°.
Imports System.Drawing
Namespace Controls
<Diagnostics.DebuggerDisplay("H:{H} S:{S} L:{L} A:{A}")>
Public Class HSL
    ''' <summary>
    ''' FROM 0 TO 1 EXCLUSIVE
    ''' </summary>
    Public Property H As Double
    ''' <summary>
    ''' 0 TO 1 INCLUSIVE
    ''' </summary>
    Public Property S As Double
    ''' <summary>
    ''' 0 TO 1 INCLUSIVE
    ''' </summary>
    Public Property L As Double
    ''' <summary>
    ''' 0 TO 255 INCLUSIVE
    ''' </summary>
    Public Property A As Double

    Public Sub New(ByVal RGB As Color)
        A = RGB.A
        Dim max As Double, min As Double, c As Double, r As Double, g As Double, b As Double

        r = RGB.R / 255
        g = RGB.G / 255
        b = RGB.B / 255

        max = Math.Max(r, Math.Max(g, b))
        min = Math.Min(r, Math.Min(g, b))
        c = max - min

        L = (max + min) / 2

        If c = 0 Then
            S = 0
        Else
            ' When c > 0, L lies strictly between 0 and 1, so the divisor is never 0. For pure red
            ' (255,0,0): max 1, min 0, c 1, L 0.5, S = 1/1 = 1, H = 0.
            S = c / (1 - Math.Abs(2 * L - 1))
        End If
        If c = 0 Then
            H = 0
        ElseIf max = r Then
            ' VB Mod keeps the dividend's sign, so this is negative when g < b. Magenta
            ' (255,0,255) gives -1/6, which the wrap below turns into 5/6.
            H = (((g - b) / c) Mod 6) / 6
        ElseIf max = g Then
            H = (((b - r) / c) + 2) / 6
        ElseIf max = b Then
            H = (((r - g) / c) + 4) / 6
        End If
        If H < 0 Then H = 1 + H
    End Sub

    Public Sub New(ByVal H As Double, ByVal S As Double, ByVal L As Double)
        Me.New(H, S, L, 255)
    End Sub

    Public Sub New(ByVal H As Double, ByVal S As Double, ByVal L As Double, ByVal A As Double)
        Me.H = H
        Me.S = S
        Me.L = L
        Me.A = A
    End Sub

    Public Shared Function FromRGB(ByVal R As Byte, ByVal G As Byte, ByVal B As Byte) As HSL
        Return FromRGB(R, G, B, 255)
    End Function

    Public Shared Function FromRGB(ByVal R As Byte, ByVal G As Byte, ByVal B As Byte, ByVal A As Byte) As HSL
        Return New HSL(Color.FromArgb(A, R, G, B))
    End Function

    ''' <summary>
    ''' h1 picks the 60° sector of H. H = 1 gives h1 = 6 and throws, and any other H outside [0,1)
    ''' matches no branch, leaving r, g and b at 0. For example, H 0.5, S 1, L 0.5 gives c 1, x 1, m
    ''' 0 and h1 3, so r 0, g 1, b 1, which is (0,255,255).
    ''' </summary>
    Public Function ToColor() As Color
        Dim c As Double = (1 - Math.Abs(2 * L - 1)) * S,
            h6 As Double,
            x As Double = c * (1 - Math.Abs(((H * 6) Mod 2) - 1)),
            h1 As Integer,
            r As Double,
            g As Double,
            b As Double,
            m As Double,
            red As Integer,
            green As Integer,
            blue As Integer
        m = L - c / 2
        h6 = H * 6
        h1 = Math.Floor(h6)

        If h1 = 0 Then
            r = c + m
            g = x + m
            b = 0 + m
        ElseIf h1 = 1 Then
            r = x + m
            g = c + m
            b = 0 + m
        ElseIf h1 = 2 Then
            r = 0 + m
            g = c + m
            b = x + m
        ElseIf h1 = 3 Then
            r = 0 + m
            g = x + m
            b = c + m
        ElseIf h1 = 4 Then
            r = x + m
            g = 0 + m
            b = c + m
        ElseIf h1 = 5 Then
            r = c + m
            g = 0 + m
            b = x + m
        ElseIf h1 = 6 Then
            Throw New Exception()
        End If

        ' Floor, not rounding: 0.999 × 255 = 254.7 becomes 254.
        red = Limit(Math.Floor(r * 255), 0, 255)
        green = Limit(Math.Floor(g * 255), 0, 255)
        blue = Limit(Math.Floor(b * 255), 0, 255)

        Return Color.FromArgb(A, red, green, blue)
    End Function

    Public Function ToHslString() As String
        Dim hue, sat, lum As Integer
        hue = Math.Floor(H * 360)
        sat = Math.Floor(S * 100)
        lum = Math.Floor(L * 100)
        Return "H:" & hue.ToString & "° S:" & sat.ToString & "% L:" & lum.ToString & "%"
    End Function

    Public Function ToHslString2() As String
        Dim hue, sat, lum As Integer
        ' All three are scaled to 0–240, so H 0.5 prints as 120 and L 1 prints as 240.
        hue = Math.Floor(H * 240)
        sat = Math.Floor(S * 240)
        lum = Math.Floor(L * 240)
        Return "H:" & hue.ToString & " S:" & sat.ToString & " L:" & lum.ToString
    End Function

    Public Function ToRgbString() As String
        Dim clr As Color
        clr = ToColor()
        Return "R:" & clr.R.ToString & " G:" & clr.G.ToString & " B:" & clr.B.ToString
    End Function
End Class
End Namespace
