' Each class subclasses a standard Windows Forms control and changes only the parameters used to
' create its window, adding the extended style &H2000000 (WS_EX_COMPOSITED). With that style,
' Windows paints the window and all its child windows together through an off-screen buffer, which
' reduces flicker during redraws. Every override uses the same pattern: read the base
' CreateParams, set the bit, and return the result. The style is applied when the control's window
' handle is created.
Namespace InheritedControls
<Obsolete("Unused")> _
Public Class BufferedRichTextBox : Inherits RichTextBox
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            ' The base control's parameters are read first so the class, style and extended-style
            ' bits it already sets are kept; building a new CreateParams here would drop them.
            Dim _cp As CreateParams = MyBase.CreateParams
            ' OR sets only the composited bit and leaves every other extended style as it was. If
            ' the bit is already set, the value is unchanged.
            _cp.ExStyle = _cp.ExStyle Or &H2000000
            Return _cp
        End Get
    End Property
End Class
<Obsolete("Unused")> _
Public Class BufferedScrollableControl : Inherits ScrollableControl
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim _cp As CreateParams = MyBase.CreateParams
            _cp.ExStyle = _cp.ExStyle Or &H2000000
            Return _cp
        End Get
    End Property
End Class
<Obsolete("Unused")> _
Public Class BufferedPanel
    Inherits Panel
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim _cp As CreateParams = MyBase.CreateParams
            _cp.ExStyle = _cp.ExStyle Or &H2000000
            Return _cp
        End Get
    End Property
End Class
<Obsolete("Unused")> _
Public Class BufferedTableLayoutPanel
    Inherits TableLayoutPanel
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim _cp As CreateParams = MyBase.CreateParams
            _cp.ExStyle = _cp.ExStyle Or &H2000000
            Return _cp
        End Get
    End Property
End Class
<Obsolete("Unused")> _
Public Class BufferedSplitContainer
    Inherits SplitContainer
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim _cp As CreateParams = MyBase.CreateParams
            _cp.ExStyle = _cp.ExStyle Or &H2000000
            Return _cp
        End Get
    End Property
End Class
<Obsolete("Unused")> _
Public Class BufferedListView
    Inherits ListView
    ''' <summary>
    ''' The change affects only window creation, so the list view's own drawing and events behave as
    ''' in the base class.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim _cp As CreateParams = MyBase.CreateParams
            _cp.ExStyle = _cp.ExStyle Or &H2000000
            Return _cp
        End Get
    End Property
End Class
<Obsolete("Unused")> _
Public Class BufferedMenuStrip
    Inherits MenuStrip
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim _cp As CreateParams = MyBase.CreateParams
            _cp.ExStyle = _cp.ExStyle Or &H2000000
            Return _cp
        End Get
    End Property
End Class
<Obsolete("Unused")> _
Public Class BufferedPictureBox
    Inherits PictureBox
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim _cp As CreateParams = MyBase.CreateParams
            _cp.ExStyle = _cp.ExStyle Or &H2000000
            Return _cp
        End Get
    End Property
End Class
<Obsolete("Unused")> _
Public Class BufferedTextBox
    Inherits TextBox
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim _cp As CreateParams = MyBase.CreateParams
            _cp.ExStyle = _cp.ExStyle Or &H2000000
            Return _cp
        End Get
    End Property
End Class
<Obsolete("Unused")> _
Public Class BufferedWebBrowser
    Inherits WebBrowser
    ''' <summary>
    ''' As with the other controls, the composited style goes on the host window the WebBrowser
    ''' control creates.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim _cp As CreateParams = MyBase.CreateParams
            _cp.ExStyle = _cp.ExStyle Or &H2000000
            Return _cp
        End Get
    End Property
End Class
<Obsolete("Unused")> _
Public Class BufferedTabPage
    Inherits TabPage
    ''' <summary>
    ''' Because the style covers child windows, controls placed on this tab page are also painted
    ''' through the page's buffer.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim _cp As CreateParams = MyBase.CreateParams
            _cp.ExStyle = _cp.ExStyle Or &H2000000
            Return _cp
        End Get
    End Property
End Class
End Namespace
