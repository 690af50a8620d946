Imports System.Drawing.Drawing2D

Namespace Controls

''' <summary>
''' EventArgs of the <see cref="ctlPianoKeys.PianoKeyDown"/> event.
''' </summary>
''' <remarks></remarks>
Public Class PianoKeyDownEventArgs
    Inherits EventArgs


    ''' <summary>
    ''' Key counts from the lowest C at the left edge (0–95). Note is that key counted from middle
    ''' C, negative below it, and Velocity runs from 0 at the key's top to 1 at its bottom.
    ''' </summary>
    Public Property Key As PianoKeys
    Public Property Velocity As Double
    Public Property Note As Integer

End Class
''' <summary>
''' EventArgs of the <see cref="ctlPianoKeys.PianoKeyUp"/> event.
''' </summary>
''' <remarks></remarks>
Public Class PianoKeyUpEventArgs
    Inherits EventArgs


    Public Property Key As PianoKeys
    Public Property Note As Integer

End Class

Partial Public Class ctlPianoKeys

#Region "Classes and whatnot"

    ''' <summary>
    ''' Delegate of the <see cref="ctlPianoKeys.PianoKeyDown"/> event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Delegate Sub PianoKeyDownEventHandler(ByVal sender As Object, ByVal e As PianoKeyDownEventArgs)
    ''' <summary>
    ''' Delegate of the <see cref="ctlPianoKeys.PianoKeyUp"/> event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Delegate Sub PianoKeyUpEventHandler(ByVal sender As Object, ByVal e As PianoKeyUpEventArgs)

#End Region

#Region "Events"

    ''' <summary>
    ''' Occurs when the user presses a key of the piano control.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event PianoKeyDown As PianoKeyDownEventHandler
    ''' <summary>
    ''' Occurs when the user releases a key of the piano control.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event PianoKeyUp As PianoKeyUpEventHandler

#End Region

#Region "Constants"

    ''' <summary>
    ''' Minimum octaves the control can display at once.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const MinOctaves As Integer = 1
    ''' <summary>
    ''' Maximum octaves the control can display at once.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const MaxOctaves As Integer = 8
    ''' <summary>
    ''' Default value for <see cref="ctlPianoKeys.KeyWidth"/>.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const DefaultKeyWidth As Integer = 24

    ''' <summary>
    ''' Black keys are 5/8 of a white key's width and 4/7 of the height: 15 px at KeyWidth 24 and 45
    ''' px at client height 80.
    ''' </summary>
    Private Const BlackKeyFractionX As Double = 5 / 8
    Private Const BlackKeyFractionY As Double = 4 / 7

#End Region

    ''' <summary>
    ''' Raises the <see cref="ctlPianoKeys.PianoKeyDown"/> event.
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <param name="Velocity"></param>
    ''' <remarks></remarks>
    Private Sub RaisePianoKeyDown(ByVal Key As PianoKeys, ByVal Velocity As Double)
        ' Note uses the octave count at the time of raising.
        Dim e As New PianoKeyDownEventArgs
        e.Key = Key
        e.Note = KeyToEffectiveNote(Key)
        e.Velocity = Velocity
        RaiseEvent PianoKeyDown(Me, e)
    End Sub
    ''' <summary>
    ''' Raises the <see cref="ctlPianoKeys.PianoKeyUp"/> event.
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <remarks></remarks>
    Private Sub RaisePianoKeyUp(ByVal Key As PianoKeys)
        Dim e As New PianoKeyUpEventArgs
        e.Key = Key
        e.Note = KeyToEffectiveNote(Key)
        RaiseEvent PianoKeyUp(Me, e)
    End Sub

    ''' <summary>
    ''' Returns the key that is the -- white(!) -- key at step <paramref name="Step"/>.
    ''' </summary>
    ''' <param name="Step">A 0-based index of white keys: 0 is the lowest C, 1 is the first (leftmost) D, etc.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function StepToWhiteKey(ByVal [Step] As Integer) As PianoKeys
        'Octave of the step
        Dim octave As Integer = Math.Floor([Step] / 7)
        'White key index of current octave
        Dim whiteIndex As Integer = [Step] Mod 7
        Dim k As PianoKeys = PianoKeys.None
        ' Semitone offsets of the seven white keys. For example, step 9 gives octave 1 and index
        ' 2, so 4 + 12 = 16. Negative steps keep a negative Mod, match no case and stay None.
        Select Case whiteIndex
            Case 0 : k = 0 + (octave * 12) 'C0
            Case 1 : k = 2 + (octave * 12) 'D0
            Case 2 : k = 4 + (octave * 12) 'E0
            Case 3 : k = 5 + (octave * 12) 'F0
            Case 4 : k = 7 + (octave * 12) 'G0
            Case 5 : k = 9 + (octave * 12) 'A0
            Case 6 : k = 11 + (octave * 12) 'B0
        End Select
        ' Step 56 and above map to 96 or more and become None.
        If Not IsValidKey(k) Then Return PianoKeys.None
        Return k
    End Function
    ''' <summary>
    ''' Returns the key that is the -- black(!) -- key at step <paramref name="Step"/>.
    ''' </summary>
    ''' <param name="Step">A 0-based index of white key steps: 0 is the lowest C#, 1 is the first (leftmost) D#, etc.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function StepToBlackKey(ByVal [Step] As Integer) As PianoKeys
        'Octave of the step
        Dim octave As Integer = Math.Floor([Step] / 7)
        'White key index of current octave
        Dim whiteIndex As Integer = [Step] Mod 7
        Dim k As PianoKeys = PianoKeys.None
        ' Each step names the white key left of the black key. Indexes 2 (E) and 6 (B) match no
        ' case and return None.
        Select Case whiteIndex
            Case 0 : k = 1 + (octave * 12) 'C#0
            Case 1 : k = 3 + (octave * 12) 'D#0
                'skip 2
            Case 3 : k = 6 + (octave * 12) 'F#0
            Case 4 : k = 8 + (octave * 12) 'G#0
            Case 5 : k = 10 + (octave * 12) 'A#0
        End Select
        If Not IsValidKey(k) Then Return PianoKeys.None
        Return k
    End Function

    ''' <summary>
    ''' Returns the key that is associated with the point <paramref name="Coords"/> on the control.
    ''' </summary>
    ''' <param name="Coords">Coordinates that would be, e. g., <see cref="MouseEventArgs.Location"/>.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' If <paramref name="Coords"/> is not located on the control, 
    ''' <see cref="PianoKeys.None"/> is returned.
    ''' Otherwise, the key next to <paramref name="Coords"/> is returned.
    ''' </remarks>
    Private Function PointToKey(ByVal Coords As Point) As PianoKeys
        If Not Me.ClientRectangle.Contains(Coords) Then Return PianoKeys.None

        'ClickedKey is the key that is origin of our following "guess", 
        'even if ClickedKey is not a white key (we'll change ClickedKey later
        'if conditions are fufilled).
        Dim ClickedKey As PianoKeys
        'ClickedStep is the 0-based index of the ClickedKey, which will be white or not.
        Dim ClickedStep As Integer

        Dim x As Integer = Coords.X
        Dim y As Integer = Coords.Y
        'Compute ClickedStep by taking the first white key at click index
        ClickedStep = Math.Floor(x / KeyWidth)
        'ClickedKey is the first white key at that step
        ClickedKey = StepToWhiteKey(ClickedStep)
        If y <= BlackKeyHeight Then
            ' Computed the same way as in OnPaint, so keep both in step or clicks will miss the
            ' drawn black keys. With KeyWidth 24, BlackKeyWidth is 15 and 15 / 2 = 7.5 rounds to 8
            ' on assignment. That makes wRight 16, so each black key covers x 16–31 relative to
            ' the white key on its left.
            Dim wLeft As Integer = BlackKeyWidth / 2
            Dim wRight As Integer = KeyWidth - wLeft
            ' Left of the first black key dx is negative, and VB's Mod keeps the sign, so dxMod
            ' passes the test below. Math.Floor then gives step -1, which maps to None and keeps
            ' the white key.
            Dim dx As Integer = x - wRight
            Dim dxMod As Integer = dx Mod KeyWidth
            'dxMod is now the distance of the point from the left edge of the black key.

            'is the point within the black key?
            If dxMod <= BlackKeyWidth Then
                'Therefore, the black key is hit.
                'Recompute the step for black keys from dx.
                Dim BlackStep As Integer = Math.Floor(dx / KeyWidth)
                Dim BlackKey = StepToBlackKey(BlackStep)
                ' Steps at E and B give None, so a click in the gap between black keys stays on
                ' the white key.
                If BlackKey <> PianoKeys.None Then ClickedKey = BlackKey
            End If
        End If
        Return ClickedKey
    End Function
    ''' <summary>
    ''' Translates <paramref name="Key"/> to its effective note.
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <returns></returns>
    ''' <remarks>The note is counted from the middle C.</remarks>
    Private Function KeyToEffectiveNote(ByVal Key As PianoKeys) As Integer
        ' With 3 octaves middle C is key 12, so key 14 gives note 2 and key 0 gives -12. The
        ' result shifts whenever the octave count changes.
        Return Key - MiddleCKeyIndex
    End Function
    ''' <summary>
    ''' Translates <paramref name="Note"/> to its key. Inverses <see cref="ctlPianoKeys.KeyToEffectiveNote"/>.
    ''' </summary>
    ''' <param name="Note"></param>
    ''' <returns></returns>
    ''' <remarks>If <paramref name="Note"/> is invalid, <see cref="PianoKeys.None"/> is returned.</remarks>
    Private Function EffectiveNoteToKey(ByVal Note As Integer) As PianoKeys
        ' With 3 octaves, note -13 gives key -1 and returns None.
        Dim k As PianoKeys = Note + MiddleCKeyIndex
        If Not IsValidKey(k) Then Return PianoKeys.None
        Return k
    End Function
    ''' <summary>
    ''' Returns a velocity for a <see cref="PianoKeys"/> object independent of key width.
    ''' </summary>
    ''' <param name="Y">The Y coordinate calculated from the top of the control.</param>
    ''' <param name="Key">A <see cref="PianoKeys"/> object.</param>
    ''' <returns>Black keys and white keys have different heights.</returns>
    ''' <remarks></remarks>
    Private Function PointToVelocity(ByVal Y As Integer, ByVal Key As PianoKeys) As Double
        Dim KeyHeight As Integer
        If IsBlackKey(Key) Then
            KeyHeight = BlackKeyHeight
        Else
            KeyHeight = ClientSize.Height
        End If
        ' Outside the key's height the velocity is 0. At client height 80, Y 30 gives 30 / 45 ≈
        ' 0.67 on a black key and 30 / 80 = 0.375 on a white key; values grow toward the key's
        ' bottom.
        If Y < 0 Or Y > KeyHeight Then Return 0
        Return Y / KeyHeight
    End Function
    ''' <summary>
    ''' Checks if <paramref name="Key"/> is a black key.
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsBlackKey(ByVal Key As PianoKeys) As Boolean
        If Key < 0 Then Return False
        'KeyIndex is counted from the lowest C of the 0th octave
        Dim KeyIndex As PianoKeys = Key Mod 12
        Select Case KeyIndex
            Case PianoKeys.Cs0, _
                 PianoKeys.Ds0, _
                 PianoKeys.Fs0, _
                 PianoKeys.Gs0, _
                 PianoKeys.As0
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Checks if <paramref name="Key"/> is a key that could -- at some point -- be pressed.
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsValidKey(ByVal Key As PianoKeys) As Boolean
        ' 0–95 covers MaxOctaves × 12 keys, whatever number of octaves is shown.
        Return (Key >= 0 And Key < 96)
    End Function

#Region "Control-specific"

    Private _KeyWidth As Integer = DefaultKeyWidth
    ''' <summary>
    ''' Gets or sets the width of a (normal) key in pixels.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible), _
        System.ComponentModel.DefaultValue(DefaultKeyWidth), _
        System.ComponentModel.Browsable(True)> _
    Public Property KeyWidth() As Integer
        Get
            Return _KeyWidth
        End Get
        Set(ByVal Value As Integer)
            ' Octaves is recomputed from the current width at the new key width. For example,
            ' width 504 (3 octaves at 24) with KeyWidth 30 gives floor(504 / 210) = 2 octaves and
            ' a requested width of 420.
            _KeyWidth = Value
            CheckWidth()
            Me.Invalidate()
        End Set
    End Property
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
        System.ComponentModel.Browsable(False)> _
    Private ReadOnly Property BlackKeyWidth() As Integer
        Get
            Return CInt(KeyWidth * BlackKeyFractionX)
        End Get
    End Property
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.Browsable(False)> _
    Private ReadOnly Property BlackKeyHeight() As Integer
        Get
            ' Height - 1 matches the bottom edge b used in OnPaint.
            Return CInt((Me.ClientSize.Height - 1) * BlackKeyFractionY)
        End Get
    End Property
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
        System.ComponentModel.Browsable(False)> _
    Private Property PianoKeysPressed() As Generic.List(Of PianoKeys)
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
        System.ComponentModel.Browsable(False)> _
    Private Property PianoKeyMoused() As PianoKeys = PianoKeys.None
    ''' <summary>
    ''' Gets or sets the number of octaves that can be displayed at once.
    ''' </summary>
    ''' <value>Note that <paramref name="Value"/> is bound to <paramref name="MinOctaves"/> and <paramref name="MaxOctaves"/>.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible), _
        System.ComponentModel.DefaultValue(3), _
        System.ComponentModel.Browsable(True)> _
    Public Property Octaves() As Integer
        Get
            ' Width is the only stored state. With KeyWidth 24, width 500 gives floor(500 / 168) =
            ' 2, and the result is clamped to 1–8 however narrow or wide the control is.
            Return Math.Min(MaxOctaves, Math.Max(MinOctaves, Math.Floor(Me.Width / (_KeyWidth * 7))))
        End Get
        Set(ByVal Value As Integer)
            'Release all keys so the control won't be a puzzle 
            'if it initially shows the lowest octave
            ReleaseAllKeys()
            Dim NewOctaves As Integer = Math.Min(MaxOctaves, Math.Max(MinOctaves, Value))
            Dim NewWidth As Integer = NewOctaves * _KeyWidth * 7
            If SMME.Globals.SetWithDiff(Me.Width, NewWidth) Then
                Invalidate()
                Dim CurrentOctaves As Integer = Octaves
            End If
        End Set
    End Property
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property MiddleOctave() As Integer
        Get
            ' Index of the centre octave, rounding up for even counts: 1 octave gives 0, 3 gives
            ' 1, 4 gives 2 and 8 gives 4.
            Return Math.Max(0, Math.Ceiling((Octaves - 1) / 2))
        End Get
    End Property
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property MiddleCKeyIndex() As Integer
        Get
            Return MiddleOctave * 12
        End Get
    End Property

#Region "Methods"

    Public Sub New()
        Me.InitializeComponent()

        ' The list must exist before any paint or mouse event uses it.
        _PianoKeysPressed = New Generic.List(Of PianoKeys)
    End Sub

    Private Sub ctlPianoKeys_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
    End Sub

    ' ========================================================================================
    ' === USER ==============================================================================
    ' ========================================================================================

    ''' <summary>
    ''' Adds <paramref name="Key"/> to the list of currently pressed keys, refreshes and raises the <see cref="ctlPianoKeys.PianoKeyDown"/> event.
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <remarks>Also, ensures that this will only be called once per key and that <paramref name="Key"/> is a valid key.</remarks>
    Private Sub PressKey(ByVal Key As PianoKeys, ByVal Velocity As Double)
        If Not IsValidKey(Key) Then Return
        ' A repeated press first raises PianoKeyUp, so listeners always see Up before a second
        ' Down and the list holds each key once.
        If PianoKeysPressed.Contains(Key) Then
            ReleaseKey(Key, False)
        End If
        PianoKeysPressed.Add(Key)
        RaisePianoKeyDown(Key, Velocity)
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Removes <paramref name="Key"/> from the list of currently pressed keys, refreshes and raises the <see cref="ctlPianoKeys.PianoKeyUp"/> event.
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <remarks>Also, ensures that this will only be called once per key.</remarks>
    Private Sub ReleaseKey(ByVal Key As PianoKeys, Optional ByVal Invalidate As Boolean = True)
        ' Releasing a key that is not pressed does nothing and raises no event.
        If PianoKeysPressed.Contains(Key) Then
            PianoKeysPressed.Remove(Key)
            ' The mouse no longer holds this key, so MouseUp won't release it twice.
            If PianoKeyMoused = Key Then PianoKeyMoused = PianoKeys.None
            RaisePianoKeyUp(Key)
            ' Me is needed because the Invalidate parameter hides the method.
            If Invalidate Then Me.Invalidate()
        End If
    End Sub
    Private Sub ReleaseAllKeys()
        ' ToArray copies the list because ReleaseKey removes items, and changing a List during For
        ' Each throws.
        For Each k As PianoKeys In PianoKeysPressed.ToArray
            ReleaseKey(k, False)
        Next
        Me.Invalidate()
    End Sub

#End Region

    Private Sub ctlPianoKeys_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Only one key is held by the mouse; any earlier one is released before the new press.
        If PianoKeyMoused <> PianoKeys.None Then
            ReleaseKey(PianoKeyMoused)
        End If
        Dim Key As PianoKeys = PointToKey(e.Location)
        If Not IsValidKey(Key) Then Return
        Dim Vel As Double = PointToVelocity(e.Location.Y, Key)
        PianoKeyMoused = Key
        PressKey(Key, Vel)
    End Sub
    Private Sub ctlPianoKeys_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' Releases the key that was pressed, wherever the pointer is now.
        If PianoKeyMoused <> PianoKeys.None Then
            ReleaseKey(PianoKeyMoused)
        End If
    End Sub

    Private Sub ctlPianoKeys_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub
    Private Sub ctlPianoKeys_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Each size change re-applies Octaves, which releases all pressed keys.
        CheckWidth()
    End Sub

    Private Sub CheckWidth()
        ' Setting Octaves can change Width, which raises SizeChanged and re-enters here; the flag
        ' stops that recursion.
        Static Processing As Boolean = False
        If Processing Then Return
        Processing = True
        ' Reads the octave count the current width allows and writes it back, so the setter's
        ' clamping and width calculation are applied. The setter also releases every pressed key.
        Octaves = Octaves
        Processing = False
    End Sub

#End Region

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        'Bottom and Right boundaries of the control.
        Dim r As Integer = Me.ClientSize.Width - 1
        Dim b As Integer = Me.ClientSize.Height - 1
        'wLeft is half the width of a black key,
        'wRight is the offset of a black key's left edge from the left edge of its white key.
        Dim wLeft As Integer = BlackKeyWidth / 2
        Dim wRight As Integer = KeyWidth - wLeft

#Region "Routines"

#Region "Rendering white keys"

        Dim XLeft As Integer
        Dim curKey As PianoKeys

        With e.Graphics
            'reset the painting so we won't confuse us with overlays
            .Clear(Me.BackColor)
            'x is the left border of a key
            For iWhite As Integer = 0 To Math.Ceiling(r / KeyWidth)
                ' Steps run to Ceiling(r / KeyWidth) so a partial key at the right edge is filled.
                ' With r = 335 and KeyWidth 24 that is steps 0–14, and anything past the client
                ' area is clipped.
                XLeft = iWhite * KeyWidth
                curKey = StepToWhiteKey(iWhite)
                If PianoKeysPressed.Contains(curKey) Then
                    'pressed key rendering
                    .FillRectangle(Brushes.LightSlateGray, XLeft, 0, KeyWidth, b)
                    'pressed key outline
                    .DrawRectangle(Pens.Black, XLeft, 0, KeyWidth, b)
                Else
                    'normal key rendering
                    .FillRectangle(Brushes.White, XLeft, 0, KeyWidth, b)
                    'bottom border gradient
                    .DrawLine(Pens.LightGray, XLeft + 2, b - 1, XLeft + KeyWidth - 1, b - 1)
                    'right border gradient
                    .DrawLine(Pens.LightGray, XLeft + KeyWidth - 1, 1, XLeft + KeyWidth - 1, b - 1)

                    ' The mark is drawn only while middle C is not pressed.
                    If curKey = MiddleCKeyIndex Then
                        'Show a small circle at middle C to make playing the Piano easier for the user.
                        Dim radius As Single = KeyWidth / 3
                        ' With KeyWidth 24 the bounds are 8×8 at (XLeft + 8, b - 16): centred
                        ' across the key and 8 px above its bottom edge.
                        Dim doubleCY As Single = (KeyWidth - radius) / 2
                        Dim CY As Single = b - doubleCY
                        Dim y0 As Single = CY - radius
                        Dim CX As Single = XLeft + doubleCY
                        Dim x1 As Single = CX + radius
                        Dim CircleBounds As New RectangleF(CX, y0, x1 - CX, CY - y0)
                        ' Paired with PopDrawSettings below so anti-aliasing applies only to the
                        ' circle.
                        PushDrawSettings(e.Graphics, New Common.DrawSettings() With { _
                                                 .CompositingQuality = CompositingQuality.HighQuality, _
                                                 .InterpolationMode = InterpolationMode.HighQualityBilinear, _
                                                 .PixelOffsetMode = PixelOffsetMode.Half, _
                                                 .SmoothingMode = SmoothingMode.AntiAlias _
                                             })
                        .FillEllipse(Brushes.BurlyWood, CircleBounds)
                        PopDrawSettings(e.Graphics)
                    End If

                    'key outline
                    .DrawRectangle(Pens.Black, XLeft, 0, KeyWidth, b)
                End If
            Next
        End With

#End Region

#Region "Rendering black keys"

        ' Black keys are drawn after white keys so they cover the white keys' upper edges.
        With e.Graphics
            For iBlack As Integer = 0 To Math.Ceiling(r / KeyWidth)
                'White key index within the octave.
                Dim KeyIndex As Integer = iBlack Mod 7
                'jump over steps that have no black key (E and B)
                If KeyIndex = 2 Or KeyIndex = 6 Then Continue For

                ' Same offset as in PointToKey. Step 1 at KeyWidth 24 gives 24 + 16 = 40.
                Dim BlackXLeft As Integer = iBlack * KeyWidth + wRight
                Dim BlackKey As PianoKeys = StepToBlackKey(iBlack)
                If PianoKeysPressed.Contains(BlackKey) Then
                    'pressed key rendering
                    .FillRectangle(Brushes.SlateGray, BlackXLeft, 0, BlackKeyWidth, BlackKeyHeight)
                    .DrawRectangle(Pens.Black, BlackXLeft, 0, BlackKeyWidth, BlackKeyHeight)
                Else
                    'normal key rendering
                    .FillRectangle(Brushes.Black, BlackXLeft, 0, BlackKeyWidth, BlackKeyHeight)

                    'left border gradient
                    .DrawLine(Pens.DarkSlateGray, BlackXLeft + 1, 1, BlackXLeft + 1, BlackKeyHeight - 2)
                    'top border gradient
                    .DrawLine(Pens.DarkSlateGray, BlackXLeft + 1, 1, BlackXLeft + BlackKeyWidth - 2, 1)
                End If
            Next
            ' Drawn last so the outer border sits over all key edges.
            .DrawRectangle(Pens.Black, 0, 0, r, b)
        End With

#End Region

#End Region

    End Sub

    ''' <summary>
    ''' Every paint clears and redraws the whole keyboard, so buffering stays on whatever a caller
    ''' sets.
    ''' </summary>
    Protected Overrides Property DoubleBuffered() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            MyBase.DoubleBuffered = True
        End Set
    End Property

    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            ' At KeyWidth 24, width 337 allows floor(337 / 168) = 2 octaves.
            Return New Drawing.Size(337, 80)
        End Get
    End Property
End Class
End Namespace
