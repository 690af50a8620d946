Namespace Controls
Partial Class ctlProjectTreeView
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents tvProjectTree As SMME.InheritedControls.BufferedTreeView
    Friend WithEvents ilNodes As System.Windows.Forms.ImageList
    Friend WithEvents ctxProjectMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxCollectionMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxSongsFolderMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxInstrumentsFolderMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxSoundFilesFolderMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxInstrumentMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxSoundFileMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxSongMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxSheetMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxPatternMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents miProjectSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miProjectSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miProjectRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miProjectClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSongsFolderAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetAddPattern As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetAddChannel1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetAddChannel2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetAddChannel3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetAddChannel4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetAddChannel5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetAddChannel6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetAddChannel7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetAddChannel8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miProjectExportROM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miProjectExportIPS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miCollectionRevertToBaseROM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miInstrumentsFolderAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSoundFilesFolderImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miInstrumentRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miInstrumentDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miInstrumentRevertToBaseROM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSoundFileRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSoundFileDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSoundFileRevertToBaseROM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSongAddSheet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSongRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSongDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSongRevertToBaseROM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSheetRevertToBaseROM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miPatternDelete As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
