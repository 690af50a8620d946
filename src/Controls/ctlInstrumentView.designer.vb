Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Windows.Forms.Docking(Global.System.Windows.Forms.DockingBehavior.Ask)> _
Partial Class ctlInstrumentView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim lblBaseNoteLabel As System.Windows.Forms.Label
        Dim lblFineTuneLabel As System.Windows.Forms.Label
        Dim lblPitchMajorLabel As System.Windows.Forms.Label
        Dim lblPitchMinorLabel As System.Windows.Forms.Label
        Dim lblPitchLabel As System.Windows.Forms.Label
        Dim lblMinorMultLabel As System.Windows.Forms.Label
        Dim lblMajorMultLabel As System.Windows.Forms.Label
        Me.lblLevelLabel = New System.Windows.Forms.Label
        Me.lblAttackLabel = New System.Windows.Forms.Label
        Me.lblDecayLabel = New System.Windows.Forms.Label
        Me.lblSustainLabel = New System.Windows.Forms.Label
        Me.lblReleaseLabel = New System.Windows.Forms.Label
        Me.grpPitch = New System.Windows.Forms.GroupBox
        Me.lblPitch = New System.Windows.Forms.Label
        Me.lblPitchMinor = New System.Windows.Forms.Label
        Me.lblPitchMajor = New System.Windows.Forms.Label
        Me.lblFineTune = New System.Windows.Forms.Label
        Me.lblBaseNote = New System.Windows.Forms.Label
        Me.tbFineTune = New System.Windows.Forms.TrackBar
        Me.tbBaseNote = New System.Windows.Forms.TrackBar
        Me.grpGain = New System.Windows.Forms.GroupBox
        Me.lblLevel = New System.Windows.Forms.Label
        Me.tbLevel = New System.Windows.Forms.TrackBar
        Me.btnExpDec = New System.Windows.Forms.RadioButton
        Me.btnLinDec = New System.Windows.Forms.RadioButton
        Me.btnBentInc = New System.Windows.Forms.RadioButton
        Me.btnLinInc = New System.Windows.Forms.RadioButton
        Me.btnDirect = New System.Windows.Forms.RadioButton
        Me.grpADSR = New System.Windows.Forms.GroupBox
        Me.lblRelease = New System.Windows.Forms.Label
        Me.lblSustain = New System.Windows.Forms.Label
        Me.lblDecay = New System.Windows.Forms.Label
        Me.lblAttack = New System.Windows.Forms.Label
        Me.tbRelease = New System.Windows.Forms.TrackBar
        Me.tbSustain = New System.Windows.Forms.TrackBar
        Me.tbDecay = New System.Windows.Forms.TrackBar
        Me.tbAttack = New System.Windows.Forms.TrackBar
        Me.chkASDR = New System.Windows.Forms.CheckBox
        Me.grpEnvelope = New System.Windows.Forms.GroupBox
        Me.grpSoundFile = New System.Windows.Forms.GroupBox
        Me.lblSoundFileName = New System.Windows.Forms.Label
        Me.lblDebug = New System.Windows.Forms.Label
        Me.lblDebugValues = New System.Windows.Forms.Label
        Me.grpPitchNew = New System.Windows.Forms.GroupBox
        Me.lblFineTuneNew = New System.Windows.Forms.Label
        Me.lblMinorMult = New System.Windows.Forms.Label
        Me.lblFineTuneNewLabel = New System.Windows.Forms.Label
        Me.lblBaseNoteNew = New System.Windows.Forms.Label
        Me.lblMajorMult = New System.Windows.Forms.Label
        Me.lblBaseNoteNewLabel = New System.Windows.Forms.Label
        Me.tbMinorMult = New System.Windows.Forms.TrackBar
        Me.tbMajorMult = New System.Windows.Forms.TrackBar
        Me.grpDebugInfo = New System.Windows.Forms.GroupBox
        Me.lblInstId = New System.Windows.Forms.Label
        Me.lblInstIdLabel = New System.Windows.Forms.Label
        Me.lblShouldPreserve = New System.Windows.Forms.Label
        Me.lblShouldPreserveLabel = New System.Windows.Forms.Label
        Me.lblCommon2 = New System.Windows.Forms.Label
        Me.lblCommon2Label = New System.Windows.Forms.Label
        Me.lblCommon1 = New System.Windows.Forms.Label
        Me.lblCommon1Label = New System.Windows.Forms.Label
        Me.lblCreation = New System.Windows.Forms.Label
        Me.lblCreationLabel = New System.Windows.Forms.Label
        Me.lblFileIndex = New System.Windows.Forms.Label
        Me.lblFileIndexLabel = New System.Windows.Forms.Label
        Me.lblRomAddress = New System.Windows.Forms.Label
        Me.lblRomAddressLabel = New System.Windows.Forms.Label
        Me.lblSpcAddress = New System.Windows.Forms.Label
        Me.lblRomOffset = New System.Windows.Forms.Label
        Me.lblSpcAddressLabel = New System.Windows.Forms.Label
        Me.lblRomOffsetLabel = New System.Windows.Forms.Label
        Me.lblUsedBy = New System.Windows.Forms.Label
        Me.lblNspcIndex = New System.Windows.Forms.Label
        Me.lblUsedByLabel = New System.Windows.Forms.Label
        Me.lblNspcIndexLabel = New System.Windows.Forms.Label
        Me.WaveView = New SMME.Controls.ctlWaveView
        Me.Envelope = New EnvelopeRenderer
        Me.grpKeyboard = New System.Windows.Forms.GroupBox
        Me.Piano = New SMME.Controls.ctlPianoKeys
        lblBaseNoteLabel = New System.Windows.Forms.Label
        lblFineTuneLabel = New System.Windows.Forms.Label
        lblPitchMajorLabel = New System.Windows.Forms.Label
        lblPitchMinorLabel = New System.Windows.Forms.Label
        lblPitchLabel = New System.Windows.Forms.Label
        lblMinorMultLabel = New System.Windows.Forms.Label
        lblMajorMultLabel = New System.Windows.Forms.Label
        Me.grpPitch.SuspendLayout()
        CType(Me.tbFineTune, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbBaseNote, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpGain.SuspendLayout()
        CType(Me.tbLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpADSR.SuspendLayout()
        CType(Me.tbRelease, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbSustain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbDecay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbAttack, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpEnvelope.SuspendLayout()
        Me.grpSoundFile.SuspendLayout()
        Me.grpPitchNew.SuspendLayout()
        CType(Me.tbMinorMult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbMajorMult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDebugInfo.SuspendLayout()
        Me.grpKeyboard.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblBaseNoteLabel
        '
        lblBaseNoteLabel.AutoSize = True
        lblBaseNoteLabel.Enabled = False
        lblBaseNoteLabel.Location = New System.Drawing.Point(8, 24)
        lblBaseNoteLabel.Name = "lblBaseNoteLabel"
        lblBaseNoteLabel.Size = New System.Drawing.Size(60, 13)
        lblBaseNoteLabel.TabIndex = 2
        lblBaseNoteLabel.Text = "Base Note:"
        '
        'lblFineTuneLabel
        '
        lblFineTuneLabel.AutoSize = True
        lblFineTuneLabel.Enabled = False
        lblFineTuneLabel.Location = New System.Drawing.Point(8, 46)
        lblFineTuneLabel.Name = "lblFineTuneLabel"
        lblFineTuneLabel.Size = New System.Drawing.Size(58, 13)
        lblFineTuneLabel.TabIndex = 3
        lblFineTuneLabel.Text = "Fine Tune:"
        '
        'lblPitchMajorLabel
        '
        lblPitchMajorLabel.AutoSize = True
        lblPitchMajorLabel.Location = New System.Drawing.Point(8, 72)
        lblPitchMajorLabel.Name = "lblPitchMajorLabel"
        lblPitchMajorLabel.Size = New System.Drawing.Size(59, 13)
        lblPitchMajorLabel.TabIndex = 4
        lblPitchMajorLabel.Text = "Major Mult:"
        '
        'lblPitchMinorLabel
        '
        lblPitchMinorLabel.AutoSize = True
        lblPitchMinorLabel.Location = New System.Drawing.Point(96, 72)
        lblPitchMinorLabel.Name = "lblPitchMinorLabel"
        lblPitchMinorLabel.Size = New System.Drawing.Size(59, 13)
        lblPitchMinorLabel.TabIndex = 5
        lblPitchMinorLabel.Text = "Minor Mult:"
        '
        'lblPitchLabel
        '
        lblPitchLabel.AutoSize = True
        lblPitchLabel.Location = New System.Drawing.Point(184, 72)
        lblPitchLabel.Name = "lblPitchLabel"
        lblPitchLabel.Size = New System.Drawing.Size(51, 13)
        lblPitchLabel.TabIndex = 22
        lblPitchLabel.Text = "Multiplier:"
        '
        'lblMinorMultLabel
        '
        lblMinorMultLabel.AutoSize = True
        lblMinorMultLabel.Location = New System.Drawing.Point(8, 48)
        lblMinorMultLabel.Name = "lblMinorMultLabel"
        lblMinorMultLabel.Size = New System.Drawing.Size(36, 13)
        lblMinorMultLabel.TabIndex = 3
        lblMinorMultLabel.Text = "Minor:"
        '
        'lblMajorMultLabel
        '
        lblMajorMultLabel.AutoSize = True
        lblMajorMultLabel.Location = New System.Drawing.Point(8, 24)
        lblMajorMultLabel.Name = "lblMajorMultLabel"
        lblMajorMultLabel.Size = New System.Drawing.Size(36, 13)
        lblMajorMultLabel.TabIndex = 2
        lblMajorMultLabel.Text = "Major:"
        '
        'lblLevelLabel
        '
        Me.lblLevelLabel.AutoSize = True
        Me.lblLevelLabel.Location = New System.Drawing.Point(8, 20)
        Me.lblLevelLabel.Name = "lblLevelLabel"
        Me.lblLevelLabel.Size = New System.Drawing.Size(36, 13)
        Me.lblLevelLabel.TabIndex = 5
        Me.lblLevelLabel.Text = "Level:"
        '
        'lblAttackLabel
        '
        Me.lblAttackLabel.AutoSize = True
        Me.lblAttackLabel.Location = New System.Drawing.Point(8, 16)
        Me.lblAttackLabel.Name = "lblAttackLabel"
        Me.lblAttackLabel.Size = New System.Drawing.Size(41, 13)
        Me.lblAttackLabel.TabIndex = 11
        Me.lblAttackLabel.Text = "Attack:"
        '
        'lblDecayLabel
        '
        Me.lblDecayLabel.AutoSize = True
        Me.lblDecayLabel.Location = New System.Drawing.Point(8, 40)
        Me.lblDecayLabel.Name = "lblDecayLabel"
        Me.lblDecayLabel.Size = New System.Drawing.Size(41, 13)
        Me.lblDecayLabel.TabIndex = 12
        Me.lblDecayLabel.Text = "Decay:"
        '
        'lblSustainLabel
        '
        Me.lblSustainLabel.AutoSize = True
        Me.lblSustainLabel.Location = New System.Drawing.Point(8, 64)
        Me.lblSustainLabel.Name = "lblSustainLabel"
        Me.lblSustainLabel.Size = New System.Drawing.Size(45, 13)
        Me.lblSustainLabel.TabIndex = 13
        Me.lblSustainLabel.Text = "Sustain:"
        '
        'lblReleaseLabel
        '
        Me.lblReleaseLabel.AutoSize = True
        Me.lblReleaseLabel.Location = New System.Drawing.Point(8, 88)
        Me.lblReleaseLabel.Name = "lblReleaseLabel"
        Me.lblReleaseLabel.Size = New System.Drawing.Size(49, 13)
        Me.lblReleaseLabel.TabIndex = 14
        Me.lblReleaseLabel.Text = "Release:"
        '
        'grpPitch
        '
        Me.grpPitch.Controls.Add(Me.lblPitch)
        Me.grpPitch.Controls.Add(lblPitchLabel)
        Me.grpPitch.Controls.Add(Me.lblPitchMinor)
        Me.grpPitch.Controls.Add(Me.lblPitchMajor)
        Me.grpPitch.Controls.Add(lblPitchMinorLabel)
        Me.grpPitch.Controls.Add(lblPitchMajorLabel)
        Me.grpPitch.Controls.Add(Me.lblFineTune)
        Me.grpPitch.Controls.Add(lblFineTuneLabel)
        Me.grpPitch.Controls.Add(Me.lblBaseNote)
        Me.grpPitch.Controls.Add(Me.tbFineTune)
        Me.grpPitch.Controls.Add(lblBaseNoteLabel)
        Me.grpPitch.Controls.Add(Me.tbBaseNote)
        Me.grpPitch.Location = New System.Drawing.Point(656, 0)
        Me.grpPitch.Name = "grpPitch"
        Me.grpPitch.Size = New System.Drawing.Size(320, 96)
        Me.grpPitch.TabIndex = 0
        Me.grpPitch.TabStop = False
        Me.grpPitch.Text = "Pitch (old)"
        Me.grpPitch.Visible = False
        '
        'lblPitch
        '
        Me.lblPitch.AutoSize = True
        Me.lblPitch.Location = New System.Drawing.Point(232, 72)
        Me.lblPitch.Name = "lblPitch"
        Me.lblPitch.Size = New System.Drawing.Size(13, 13)
        Me.lblPitch.TabIndex = 23
        Me.lblPitch.Text = "0"
        '
        'lblPitchMinor
        '
        Me.lblPitchMinor.AutoSize = True
        Me.lblPitchMinor.Location = New System.Drawing.Point(152, 72)
        Me.lblPitchMinor.Name = "lblPitchMinor"
        Me.lblPitchMinor.Size = New System.Drawing.Size(13, 13)
        Me.lblPitchMinor.TabIndex = 21
        Me.lblPitchMinor.Text = "0"
        '
        'lblPitchMajor
        '
        Me.lblPitchMajor.AutoSize = True
        Me.lblPitchMajor.Location = New System.Drawing.Point(64, 72)
        Me.lblPitchMajor.Name = "lblPitchMajor"
        Me.lblPitchMajor.Size = New System.Drawing.Size(13, 13)
        Me.lblPitchMajor.TabIndex = 20
        Me.lblPitchMajor.Text = "0"
        '
        'lblFineTune
        '
        Me.lblFineTune.AutoSize = True
        Me.lblFineTune.Enabled = False
        Me.lblFineTune.Location = New System.Drawing.Point(264, 44)
        Me.lblFineTune.Name = "lblFineTune"
        Me.lblFineTune.Size = New System.Drawing.Size(42, 13)
        Me.lblFineTune.TabIndex = 3
        Me.lblFineTune.Text = "0 cents"
        '
        'lblBaseNote
        '
        Me.lblBaseNote.AutoSize = True
        Me.lblBaseNote.Enabled = False
        Me.lblBaseNote.Location = New System.Drawing.Point(264, 22)
        Me.lblBaseNote.Name = "lblBaseNote"
        Me.lblBaseNote.Size = New System.Drawing.Size(20, 13)
        Me.lblBaseNote.TabIndex = 2
        Me.lblBaseNote.Text = "C4"
        '
        'tbFineTune
        '
        Me.tbFineTune.AutoSize = False
        Me.tbFineTune.Enabled = False
        Me.tbFineTune.Location = New System.Drawing.Point(72, 44)
        Me.tbFineTune.Maximum = 127
        Me.tbFineTune.Minimum = -128
        Me.tbFineTune.Name = "tbFineTune"
        Me.tbFineTune.Size = New System.Drawing.Size(192, 20)
        Me.tbFineTune.TabIndex = 3
        Me.tbFineTune.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'tbBaseNote
        '
        Me.tbBaseNote.AutoSize = False
        Me.tbBaseNote.Enabled = False
        Me.tbBaseNote.Location = New System.Drawing.Point(72, 20)
        Me.tbBaseNote.Maximum = 255
        Me.tbBaseNote.Name = "tbBaseNote"
        Me.tbBaseNote.Size = New System.Drawing.Size(192, 20)
        Me.tbBaseNote.TabIndex = 2
        Me.tbBaseNote.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'grpGain
        '
        Me.grpGain.Controls.Add(Me.lblLevel)
        Me.grpGain.Controls.Add(Me.lblLevelLabel)
        Me.grpGain.Controls.Add(Me.tbLevel)
        Me.grpGain.Controls.Add(Me.btnExpDec)
        Me.grpGain.Controls.Add(Me.btnLinDec)
        Me.grpGain.Controls.Add(Me.btnBentInc)
        Me.grpGain.Controls.Add(Me.btnLinInc)
        Me.grpGain.Controls.Add(Me.btnDirect)
        Me.grpGain.Location = New System.Drawing.Point(328, 0)
        Me.grpGain.Name = "grpGain"
        Me.grpGain.Size = New System.Drawing.Size(320, 96)
        Me.grpGain.TabIndex = 1
        Me.grpGain.TabStop = False
        Me.grpGain.Text = "Gain"
        '
        'lblLevel
        '
        Me.lblLevel.AutoSize = True
        Me.lblLevel.Location = New System.Drawing.Point(264, 16)
        Me.lblLevel.Name = "lblLevel"
        Me.lblLevel.Size = New System.Drawing.Size(13, 13)
        Me.lblLevel.TabIndex = 6
        Me.lblLevel.Text = "0"
        '
        'tbLevel
        '
        Me.tbLevel.AutoSize = False
        Me.tbLevel.Location = New System.Drawing.Point(48, 16)
        Me.tbLevel.Maximum = 127
        Me.tbLevel.Name = "tbLevel"
        Me.tbLevel.Size = New System.Drawing.Size(216, 20)
        Me.tbLevel.TabIndex = 5
        Me.tbLevel.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'btnExpDec
        '
        Me.btnExpDec.AutoSize = True
        Me.btnExpDec.Location = New System.Drawing.Point(184, 64)
        Me.btnExpDec.Name = "btnExpDec"
        Me.btnExpDec.Size = New System.Drawing.Size(129, 17)
        Me.btnExpDec.TabIndex = 4
        Me.btnExpDec.TabStop = True
        Me.btnExpDec.Text = "Exponential Decrease"
        Me.btnExpDec.UseVisualStyleBackColor = True
        '
        'btnLinDec
        '
        Me.btnLinDec.AutoSize = True
        Me.btnLinDec.Location = New System.Drawing.Point(184, 48)
        Me.btnLinDec.Name = "btnLinDec"
        Me.btnLinDec.Size = New System.Drawing.Size(103, 17)
        Me.btnLinDec.TabIndex = 3
        Me.btnLinDec.TabStop = True
        Me.btnLinDec.Text = "Linear Decrease"
        Me.btnLinDec.UseVisualStyleBackColor = True
        '
        'btnBentInc
        '
        Me.btnBentInc.AutoSize = True
        Me.btnBentInc.Location = New System.Drawing.Point(72, 64)
        Me.btnBentInc.Name = "btnBentInc"
        Me.btnBentInc.Size = New System.Drawing.Size(91, 17)
        Me.btnBentInc.TabIndex = 2
        Me.btnBentInc.TabStop = True
        Me.btnBentInc.Text = "Bent Increase"
        Me.btnBentInc.UseVisualStyleBackColor = True
        '
        'btnLinInc
        '
        Me.btnLinInc.AutoSize = True
        Me.btnLinInc.Location = New System.Drawing.Point(72, 48)
        Me.btnLinInc.Name = "btnLinInc"
        Me.btnLinInc.Size = New System.Drawing.Size(98, 17)
        Me.btnLinInc.TabIndex = 1
        Me.btnLinInc.TabStop = True
        Me.btnLinInc.Text = "Linear Increase"
        Me.btnLinInc.UseVisualStyleBackColor = True
        '
        'btnDirect
        '
        Me.btnDirect.AutoSize = True
        Me.btnDirect.Checked = True
        Me.btnDirect.Location = New System.Drawing.Point(8, 48)
        Me.btnDirect.Name = "btnDirect"
        Me.btnDirect.Size = New System.Drawing.Size(53, 17)
        Me.btnDirect.TabIndex = 0
        Me.btnDirect.TabStop = True
        Me.btnDirect.Text = "Direct"
        Me.btnDirect.UseVisualStyleBackColor = True
        '
        'grpADSR
        '
        Me.grpADSR.Controls.Add(Me.lblRelease)
        Me.grpADSR.Controls.Add(Me.lblSustain)
        Me.grpADSR.Controls.Add(Me.lblDecay)
        Me.grpADSR.Controls.Add(Me.lblAttack)
        Me.grpADSR.Controls.Add(Me.lblReleaseLabel)
        Me.grpADSR.Controls.Add(Me.lblSustainLabel)
        Me.grpADSR.Controls.Add(Me.lblDecayLabel)
        Me.grpADSR.Controls.Add(Me.lblAttackLabel)
        Me.grpADSR.Controls.Add(Me.tbRelease)
        Me.grpADSR.Controls.Add(Me.tbSustain)
        Me.grpADSR.Controls.Add(Me.tbDecay)
        Me.grpADSR.Controls.Add(Me.tbAttack)
        Me.grpADSR.Controls.Add(Me.chkASDR)
        Me.grpADSR.Location = New System.Drawing.Point(0, 96)
        Me.grpADSR.Name = "grpADSR"
        Me.grpADSR.Size = New System.Drawing.Size(320, 116)
        Me.grpADSR.TabIndex = 1
        Me.grpADSR.TabStop = False
        Me.grpADSR.Text = "ADSR"
        '
        'lblRelease
        '
        Me.lblRelease.AutoSize = True
        Me.lblRelease.Location = New System.Drawing.Point(264, 88)
        Me.lblRelease.Name = "lblRelease"
        Me.lblRelease.Size = New System.Drawing.Size(13, 13)
        Me.lblRelease.TabIndex = 18
        Me.lblRelease.Text = "0"
        '
        'lblSustain
        '
        Me.lblSustain.AutoSize = True
        Me.lblSustain.Location = New System.Drawing.Point(264, 64)
        Me.lblSustain.Name = "lblSustain"
        Me.lblSustain.Size = New System.Drawing.Size(13, 13)
        Me.lblSustain.TabIndex = 17
        Me.lblSustain.Text = "0"
        '
        'lblDecay
        '
        Me.lblDecay.AutoSize = True
        Me.lblDecay.Location = New System.Drawing.Point(264, 40)
        Me.lblDecay.Name = "lblDecay"
        Me.lblDecay.Size = New System.Drawing.Size(13, 13)
        Me.lblDecay.TabIndex = 16
        Me.lblDecay.Text = "0"
        '
        'lblAttack
        '
        Me.lblAttack.AutoSize = True
        Me.lblAttack.Location = New System.Drawing.Point(264, 16)
        Me.lblAttack.Name = "lblAttack"
        Me.lblAttack.Size = New System.Drawing.Size(13, 13)
        Me.lblAttack.TabIndex = 15
        Me.lblAttack.Text = "0"
        '
        'tbRelease
        '
        Me.tbRelease.AutoSize = False
        Me.tbRelease.Location = New System.Drawing.Point(56, 88)
        Me.tbRelease.Maximum = 31
        Me.tbRelease.Name = "tbRelease"
        Me.tbRelease.Size = New System.Drawing.Size(208, 20)
        Me.tbRelease.TabIndex = 10
        Me.tbRelease.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'tbSustain
        '
        Me.tbSustain.AutoSize = False
        Me.tbSustain.Location = New System.Drawing.Point(56, 64)
        Me.tbSustain.Maximum = 7
        Me.tbSustain.Name = "tbSustain"
        Me.tbSustain.Size = New System.Drawing.Size(208, 20)
        Me.tbSustain.TabIndex = 9
        Me.tbSustain.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'tbDecay
        '
        Me.tbDecay.AutoSize = False
        Me.tbDecay.Location = New System.Drawing.Point(56, 40)
        Me.tbDecay.Maximum = 7
        Me.tbDecay.Name = "tbDecay"
        Me.tbDecay.Size = New System.Drawing.Size(208, 20)
        Me.tbDecay.TabIndex = 8
        Me.tbDecay.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'tbAttack
        '
        Me.tbAttack.AutoSize = False
        Me.tbAttack.Location = New System.Drawing.Point(56, 16)
        Me.tbAttack.Maximum = 15
        Me.tbAttack.Name = "tbAttack"
        Me.tbAttack.Size = New System.Drawing.Size(208, 20)
        Me.tbAttack.TabIndex = 7
        Me.tbAttack.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'chkASDR
        '
        Me.chkASDR.AutoSize = True
        Me.chkASDR.Location = New System.Drawing.Point(44, 0)
        Me.chkASDR.Name = "chkASDR"
        Me.chkASDR.Size = New System.Drawing.Size(15, 14)
        Me.chkASDR.TabIndex = 2
        Me.chkASDR.UseVisualStyleBackColor = True
        '
        'grpEnvelope
        '
        Me.grpEnvelope.Controls.Add(Me.Envelope)
        Me.grpEnvelope.Location = New System.Drawing.Point(328, 96)
        Me.grpEnvelope.Name = "grpEnvelope"
        Me.grpEnvelope.Size = New System.Drawing.Size(320, 116)
        Me.grpEnvelope.TabIndex = 2
        Me.grpEnvelope.TabStop = False
        Me.grpEnvelope.Text = "Envelope"
        '
        'grpSoundFile
        '
        Me.grpSoundFile.Controls.Add(Me.WaveView)
        Me.grpSoundFile.Controls.Add(Me.lblSoundFileName)
        Me.grpSoundFile.Location = New System.Drawing.Point(0, 212)
        Me.grpSoundFile.Name = "grpSoundFile"
        Me.grpSoundFile.Size = New System.Drawing.Size(648, 168)
        Me.grpSoundFile.TabIndex = 3
        Me.grpSoundFile.TabStop = False
        Me.grpSoundFile.Text = "Sound File"
        '
        'lblSoundFileName
        '
        Me.lblSoundFileName.AutoSize = True
        Me.lblSoundFileName.Location = New System.Drawing.Point(16, 24)
        Me.lblSoundFileName.Name = "lblSoundFileName"
        Me.lblSoundFileName.Size = New System.Drawing.Size(37, 13)
        Me.lblSoundFileName.TabIndex = 1
        Me.lblSoundFileName.Text = "(none)"
        '
        'lblDebug
        '
        Me.lblDebug.AutoSize = True
        Me.lblDebug.Location = New System.Drawing.Point(384, 24)
        Me.lblDebug.Name = "lblDebug"
        Me.lblDebug.Size = New System.Drawing.Size(43, 13)
        Me.lblDebug.TabIndex = 4
        Me.lblDebug.Text = "(debug)"
        Me.lblDebug.Visible = False
        '
        'lblDebugValues
        '
        Me.lblDebugValues.AutoSize = True
        Me.lblDebugValues.Location = New System.Drawing.Point(432, 24)
        Me.lblDebugValues.Name = "lblDebugValues"
        Me.lblDebugValues.Size = New System.Drawing.Size(43, 13)
        Me.lblDebugValues.TabIndex = 5
        Me.lblDebugValues.Text = "(debug)"
        Me.lblDebugValues.Visible = False
        '
        'grpPitchNew
        '
        Me.grpPitchNew.Controls.Add(Me.lblFineTuneNew)
        Me.grpPitchNew.Controls.Add(Me.lblMinorMult)
        Me.grpPitchNew.Controls.Add(Me.lblFineTuneNewLabel)
        Me.grpPitchNew.Controls.Add(lblMinorMultLabel)
        Me.grpPitchNew.Controls.Add(Me.lblBaseNoteNew)
        Me.grpPitchNew.Controls.Add(Me.lblMajorMult)
        Me.grpPitchNew.Controls.Add(Me.lblBaseNoteNewLabel)
        Me.grpPitchNew.Controls.Add(Me.tbMinorMult)
        Me.grpPitchNew.Controls.Add(lblMajorMultLabel)
        Me.grpPitchNew.Controls.Add(Me.tbMajorMult)
        Me.grpPitchNew.Location = New System.Drawing.Point(0, 0)
        Me.grpPitchNew.Name = "grpPitchNew"
        Me.grpPitchNew.Size = New System.Drawing.Size(320, 96)
        Me.grpPitchNew.TabIndex = 24
        Me.grpPitchNew.TabStop = False
        Me.grpPitchNew.Text = "Pitch"
        '
        'lblFineTuneNew
        '
        Me.lblFineTuneNew.AutoSize = True
        Me.lblFineTuneNew.Location = New System.Drawing.Point(184, 72)
        Me.lblFineTuneNew.Name = "lblFineTuneNew"
        Me.lblFineTuneNew.Size = New System.Drawing.Size(42, 13)
        Me.lblFineTuneNew.TabIndex = 28
        Me.lblFineTuneNew.Text = "? cents"
        '
        'lblMinorMult
        '
        Me.lblMinorMult.AutoSize = True
        Me.lblMinorMult.Location = New System.Drawing.Point(264, 48)
        Me.lblMinorMult.Name = "lblMinorMult"
        Me.lblMinorMult.Size = New System.Drawing.Size(13, 13)
        Me.lblMinorMult.TabIndex = 3
        Me.lblMinorMult.Text = "0"
        '
        'lblFineTuneNewLabel
        '
        Me.lblFineTuneNewLabel.AutoSize = True
        Me.lblFineTuneNewLabel.Location = New System.Drawing.Point(120, 72)
        Me.lblFineTuneNewLabel.Name = "lblFineTuneNewLabel"
        Me.lblFineTuneNewLabel.Size = New System.Drawing.Size(58, 13)
        Me.lblFineTuneNewLabel.TabIndex = 27
        Me.lblFineTuneNewLabel.Text = "Fine Tune:"
        '
        'lblBaseNoteNew
        '
        Me.lblBaseNoteNew.AutoSize = True
        Me.lblBaseNoteNew.Location = New System.Drawing.Point(72, 72)
        Me.lblBaseNoteNew.Name = "lblBaseNoteNew"
        Me.lblBaseNoteNew.Size = New System.Drawing.Size(13, 13)
        Me.lblBaseNoteNew.TabIndex = 26
        Me.lblBaseNoteNew.Text = "?"
        '
        'lblMajorMult
        '
        Me.lblMajorMult.AutoSize = True
        Me.lblMajorMult.Location = New System.Drawing.Point(264, 24)
        Me.lblMajorMult.Name = "lblMajorMult"
        Me.lblMajorMult.Size = New System.Drawing.Size(13, 13)
        Me.lblMajorMult.TabIndex = 2
        Me.lblMajorMult.Text = "0"
        '
        'lblBaseNoteNewLabel
        '
        Me.lblBaseNoteNewLabel.AutoSize = True
        Me.lblBaseNoteNewLabel.Location = New System.Drawing.Point(8, 72)
        Me.lblBaseNoteNewLabel.Name = "lblBaseNoteNewLabel"
        Me.lblBaseNoteNewLabel.Size = New System.Drawing.Size(60, 13)
        Me.lblBaseNoteNewLabel.TabIndex = 25
        Me.lblBaseNoteNewLabel.Text = "Base Note:"
        '
        'tbMinorMult
        '
        Me.tbMinorMult.AutoSize = False
        Me.tbMinorMult.Location = New System.Drawing.Point(48, 48)
        Me.tbMinorMult.Maximum = 255
        Me.tbMinorMult.Name = "tbMinorMult"
        Me.tbMinorMult.Size = New System.Drawing.Size(216, 20)
        Me.tbMinorMult.TabIndex = 3
        Me.tbMinorMult.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'tbMajorMult
        '
        Me.tbMajorMult.AutoSize = False
        Me.tbMajorMult.Location = New System.Drawing.Point(48, 24)
        Me.tbMajorMult.Maximum = 255
        Me.tbMajorMult.Name = "tbMajorMult"
        Me.tbMajorMult.Size = New System.Drawing.Size(216, 20)
        Me.tbMajorMult.TabIndex = 2
        Me.tbMajorMult.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'grpDebugInfo
        '
        Me.grpDebugInfo.Controls.Add(Me.lblInstId)
        Me.grpDebugInfo.Controls.Add(Me.lblInstIdLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblShouldPreserve)
        Me.grpDebugInfo.Controls.Add(Me.lblShouldPreserveLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblCommon2)
        Me.grpDebugInfo.Controls.Add(Me.lblCommon2Label)
        Me.grpDebugInfo.Controls.Add(Me.lblDebugValues)
        Me.grpDebugInfo.Controls.Add(Me.lblCommon1)
        Me.grpDebugInfo.Controls.Add(Me.lblDebug)
        Me.grpDebugInfo.Controls.Add(Me.lblCommon1Label)
        Me.grpDebugInfo.Controls.Add(Me.lblCreation)
        Me.grpDebugInfo.Controls.Add(Me.lblCreationLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblFileIndex)
        Me.grpDebugInfo.Controls.Add(Me.lblFileIndexLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblRomAddress)
        Me.grpDebugInfo.Controls.Add(Me.lblRomAddressLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblSpcAddress)
        Me.grpDebugInfo.Controls.Add(Me.lblRomOffset)
        Me.grpDebugInfo.Controls.Add(Me.lblSpcAddressLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblRomOffsetLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblUsedBy)
        Me.grpDebugInfo.Controls.Add(Me.lblNspcIndex)
        Me.grpDebugInfo.Controls.Add(Me.lblUsedByLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblNspcIndexLabel)
        Me.grpDebugInfo.Location = New System.Drawing.Point(0, 536)
        Me.grpDebugInfo.Name = "grpDebugInfo"
        Me.grpDebugInfo.Size = New System.Drawing.Size(648, 424)
        Me.grpDebugInfo.TabIndex = 25
        Me.grpDebugInfo.TabStop = False
        Me.grpDebugInfo.Text = "Debug Info"
        '
        'lblInstId
        '
        Me.lblInstId.Location = New System.Drawing.Point(104, 56)
        Me.lblInstId.Name = "lblInstId"
        Me.lblInstId.Size = New System.Drawing.Size(192, 13)
        Me.lblInstId.TabIndex = 45
        '
        'lblInstIdLabel
        '
        Me.lblInstIdLabel.Location = New System.Drawing.Point(16, 56)
        Me.lblInstIdLabel.Name = "lblInstIdLabel"
        Me.lblInstIdLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblInstIdLabel.TabIndex = 44
        Me.lblInstIdLabel.Text = "Instrument ID:"
        Me.lblInstIdLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblShouldPreserve
        '
        Me.lblShouldPreserve.Location = New System.Drawing.Point(104, 168)
        Me.lblShouldPreserve.Name = "lblShouldPreserve"
        Me.lblShouldPreserve.Size = New System.Drawing.Size(192, 13)
        Me.lblShouldPreserve.TabIndex = 43
        '
        'lblShouldPreserveLabel
        '
        Me.lblShouldPreserveLabel.Location = New System.Drawing.Point(8, 168)
        Me.lblShouldPreserveLabel.Name = "lblShouldPreserveLabel"
        Me.lblShouldPreserveLabel.Size = New System.Drawing.Size(96, 13)
        Me.lblShouldPreserveLabel.TabIndex = 42
        Me.lblShouldPreserveLabel.Text = "Preserve:"
        Me.lblShouldPreserveLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCommon2
        '
        Me.lblCommon2.Location = New System.Drawing.Point(104, 104)
        Me.lblCommon2.Name = "lblCommon2"
        Me.lblCommon2.Size = New System.Drawing.Size(192, 13)
        Me.lblCommon2.TabIndex = 41
        '
        'lblCommon2Label
        '
        Me.lblCommon2Label.Location = New System.Drawing.Point(16, 104)
        Me.lblCommon2Label.Name = "lblCommon2Label"
        Me.lblCommon2Label.Size = New System.Drawing.Size(88, 13)
        Me.lblCommon2Label.TabIndex = 40
        Me.lblCommon2Label.Text = "Common (Map):"
        Me.lblCommon2Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCommon1
        '
        Me.lblCommon1.Location = New System.Drawing.Point(104, 88)
        Me.lblCommon1.Name = "lblCommon1"
        Me.lblCommon1.Size = New System.Drawing.Size(192, 13)
        Me.lblCommon1.TabIndex = 39
        '
        'lblCommon1Label
        '
        Me.lblCommon1Label.Location = New System.Drawing.Point(16, 88)
        Me.lblCommon1Label.Name = "lblCommon1Label"
        Me.lblCommon1Label.Size = New System.Drawing.Size(88, 13)
        Me.lblCommon1Label.TabIndex = 38
        Me.lblCommon1Label.Text = "Common:"
        Me.lblCommon1Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCreation
        '
        Me.lblCreation.Location = New System.Drawing.Point(104, 72)
        Me.lblCreation.Name = "lblCreation"
        Me.lblCreation.Size = New System.Drawing.Size(192, 13)
        Me.lblCreation.TabIndex = 13
        '
        'lblCreationLabel
        '
        Me.lblCreationLabel.Location = New System.Drawing.Point(16, 72)
        Me.lblCreationLabel.Name = "lblCreationLabel"
        Me.lblCreationLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblCreationLabel.TabIndex = 12
        Me.lblCreationLabel.Text = "Creation:"
        Me.lblCreationLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblFileIndex
        '
        Me.lblFileIndex.Location = New System.Drawing.Point(104, 40)
        Me.lblFileIndex.Name = "lblFileIndex"
        Me.lblFileIndex.Size = New System.Drawing.Size(192, 13)
        Me.lblFileIndex.TabIndex = 11
        '
        'lblFileIndexLabel
        '
        Me.lblFileIndexLabel.Location = New System.Drawing.Point(16, 40)
        Me.lblFileIndexLabel.Name = "lblFileIndexLabel"
        Me.lblFileIndexLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblFileIndexLabel.TabIndex = 10
        Me.lblFileIndexLabel.Text = "File Index:"
        Me.lblFileIndexLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblRomAddress
        '
        Me.lblRomAddress.Location = New System.Drawing.Point(104, 136)
        Me.lblRomAddress.Name = "lblRomAddress"
        Me.lblRomAddress.Size = New System.Drawing.Size(192, 13)
        Me.lblRomAddress.TabIndex = 31
        '
        'lblRomAddressLabel
        '
        Me.lblRomAddressLabel.Location = New System.Drawing.Point(8, 136)
        Me.lblRomAddressLabel.Name = "lblRomAddressLabel"
        Me.lblRomAddressLabel.Size = New System.Drawing.Size(96, 13)
        Me.lblRomAddressLabel.TabIndex = 30
        Me.lblRomAddressLabel.Text = "ROM Address:"
        Me.lblRomAddressLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSpcAddress
        '
        Me.lblSpcAddress.Location = New System.Drawing.Point(104, 152)
        Me.lblSpcAddress.Name = "lblSpcAddress"
        Me.lblSpcAddress.Size = New System.Drawing.Size(192, 13)
        Me.lblSpcAddress.TabIndex = 33
        '
        'lblRomOffset
        '
        Me.lblRomOffset.Location = New System.Drawing.Point(104, 120)
        Me.lblRomOffset.Name = "lblRomOffset"
        Me.lblRomOffset.Size = New System.Drawing.Size(192, 13)
        Me.lblRomOffset.TabIndex = 29
        '
        'lblSpcAddressLabel
        '
        Me.lblSpcAddressLabel.Location = New System.Drawing.Point(8, 152)
        Me.lblSpcAddressLabel.Name = "lblSpcAddressLabel"
        Me.lblSpcAddressLabel.Size = New System.Drawing.Size(96, 13)
        Me.lblSpcAddressLabel.TabIndex = 32
        Me.lblSpcAddressLabel.Text = "SPC Address:"
        Me.lblSpcAddressLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblRomOffsetLabel
        '
        Me.lblRomOffsetLabel.Location = New System.Drawing.Point(8, 120)
        Me.lblRomOffsetLabel.Name = "lblRomOffsetLabel"
        Me.lblRomOffsetLabel.Size = New System.Drawing.Size(96, 13)
        Me.lblRomOffsetLabel.TabIndex = 28
        Me.lblRomOffsetLabel.Text = "ROM Offset:"
        Me.lblRomOffsetLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblUsedBy
        '
        Me.lblUsedBy.AutoSize = True
        Me.lblUsedBy.Location = New System.Drawing.Point(104, 184)
        Me.lblUsedBy.Name = "lblUsedBy"
        Me.lblUsedBy.Size = New System.Drawing.Size(0, 13)
        Me.lblUsedBy.TabIndex = 17
        '
        'lblNspcIndex
        '
        Me.lblNspcIndex.Location = New System.Drawing.Point(104, 24)
        Me.lblNspcIndex.Name = "lblNspcIndex"
        Me.lblNspcIndex.Size = New System.Drawing.Size(192, 13)
        Me.lblNspcIndex.TabIndex = 3
        '
        'lblUsedByLabel
        '
        Me.lblUsedByLabel.Location = New System.Drawing.Point(16, 184)
        Me.lblUsedByLabel.Name = "lblUsedByLabel"
        Me.lblUsedByLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblUsedByLabel.TabIndex = 16
        Me.lblUsedByLabel.Text = "Used By:"
        Me.lblUsedByLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblNspcIndexLabel
        '
        Me.lblNspcIndexLabel.Location = New System.Drawing.Point(16, 24)
        Me.lblNspcIndexLabel.Name = "lblNspcIndexLabel"
        Me.lblNspcIndexLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblNspcIndexLabel.TabIndex = 2
        Me.lblNspcIndexLabel.Text = "N-SPC Index:"
        Me.lblNspcIndexLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'WaveView
        '
        Me.WaveView.BackColor = System.Drawing.SystemColors.Window
        Me.WaveView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.WaveView.CanSetLoopPoint = False
        Me.WaveView.Location = New System.Drawing.Point(8, 56)
        Me.WaveView.Name = "WaveView"
        Me.WaveView.Size = New System.Drawing.Size(632, 104)
        Me.WaveView.TabIndex = 3
        '
        'Envelope
        '
        Me.Envelope.Location = New System.Drawing.Point(8, 16)
        Me.Envelope.Name = "Envelope"
        Me.Envelope.Size = New System.Drawing.Size(304, 92)
        Me.Envelope.TabIndex = 0
        '
        'grpKeyboard
        '
        Me.grpKeyboard.Controls.Add(Me.Piano)
        Me.grpKeyboard.Location = New System.Drawing.Point(0, 380)
        Me.grpKeyboard.Name = "grpKeyboard"
        Me.grpKeyboard.Size = New System.Drawing.Size(648, 148)
        Me.grpKeyboard.TabIndex = 26
        Me.grpKeyboard.TabStop = False
        Me.grpKeyboard.Text = "Keyboard"
        '
        'Piano
        '
        Me.Piano.KeyWidth = 18
        Me.Piano.Location = New System.Drawing.Point(8, 16)
        Me.Piano.Name = "Piano"
        Me.Piano.Octaves = 5
        Me.Piano.Size = New System.Drawing.Size(630, 120)
        Me.Piano.TabIndex = 0
        Me.Piano.Text = "CtlPianoKeys1"
        '
        'ctlInstrumentView
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpKeyboard)
        Me.Controls.Add(Me.grpDebugInfo)
        Me.Controls.Add(Me.grpPitchNew)
        Me.Controls.Add(Me.grpSoundFile)
        Me.Controls.Add(Me.grpEnvelope)
        Me.Controls.Add(Me.grpADSR)
        Me.Controls.Add(Me.grpGain)
        Me.Controls.Add(Me.grpPitch)
        Me.Name = "ctlInstrumentView"
        Me.Size = New System.Drawing.Size(657, 960)
        Me.grpPitch.ResumeLayout(False)
        Me.grpPitch.PerformLayout()
        CType(Me.tbFineTune, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbBaseNote, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpGain.ResumeLayout(False)
        Me.grpGain.PerformLayout()
        CType(Me.tbLevel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpADSR.ResumeLayout(False)
        Me.grpADSR.PerformLayout()
        CType(Me.tbRelease, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbSustain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbDecay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbAttack, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpEnvelope.ResumeLayout(False)
        Me.grpSoundFile.ResumeLayout(False)
        Me.grpSoundFile.PerformLayout()
        Me.grpPitchNew.ResumeLayout(False)
        Me.grpPitchNew.PerformLayout()
        CType(Me.tbMinorMult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbMajorMult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDebugInfo.ResumeLayout(False)
        Me.grpDebugInfo.PerformLayout()
        Me.grpKeyboard.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpPitch As System.Windows.Forms.GroupBox
    Friend WithEvents lblFineTune As System.Windows.Forms.Label
    Friend WithEvents lblBaseNote As System.Windows.Forms.Label
    Friend WithEvents tbFineTune As System.Windows.Forms.TrackBar
    Friend WithEvents tbBaseNote As System.Windows.Forms.TrackBar
    Friend WithEvents grpGain As System.Windows.Forms.GroupBox
    Friend WithEvents grpADSR As System.Windows.Forms.GroupBox
    Friend WithEvents chkASDR As System.Windows.Forms.CheckBox
    Friend WithEvents btnDirect As System.Windows.Forms.RadioButton
    Friend WithEvents lblLevel As System.Windows.Forms.Label
    Friend WithEvents tbLevel As System.Windows.Forms.TrackBar
    Friend WithEvents btnExpDec As System.Windows.Forms.RadioButton
    Friend WithEvents btnLinDec As System.Windows.Forms.RadioButton
    Friend WithEvents btnBentInc As System.Windows.Forms.RadioButton
    Friend WithEvents btnLinInc As System.Windows.Forms.RadioButton
    Friend WithEvents lblRelease As System.Windows.Forms.Label
    Friend WithEvents lblSustain As System.Windows.Forms.Label
    Friend WithEvents lblDecay As System.Windows.Forms.Label
    Friend WithEvents lblAttack As System.Windows.Forms.Label
    Friend WithEvents tbRelease As System.Windows.Forms.TrackBar
    Friend WithEvents tbSustain As System.Windows.Forms.TrackBar
    Friend WithEvents tbDecay As System.Windows.Forms.TrackBar
    Friend WithEvents tbAttack As System.Windows.Forms.TrackBar
    Friend WithEvents lblLevelLabel As System.Windows.Forms.Label
    Friend WithEvents lblAttackLabel As System.Windows.Forms.Label
    Friend WithEvents lblDecayLabel As System.Windows.Forms.Label
    Friend WithEvents lblSustainLabel As System.Windows.Forms.Label
    Friend WithEvents lblReleaseLabel As System.Windows.Forms.Label
    Friend WithEvents lblPitchMinor As System.Windows.Forms.Label
    Friend WithEvents lblPitchMajor As System.Windows.Forms.Label
    Friend WithEvents lblPitch As System.Windows.Forms.Label
    Friend WithEvents grpEnvelope As System.Windows.Forms.GroupBox
    Friend WithEvents Envelope As EnvelopeRenderer
    Friend WithEvents grpSoundFile As System.Windows.Forms.GroupBox
    Friend WithEvents lblSoundFileName As System.Windows.Forms.Label
    Friend WithEvents WaveView As SMME.Controls.ctlWaveView
    Friend WithEvents lblDebug As System.Windows.Forms.Label
    Friend WithEvents lblDebugValues As System.Windows.Forms.Label
    Friend WithEvents grpPitchNew As System.Windows.Forms.GroupBox
    Friend WithEvents lblMinorMult As System.Windows.Forms.Label
    Friend WithEvents lblMajorMult As System.Windows.Forms.Label
    Friend WithEvents tbMinorMult As System.Windows.Forms.TrackBar
    Friend WithEvents tbMajorMult As System.Windows.Forms.TrackBar
    Friend WithEvents lblFineTuneNew As System.Windows.Forms.Label
    Friend WithEvents lblFineTuneNewLabel As System.Windows.Forms.Label
    Friend WithEvents lblBaseNoteNew As System.Windows.Forms.Label
    Friend WithEvents lblBaseNoteNewLabel As System.Windows.Forms.Label
    Friend WithEvents grpDebugInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblCommon2 As System.Windows.Forms.Label
    Friend WithEvents lblCommon2Label As System.Windows.Forms.Label
    Friend WithEvents lblCommon1 As System.Windows.Forms.Label
    Friend WithEvents lblCommon1Label As System.Windows.Forms.Label
    Friend WithEvents lblCreation As System.Windows.Forms.Label
    Friend WithEvents lblCreationLabel As System.Windows.Forms.Label
    Friend WithEvents lblFileIndex As System.Windows.Forms.Label
    Friend WithEvents lblFileIndexLabel As System.Windows.Forms.Label
    Friend WithEvents lblRomAddress As System.Windows.Forms.Label
    Friend WithEvents lblRomAddressLabel As System.Windows.Forms.Label
    Friend WithEvents lblSpcAddress As System.Windows.Forms.Label
    Friend WithEvents lblRomOffset As System.Windows.Forms.Label
    Friend WithEvents lblSpcAddressLabel As System.Windows.Forms.Label
    Friend WithEvents lblRomOffsetLabel As System.Windows.Forms.Label
    Friend WithEvents lblUsedBy As System.Windows.Forms.Label
    Friend WithEvents lblNspcIndex As System.Windows.Forms.Label
    Friend WithEvents lblUsedByLabel As System.Windows.Forms.Label
    Friend WithEvents lblNspcIndexLabel As System.Windows.Forms.Label
    Friend WithEvents lblShouldPreserve As System.Windows.Forms.Label
    Friend WithEvents lblShouldPreserveLabel As System.Windows.Forms.Label
    Friend WithEvents lblInstId As System.Windows.Forms.Label
    Friend WithEvents lblInstIdLabel As System.Windows.Forms.Label
    Friend WithEvents grpKeyboard As System.Windows.Forms.GroupBox
    Friend WithEvents Piano As SMME.Controls.ctlPianoKeys
End Class
End Namespace
