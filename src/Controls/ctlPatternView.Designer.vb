Namespace Controls
Partial Class ctlPatternView
    Inherits System.Windows.Forms.Control

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlPatternView))
        Me.HorzScrollbar = New System.Windows.Forms.HScrollBar()
        Me.VertScrollbar = New System.Windows.Forms.VScrollBar()
        Me.lblDebug1 = New System.Windows.Forms.Label()
        Me.lblDebug2 = New System.Windows.Forms.Label()
        Me.lblDebug3 = New System.Windows.Forms.Label()
        Me.lblDebug4 = New System.Windows.Forms.Label()
        Me.pbDebug1 = New System.Windows.Forms.PictureBox()
        Me.pbDebug2 = New System.Windows.Forms.PictureBox()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnTsToolPencil = New System.Windows.Forms.ToolStripButton()
        Me.btnTsToolSelect = New System.Windows.Forms.ToolStripButton()
        Me.btnTsToolPlay = New System.Windows.Forms.ToolStripButton()
        Me.btnTsSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnTsUndo = New System.Windows.Forms.ToolStripButton()
        Me.btnTsRedo = New System.Windows.Forms.ToolStripButton()
        Me.btnTsSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnTsCut = New System.Windows.Forms.ToolStripButton()
        Me.btnTsCopy = New System.Windows.Forms.ToolStripButton()
        Me.btnTsPaste = New System.Windows.Forms.ToolStripButton()
        Me.btnTsDelete = New System.Windows.Forms.ToolStripButton()
        Me.btnTsSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblTsTpb = New System.Windows.Forms.ToolStripLabel()
        Me.txtTsTpb = New System.Windows.Forms.ToolStripTextBox()
        Me.btnTsSep4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnTsSnap = New System.Windows.Forms.ToolStripSplitButton()
        Me.mnuSnapTo = New System.Windows.Forms.ToolStripDropDownMenu()
        Me.mnuSnapToBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapToBeat = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapToHalfBeat = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapToThirdBeat = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapToQuarterBeat = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapToSixthBeat = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapToEighthBeat = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnTsGhostNotes = New System.Windows.Forms.ToolStripButton()
        Me.btnTsZoomIn = New System.Windows.Forms.ToolStripButton()
        Me.btnTsZoomOut = New System.Windows.Forms.ToolStripButton()
        Me.btnTsSep5 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnTsRewind = New System.Windows.Forms.ToolStripButton()
        Me.btnTsStop = New System.Windows.Forms.ToolStripButton()
        Me.btnTsPause = New System.Windows.Forms.ToolStripButton()
        Me.btnTsPlay = New System.Windows.Forms.ToolStripButton()
        Me.btnTsPlayAll = New System.Windows.Forms.ToolStripButton()
        Me.btnTsPlayFromStart = New System.Windows.Forms.ToolStripButton()
        Me.btnTsPlayAllFromStart = New System.Windows.Forms.ToolStripButton()
        Me.btnTsRepeat = New System.Windows.Forms.ToolStripButton()
        Me.timDragScrollTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ctxEventViewMode = New System.Windows.Forms.ContextMenuStrip(Me.components)
        CType(Me.pbDebug1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbDebug2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainToolStrip.SuspendLayout()
        Me.mnuSnapTo.SuspendLayout()
        Me.SuspendLayout()
        '
        'HorzScrollbar
        '
        Me.HorzScrollbar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.HorzScrollbar.LargeChange = 3
        Me.HorzScrollbar.Location = New System.Drawing.Point(0, 579)
        Me.HorzScrollbar.Maximum = 10
        Me.HorzScrollbar.Name = "HorzScrollbar"
        Me.HorzScrollbar.Size = New System.Drawing.Size(80, ScrollbarThickness)
        Me.HorzScrollbar.TabIndex = 2
        '
        'VertScrollbar
        '
        Me.VertScrollbar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VertScrollbar.Location = New System.Drawing.Point(874, 0)
        Me.VertScrollbar.Name = "VertScrollbar"
        Me.VertScrollbar.Size = New System.Drawing.Size(ScrollbarThickness, 80)
        Me.VertScrollbar.TabIndex = 1
        '
        'lblDebug1
        '
        Me.lblDebug1.AutoSize = True
        Me.lblDebug1.Location = New System.Drawing.Point(480, 8)
        Me.lblDebug1.Name = "lblDebug1"
        Me.lblDebug1.Size = New System.Drawing.Size(63, 13)
        Me.lblDebug1.TabIndex = 3
        Me.lblDebug1.Text = "(debug info)"
        '
        'lblDebug2
        '
        Me.lblDebug2.AutoSize = True
        Me.lblDebug2.Location = New System.Drawing.Point(552, 8)
        Me.lblDebug2.Name = "lblDebug2"
        Me.lblDebug2.Size = New System.Drawing.Size(63, 13)
        Me.lblDebug2.TabIndex = 4
        Me.lblDebug2.Text = "(debug info)"
        '
        'lblDebug3
        '
        Me.lblDebug3.AutoSize = True
        Me.lblDebug3.Location = New System.Drawing.Point(624, 8)
        Me.lblDebug3.Name = "lblDebug3"
        Me.lblDebug3.Size = New System.Drawing.Size(63, 13)
        Me.lblDebug3.TabIndex = 5
        Me.lblDebug3.Text = "(debug info)"
        '
        'lblDebug4
        '
        Me.lblDebug4.AutoSize = True
        Me.lblDebug4.Location = New System.Drawing.Point(696, 8)
        Me.lblDebug4.Name = "lblDebug4"
        Me.lblDebug4.Size = New System.Drawing.Size(63, 13)
        Me.lblDebug4.TabIndex = 6
        Me.lblDebug4.Text = "(debug info)"
        '
        'pbDebug1
        '
        Me.pbDebug1.Location = New System.Drawing.Point(768, 0)
        Me.pbDebug1.Name = "pbDebug1"
        Me.pbDebug1.Size = New System.Drawing.Size(26, 26)
        Me.pbDebug1.TabIndex = 7
        Me.pbDebug1.TabStop = False
        '
        'pbDebug2
        '
        Me.pbDebug2.Location = New System.Drawing.Point(808, 0)
        Me.pbDebug2.Name = "pbDebug2"
        Me.pbDebug2.Size = New System.Drawing.Size(26, 26)
        Me.pbDebug2.TabIndex = 8
        Me.pbDebug2.TabStop = False
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripMargin = New System.Windows.Forms.Padding(0)
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnTsToolPencil, Me.btnTsToolSelect, Me.btnTsToolPlay, Me.btnTsSep1, Me.btnTsUndo, Me.btnTsRedo, Me.btnTsSep2, Me.btnTsCut, Me.btnTsCopy, Me.btnTsPaste, Me.btnTsDelete, Me.btnTsSep3, Me.lblTsTpb, Me.txtTsTpb, Me.btnTsSep4, Me.btnTsSnap, Me.btnTsGhostNotes, Me.btnTsZoomIn, Me.btnTsZoomOut, Me.btnTsSep5, Me.btnTsRewind, Me.btnTsStop, Me.btnTsPause, Me.btnTsPlay, Me.btnTsPlayAll, Me.btnTsPlayFromStart, Me.btnTsPlayAllFromStart, Me.btnTsRepeat})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(100, 25)
        Me.MainToolStrip.TabIndex = 0
        Me.MainToolStrip.Text = "MainToolStrip"
        '
        'btnTsToolPencil
        '
        Me.btnTsToolPencil.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsToolPencil.Image = CType(resources.GetObject("btnTsToolPencil.Image"), System.Drawing.Image)
        Me.btnTsToolPencil.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsToolPencil.Name = "btnTsToolPencil"
        Me.btnTsToolPencil.Size = New System.Drawing.Size(23, 22)
        Me.btnTsToolPencil.Text = "btnTsToolPencil"
        Me.btnTsToolPencil.ToolTipText = "Edit Tool"
        '
        'btnTsToolSelect
        '
        Me.btnTsToolSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsToolSelect.Image = CType(resources.GetObject("btnTsToolSelect.Image"), System.Drawing.Image)
        Me.btnTsToolSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsToolSelect.Name = "btnTsToolSelect"
        Me.btnTsToolSelect.Size = New System.Drawing.Size(23, 22)
        Me.btnTsToolSelect.Text = "btnTsToolSelect"
        Me.btnTsToolSelect.ToolTipText = "Selection Tool"
        '
        'btnTsToolPlay
        '
        Me.btnTsToolPlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsToolPlay.Enabled = False
        Me.btnTsToolPlay.Image = CType(resources.GetObject("btnTsToolPlay.Image"), System.Drawing.Image)
        Me.btnTsToolPlay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsToolPlay.Name = "btnTsToolPlay"
        Me.btnTsToolPlay.Size = New System.Drawing.Size(23, 22)
        Me.btnTsToolPlay.Text = "btnTsToolPlay"
        Me.btnTsToolPlay.ToolTipText = "Playback Tool"
        '
        'btnTsSep1
        '
        Me.btnTsSep1.Name = "btnTsSep1"
        Me.btnTsSep1.Size = New System.Drawing.Size(6, 25)
        '
        'btnTsUndo
        '
        Me.btnTsUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsUndo.Enabled = False
        Me.btnTsUndo.Image = CType(resources.GetObject("btnTsUndo.Image"), System.Drawing.Image)
        Me.btnTsUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsUndo.Name = "btnTsUndo"
        Me.btnTsUndo.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsUndo.Text = "btnTsUndo"
        Me.btnTsUndo.ToolTipText = "Undo"
        '
        'btnTsRedo
        '
        Me.btnTsRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsRedo.Enabled = False
        Me.btnTsRedo.Image = CType(resources.GetObject("btnTsRedo.Image"), System.Drawing.Image)
        Me.btnTsRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsRedo.Name = "btnTsRedo"
        Me.btnTsRedo.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsRedo.Text = "btnTsRedo"
        Me.btnTsRedo.ToolTipText = "Redo"
        '
        'btnTsSep2
        '
        Me.btnTsSep2.Name = "btnTsSep2"
        Me.btnTsSep2.Size = New System.Drawing.Size(6, 25)
        '
        'btnTsCut
        '
        Me.btnTsCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsCut.Enabled = False
        Me.btnTsCut.Image = CType(resources.GetObject("btnTsCut.Image"), System.Drawing.Image)
        Me.btnTsCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsCut.Name = "btnTsCut"
        Me.btnTsCut.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsCut.Text = "btnTsCut"
        Me.btnTsCut.ToolTipText = "Cut"
        '
        'btnTsCopy
        '
        Me.btnTsCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsCopy.Enabled = False
        Me.btnTsCopy.Image = CType(resources.GetObject("btnTsCopy.Image"), System.Drawing.Image)
        Me.btnTsCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsCopy.Name = "btnTsCopy"
        Me.btnTsCopy.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsCopy.Text = "btnTsCopy"
        Me.btnTsCopy.ToolTipText = "Copy"
        '
        'btnTsPaste
        '
        Me.btnTsPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsPaste.Enabled = False
        Me.btnTsPaste.Image = CType(resources.GetObject("btnTsPaste.Image"), System.Drawing.Image)
        Me.btnTsPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsPaste.Name = "btnTsPaste"
        Me.btnTsPaste.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsPaste.Text = "btnTsPaste"
        Me.btnTsPaste.ToolTipText = "Paste"
        '
        'btnTsDelete
        '
        Me.btnTsDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsDelete.Image = CType(resources.GetObject("btnTsDelete.Image"), System.Drawing.Image)
        Me.btnTsDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsDelete.Name = "btnTsDelete"
        Me.btnTsDelete.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsDelete.Text = "btnTsDelete"
        Me.btnTsDelete.ToolTipText = "Delete"
        '
        'btnTsSep3
        '
        Me.btnTsSep3.Name = "btnTsSep3"
        Me.btnTsSep3.Size = New System.Drawing.Size(6, 25)
        '
        'lblTsTpb
        '
        Me.lblTsTpb.Name = "lblTsTpb"
        Me.lblTsTpb.Size = New System.Drawing.Size(30, 15)
        Me.lblTsTpb.Text = "TPB:"
        '
        'txtTsTpb
        '
        Me.txtTsTpb.AutoSize = False
        Me.txtTsTpb.AutoToolTip = True
        Me.txtTsTpb.MaxLength = 5
        Me.txtTsTpb.Name = "txtTsTpb"
        Me.txtTsTpb.Size = New System.Drawing.Size(NoteLabelPanelWidth, 23)
        Me.txtTsTpb.ToolTipText = "Ticks Per Beat"
        '
        'btnTsSep4
        '
        Me.btnTsSep4.Name = "btnTsSep4"
        Me.btnTsSep4.Size = New System.Drawing.Size(6, 25)
        '
        'btnTsSnap
        '
        Me.btnTsSnap.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsSnap.DropDown = Me.mnuSnapTo
        Me.btnTsSnap.Image = CType(resources.GetObject("btnTsSnap.Image"), System.Drawing.Image)
        Me.btnTsSnap.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsSnap.Name = "btnTsSnap"
        Me.btnTsSnap.Size = New System.Drawing.Size(32, EventRowHeight_Instrument)
        Me.btnTsSnap.Text = "btnTsSnap"
        Me.btnTsSnap.ToolTipText = "Snap"
        '
        'mnuSnapTo
        '
        Me.mnuSnapTo.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSnapToBar, Me.mnuSnapToBeat, Me.mnuSnapToHalfBeat, Me.mnuSnapToThirdBeat, Me.mnuSnapToQuarterBeat, Me.mnuSnapToSixthBeat, Me.mnuSnapToEighthBeat})
        Me.mnuSnapTo.Name = "mnuSnapTo"
        Me.mnuSnapTo.OwnerItem = Me.btnTsSnap
        Me.mnuSnapTo.Size = New System.Drawing.Size(118, 158)
        '
        'mnuSnapToBar
        '
        Me.mnuSnapToBar.Name = "mnuSnapToBar"
        Me.mnuSnapToBar.Size = New System.Drawing.Size(117, 22)
        Me.mnuSnapToBar.Text = "Bar"
        '
        'mnuSnapToBeat
        '
        Me.mnuSnapToBeat.Name = "mnuSnapToBeat"
        Me.mnuSnapToBeat.Size = New System.Drawing.Size(117, 22)
        Me.mnuSnapToBeat.Text = "Beat"
        '
        'mnuSnapToHalfBeat
        '
        Me.mnuSnapToHalfBeat.Name = "mnuSnapToHalfBeat"
        Me.mnuSnapToHalfBeat.Size = New System.Drawing.Size(117, 22)
        Me.mnuSnapToHalfBeat.Text = "1/2 Beat"
        '
        'mnuSnapToThirdBeat
        '
        Me.mnuSnapToThirdBeat.Name = "mnuSnapToThirdBeat"
        Me.mnuSnapToThirdBeat.Size = New System.Drawing.Size(117, 22)
        Me.mnuSnapToThirdBeat.Text = "1/3 Beat"
        '
        'mnuSnapToQuarterBeat
        '
        Me.mnuSnapToQuarterBeat.Name = "mnuSnapToQuarterBeat"
        Me.mnuSnapToQuarterBeat.Size = New System.Drawing.Size(117, 22)
        Me.mnuSnapToQuarterBeat.Text = "1/4 Beat"
        '
        'mnuSnapToSixthBeat
        '
        Me.mnuSnapToSixthBeat.Name = "mnuSnapToSixthBeat"
        Me.mnuSnapToSixthBeat.Size = New System.Drawing.Size(117, 22)
        Me.mnuSnapToSixthBeat.Text = "1/6 Beat"
        '
        'mnuSnapToEighthBeat
        '
        Me.mnuSnapToEighthBeat.Name = "mnuSnapToEighthBeat"
        Me.mnuSnapToEighthBeat.Size = New System.Drawing.Size(117, 22)
        Me.mnuSnapToEighthBeat.Text = "1/8 Beat"
        '
        'btnTsGhostNotes
        '
        Me.btnTsGhostNotes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsGhostNotes.Image = CType(resources.GetObject("btnTsGhostNotes.Image"), System.Drawing.Image)
        Me.btnTsGhostNotes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsGhostNotes.Name = "btnTsGhostNotes"
        Me.btnTsGhostNotes.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsGhostNotes.Text = "btnTsGhostNotes"
        Me.btnTsGhostNotes.ToolTipText = "Toggle Ghost Notes"
        '
        'btnTsZoomIn
        '
        Me.btnTsZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsZoomIn.Image = CType(resources.GetObject("btnTsZoomIn.Image"), System.Drawing.Image)
        Me.btnTsZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsZoomIn.Name = "btnTsZoomIn"
        Me.btnTsZoomIn.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsZoomIn.Text = "btnTsZoomIn"
        Me.btnTsZoomIn.ToolTipText = "Zoom In"
        '
        'btnTsZoomOut
        '
        Me.btnTsZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsZoomOut.Image = CType(resources.GetObject("btnTsZoomOut.Image"), System.Drawing.Image)
        Me.btnTsZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsZoomOut.Name = "btnTsZoomOut"
        Me.btnTsZoomOut.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsZoomOut.Text = "btnTsZoomOut"
        Me.btnTsZoomOut.ToolTipText = "Zoom Out"
        '
        'btnTsSep5
        '
        Me.btnTsSep5.Name = "btnTsSep5"
        Me.btnTsSep5.Size = New System.Drawing.Size(6, 6)
        '
        'btnTsRewind
        '
        Me.btnTsRewind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsRewind.Image = CType(resources.GetObject("btnTsRewind.Image"), System.Drawing.Image)
        Me.btnTsRewind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsRewind.Name = "btnTsRewind"
        Me.btnTsRewind.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsRewind.Text = "btnTsRewind"
        Me.btnTsRewind.ToolTipText = "Rewind"
        Me.btnTsRewind.Visible = False
        '
        'btnTsStop
        '
        Me.btnTsStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsStop.Enabled = False
        Me.btnTsStop.Image = CType(resources.GetObject("btnTsStop.Image"), System.Drawing.Image)
        Me.btnTsStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsStop.Name = "btnTsStop"
        Me.btnTsStop.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsStop.Text = "btnTsStop"
        Me.btnTsStop.ToolTipText = "Stop"
        '
        'btnTsPause
        '
        Me.btnTsPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsPause.Enabled = False
        Me.btnTsPause.Image = CType(resources.GetObject("btnTsPause.Image"), System.Drawing.Image)
        Me.btnTsPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsPause.Name = "btnTsPause"
        Me.btnTsPause.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsPause.Text = "btnTsPause"
        Me.btnTsPause.ToolTipText = "Pause"
        Me.btnTsPause.Visible = False
        '
        'btnTsPlay
        '
        Me.btnTsPlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsPlay.Image = CType(resources.GetObject("btnTsPlay.Image"), System.Drawing.Image)
        Me.btnTsPlay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsPlay.Name = "btnTsPlay"
        Me.btnTsPlay.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsPlay.Text = "btnTsPlay"
        Me.btnTsPlay.ToolTipText = "Play (Single Channel)"
        Me.btnTsPlay.Visible = False
        '
        'btnTsPlayAll
        '
        Me.btnTsPlayAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsPlayAll.Image = CType(resources.GetObject("btnTsPlayAll.Image"), System.Drawing.Image)
        Me.btnTsPlayAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsPlayAll.Name = "btnTsPlayAll"
        Me.btnTsPlayAll.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsPlayAll.Text = "btnTsPlayAll"
        Me.btnTsPlayAll.ToolTipText = "Play (All Channels)"
        Me.btnTsPlayAll.Visible = False
        '
        'btnTsPlayFromStart
        '
        Me.btnTsPlayFromStart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsPlayFromStart.Image = CType(resources.GetObject("btnTsPlayFromStart.Image"), System.Drawing.Image)
        Me.btnTsPlayFromStart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsPlayFromStart.Name = "btnTsPlayFromStart"
        Me.btnTsPlayFromStart.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsPlayFromStart.Text = "btnTsPlayFromStart"
        Me.btnTsPlayFromStart.ToolTipText = "Play From Start (Single Channel)"
        '
        'btnTsPlayAllFromStart
        '
        Me.btnTsPlayAllFromStart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsPlayAllFromStart.Image = CType(resources.GetObject("btnTsPlayAllFromStart.Image"), System.Drawing.Image)
        Me.btnTsPlayAllFromStart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsPlayAllFromStart.Name = "btnTsPlayAllFromStart"
        Me.btnTsPlayAllFromStart.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsPlayAllFromStart.Text = "btnTsPlayAllFromStart"
        Me.btnTsPlayAllFromStart.ToolTipText = "Play From Start (All Channels)"
        '
        'btnTsRepeat
        '
        Me.btnTsRepeat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTsRepeat.Image = CType(resources.GetObject("btnTsRepeat.Image"), System.Drawing.Image)
        Me.btnTsRepeat.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTsRepeat.Name = "btnTsRepeat"
        Me.btnTsRepeat.Size = New System.Drawing.Size(23, EventRowHeight_Instrument)
        Me.btnTsRepeat.Text = "btnTsRepeat"
        Me.btnTsRepeat.ToolTipText = "Repeat"
        Me.btnTsRepeat.Visible = False
        '
        'ctxEventViewMode
        '
        Me.ctxEventViewMode.Name = "ctxEventViewMode"
        Me.ctxEventViewMode.Size = New System.Drawing.Size(61, 4)
        '
        'ctlPatternView
        '
        Me.AllowDrop = True
        Me.Controls.Add(Me.HorzScrollbar)
        Me.Controls.Add(Me.VertScrollbar)
        Me.MinimumSize = New System.Drawing.Size(PLAYBACK_TIMER_INTERVAL, PLAYBACK_TIMER_INTERVAL)
        Me.Size = New System.Drawing.Size(895, 597)
        Me.Text = "Pattern View"
        CType(Me.pbDebug1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbDebug2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.mnuSnapTo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HorzScrollbar As System.Windows.Forms.HScrollBar

End Class
End Namespace
