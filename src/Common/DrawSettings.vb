Imports System.Drawing.Drawing2D

Namespace Common
    ''' <summary>
    ''' The quality settings of a Graphics, saved and restored by PushDrawSettings/PopDrawSettings.
    ''' </summary>
    Public Class DrawSettings
        ''' <summary>
        ''' Only these four quality settings are captured. Clip region, transform and the other
        ''' Graphics state are not saved or restored.
        ''' </summary>
        Public Property CompositingQuality As CompositingQuality
        Public Property InterpolationMode As InterpolationMode
        Public Property PixelOffsetMode As PixelOffsetMode
        Public Property SmoothingMode As SmoothingMode

        ''' <summary>
        ''' Copies the four current values into a new object, so later changes to g do not alter the
        ''' snapshot.
        ''' </summary>
        Public Shared Function FromGraphics(ByVal g As Graphics) As DrawSettings
            Return New DrawSettings With {.CompositingQuality = g.CompositingQuality, .InterpolationMode = g.InterpolationMode,
                                          .PixelOffsetMode = g.PixelOffsetMode, .SmoothingMode = g.SmoothingMode}
        End Function

        ''' <summary>
        ''' Writes back every captured value. Calling this with the result of an earlier
        ''' FromGraphics on the same g returns those four settings to what they were.
        ''' </summary>
        Public Sub ApplyToGraphics(ByVal g As Graphics)
            g.CompositingQuality = CompositingQuality
            g.InterpolationMode = InterpolationMode
            g.PixelOffsetMode = PixelOffsetMode
            g.SmoothingMode = SmoothingMode
        End Sub
    End Class
End Namespace
