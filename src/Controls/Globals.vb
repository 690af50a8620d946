' Module-level helpers for the controls; HideModuleName lets callers use them without the module
' prefix.
Imports System.Drawing

Namespace Controls
<HideModuleName()> _
Public Module ControlsGlobals
    Private NoteNames() As String = {"C", "C♯", "D", "D♯", "E", "F", "F♯", "G", "G♯", "A", "A♯", "B"}

    Public Sub InitGlobals()
    End Sub

    Public Function GetNoteName(ByVal NoteValue As Integer) As String
        ' Mod keeps the sign, so negative values are wrapped into 0–11, and / is floating
        ' division, so Floor gives the octave: 61 gives "C♯5" and -1 gives "B-1".
        Dim idx As Integer = NoteValue Mod 12
        If idx < 0 Then idx += 12
        Return NoteNames(idx) & Math.Floor(NoteValue / 12).ToString()
    End Function

    Public Function DrawCursor(ByVal Cursor As System.Windows.Forms.Cursor) As Drawing.Image
        Dim bmp As New System.Drawing.Bitmap(32, 32, Imaging.PixelFormat.Format32bppArgb)
        Dim gfx As Graphics = Graphics.FromImage(bmp)
        gfx.Clear(System.Drawing.SystemColors.Control)
        ' With no cursor, the returned 32×32 bitmap is just the control-colour fill.
        If Cursor IsNot Nothing Then
            Cursor.Draw(gfx, New Rectangle(0, 0, 32, 32))
        End If
        gfx.Flush()
        gfx.Dispose()
        Return bmp
    End Function
End Module
End Namespace
