' Properties of the pattern view that are hidden from the designer. ZoomLevel clamps the zoom,
' rebuilds the scrollbars and rescales the horizontal scroll position by the zoom ratio. Other
' properties expose the shown pattern as the active project item, list the toolstrip items used
' for editing and raise a change handler for read-only mode.
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports SlimDX
Imports SlimDX.Direct2D
Imports System.Linq
Imports SMME.Generator

Namespace Controls
Partial Public Class ctlPatternView
    Inherits Control
    Implements Interfaces.IProjectItemView, Interfaces.IKeyProcessor
#Region "Controls"
#End Region
#Region "Declarations"
#Region "Constants"
#End Region
#region "Events"
#End Region
#End Region
#Region "Properties"

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ZoomLevel As Double
        Get
            Return _ZoomLevel
        End Get
        Set
            'Check that the value is actually changed
            If Value = _ZoomLevel Then Return
            
            'Temp variables
            Dim OldZoom As Double = _ZoomLevel
            ' Ratio uses the clamped target zoom, so it matches the zoom actually stored. For
            ' example, with OldZoom 2, Value 4 and scroll 200, Ratio is 0.5 and the target scroll
            ' is 100.
            Dim Ratio As Double = OldZoom/Math.Max(MinZoom, Math.Min(8, Value)), MiddleScrollFrom As Double = Ratio * HorzScrollbar.Value

            ' Out-of-range requests are stored as the nearest bound rather than rejected.
            If Value < MinZoom Then
                'Limit zoom to 1/4
                _ZoomLevel = MinZoom
            ElseIf Value > 8 Then
                'Limit zoom to 8
                _ZoomLevel = 8
            Else
                _ZoomLevel = Value
            End If
            ' AdjustScrollbars must run first so that Minimum and Maximum reflect the new zoom
            ' before the scaled position is clamped into them.
            AdjustScrollbars()
            HorzScrollbar.Value = CInt(Math.Round(Math.Max(HorzScrollbar.Minimum, Math.Min(HorzScrollbar.Maximum, MiddleScrollFrom))))
            
            ' The instrument view's on-screen lengths depend on zoom, so they are recalculated
            ' only when that mode is active.
            If EventViewMode = EventViewModes.Instrument Then EventView_Instrument_CalcUiLengths()
            
            'Fixes a display bug, but it'd be better if it were tied to a change in zoom.
            InvalidateOuterRoll()
            
            RaiseEvent DebugUpdate(Me, EventArgs.Empty)
        End Set
    End Property
#Region "Project Pattern"
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Private Property NotePropertiesForm As frmNoteProperties
        Get
            Return _NotePropertiesForm
        End Get
        Set
            _NotePropertiesForm = Value
        End Set
    End Property
#End Region
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ActiveItem As Project.ProjectItem Implements Interfaces.IProjectItemView.ActiveItem
        Get
            Return Me.ProjectPattern
        End Get
    End Property
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Private ReadOnly Property EditingControls As Control()
        Get
            ' No extra controls take part in editing.
            Return New Control() {}
        End Get
    End Property
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Private ReadOnly Property EditingToolStripItems As ToolStripItem()
        Get
            ' The toolstrip buttons and the text box that belong to editing.
            Return New ToolStripItem() {
                Me.btnTsToolPencil, Me.btnTsUndo, Me.btnTsRedo, Me.btnTsCut, Me.btnTsPaste, Me.btnTsDelete, Me.txtTsTpb,
                Me.btnTsSnap}
        End Get
    End Property
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ReadOnlyMode As Boolean
        Get
            Return _ReadOnlyMode
        End Get
        Set
            ' OnReadOnlyModeChange runs only when SetWithDiff returns True.
            If SetWithDiff(_ReadOnlyMode, Value) Then OnReadOnlyModeChange()
        End Set
    End Property
#End Region
End Class
End Namespace
