' Windows Forms control subclasses whose only change is to add the extended window style bit
' &H2000000 when their native window is created. Each one overrides CreateParams, starts from the
' base class's parameters and ORs the bit in, so the class name, styles and other extended styles
' stay as the base set them. Only BufferedToolStrip and BufferedToolStripOverflow declare
' constructors, and both forward to the base ones.
Imports System.Windows.Forms

Namespace InheritedControls
    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedForm
        Inherits Form
        ''' <summary>
        ''' Windows Forms reads CreateParams when it creates the handle, so the bit takes effect at
        ''' window creation, and changing it later requires recreating the handle.
        ''' </summary>
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                ' Or rather than assignment keeps any extended styles the base already set; a
                ' plain assignment would drop them.
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This is the one class here without the Obsolete attribute. Apart from the extra style bit,
    ''' it keeps all of TreeView's behaviour.
    ''' </summary>
    Public Class BufferedTreeView
        Inherits TreeView
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class

    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedToolStripContainer
        Inherits ToolStripContainer
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class

    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedToolStrip
        Inherits ToolStrip
        ''' <summary>
        ''' ToolStrip items are not windows; the strip draws them itself, so the bit on this one
        ''' window covers all of its items.
        ''' </summary>
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property

        ''' <summary>
        ''' VB does not inherit constructors, and declaring the ParamArray constructor below removes
        ''' the implicit parameterless one. This keeps New BufferedToolStrip() available, as the
        ''' designer needs.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Forwards any number of items to ToolStrip's own constructor, which adds them to the
        ''' strip.
        ''' </summary>
        Public Sub New(ByVal ParamArray items() As ToolStripItem)
            MyBase.New(items)
        End Sub
    End Class

    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedToolStripContentPanel
        Inherits ToolStripContentPanel
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class

    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedToolStripDropDown
        Inherits ToolStripDropDown
        ''' <summary>
        ''' A drop-down shows in its own popup window, so the bit applies to that window separately
        ''' from the strip that owns it.
        ''' </summary>
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class

    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedToolStripDropDownMenu
        Inherits ToolStripDropDownMenu
        ''' <summary>
        ''' Derives from ToolStripDropDownMenu, not from BufferedToolStripDropDown, so it repeats
        ''' the override to get the bit.
        ''' </summary>
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class

    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedToolStripOverflow
        Inherits ToolStripOverflow
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property

        ''' <summary>
        ''' ToolStripOverflow has no public parameterless constructor, so the parent item must be
        ''' passed through.
        ''' </summary>
        Public Sub New(ByVal parentItem As ToolStripItem)
            MyBase.New(parentItem)
        End Sub
    End Class


    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedToolStripPanel
        Inherits ToolStripPanel
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class


    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedToolBar
        Inherits ToolBar
        ''' <summary>
        ''' ToolBar wraps the native toolbar common control, and the bit is added to that native
        ''' window's extended styles in the same way.
        ''' </summary>
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class


    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedCheckedListBox
        Inherits CheckedListBox
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class


    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedContainerControl
        Inherits ContainerControl
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class


    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedFlowLayoutPanel
        Inherits FlowLayoutPanel
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class


    ''' <remarks>Unused</remarks>
    <Obsolete("Unused")> _
    Public Class BufferedListBox
        Inherits ListBox
        ''' <summary>
        ''' The list box's own style settings, such as draw and selection mode, come through
        ''' MyBase.CreateParams unchanged.
        ''' </summary>
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or &H2000000
                Return cp
            End Get
        End Property
    End Class
End Namespace
