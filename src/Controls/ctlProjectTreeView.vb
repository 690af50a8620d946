' A Windows Forms user control that holds a tree of project nodes and a set of context-menu items
' for them. Its constructor builds the child components through InitializeComponent, and Dispose
' releases the component container before the base control. The remaining fields hold the
' selection event, a root node reference and shared per-state node fonts and colours.
Option Strict On
Option Explicit On
Namespace Controls
    <System.Windows.Forms.Docking(System.Windows.Forms.DockingBehavior.Ask)> _
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class ctlProjectTreeView
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' InitializeComponent must run first, so that assigning the WithEvents menu fields there
        ''' also attaches their Handles-bound handlers.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Finally block ensures the base control is still disposed even if disposing the
            ' container throws.
            Try
                ' disposing is False on the finalizer path, where managed components must not be
                ' touched, and components stays Nothing if nothing was ever added to it.
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' WithEvents means that assigning a new item to any of these fields moves its
        ''' Handles-bound handlers to that item.
        ''' </summary>
        Friend WithEvents miPatternRevertToBaseROM As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miSoundFileSep1 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents miSoundFileSaveWave As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miSoundFileSaveBRR As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miSongExportSPC As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miCollectionDisassembly As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miCollectionImportSoundFile As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miPatternComparison As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miCollectionTestCompression As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miCollectionRename As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miPatternRename As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miSongExportSPCAndPlay As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miPatternExportSPCAndPlay As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miInstrumentMoveUp As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miInstrumentMoveDown As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miSoundFileMoveUp As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miSoundFileMoveDown As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miSongMoveUp As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miSongMoveDown As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miSheetMoveUp As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miSheetMoveDown As System.Windows.Forms.ToolStripMenuItem

        Public Event SelectionChanged As SelectionChangedEventHandler

        Public DrawingControl As Boolean = False
        Private _ProjectNode As TreeNode

        ''' <summary>
        ''' These are Shared, so one set of fonts and colours applies to every instance. The fonts
        ''' are Nothing and the colours are Color.Empty until they are assigned.
        ''' </summary>
        Private Shared _UnmodifiedNodeFont As Font
        Private Shared _FromScratchNodeFont As Font
        Private Shared _DeletedNodeFont As Font
        Private Shared _ModifiedNodeFont As Font
        Private Shared _UnmodifiedNodeColor As Color
        Private Shared _ModifiedNodeColor As Color
        Private Shared _FromScratchNodeColor As Color
        Private Shared _DeletedNodeColor As Color
        Private Shared _HighlightedNodeBackColor As Color
        Private Shared _HighlightedNodeForeColor As Color

    End Class
End Namespace
