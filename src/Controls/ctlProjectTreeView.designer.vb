Namespace Controls
    Partial Class ctlProjectTreeView
        Inherits System.Windows.Forms.UserControl

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.ilNodes = New System.Windows.Forms.ImageList(Me.components)
            Me.ctxProjectMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.miProjectRename = New System.Windows.Forms.ToolStripMenuItem()
            Me.miProjectSave = New System.Windows.Forms.ToolStripMenuItem()
            Me.miProjectSaveAs = New System.Windows.Forms.ToolStripMenuItem()
            Me.miProjectClose = New System.Windows.Forms.ToolStripMenuItem()
            Me.miProjectExportROM = New System.Windows.Forms.ToolStripMenuItem()
            Me.miProjectExportIPS = New System.Windows.Forms.ToolStripMenuItem()
            Me.ctxCollectionMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.miCollectionRename = New System.Windows.Forms.ToolStripMenuItem()
            Me.miCollectionImportSoundFile = New System.Windows.Forms.ToolStripMenuItem()
            Me.miCollectionRevertToBaseROM = New System.Windows.Forms.ToolStripMenuItem()
            Me.miCollectionDisassembly = New System.Windows.Forms.ToolStripMenuItem()
            Me.miCollectionTestCompression = New System.Windows.Forms.ToolStripMenuItem()
            Me.ctxSongsFolderMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.miSongsFolderAdd = New System.Windows.Forms.ToolStripMenuItem()
            Me.ctxInstrumentsFolderMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.miInstrumentsFolderAdd = New System.Windows.Forms.ToolStripMenuItem()
            Me.ctxSoundFilesFolderMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.miSoundFilesFolderImport = New System.Windows.Forms.ToolStripMenuItem()
            Me.ctxInstrumentMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.miInstrumentRename = New System.Windows.Forms.ToolStripMenuItem()
            Me.miInstrumentDelete = New System.Windows.Forms.ToolStripMenuItem()
            Me.miInstrumentRevertToBaseROM = New System.Windows.Forms.ToolStripMenuItem()
            Me.ctxSoundFileMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.miSoundFileRename = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSoundFileDelete = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSoundFileRevertToBaseROM = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSoundFileSep1 = New System.Windows.Forms.ToolStripSeparator()
            Me.miSoundFileSaveWave = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSoundFileSaveBRR = New System.Windows.Forms.ToolStripMenuItem()
            Me.ctxSongMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.miSongRename = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSongAddSheet = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSongDelete = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSongRevertToBaseROM = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSongExportSPC = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSongExportSPCAndPlay = New System.Windows.Forms.ToolStripMenuItem()
            Me.ctxSheetMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.miSheetRename = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetAddPattern = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetAddChannel1 = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetAddChannel2 = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetAddChannel3 = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetAddChannel4 = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetAddChannel5 = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetAddChannel6 = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetAddChannel7 = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetAddChannel8 = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetDelete = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetRevertToBaseROM = New System.Windows.Forms.ToolStripMenuItem()
            Me.ctxPatternMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.miPatternRename = New System.Windows.Forms.ToolStripMenuItem()
            Me.miPatternComparison = New System.Windows.Forms.ToolStripMenuItem()
            Me.miPatternDelete = New System.Windows.Forms.ToolStripMenuItem()
            Me.miPatternRevertToBaseROM = New System.Windows.Forms.ToolStripMenuItem()
            Me.miPatternExportSPCAndPlay = New System.Windows.Forms.ToolStripMenuItem()
            Me.tvProjectTree = New SMME.InheritedControls.BufferedTreeView()
            Me.miInstrumentMoveUp = New System.Windows.Forms.ToolStripMenuItem()
            Me.miInstrumentMoveDown = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSoundFileMoveUp = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSongMoveUp = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetMoveUp = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSoundFileMoveDown = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSongMoveDown = New System.Windows.Forms.ToolStripMenuItem()
            Me.miSheetMoveDown = New System.Windows.Forms.ToolStripMenuItem()
            Me.ctxProjectMenu.SuspendLayout()
            Me.ctxCollectionMenu.SuspendLayout()
            Me.ctxSongsFolderMenu.SuspendLayout()
            Me.ctxInstrumentsFolderMenu.SuspendLayout()
            Me.ctxSoundFilesFolderMenu.SuspendLayout()
            Me.ctxInstrumentMenu.SuspendLayout()
            Me.ctxSoundFileMenu.SuspendLayout()
            Me.ctxSongMenu.SuspendLayout()
            Me.ctxSheetMenu.SuspendLayout()
            Me.ctxPatternMenu.SuspendLayout()
            Me.SuspendLayout()
            '
            'ilNodes
            '
            Me.ilNodes.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
            Me.ilNodes.ImageSize = New System.Drawing.Size(16, 16)
            Me.ilNodes.TransparentColor = System.Drawing.Color.Magenta
            '
            'ctxProjectMenu
            '
            Me.ctxProjectMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miProjectRename, Me.miProjectSave, Me.miProjectSaveAs, Me.miProjectClose, Me.miProjectExportROM, Me.miProjectExportIPS})
            Me.ctxProjectMenu.Name = "ctxProjectMenu"
            Me.ctxProjectMenu.Size = New System.Drawing.Size(164, 136)
            '
            'miProjectRename
            '
            Me.miProjectRename.Name = "miProjectRename"
            Me.miProjectRename.Size = New System.Drawing.Size(163, 22)
            Me.miProjectRename.Text = "Rename"
            '
            'miProjectSave
            '
            Me.miProjectSave.Name = "miProjectSave"
            Me.miProjectSave.Size = New System.Drawing.Size(163, 22)
            Me.miProjectSave.Text = "Save Project"
            '
            'miProjectSaveAs
            '
            Me.miProjectSaveAs.Name = "miProjectSaveAs"
            Me.miProjectSaveAs.Size = New System.Drawing.Size(163, 22)
            Me.miProjectSaveAs.Text = "Save Project As..."
            '
            'miProjectClose
            '
            Me.miProjectClose.Name = "miProjectClose"
            Me.miProjectClose.Size = New System.Drawing.Size(163, 22)
            Me.miProjectClose.Text = "Close Project"
            '
            'miProjectExportROM
            '
            Me.miProjectExportROM.Name = "miProjectExportROM"
            Me.miProjectExportROM.Size = New System.Drawing.Size(163, 22)
            Me.miProjectExportROM.Text = "Export ROM..."
            '
            'miProjectExportIPS
            '
            Me.miProjectExportIPS.Name = "miProjectExportIPS"
            Me.miProjectExportIPS.Size = New System.Drawing.Size(163, 22)
            Me.miProjectExportIPS.Text = "Export IPS..."
            '
            'ctxCollectionMenu
            '
            Me.ctxCollectionMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miCollectionRename, Me.miCollectionImportSoundFile, Me.miCollectionRevertToBaseROM, Me.miCollectionDisassembly, Me.miCollectionTestCompression})
            Me.ctxCollectionMenu.Name = "ctxCollectionMenu"
            Me.ctxCollectionMenu.Size = New System.Drawing.Size(179, 114)
            '
            'miCollectionRename
            '
            Me.miCollectionRename.Name = "miCollectionRename"
            Me.miCollectionRename.Size = New System.Drawing.Size(178, 22)
            Me.miCollectionRename.Text = "Rename"
            '
            'miCollectionImportSoundFile
            '
            Me.miCollectionImportSoundFile.Name = "miCollectionImportSoundFile"
            Me.miCollectionImportSoundFile.Size = New System.Drawing.Size(178, 22)
            Me.miCollectionImportSoundFile.Text = "Import Sound File..."
            Me.miCollectionImportSoundFile.Visible = False
            '
            'miCollectionRevertToBaseROM
            '
            Me.miCollectionRevertToBaseROM.Name = "miCollectionRevertToBaseROM"
            Me.miCollectionRevertToBaseROM.Size = New System.Drawing.Size(178, 22)
            Me.miCollectionRevertToBaseROM.Text = "Revert to base ROM"
            '
            'miCollectionDisassembly
            '
            Me.miCollectionDisassembly.Name = "miCollectionDisassembly"
            Me.miCollectionDisassembly.Size = New System.Drawing.Size(178, 22)
            Me.miCollectionDisassembly.Text = "Disassembly"
            '
            'miCollectionTestCompression
            '
            Me.miCollectionTestCompression.Name = "miCollectionTestCompression"
            Me.miCollectionTestCompression.Size = New System.Drawing.Size(178, 22)
            Me.miCollectionTestCompression.Text = "Test Compression"
            Me.miCollectionTestCompression.Visible = False
            '
            'ctxSongsFolderMenu
            '
            Me.ctxSongsFolderMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miSongsFolderAdd})
            Me.ctxSongsFolderMenu.Name = "ctxSongsFolderMenu"
            Me.ctxSongsFolderMenu.Size = New System.Drawing.Size(127, 26)
            '
            'miSongsFolderAdd
            '
            Me.miSongsFolderAdd.Name = "miSongsFolderAdd"
            Me.miSongsFolderAdd.Size = New System.Drawing.Size(126, 22)
            Me.miSongsFolderAdd.Text = "Add Song"
            '
            'ctxInstrumentsFolderMenu
            '
            Me.ctxInstrumentsFolderMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miInstrumentsFolderAdd})
            Me.ctxInstrumentsFolderMenu.Name = "ctxInstrumentsFolderMenu"
            Me.ctxInstrumentsFolderMenu.Size = New System.Drawing.Size(158, 26)
            '
            'miInstrumentsFolderAdd
            '
            Me.miInstrumentsFolderAdd.Name = "miInstrumentsFolderAdd"
            Me.miInstrumentsFolderAdd.Size = New System.Drawing.Size(157, 22)
            Me.miInstrumentsFolderAdd.Text = "Add Instrument"
            '
            'ctxSoundFilesFolderMenu
            '
            Me.ctxSoundFilesFolderMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miSoundFilesFolderImport})
            Me.ctxSoundFilesFolderMenu.Name = "ctxSoundFilesFolderMenu"
            Me.ctxSoundFilesFolderMenu.Size = New System.Drawing.Size(178, 26)
            '
            'miSoundFilesFolderImport
            '
            Me.miSoundFilesFolderImport.Name = "miSoundFilesFolderImport"
            Me.miSoundFilesFolderImport.Size = New System.Drawing.Size(177, 22)
            Me.miSoundFilesFolderImport.Text = "Import Sound File..."
            '
            'ctxInstrumentMenu
            '
            Me.ctxInstrumentMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miInstrumentMoveUp, Me.miInstrumentMoveDown, Me.miInstrumentRename, Me.miInstrumentDelete, Me.miInstrumentRevertToBaseROM})
            Me.ctxInstrumentMenu.Name = "ctxInstrumentMenu"
            Me.ctxInstrumentMenu.Size = New System.Drawing.Size(179, 114)
            '
            'miInstrumentRename
            '
            Me.miInstrumentRename.Name = "miInstrumentRename"
            Me.miInstrumentRename.Size = New System.Drawing.Size(178, 22)
            Me.miInstrumentRename.Text = "Rename"
            '
            'miInstrumentDelete
            '
            Me.miInstrumentDelete.Name = "miInstrumentDelete"
            Me.miInstrumentDelete.Size = New System.Drawing.Size(178, 22)
            Me.miInstrumentDelete.Text = "Delete"
            '
            'miInstrumentRevertToBaseROM
            '
            Me.miInstrumentRevertToBaseROM.Name = "miInstrumentRevertToBaseROM"
            Me.miInstrumentRevertToBaseROM.Size = New System.Drawing.Size(178, 22)
            Me.miInstrumentRevertToBaseROM.Text = "Revert to base ROM"
            '
            'ctxSoundFileMenu
            '
            Me.ctxSoundFileMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miSoundFileMoveUp, Me.miSoundFileMoveDown, Me.miSoundFileRename, Me.miSoundFileDelete, Me.miSoundFileRevertToBaseROM, Me.miSoundFileSep1, Me.miSoundFileSaveWave, Me.miSoundFileSaveBRR})
            Me.ctxSoundFileMenu.Name = "ctxSoundFileMenu"
            Me.ctxSoundFileMenu.Size = New System.Drawing.Size(179, 164)
            '
            'miSoundFileRename
            '
            Me.miSoundFileRename.Name = "miSoundFileRename"
            Me.miSoundFileRename.Size = New System.Drawing.Size(178, 22)
            Me.miSoundFileRename.Text = "Rename"
            '
            'miSoundFileDelete
            '
            Me.miSoundFileDelete.Name = "miSoundFileDelete"
            Me.miSoundFileDelete.Size = New System.Drawing.Size(178, 22)
            Me.miSoundFileDelete.Text = "Delete"
            '
            'miSoundFileRevertToBaseROM
            '
            Me.miSoundFileRevertToBaseROM.Name = "miSoundFileRevertToBaseROM"
            Me.miSoundFileRevertToBaseROM.Size = New System.Drawing.Size(178, 22)
            Me.miSoundFileRevertToBaseROM.Text = "Revert to base ROM"
            '
            'miSoundFileSep1
            '
            Me.miSoundFileSep1.Name = "miSoundFileSep1"
            Me.miSoundFileSep1.Size = New System.Drawing.Size(175, 6)
            '
            'miSoundFileSaveWave
            '
            Me.miSoundFileSaveWave.Name = "miSoundFileSaveWave"
            Me.miSoundFileSaveWave.Size = New System.Drawing.Size(178, 22)
            Me.miSoundFileSaveWave.Text = "Save Wave File..."
            '
            'miSoundFileSaveBRR
            '
            Me.miSoundFileSaveBRR.Name = "miSoundFileSaveBRR"
            Me.miSoundFileSaveBRR.Size = New System.Drawing.Size(178, 22)
            Me.miSoundFileSaveBRR.Text = "Save BRR File..."
            '
            'ctxSongMenu
            '
            Me.ctxSongMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miSongMoveUp, Me.miSongMoveDown, Me.miSongRename, Me.miSongAddSheet, Me.miSongDelete, Me.miSongRevertToBaseROM, Me.miSongExportSPC, Me.miSongExportSPCAndPlay})
            Me.ctxSongMenu.Name = "ctxSongMenu"
            Me.ctxSongMenu.Size = New System.Drawing.Size(201, 180)
            '
            'miSongRename
            '
            Me.miSongRename.Name = "miSongRename"
            Me.miSongRename.Size = New System.Drawing.Size(200, 22)
            Me.miSongRename.Text = "Rename"
            '
            'miSongAddSheet
            '
            Me.miSongAddSheet.Name = "miSongAddSheet"
            Me.miSongAddSheet.Size = New System.Drawing.Size(200, 22)
            Me.miSongAddSheet.Text = "Add Sheet"
            '
            'miSongDelete
            '
            Me.miSongDelete.Name = "miSongDelete"
            Me.miSongDelete.Size = New System.Drawing.Size(200, 22)
            Me.miSongDelete.Text = "Delete"
            '
            'miSongRevertToBaseROM
            '
            Me.miSongRevertToBaseROM.Name = "miSongRevertToBaseROM"
            Me.miSongRevertToBaseROM.Size = New System.Drawing.Size(200, 22)
            Me.miSongRevertToBaseROM.Text = "Revert to base ROM"
            '
            'miSongExportSPC
            '
            Me.miSongExportSPC.Name = "miSongExportSPC"
            Me.miSongExportSPC.Size = New System.Drawing.Size(200, 22)
            Me.miSongExportSPC.Text = "Export SPC File..."
            '
            'miSongExportSPCAndPlay
            '
            Me.miSongExportSPCAndPlay.Name = "miSongExportSPCAndPlay"
            Me.miSongExportSPCAndPlay.Size = New System.Drawing.Size(200, 22)
            Me.miSongExportSPCAndPlay.Text = "Export SPC File && Play..."
            '
            'ctxSheetMenu
            '
            Me.ctxSheetMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miSheetMoveUp, Me.miSheetMoveDown, Me.miSheetRename, Me.miSheetAddPattern, Me.miSheetDelete, Me.miSheetRevertToBaseROM})
            Me.ctxSheetMenu.Name = "ctxSheetMenu"
            Me.ctxSheetMenu.Size = New System.Drawing.Size(179, 158)
            '
            'miSheetRename
            '
            Me.miSheetRename.Name = "miSheetRename"
            Me.miSheetRename.Size = New System.Drawing.Size(178, 22)
            Me.miSheetRename.Text = "Rename"
            '
            'miSheetAddPattern
            '
            Me.miSheetAddPattern.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miSheetAddChannel1, Me.miSheetAddChannel2, Me.miSheetAddChannel3, Me.miSheetAddChannel4, Me.miSheetAddChannel5, Me.miSheetAddChannel6, Me.miSheetAddChannel7, Me.miSheetAddChannel8})
            Me.miSheetAddPattern.Name = "miSheetAddPattern"
            Me.miSheetAddPattern.Size = New System.Drawing.Size(178, 22)
            Me.miSheetAddPattern.Text = "Add Pattern"
            '
            'miSheetAddChannel1
            '
            Me.miSheetAddChannel1.Name = "miSheetAddChannel1"
            Me.miSheetAddChannel1.Size = New System.Drawing.Size(127, 22)
            Me.miSheetAddChannel1.Text = "Channel 1"
            '
            'miSheetAddChannel2
            '
            Me.miSheetAddChannel2.Name = "miSheetAddChannel2"
            Me.miSheetAddChannel2.Size = New System.Drawing.Size(127, 22)
            Me.miSheetAddChannel2.Text = "Channel 2"
            '
            'miSheetAddChannel3
            '
            Me.miSheetAddChannel3.Name = "miSheetAddChannel3"
            Me.miSheetAddChannel3.Size = New System.Drawing.Size(127, 22)
            Me.miSheetAddChannel3.Text = "Channel 3"
            '
            'miSheetAddChannel4
            '
            Me.miSheetAddChannel4.Name = "miSheetAddChannel4"
            Me.miSheetAddChannel4.Size = New System.Drawing.Size(127, 22)
            Me.miSheetAddChannel4.Text = "Channel 4"
            '
            'miSheetAddChannel5
            '
            Me.miSheetAddChannel5.Name = "miSheetAddChannel5"
            Me.miSheetAddChannel5.Size = New System.Drawing.Size(127, 22)
            Me.miSheetAddChannel5.Text = "Channel 5"
            '
            'miSheetAddChannel6
            '
            Me.miSheetAddChannel6.Name = "miSheetAddChannel6"
            Me.miSheetAddChannel6.Size = New System.Drawing.Size(127, 22)
            Me.miSheetAddChannel6.Text = "Channel 6"
            '
            'miSheetAddChannel7
            '
            Me.miSheetAddChannel7.Name = "miSheetAddChannel7"
            Me.miSheetAddChannel7.Size = New System.Drawing.Size(127, 22)
            Me.miSheetAddChannel7.Text = "Channel 7"
            '
            'miSheetAddChannel8
            '
            Me.miSheetAddChannel8.Name = "miSheetAddChannel8"
            Me.miSheetAddChannel8.Size = New System.Drawing.Size(127, 22)
            Me.miSheetAddChannel8.Text = "Channel 8"
            '
            'miSheetDelete
            '
            Me.miSheetDelete.Name = "miSheetDelete"
            Me.miSheetDelete.Size = New System.Drawing.Size(178, 22)
            Me.miSheetDelete.Text = "Delete"
            '
            'miSheetRevertToBaseROM
            '
            Me.miSheetRevertToBaseROM.Name = "miSheetRevertToBaseROM"
            Me.miSheetRevertToBaseROM.Size = New System.Drawing.Size(178, 22)
            Me.miSheetRevertToBaseROM.Text = "Revert to base ROM"
            '
            'ctxPatternMenu
            '
            Me.ctxPatternMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miPatternRename, Me.miPatternComparison, Me.miPatternDelete, Me.miPatternRevertToBaseROM, Me.miPatternExportSPCAndPlay})
            Me.ctxPatternMenu.Name = "ctxPatternMenu"
            Me.ctxPatternMenu.Size = New System.Drawing.Size(201, 114)
            '
            'miPatternRename
            '
            Me.miPatternRename.Name = "miPatternRename"
            Me.miPatternRename.Size = New System.Drawing.Size(200, 22)
            Me.miPatternRename.Text = "Rename"
            '
            'miPatternComparison
            '
            Me.miPatternComparison.Name = "miPatternComparison"
            Me.miPatternComparison.Size = New System.Drawing.Size(200, 22)
            Me.miPatternComparison.Text = "Comparison"
            '
            'miPatternDelete
            '
            Me.miPatternDelete.Name = "miPatternDelete"
            Me.miPatternDelete.Size = New System.Drawing.Size(200, 22)
            Me.miPatternDelete.Text = "Delete"
            '
            'miPatternRevertToBaseROM
            '
            Me.miPatternRevertToBaseROM.Name = "miPatternRevertToBaseROM"
            Me.miPatternRevertToBaseROM.Size = New System.Drawing.Size(200, 22)
            Me.miPatternRevertToBaseROM.Text = "Revert to base ROM"
            '
            'miPatternExportSPCAndPlay
            '
            Me.miPatternExportSPCAndPlay.Name = "miPatternExportSPCAndPlay"
            Me.miPatternExportSPCAndPlay.Size = New System.Drawing.Size(200, 22)
            Me.miPatternExportSPCAndPlay.Text = "Export SPC File && Play..."
            Me.miPatternExportSPCAndPlay.Visible = False
            '
            'tvProjectTree
            '
            Me.tvProjectTree.AllowDrop = True
            Me.tvProjectTree.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tvProjectTree.HideSelection = False
            Me.tvProjectTree.ItemHeight = 18
            Me.tvProjectTree.LabelEdit = True
            Me.tvProjectTree.Location = New System.Drawing.Point(0, 0)
            Me.tvProjectTree.Name = "tvProjectTree"
            Me.tvProjectTree.ShowNodeToolTips = True
            Me.tvProjectTree.ShowRootLines = False
            Me.tvProjectTree.Size = New System.Drawing.Size(427, 499)
            Me.tvProjectTree.TabIndex = 0
            '
            'miInstrumentMoveUp
            '
            Me.miInstrumentMoveUp.Name = "miInstrumentMoveUp"
            Me.miInstrumentMoveUp.Size = New System.Drawing.Size(178, 22)
            Me.miInstrumentMoveUp.Text = "Move Up"
            '
            'miInstrumentMoveDown
            '
            Me.miInstrumentMoveDown.Name = "miInstrumentMoveDown"
            Me.miInstrumentMoveDown.Size = New System.Drawing.Size(178, 22)
            Me.miInstrumentMoveDown.Text = "Move Down"
            '
            'miSoundFileMoveUp
            '
            Me.miSoundFileMoveUp.Name = "miSoundFileMoveUp"
            Me.miSoundFileMoveUp.Size = New System.Drawing.Size(178, 22)
            Me.miSoundFileMoveUp.Text = "Move Up"
            '
            'miSongMoveUp
            '
            Me.miSongMoveUp.Name = "miSongMoveUp"
            Me.miSongMoveUp.Size = New System.Drawing.Size(200, 22)
            Me.miSongMoveUp.Text = "Move Up"
            '
            'miSheetMoveUp
            '
            Me.miSheetMoveUp.Name = "miSheetMoveUp"
            Me.miSheetMoveUp.Size = New System.Drawing.Size(178, 22)
            Me.miSheetMoveUp.Text = "Move Up"
            '
            'miSoundFileMoveDown
            '
            Me.miSoundFileMoveDown.Name = "miSoundFileMoveDown"
            Me.miSoundFileMoveDown.Size = New System.Drawing.Size(178, 22)
            Me.miSoundFileMoveDown.Text = "Move Down"
            '
            'miSongMoveDown
            '
            Me.miSongMoveDown.Name = "miSongMoveDown"
            Me.miSongMoveDown.Size = New System.Drawing.Size(200, 22)
            Me.miSongMoveDown.Text = "Move Down"
            '
            'miSheetMoveDown
            '
            Me.miSheetMoveDown.Name = "miSheetMoveDown"
            Me.miSheetMoveDown.Size = New System.Drawing.Size(178, 22)
            Me.miSheetMoveDown.Text = "Move Down"
            '
            'ctlProjectTreeView
            '
            Me.AllowDrop = True
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.tvProjectTree)
            Me.Name = "ctlProjectTreeView"
            Me.Size = New System.Drawing.Size(427, 499)
            Me.ctxProjectMenu.ResumeLayout(False)
            Me.ctxCollectionMenu.ResumeLayout(False)
            Me.ctxSongsFolderMenu.ResumeLayout(False)
            Me.ctxInstrumentsFolderMenu.ResumeLayout(False)
            Me.ctxSoundFilesFolderMenu.ResumeLayout(False)
            Me.ctxInstrumentMenu.ResumeLayout(False)
            Me.ctxSoundFileMenu.ResumeLayout(False)
            Me.ctxSongMenu.ResumeLayout(False)
            Me.ctxSheetMenu.ResumeLayout(False)
            Me.ctxPatternMenu.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
