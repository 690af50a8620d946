Namespace Forms
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class frmSmme
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSmme))
            Me.msMainMenu = New System.Windows.Forms.MenuStrip()
            Me.miFile = New System.Windows.Forms.ToolStripMenuItem()
            Me.mnuFileNew = New System.Windows.Forms.ToolStripMenuItem()
            Me.miFileOpen = New System.Windows.Forms.ToolStripMenuItem()
            Me.miFileImportSpc = New System.Windows.Forms.ToolStripMenuItem()
            Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
            Me.miFileSave = New System.Windows.Forms.ToolStripMenuItem()
            Me.miFileSaveAs = New System.Windows.Forms.ToolStripMenuItem()
            Me.miFileClose = New System.Windows.Forms.ToolStripMenuItem()
            Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
            Me.miFileExportIPS = New System.Windows.Forms.ToolStripMenuItem()
            Me.miFileExportROM = New System.Windows.Forms.ToolStripMenuItem()
            Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
            Me.miFileExit = New System.Windows.Forms.ToolStripMenuItem()
            Me.miEdit = New System.Windows.Forms.ToolStripMenuItem()
            Me.miEditUndo = New System.Windows.Forms.ToolStripMenuItem()
            Me.miEditRedo = New System.Windows.Forms.ToolStripMenuItem()
            Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
            Me.miEditCut = New System.Windows.Forms.ToolStripMenuItem()
            Me.miEditCopy = New System.Windows.Forms.ToolStripMenuItem()
            Me.miEditPaste = New System.Windows.Forms.ToolStripMenuItem()
            Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
            Me.miEditSelectAll = New System.Windows.Forms.ToolStripMenuItem()
            Me.miTools = New System.Windows.Forms.ToolStripMenuItem()
            Me.miToolsCustomize = New System.Windows.Forms.ToolStripMenuItem()
            Me.miToolsOptions = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebug = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugBreak = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugSoundTest = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugConvertTest = New System.Windows.Forms.ToolStripMenuItem()
            Me.miTimeStepTest = New System.Windows.Forms.ToolStripMenuItem()
            Me.miMiscTest = New System.Windows.Forms.ToolStripMenuItem()
            Me.miColCompTest = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugConvertTest2 = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugShowDebugWindow = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugCopyTest = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugCompTest = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugIpsTest = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugDisasmTest = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugThrow = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugReindex = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugDeepCopy = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugRebuildUsedBy = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugEngineHash = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugNameCode = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugMakeInsNames = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugSPCNet = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugFormTest = New System.Windows.Forms.ToolStripMenuItem()
            Me.miDebugInsertEvents = New System.Windows.Forms.ToolStripMenuItem()
            Me.miHelp = New System.Windows.Forms.ToolStripMenuItem()
            Me.miHelpContents = New System.Windows.Forms.ToolStripMenuItem()
            Me.miHelpIndex = New System.Windows.Forms.ToolStripMenuItem()
            Me.miHelpSearch = New System.Windows.Forms.ToolStripMenuItem()
            Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
            Me.miHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
            Me.staMainStatus = New System.Windows.Forms.StatusStrip()
            Me.lblStatus1 = New System.Windows.Forms.ToolStripStatusLabel()
            Me.lblStatus2 = New System.Windows.Forms.ToolStripStatusLabel()
            Me.lblStatus3 = New System.Windows.Forms.ToolStripStatusLabel()
            Me.lblStatus4 = New System.Windows.Forms.ToolStripStatusLabel()
            Me.tscMainToolStrip = New System.Windows.Forms.ToolStripContainer()
            Me.splProject = New System.Windows.Forms.SplitContainer()
            Me.ProjectTreeView = New SMME.Controls.ctlProjectTreeView()
            Me.SoundFileView = New SMME.Controls.ctlSoundFileView()
            Me.InstrumentView = New SMME.Controls.ctlInstrumentView()
            Me.SongView = New SMME.Controls.ctlSongView()
            Me.CollectionView = New SMME.Controls.ctlCollectionView()
            Me.ProjectView = New SMME.Controls.ctlProjectView()
            Me.PatternView = New SMME.Controls.ctlPatternView()
            Me.ToolStripMain = New System.Windows.Forms.ToolStrip()
            Me.NewToolStripButton = New System.Windows.Forms.ToolStripButton()
            Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton()
            Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton()
            Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
            Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
            Me.miHelpCheckForUpdates = New System.Windows.Forms.ToolStripMenuItem()
            Me.msMainMenu.SuspendLayout()
            Me.staMainStatus.SuspendLayout()
            Me.tscMainToolStrip.ContentPanel.SuspendLayout()
            Me.tscMainToolStrip.TopToolStripPanel.SuspendLayout()
            Me.tscMainToolStrip.SuspendLayout()
            CType(Me.splProject, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.splProject.Panel1.SuspendLayout()
            Me.splProject.Panel2.SuspendLayout()
            Me.splProject.SuspendLayout()
            Me.ToolStripMain.SuspendLayout()
            Me.SuspendLayout()
            '
            'msMainMenu
            '
            Me.msMainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miFile, Me.miEdit, Me.miTools, Me.miDebug, Me.miHelp})
            Me.msMainMenu.Location = New System.Drawing.Point(0, 0)
            Me.msMainMenu.Name = "msMainMenu"
            Me.msMainMenu.Size = New System.Drawing.Size(1264, 24)
            Me.msMainMenu.TabIndex = 0
            Me.msMainMenu.Text = "msMainMenu"
            '
            'miFile
            '
            Me.miFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileNew, Me.miFileOpen, Me.miFileImportSpc, Me.toolStripSeparator, Me.miFileSave, Me.miFileSaveAs, Me.miFileClose, Me.ToolStripMenuItem1, Me.miFileExportIPS, Me.miFileExportROM, Me.toolStripSeparator1, Me.miFileExit})
            Me.miFile.Name = "miFile"
            Me.miFile.Size = New System.Drawing.Size(37, 20)
            Me.miFile.Text = "&File"
            '
            'mnuFileNew
            '
            Me.mnuFileNew.Image = CType(resources.GetObject("mnuFileNew.Image"), System.Drawing.Image)
            Me.mnuFileNew.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.mnuFileNew.Name = "mnuFileNew"
            Me.mnuFileNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
            Me.mnuFileNew.Size = New System.Drawing.Size(147, 22)
            Me.mnuFileNew.Text = "&New"
            '
            'miFileOpen
            '
            Me.miFileOpen.Image = CType(resources.GetObject("miFileOpen.Image"), System.Drawing.Image)
            Me.miFileOpen.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.miFileOpen.Name = "miFileOpen"
            Me.miFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
            Me.miFileOpen.Size = New System.Drawing.Size(147, 22)
            Me.miFileOpen.Text = "&Open"
            '
            'miFileImportSpc
            '
            Me.miFileImportSpc.Enabled = False
            Me.miFileImportSpc.Name = "miFileImportSpc"
            Me.miFileImportSpc.Size = New System.Drawing.Size(147, 22)
            Me.miFileImportSpc.Text = "Import SPC..."
            Me.miFileImportSpc.Visible = False
            '
            'toolStripSeparator
            '
            Me.toolStripSeparator.Name = "toolStripSeparator"
            Me.toolStripSeparator.Size = New System.Drawing.Size(144, 6)
            '
            'miFileSave
            '
            Me.miFileSave.Image = CType(resources.GetObject("miFileSave.Image"), System.Drawing.Image)
            Me.miFileSave.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.miFileSave.Name = "miFileSave"
            Me.miFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
            Me.miFileSave.Size = New System.Drawing.Size(147, 22)
            Me.miFileSave.Text = "&Save"
            '
            'miFileSaveAs
            '
            Me.miFileSaveAs.Name = "miFileSaveAs"
            Me.miFileSaveAs.Size = New System.Drawing.Size(147, 22)
            Me.miFileSaveAs.Text = "Save &As..."
            '
            'miFileClose
            '
            Me.miFileClose.Name = "miFileClose"
            Me.miFileClose.Size = New System.Drawing.Size(147, 22)
            Me.miFileClose.Text = "Close"
            '
            'ToolStripMenuItem1
            '
            Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
            Me.ToolStripMenuItem1.Size = New System.Drawing.Size(144, 6)
            '
            'miFileExportIPS
            '
            Me.miFileExportIPS.Name = "miFileExportIPS"
            Me.miFileExportIPS.Size = New System.Drawing.Size(147, 22)
            Me.miFileExportIPS.Text = "Export IPS..."
            '
            'miFileExportROM
            '
            Me.miFileExportROM.Name = "miFileExportROM"
            Me.miFileExportROM.Size = New System.Drawing.Size(147, 22)
            Me.miFileExportROM.Text = "Export ROM..."
            '
            'toolStripSeparator1
            '
            Me.toolStripSeparator1.Name = "toolStripSeparator1"
            Me.toolStripSeparator1.Size = New System.Drawing.Size(144, 6)
            '
            'miFileExit
            '
            Me.miFileExit.Name = "miFileExit"
            Me.miFileExit.Size = New System.Drawing.Size(147, 22)
            Me.miFileExit.Text = "E&xit"
            '
            'miEdit
            '
            Me.miEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miEditUndo, Me.miEditRedo, Me.toolStripSeparator3, Me.miEditCut, Me.miEditCopy, Me.miEditPaste, Me.toolStripSeparator4, Me.miEditSelectAll})
            Me.miEdit.Name = "miEdit"
            Me.miEdit.Size = New System.Drawing.Size(39, 20)
            Me.miEdit.Text = "&Edit"
            '
            'miEditUndo
            '
            Me.miEditUndo.Name = "miEditUndo"
            Me.miEditUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
            Me.miEditUndo.Size = New System.Drawing.Size(144, 22)
            Me.miEditUndo.Text = "&Undo"
            '
            'miEditRedo
            '
            Me.miEditRedo.Name = "miEditRedo"
            Me.miEditRedo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
            Me.miEditRedo.Size = New System.Drawing.Size(144, 22)
            Me.miEditRedo.Text = "&Redo"
            '
            'toolStripSeparator3
            '
            Me.toolStripSeparator3.Name = "toolStripSeparator3"
            Me.toolStripSeparator3.Size = New System.Drawing.Size(141, 6)
            '
            'miEditCut
            '
            Me.miEditCut.Image = CType(resources.GetObject("miEditCut.Image"), System.Drawing.Image)
            Me.miEditCut.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.miEditCut.Name = "miEditCut"
            Me.miEditCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
            Me.miEditCut.Size = New System.Drawing.Size(144, 22)
            Me.miEditCut.Text = "Cu&t"
            '
            'miEditCopy
            '
            Me.miEditCopy.Image = CType(resources.GetObject("miEditCopy.Image"), System.Drawing.Image)
            Me.miEditCopy.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.miEditCopy.Name = "miEditCopy"
            Me.miEditCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
            Me.miEditCopy.Size = New System.Drawing.Size(144, 22)
            Me.miEditCopy.Text = "&Copy"
            '
            'miEditPaste
            '
            Me.miEditPaste.Image = CType(resources.GetObject("miEditPaste.Image"), System.Drawing.Image)
            Me.miEditPaste.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.miEditPaste.Name = "miEditPaste"
            Me.miEditPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
            Me.miEditPaste.Size = New System.Drawing.Size(144, 22)
            Me.miEditPaste.Text = "&Paste"
            '
            'toolStripSeparator4
            '
            Me.toolStripSeparator4.Name = "toolStripSeparator4"
            Me.toolStripSeparator4.Size = New System.Drawing.Size(141, 6)
            '
            'miEditSelectAll
            '
            Me.miEditSelectAll.Name = "miEditSelectAll"
            Me.miEditSelectAll.Size = New System.Drawing.Size(144, 22)
            Me.miEditSelectAll.Text = "Select &All"
            '
            'miTools
            '
            Me.miTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miToolsCustomize, Me.miToolsOptions})
            Me.miTools.Name = "miTools"
            Me.miTools.Size = New System.Drawing.Size(46, 20)
            Me.miTools.Text = "&Tools"
            '
            'miToolsCustomize
            '
            Me.miToolsCustomize.Name = "miToolsCustomize"
            Me.miToolsCustomize.Size = New System.Drawing.Size(130, 22)
            Me.miToolsCustomize.Text = "&Customize"
            '
            'miToolsOptions
            '
            Me.miToolsOptions.Name = "miToolsOptions"
            Me.miToolsOptions.Size = New System.Drawing.Size(130, 22)
            Me.miToolsOptions.Text = "&Options..."
            '
            'miDebug
            '
            Me.miDebug.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miDebugBreak, Me.miDebugSoundTest, Me.miDebugConvertTest, Me.miTimeStepTest, Me.miMiscTest, Me.miColCompTest, Me.miDebugConvertTest2, Me.miDebugShowDebugWindow, Me.miDebugCopyTest, Me.miDebugCompTest, Me.miDebugIpsTest, Me.miDebugDisasmTest, Me.miDebugThrow, Me.miDebugReindex, Me.miDebugDeepCopy, Me.miDebugRebuildUsedBy, Me.miDebugEngineHash, Me.miDebugNameCode, Me.miDebugMakeInsNames, Me.miDebugSPCNet, Me.miDebugFormTest, Me.miDebugInsertEvents})
            Me.miDebug.Name = "miDebug"
            Me.miDebug.Size = New System.Drawing.Size(54, 20)
            Me.miDebug.Text = "Debug"
            '
            'miDebugBreak
            '
            Me.miDebugBreak.Name = "miDebugBreak"
            Me.miDebugBreak.Size = New System.Drawing.Size(188, 22)
            Me.miDebugBreak.Text = "Break"
            '
            'miDebugSoundTest
            '
            Me.miDebugSoundTest.Name = "miDebugSoundTest"
            Me.miDebugSoundTest.Size = New System.Drawing.Size(188, 22)
            Me.miDebugSoundTest.Text = "Sound Test..."
            '
            'miDebugConvertTest
            '
            Me.miDebugConvertTest.Name = "miDebugConvertTest"
            Me.miDebugConvertTest.Size = New System.Drawing.Size(188, 22)
            Me.miDebugConvertTest.Text = "Convert Test"
            '
            'miTimeStepTest
            '
            Me.miTimeStepTest.Name = "miTimeStepTest"
            Me.miTimeStepTest.Size = New System.Drawing.Size(188, 22)
            Me.miTimeStepTest.Text = "Time Step Test"
            '
            'miMiscTest
            '
            Me.miMiscTest.Name = "miMiscTest"
            Me.miMiscTest.Size = New System.Drawing.Size(188, 22)
            Me.miMiscTest.Text = "Misc Test"
            '
            'miColCompTest
            '
            Me.miColCompTest.Name = "miColCompTest"
            Me.miColCompTest.Size = New System.Drawing.Size(188, 22)
            Me.miColCompTest.Text = "ColComp Test"
            '
            'miDebugConvertTest2
            '
            Me.miDebugConvertTest2.Name = "miDebugConvertTest2"
            Me.miDebugConvertTest2.Size = New System.Drawing.Size(188, 22)
            Me.miDebugConvertTest2.Text = "Convert Test 2"
            '
            'miDebugShowDebugWindow
            '
            Me.miDebugShowDebugWindow.Name = "miDebugShowDebugWindow"
            Me.miDebugShowDebugWindow.Size = New System.Drawing.Size(188, 22)
            Me.miDebugShowDebugWindow.Text = "Show Debug Window"
            '
            'miDebugCopyTest
            '
            Me.miDebugCopyTest.Name = "miDebugCopyTest"
            Me.miDebugCopyTest.Size = New System.Drawing.Size(188, 22)
            Me.miDebugCopyTest.Text = "Copy Test"
            '
            'miDebugCompTest
            '
            Me.miDebugCompTest.Name = "miDebugCompTest"
            Me.miDebugCompTest.Size = New System.Drawing.Size(188, 22)
            Me.miDebugCompTest.Text = "Comp Test"
            '
            'miDebugIpsTest
            '
            Me.miDebugIpsTest.Name = "miDebugIpsTest"
            Me.miDebugIpsTest.Size = New System.Drawing.Size(188, 22)
            Me.miDebugIpsTest.Text = "IPS Test"
            '
            'miDebugDisasmTest
            '
            Me.miDebugDisasmTest.Name = "miDebugDisasmTest"
            Me.miDebugDisasmTest.Size = New System.Drawing.Size(188, 22)
            Me.miDebugDisasmTest.Text = "Disasm Test"
            '
            'miDebugThrow
            '
            Me.miDebugThrow.Name = "miDebugThrow"
            Me.miDebugThrow.Size = New System.Drawing.Size(188, 22)
            Me.miDebugThrow.Text = "Throw"
            '
            'miDebugReindex
            '
            Me.miDebugReindex.Name = "miDebugReindex"
            Me.miDebugReindex.Size = New System.Drawing.Size(188, 22)
            Me.miDebugReindex.Text = "Reindex"
            '
            'miDebugDeepCopy
            '
            Me.miDebugDeepCopy.Name = "miDebugDeepCopy"
            Me.miDebugDeepCopy.Size = New System.Drawing.Size(188, 22)
            Me.miDebugDeepCopy.Text = "Deep Copy"
            '
            'miDebugRebuildUsedBy
            '
            Me.miDebugRebuildUsedBy.Name = "miDebugRebuildUsedBy"
            Me.miDebugRebuildUsedBy.Size = New System.Drawing.Size(188, 22)
            Me.miDebugRebuildUsedBy.Text = "Rebuild UsedBy"
            '
            'miDebugEngineHash
            '
            Me.miDebugEngineHash.Name = "miDebugEngineHash"
            Me.miDebugEngineHash.Size = New System.Drawing.Size(188, 22)
            Me.miDebugEngineHash.Text = "Engine Hash"
            '
            'miDebugNameCode
            '
            Me.miDebugNameCode.Name = "miDebugNameCode"
            Me.miDebugNameCode.Size = New System.Drawing.Size(188, 22)
            Me.miDebugNameCode.Text = "Name Code"
            '
            'miDebugMakeInsNames
            '
            Me.miDebugMakeInsNames.Name = "miDebugMakeInsNames"
            Me.miDebugMakeInsNames.Size = New System.Drawing.Size(188, 22)
            Me.miDebugMakeInsNames.Text = "Make Ins Names"
            '
            'miDebugSPCNet
            '
            Me.miDebugSPCNet.Name = "miDebugSPCNet"
            Me.miDebugSPCNet.Size = New System.Drawing.Size(188, 22)
            Me.miDebugSPCNet.Text = "SPCNet"
            '
            'miDebugFormTest
            '
            Me.miDebugFormTest.Name = "miDebugFormTest"
            Me.miDebugFormTest.Size = New System.Drawing.Size(188, 22)
            Me.miDebugFormTest.Text = "Form Test"
            '
            'miDebugInsertEvents
            '
            Me.miDebugInsertEvents.Name = "miDebugInsertEvents"
            Me.miDebugInsertEvents.Size = New System.Drawing.Size(188, 22)
            Me.miDebugInsertEvents.Text = "Insert Events"
            '
            'miHelp
            '
            Me.miHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miHelpContents, Me.miHelpIndex, Me.miHelpSearch, Me.toolStripSeparator5, Me.miHelpCheckForUpdates, Me.miHelpAbout})
            Me.miHelp.Name = "miHelp"
            Me.miHelp.Size = New System.Drawing.Size(44, 20)
            Me.miHelp.Text = "&Help"
            '
            'miHelpContents
            '
            Me.miHelpContents.Name = "miHelpContents"
            Me.miHelpContents.Size = New System.Drawing.Size(182, 22)
            Me.miHelpContents.Text = "&Contents"
            '
            'miHelpIndex
            '
            Me.miHelpIndex.Name = "miHelpIndex"
            Me.miHelpIndex.Size = New System.Drawing.Size(182, 22)
            Me.miHelpIndex.Text = "&Index"
            '
            'miHelpSearch
            '
            Me.miHelpSearch.Name = "miHelpSearch"
            Me.miHelpSearch.Size = New System.Drawing.Size(182, 22)
            Me.miHelpSearch.Text = "&Search"
            '
            'toolStripSeparator5
            '
            Me.toolStripSeparator5.Name = "toolStripSeparator5"
            Me.toolStripSeparator5.Size = New System.Drawing.Size(179, 6)
            '
            'miHelpAbout
            '
            Me.miHelpAbout.Name = "miHelpAbout"
            Me.miHelpAbout.Size = New System.Drawing.Size(182, 22)
            Me.miHelpAbout.Text = "&About..."
            '
            'staMainStatus
            '
            Me.staMainStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus1, Me.lblStatus2, Me.lblStatus3, Me.lblStatus4})
            Me.staMainStatus.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
            Me.staMainStatus.Location = New System.Drawing.Point(0, 707)
            Me.staMainStatus.Name = "staMainStatus"
            Me.staMainStatus.Size = New System.Drawing.Size(1264, 22)
            Me.staMainStatus.TabIndex = 1
            Me.staMainStatus.Text = "staMainStatus"
            '
            'lblStatus1
            '
            Me.lblStatus1.AutoSize = False
            Me.lblStatus1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
            Me.lblStatus1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
            Me.lblStatus1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
            Me.lblStatus1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblStatus1.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
            Me.lblStatus1.Name = "lblStatus1"
            Me.lblStatus1.Size = New System.Drawing.Size(120, 18)
            Me.lblStatus1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblStatus2
            '
            Me.lblStatus2.AutoSize = False
            Me.lblStatus2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
            Me.lblStatus2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
            Me.lblStatus2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
            Me.lblStatus2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblStatus2.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
            Me.lblStatus2.Name = "lblStatus2"
            Me.lblStatus2.Size = New System.Drawing.Size(120, 18)
            Me.lblStatus2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblStatus3
            '
            Me.lblStatus3.AutoSize = False
            Me.lblStatus3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
            Me.lblStatus3.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
            Me.lblStatus3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
            Me.lblStatus3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblStatus3.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
            Me.lblStatus3.Name = "lblStatus3"
            Me.lblStatus3.Size = New System.Drawing.Size(120, 18)
            Me.lblStatus3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblStatus4
            '
            Me.lblStatus4.AutoSize = False
            Me.lblStatus4.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
            Me.lblStatus4.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
            Me.lblStatus4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
            Me.lblStatus4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblStatus4.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
            Me.lblStatus4.Name = "lblStatus4"
            Me.lblStatus4.Size = New System.Drawing.Size(120, 18)
            Me.lblStatus4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'tscMainToolStrip
            '
            Me.tscMainToolStrip.BottomToolStripPanelVisible = False
            '
            'tscMainToolStrip.ContentPanel
            '
            Me.tscMainToolStrip.ContentPanel.Controls.Add(Me.splProject)
            Me.tscMainToolStrip.ContentPanel.Size = New System.Drawing.Size(1264, 658)
            Me.tscMainToolStrip.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tscMainToolStrip.LeftToolStripPanelVisible = False
            Me.tscMainToolStrip.Location = New System.Drawing.Point(0, 24)
            Me.tscMainToolStrip.Name = "tscMainToolStrip"
            Me.tscMainToolStrip.RightToolStripPanelVisible = False
            Me.tscMainToolStrip.Size = New System.Drawing.Size(1264, 683)
            Me.tscMainToolStrip.TabIndex = 2
            Me.tscMainToolStrip.Text = "tscMainToolStrip"
            '
            'tscMainToolStrip.TopToolStripPanel
            '
            Me.tscMainToolStrip.TopToolStripPanel.Controls.Add(Me.ToolStripMain)
            '
            'splProject
            '
            Me.splProject.Dock = System.Windows.Forms.DockStyle.Fill
            Me.splProject.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
            Me.splProject.Location = New System.Drawing.Point(0, 0)
            Me.splProject.Name = "splProject"
            '
            'splProject.Panel1
            '
            Me.splProject.Panel1.Controls.Add(Me.ProjectTreeView)
            Me.splProject.Panel1MinSize = 100
            '
            'splProject.Panel2
            '
            Me.splProject.Panel2.Controls.Add(Me.SoundFileView)
            Me.splProject.Panel2.Controls.Add(Me.InstrumentView)
            Me.splProject.Panel2.Controls.Add(Me.SongView)
            Me.splProject.Panel2.Controls.Add(Me.CollectionView)
            Me.splProject.Panel2.Controls.Add(Me.ProjectView)
            Me.splProject.Panel2.Controls.Add(Me.PatternView)
            Me.splProject.Panel2MinSize = 100
            Me.splProject.Size = New System.Drawing.Size(1264, 658)
            Me.splProject.SplitterDistance = 240
            Me.splProject.TabIndex = 0
            Me.splProject.Visible = False
            '
            'ProjectTreeView
            '
            Me.ProjectTreeView.AllowDrop = True
            Me.ProjectTreeView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ProjectTreeView.Location = New System.Drawing.Point(0, 0)
            Me.ProjectTreeView.Name = "ProjectTreeView"
            Me.ProjectTreeView.Size = New System.Drawing.Size(240, 658)
            Me.ProjectTreeView.TabIndex = 0
            '
            'SoundFileView
            '
            Me.SoundFileView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SoundFileView.Location = New System.Drawing.Point(0, 0)
            Me.SoundFileView.Name = "SoundFileView"
            Me.SoundFileView.Size = New System.Drawing.Size(1020, 658)
            Me.SoundFileView.TabIndex = 5
            Me.SoundFileView.Visible = False
            '
            'InstrumentView
            '
            Me.InstrumentView.AllowDrop = True
            Me.InstrumentView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.InstrumentView.Location = New System.Drawing.Point(0, 0)
            Me.InstrumentView.Name = "InstrumentView"
            Me.InstrumentView.Size = New System.Drawing.Size(1020, 658)
            Me.InstrumentView.TabIndex = 4
            Me.InstrumentView.Visible = False
            '
            'SongView
            '
            Me.SongView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SongView.Location = New System.Drawing.Point(0, 0)
            Me.SongView.Name = "SongView"
            Me.SongView.Size = New System.Drawing.Size(1020, 658)
            Me.SongView.TabIndex = 3
            Me.SongView.Visible = False
            '
            'CollectionView
            '
            Me.CollectionView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.CollectionView.Location = New System.Drawing.Point(0, 0)
            Me.CollectionView.Name = "CollectionView"
            Me.CollectionView.Size = New System.Drawing.Size(1020, 658)
            Me.CollectionView.TabIndex = 2
            Me.CollectionView.Visible = False
            '
            'ProjectView
            '
            Me.ProjectView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ProjectView.Location = New System.Drawing.Point(0, 0)
            Me.ProjectView.Name = "ProjectView"
            Me.ProjectView.Size = New System.Drawing.Size(1020, 658)
            Me.ProjectView.TabIndex = 1
            Me.ProjectView.Visible = False
            '
            'PatternView
            '
            Me.PatternView.AllowDrop = True
            Me.PatternView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.PatternView.Location = New System.Drawing.Point(0, 0)
            Me.PatternView.MinimumSize = New System.Drawing.Size(65, 177)
            Me.PatternView.Name = "PatternView"
            Me.PatternView.Size = New System.Drawing.Size(1020, 658)
            Me.PatternView.TabIndex = 0
            Me.PatternView.Text = "PatternView"
            Me.PatternView.Visible = False
            '
            'ToolStripMain
            '
            Me.ToolStripMain.Dock = System.Windows.Forms.DockStyle.None
            Me.ToolStripMain.GripMargin = New System.Windows.Forms.Padding(0)
            Me.ToolStripMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
            Me.ToolStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripButton, Me.OpenToolStripButton, Me.SaveToolStripButton, Me.toolStripSeparator2, Me.HelpToolStripButton})
            Me.ToolStripMain.Location = New System.Drawing.Point(3, 0)
            Me.ToolStripMain.Name = "ToolStripMain"
            Me.ToolStripMain.Size = New System.Drawing.Size(101, 25)
            Me.ToolStripMain.TabIndex = 0
            '
            'NewToolStripButton
            '
            Me.NewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.NewToolStripButton.Image = CType(resources.GetObject("NewToolStripButton.Image"), System.Drawing.Image)
            Me.NewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.NewToolStripButton.Name = "NewToolStripButton"
            Me.NewToolStripButton.Size = New System.Drawing.Size(23, 22)
            Me.NewToolStripButton.Text = "&New"
            '
            'OpenToolStripButton
            '
            Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.OpenToolStripButton.Image = CType(resources.GetObject("OpenToolStripButton.Image"), System.Drawing.Image)
            Me.OpenToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.OpenToolStripButton.Name = "OpenToolStripButton"
            Me.OpenToolStripButton.Size = New System.Drawing.Size(23, 22)
            Me.OpenToolStripButton.Text = "&Open"
            '
            'SaveToolStripButton
            '
            Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.SaveToolStripButton.Image = CType(resources.GetObject("SaveToolStripButton.Image"), System.Drawing.Image)
            Me.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.SaveToolStripButton.Name = "SaveToolStripButton"
            Me.SaveToolStripButton.Size = New System.Drawing.Size(23, 22)
            Me.SaveToolStripButton.Text = "&Save"
            '
            'toolStripSeparator2
            '
            Me.toolStripSeparator2.Name = "toolStripSeparator2"
            Me.toolStripSeparator2.Size = New System.Drawing.Size(6, 25)
            '
            'HelpToolStripButton
            '
            Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.HelpToolStripButton.Image = CType(resources.GetObject("HelpToolStripButton.Image"), System.Drawing.Image)
            Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.HelpToolStripButton.Name = "HelpToolStripButton"
            Me.HelpToolStripButton.Size = New System.Drawing.Size(23, 22)
            Me.HelpToolStripButton.Text = "He&lp"
            '
            'miHelpCheckForUpdates
            '
            Me.miHelpCheckForUpdates.Name = "miHelpCheckForUpdates"
            Me.miHelpCheckForUpdates.Size = New System.Drawing.Size(182, 22)
            Me.miHelpCheckForUpdates.Text = "Check For Updates..."
            '
            'frmSmme
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(1264, 729)
            Me.Controls.Add(Me.tscMainToolStrip)
            Me.Controls.Add(Me.staMainStatus)
            Me.Controls.Add(Me.msMainMenu)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.KeyPreview = True
            Me.MainMenuStrip = Me.msMainMenu
            Me.MinimumSize = New System.Drawing.Size(640, 480)
            Me.Name = "frmSmme"
            Me.Text = "Super Metroid Music Editor"
            Me.msMainMenu.ResumeLayout(False)
            Me.msMainMenu.PerformLayout()
            Me.staMainStatus.ResumeLayout(False)
            Me.staMainStatus.PerformLayout()
            Me.tscMainToolStrip.ContentPanel.ResumeLayout(False)
            Me.tscMainToolStrip.TopToolStripPanel.ResumeLayout(False)
            Me.tscMainToolStrip.TopToolStripPanel.PerformLayout()
            Me.tscMainToolStrip.ResumeLayout(False)
            Me.tscMainToolStrip.PerformLayout()
            Me.splProject.Panel1.ResumeLayout(False)
            Me.splProject.Panel2.ResumeLayout(False)
            CType(Me.splProject, System.ComponentModel.ISupportInitialize).EndInit()
            Me.splProject.ResumeLayout(False)
            Me.ToolStripMain.ResumeLayout(False)
            Me.ToolStripMain.PerformLayout()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents msMainMenu As System.Windows.Forms.MenuStrip
        Friend WithEvents staMainStatus As System.Windows.Forms.StatusStrip
        Friend WithEvents tscMainToolStrip As System.Windows.Forms.ToolStripContainer
        Friend WithEvents miFile As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuFileNew As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miFileOpen As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents miFileSave As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miFileSaveAs As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents miFileExit As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miEdit As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miEditUndo As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miEditRedo As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents miEditCut As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miEditCopy As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miEditPaste As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents miEditSelectAll As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miTools As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miToolsCustomize As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miToolsOptions As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miHelp As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miHelpContents As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miHelpIndex As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miHelpSearch As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents miHelpAbout As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripMain As System.Windows.Forms.ToolStrip
        Friend WithEvents NewToolStripButton As System.Windows.Forms.ToolStripButton
        Friend WithEvents OpenToolStripButton As System.Windows.Forms.ToolStripButton
        Friend WithEvents SaveToolStripButton As System.Windows.Forms.ToolStripButton
        Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents HelpToolStripButton As System.Windows.Forms.ToolStripButton
        Friend WithEvents splProject As System.Windows.Forms.SplitContainer
        Friend WithEvents ProjectTreeView As SMME.Controls.ctlProjectTreeView
        Friend WithEvents PatternView As SMME.Controls.ctlPatternView
        Friend WithEvents miFileClose As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebug As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugBreak As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugSoundTest As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ProjectView As SMME.Controls.ctlProjectView
        Friend WithEvents CollectionView As SMME.Controls.ctlCollectionView
        Friend WithEvents SongView As SMME.Controls.ctlSongView
        Friend WithEvents InstrumentView As SMME.Controls.ctlInstrumentView
        Friend WithEvents SoundFileView As SMME.Controls.ctlSoundFileView
        Friend WithEvents miDebugConvertTest As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miTimeStepTest As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miMiscTest As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miColCompTest As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugConvertTest2 As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugShowDebugWindow As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugCopyTest As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugCompTest As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugIpsTest As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miFileImportSpc As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugDisasmTest As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents miFileExportIPS As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miFileExportROM As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugThrow As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugReindex As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugDeepCopy As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugRebuildUsedBy As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugEngineHash As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugNameCode As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugMakeInsNames As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugSPCNet As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miDebugFormTest As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents lblStatus1 As System.Windows.Forms.ToolStripStatusLabel
        Friend WithEvents lblStatus2 As System.Windows.Forms.ToolStripStatusLabel
        Friend WithEvents lblStatus3 As System.Windows.Forms.ToolStripStatusLabel
        Friend WithEvents lblStatus4 As System.Windows.Forms.ToolStripStatusLabel
        Friend WithEvents miDebugInsertEvents As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents miHelpCheckForUpdates As System.Windows.Forms.ToolStripMenuItem
    End Class
End Namespace
