Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlSoundFileView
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
        Me.grpDebugInfo = New System.Windows.Forms.GroupBox()
        Me.lblWaveLength = New System.Windows.Forms.Label()
        Me.lblWaveLengthLabel = New System.Windows.Forms.Label()
        Me.lblLoopAddress = New System.Windows.Forms.Label()
        Me.lblLoopAddressLabel = New System.Windows.Forms.Label()
        Me.lblCreation = New System.Windows.Forms.Label()
        Me.lblCreationLabel = New System.Windows.Forms.Label()
        Me.lblFileIndex = New System.Windows.Forms.Label()
        Me.lblFileIndexLabel = New System.Windows.Forms.Label()
        Me.lblSmpRomAddress = New System.Windows.Forms.Label()
        Me.lblSmpRomAddressLabel = New System.Windows.Forms.Label()
        Me.lblSmpSpcAddress = New System.Windows.Forms.Label()
        Me.lblSmpRomOffset = New System.Windows.Forms.Label()
        Me.lblSmpSpcAddressLabel = New System.Windows.Forms.Label()
        Me.lblSmpRomOffsetLabel = New System.Windows.Forms.Label()
        Me.lblSdRomAddress = New System.Windows.Forms.Label()
        Me.lblSdRomAddressLabel = New System.Windows.Forms.Label()
        Me.lblUsedBy = New System.Windows.Forms.Label()
        Me.lblLoopSample = New System.Windows.Forms.Label()
        Me.lblNspcIndex = New System.Windows.Forms.Label()
        Me.lblHash = New System.Windows.Forms.Label()
        Me.lblSdSpcAddress = New System.Windows.Forms.Label()
        Me.lblSdLength = New System.Windows.Forms.Label()
        Me.lblSdRomOffset = New System.Windows.Forms.Label()
        Me.lblRomPath = New System.Windows.Forms.Label()
        Me.lblFilename = New System.Windows.Forms.Label()
        Me.lblType = New System.Windows.Forms.Label()
        Me.lblUsedByLabel = New System.Windows.Forms.Label()
        Me.lblLoopSampleLabel = New System.Windows.Forms.Label()
        Me.lblNspcIndexLabel = New System.Windows.Forms.Label()
        Me.lblHashLabel = New System.Windows.Forms.Label()
        Me.lblSdSpcAddressLabel = New System.Windows.Forms.Label()
        Me.lblSdLengthLabel = New System.Windows.Forms.Label()
        Me.lblSdRomOffsetLabel = New System.Windows.Forms.Label()
        Me.lblRomPathLabel = New System.Windows.Forms.Label()
        Me.lblFilenameLabel = New System.Windows.Forms.Label()
        Me.lblTypeLabel = New System.Windows.Forms.Label()
        Me.WaveView = New SMME.Controls.ctlWaveView()
        Me.Piano = New SMME.Controls.ctlPianoKeys()
        Me.lblCommon1 = New System.Windows.Forms.Label()
        Me.lblCommon1Label = New System.Windows.Forms.Label()
        Me.lblCommon2 = New System.Windows.Forms.Label()
        Me.lblCommon2Label = New System.Windows.Forms.Label()
        Me.grpDebugInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpDebugInfo
        '
        Me.grpDebugInfo.Controls.Add(Me.lblCommon2)
        Me.grpDebugInfo.Controls.Add(Me.lblCommon2Label)
        Me.grpDebugInfo.Controls.Add(Me.lblCommon1)
        Me.grpDebugInfo.Controls.Add(Me.lblCommon1Label)
        Me.grpDebugInfo.Controls.Add(Me.lblWaveLength)
        Me.grpDebugInfo.Controls.Add(Me.lblWaveLengthLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblLoopAddress)
        Me.grpDebugInfo.Controls.Add(Me.lblLoopAddressLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblCreation)
        Me.grpDebugInfo.Controls.Add(Me.lblCreationLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblFileIndex)
        Me.grpDebugInfo.Controls.Add(Me.lblFileIndexLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblSmpRomAddress)
        Me.grpDebugInfo.Controls.Add(Me.lblSmpRomAddressLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblSmpSpcAddress)
        Me.grpDebugInfo.Controls.Add(Me.lblSmpRomOffset)
        Me.grpDebugInfo.Controls.Add(Me.lblSmpSpcAddressLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblSmpRomOffsetLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblSdRomAddress)
        Me.grpDebugInfo.Controls.Add(Me.lblSdRomAddressLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblUsedBy)
        Me.grpDebugInfo.Controls.Add(Me.lblLoopSample)
        Me.grpDebugInfo.Controls.Add(Me.lblNspcIndex)
        Me.grpDebugInfo.Controls.Add(Me.lblHash)
        Me.grpDebugInfo.Controls.Add(Me.lblSdSpcAddress)
        Me.grpDebugInfo.Controls.Add(Me.lblSdLength)
        Me.grpDebugInfo.Controls.Add(Me.lblSdRomOffset)
        Me.grpDebugInfo.Controls.Add(Me.lblRomPath)
        Me.grpDebugInfo.Controls.Add(Me.lblFilename)
        Me.grpDebugInfo.Controls.Add(Me.lblType)
        Me.grpDebugInfo.Controls.Add(Me.lblUsedByLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblLoopSampleLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblNspcIndexLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblHashLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblSdSpcAddressLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblSdLengthLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblSdRomOffsetLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblRomPathLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblFilenameLabel)
        Me.grpDebugInfo.Controls.Add(Me.lblTypeLabel)
        Me.grpDebugInfo.Location = New System.Drawing.Point(8, 312)
        Me.grpDebugInfo.Name = "grpDebugInfo"
        Me.grpDebugInfo.Size = New System.Drawing.Size(520, 288)
        Me.grpDebugInfo.TabIndex = 2
        Me.grpDebugInfo.TabStop = False
        Me.grpDebugInfo.Text = "Debug Info"
        '
        'lblWaveLength
        '
        Me.lblWaveLength.AutoSize = True
        Me.lblWaveLength.Location = New System.Drawing.Point(408, 136)
        Me.lblWaveLength.Name = "lblWaveLength"
        Me.lblWaveLength.Size = New System.Drawing.Size(0, 13)
        Me.lblWaveLength.TabIndex = 37
        '
        'lblWaveLengthLabel
        '
        Me.lblWaveLengthLabel.Location = New System.Drawing.Point(328, 136)
        Me.lblWaveLengthLabel.Name = "lblWaveLengthLabel"
        Me.lblWaveLengthLabel.Size = New System.Drawing.Size(80, 13)
        Me.lblWaveLengthLabel.TabIndex = 36
        Me.lblWaveLengthLabel.Text = "Wave Length:"
        Me.lblWaveLengthLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblLoopAddress
        '
        Me.lblLoopAddress.AutoSize = True
        Me.lblLoopAddress.Location = New System.Drawing.Point(408, 168)
        Me.lblLoopAddress.Name = "lblLoopAddress"
        Me.lblLoopAddress.Size = New System.Drawing.Size(0, 13)
        Me.lblLoopAddress.TabIndex = 35
        '
        'lblLoopAddressLabel
        '
        Me.lblLoopAddressLabel.Location = New System.Drawing.Point(328, 168)
        Me.lblLoopAddressLabel.Name = "lblLoopAddressLabel"
        Me.lblLoopAddressLabel.Size = New System.Drawing.Size(80, 13)
        Me.lblLoopAddressLabel.TabIndex = 34
        Me.lblLoopAddressLabel.Text = "Loop Address:"
        Me.lblLoopAddressLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCreation
        '
        Me.lblCreation.Location = New System.Drawing.Point(104, 104)
        Me.lblCreation.Name = "lblCreation"
        Me.lblCreation.Size = New System.Drawing.Size(192, 13)
        Me.lblCreation.TabIndex = 13
        '
        'lblCreationLabel
        '
        Me.lblCreationLabel.Location = New System.Drawing.Point(16, 104)
        Me.lblCreationLabel.Name = "lblCreationLabel"
        Me.lblCreationLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblCreationLabel.TabIndex = 12
        Me.lblCreationLabel.Text = "Creation:"
        Me.lblCreationLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblFileIndex
        '
        Me.lblFileIndex.Location = New System.Drawing.Point(104, 88)
        Me.lblFileIndex.Name = "lblFileIndex"
        Me.lblFileIndex.Size = New System.Drawing.Size(192, 13)
        Me.lblFileIndex.TabIndex = 11
        '
        'lblFileIndexLabel
        '
        Me.lblFileIndexLabel.Location = New System.Drawing.Point(16, 88)
        Me.lblFileIndexLabel.Name = "lblFileIndexLabel"
        Me.lblFileIndexLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblFileIndexLabel.TabIndex = 10
        Me.lblFileIndexLabel.Text = "File Index:"
        Me.lblFileIndexLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSmpRomAddress
        '
        Me.lblSmpRomAddress.AutoSize = True
        Me.lblSmpRomAddress.Location = New System.Drawing.Point(408, 40)
        Me.lblSmpRomAddress.Name = "lblSmpRomAddress"
        Me.lblSmpRomAddress.Size = New System.Drawing.Size(0, 13)
        Me.lblSmpRomAddress.TabIndex = 31
        '
        'lblSmpRomAddressLabel
        '
        Me.lblSmpRomAddressLabel.Location = New System.Drawing.Point(304, 40)
        Me.lblSmpRomAddressLabel.Name = "lblSmpRomAddressLabel"
        Me.lblSmpRomAddressLabel.Size = New System.Drawing.Size(104, 13)
        Me.lblSmpRomAddressLabel.TabIndex = 30
        Me.lblSmpRomAddressLabel.Text = "SMP ROM Address:"
        Me.lblSmpRomAddressLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSmpSpcAddress
        '
        Me.lblSmpSpcAddress.AutoSize = True
        Me.lblSmpSpcAddress.Location = New System.Drawing.Point(408, 56)
        Me.lblSmpSpcAddress.Name = "lblSmpSpcAddress"
        Me.lblSmpSpcAddress.Size = New System.Drawing.Size(0, 13)
        Me.lblSmpSpcAddress.TabIndex = 33
        '
        'lblSmpRomOffset
        '
        Me.lblSmpRomOffset.AutoSize = True
        Me.lblSmpRomOffset.Location = New System.Drawing.Point(408, 24)
        Me.lblSmpRomOffset.Name = "lblSmpRomOffset"
        Me.lblSmpRomOffset.Size = New System.Drawing.Size(0, 13)
        Me.lblSmpRomOffset.TabIndex = 29
        '
        'lblSmpSpcAddressLabel
        '
        Me.lblSmpSpcAddressLabel.Location = New System.Drawing.Point(304, 56)
        Me.lblSmpSpcAddressLabel.Name = "lblSmpSpcAddressLabel"
        Me.lblSmpSpcAddressLabel.Size = New System.Drawing.Size(104, 13)
        Me.lblSmpSpcAddressLabel.TabIndex = 32
        Me.lblSmpSpcAddressLabel.Text = "SMP SPC Address:"
        Me.lblSmpSpcAddressLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSmpRomOffsetLabel
        '
        Me.lblSmpRomOffsetLabel.Location = New System.Drawing.Point(304, 24)
        Me.lblSmpRomOffsetLabel.Name = "lblSmpRomOffsetLabel"
        Me.lblSmpRomOffsetLabel.Size = New System.Drawing.Size(104, 13)
        Me.lblSmpRomOffsetLabel.TabIndex = 28
        Me.lblSmpRomOffsetLabel.Text = "SMP ROM Offset:"
        Me.lblSmpRomOffsetLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSdRomAddress
        '
        Me.lblSdRomAddress.AutoSize = True
        Me.lblSdRomAddress.Location = New System.Drawing.Point(408, 88)
        Me.lblSdRomAddress.Name = "lblSdRomAddress"
        Me.lblSdRomAddress.Size = New System.Drawing.Size(0, 13)
        Me.lblSdRomAddress.TabIndex = 21
        '
        'lblSdRomAddressLabel
        '
        Me.lblSdRomAddressLabel.Location = New System.Drawing.Point(304, 88)
        Me.lblSdRomAddressLabel.Name = "lblSdRomAddressLabel"
        Me.lblSdRomAddressLabel.Size = New System.Drawing.Size(104, 13)
        Me.lblSdRomAddressLabel.TabIndex = 20
        Me.lblSdRomAddressLabel.Text = "SD ROM Address:"
        Me.lblSdRomAddressLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblUsedBy
        '
        Me.lblUsedBy.AutoSize = True
        Me.lblUsedBy.Location = New System.Drawing.Point(104, 168)
        Me.lblUsedBy.Name = "lblUsedBy"
        Me.lblUsedBy.Size = New System.Drawing.Size(0, 13)
        Me.lblUsedBy.TabIndex = 17
        '
        'lblLoopSample
        '
        Me.lblLoopSample.AutoSize = True
        Me.lblLoopSample.Location = New System.Drawing.Point(408, 152)
        Me.lblLoopSample.Name = "lblLoopSample"
        Me.lblLoopSample.Size = New System.Drawing.Size(0, 13)
        Me.lblLoopSample.TabIndex = 9
        '
        'lblNspcIndex
        '
        Me.lblNspcIndex.Location = New System.Drawing.Point(104, 40)
        Me.lblNspcIndex.Name = "lblNspcIndex"
        Me.lblNspcIndex.Size = New System.Drawing.Size(192, 13)
        Me.lblNspcIndex.TabIndex = 3
        '
        'lblHash
        '
        Me.lblHash.Location = New System.Drawing.Point(104, 120)
        Me.lblHash.Name = "lblHash"
        Me.lblHash.Size = New System.Drawing.Size(192, 13)
        Me.lblHash.TabIndex = 15
        '
        'lblSdSpcAddress
        '
        Me.lblSdSpcAddress.AutoSize = True
        Me.lblSdSpcAddress.Location = New System.Drawing.Point(408, 104)
        Me.lblSdSpcAddress.Name = "lblSdSpcAddress"
        Me.lblSdSpcAddress.Size = New System.Drawing.Size(0, 13)
        Me.lblSdSpcAddress.TabIndex = 23
        '
        'lblSdLength
        '
        Me.lblSdLength.AutoSize = True
        Me.lblSdLength.Location = New System.Drawing.Point(408, 120)
        Me.lblSdLength.Name = "lblSdLength"
        Me.lblSdLength.Size = New System.Drawing.Size(0, 13)
        Me.lblSdLength.TabIndex = 25
        '
        'lblSdRomOffset
        '
        Me.lblSdRomOffset.AutoSize = True
        Me.lblSdRomOffset.Location = New System.Drawing.Point(408, 72)
        Me.lblSdRomOffset.Name = "lblSdRomOffset"
        Me.lblSdRomOffset.Size = New System.Drawing.Size(0, 13)
        Me.lblSdRomOffset.TabIndex = 19
        '
        'lblRomPath
        '
        Me.lblRomPath.Location = New System.Drawing.Point(104, 72)
        Me.lblRomPath.Name = "lblRomPath"
        Me.lblRomPath.Size = New System.Drawing.Size(192, 13)
        Me.lblRomPath.TabIndex = 7
        '
        'lblFilename
        '
        Me.lblFilename.AutoEllipsis = True
        Me.lblFilename.Location = New System.Drawing.Point(104, 56)
        Me.lblFilename.Name = "lblFilename"
        Me.lblFilename.Size = New System.Drawing.Size(192, 13)
        Me.lblFilename.TabIndex = 5
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(104, 24)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(192, 13)
        Me.lblType.TabIndex = 1
        '
        'lblUsedByLabel
        '
        Me.lblUsedByLabel.Location = New System.Drawing.Point(16, 168)
        Me.lblUsedByLabel.Name = "lblUsedByLabel"
        Me.lblUsedByLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblUsedByLabel.TabIndex = 16
        Me.lblUsedByLabel.Text = "Used By:"
        Me.lblUsedByLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblLoopSampleLabel
        '
        Me.lblLoopSampleLabel.Location = New System.Drawing.Point(328, 152)
        Me.lblLoopSampleLabel.Name = "lblLoopSampleLabel"
        Me.lblLoopSampleLabel.Size = New System.Drawing.Size(80, 13)
        Me.lblLoopSampleLabel.TabIndex = 8
        Me.lblLoopSampleLabel.Text = "Loop Sample:"
        Me.lblLoopSampleLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblNspcIndexLabel
        '
        Me.lblNspcIndexLabel.Location = New System.Drawing.Point(16, 40)
        Me.lblNspcIndexLabel.Name = "lblNspcIndexLabel"
        Me.lblNspcIndexLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblNspcIndexLabel.TabIndex = 2
        Me.lblNspcIndexLabel.Text = "N-SPC Index:"
        Me.lblNspcIndexLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblHashLabel
        '
        Me.lblHashLabel.Location = New System.Drawing.Point(16, 120)
        Me.lblHashLabel.Name = "lblHashLabel"
        Me.lblHashLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblHashLabel.TabIndex = 14
        Me.lblHashLabel.Text = "Hash:"
        Me.lblHashLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSdSpcAddressLabel
        '
        Me.lblSdSpcAddressLabel.Location = New System.Drawing.Point(304, 104)
        Me.lblSdSpcAddressLabel.Name = "lblSdSpcAddressLabel"
        Me.lblSdSpcAddressLabel.Size = New System.Drawing.Size(104, 13)
        Me.lblSdSpcAddressLabel.TabIndex = 22
        Me.lblSdSpcAddressLabel.Text = "SD SPC Address:"
        Me.lblSdSpcAddressLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSdLengthLabel
        '
        Me.lblSdLengthLabel.Location = New System.Drawing.Point(304, 120)
        Me.lblSdLengthLabel.Name = "lblSdLengthLabel"
        Me.lblSdLengthLabel.Size = New System.Drawing.Size(104, 13)
        Me.lblSdLengthLabel.TabIndex = 24
        Me.lblSdLengthLabel.Text = "SD Length:"
        Me.lblSdLengthLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSdRomOffsetLabel
        '
        Me.lblSdRomOffsetLabel.Location = New System.Drawing.Point(304, 72)
        Me.lblSdRomOffsetLabel.Name = "lblSdRomOffsetLabel"
        Me.lblSdRomOffsetLabel.Size = New System.Drawing.Size(104, 13)
        Me.lblSdRomOffsetLabel.TabIndex = 18
        Me.lblSdRomOffsetLabel.Text = "SD ROM Offset:"
        Me.lblSdRomOffsetLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblRomPathLabel
        '
        Me.lblRomPathLabel.Location = New System.Drawing.Point(16, 72)
        Me.lblRomPathLabel.Name = "lblRomPathLabel"
        Me.lblRomPathLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblRomPathLabel.TabIndex = 6
        Me.lblRomPathLabel.Text = "ROM Path:"
        Me.lblRomPathLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblFilenameLabel
        '
        Me.lblFilenameLabel.Location = New System.Drawing.Point(16, 56)
        Me.lblFilenameLabel.Name = "lblFilenameLabel"
        Me.lblFilenameLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblFilenameLabel.TabIndex = 4
        Me.lblFilenameLabel.Text = "Filename:"
        Me.lblFilenameLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTypeLabel
        '
        Me.lblTypeLabel.Location = New System.Drawing.Point(16, 24)
        Me.lblTypeLabel.Name = "lblTypeLabel"
        Me.lblTypeLabel.Size = New System.Drawing.Size(88, 13)
        Me.lblTypeLabel.TabIndex = 0
        Me.lblTypeLabel.Text = "Type:"
        Me.lblTypeLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'WaveView
        '
        Me.WaveView.BackColor = System.Drawing.SystemColors.Window
        Me.WaveView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.WaveView.Location = New System.Drawing.Point(8, 8)
        Me.WaveView.Name = "WaveView"
        Me.WaveView.Size = New System.Drawing.Size(504, 160)
        Me.WaveView.TabIndex = 0
        '
        'Piano
        '
        Me.Piano.KeyWidth = 18
        Me.Piano.Location = New System.Drawing.Point(8, 184)
        Me.Piano.Name = "Piano"
        Me.Piano.Size = New System.Drawing.Size(504, 112)
        Me.Piano.TabIndex = 1
        Me.Piano.Text = "Piano"
        '
        'lblCommon1
        '
        Me.lblCommon1.Location = New System.Drawing.Point(104, 136)
        Me.lblCommon1.Name = "lblCommon1"
        Me.lblCommon1.Size = New System.Drawing.Size(192, 13)
        Me.lblCommon1.TabIndex = 39
        '
        'lblCommon1Label
        '
        Me.lblCommon1Label.Location = New System.Drawing.Point(16, 136)
        Me.lblCommon1Label.Name = "lblCommon1Label"
        Me.lblCommon1Label.Size = New System.Drawing.Size(88, 13)
        Me.lblCommon1Label.TabIndex = 38
        Me.lblCommon1Label.Text = "Common:"
        Me.lblCommon1Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCommon2
        '
        Me.lblCommon2.Location = New System.Drawing.Point(104, 152)
        Me.lblCommon2.Name = "lblCommon2"
        Me.lblCommon2.Size = New System.Drawing.Size(192, 13)
        Me.lblCommon2.TabIndex = 41
        '
        'lblCommon2Label
        '
        Me.lblCommon2Label.Location = New System.Drawing.Point(16, 152)
        Me.lblCommon2Label.Name = "lblCommon2Label"
        Me.lblCommon2Label.Size = New System.Drawing.Size(88, 13)
        Me.lblCommon2Label.TabIndex = 40
        Me.lblCommon2Label.Text = "Common (Map):"
        Me.lblCommon2Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ctlSoundFileView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpDebugInfo)
        Me.Controls.Add(Me.WaveView)
        Me.Controls.Add(Me.Piano)
        Me.Name = "ctlSoundFileView"
        Me.Size = New System.Drawing.Size(539, 618)
        Me.grpDebugInfo.ResumeLayout(False)
        Me.grpDebugInfo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Piano As ctlPianoKeys
    Friend WithEvents WaveView As ctlWaveView
    Friend WithEvents grpDebugInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblTypeLabel As System.Windows.Forms.Label
    Friend WithEvents lblUsedBy As System.Windows.Forms.Label
    Friend WithEvents lblLoopSample As System.Windows.Forms.Label
    Friend WithEvents lblNspcIndex As System.Windows.Forms.Label
    Friend WithEvents lblHash As System.Windows.Forms.Label
    Friend WithEvents lblSdSpcAddress As System.Windows.Forms.Label
    Friend WithEvents lblSdLength As System.Windows.Forms.Label
    Friend WithEvents lblSdRomOffset As System.Windows.Forms.Label
    Friend WithEvents lblRomPath As System.Windows.Forms.Label
    Friend WithEvents lblFilename As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblUsedByLabel As System.Windows.Forms.Label
    Friend WithEvents lblLoopSampleLabel As System.Windows.Forms.Label
    Friend WithEvents lblNspcIndexLabel As System.Windows.Forms.Label
    Friend WithEvents lblHashLabel As System.Windows.Forms.Label
    Friend WithEvents lblSdSpcAddressLabel As System.Windows.Forms.Label
    Friend WithEvents lblSdLengthLabel As System.Windows.Forms.Label
    Friend WithEvents lblSdRomOffsetLabel As System.Windows.Forms.Label
    Friend WithEvents lblRomPathLabel As System.Windows.Forms.Label
    Friend WithEvents lblFilenameLabel As System.Windows.Forms.Label
    Friend WithEvents lblSdRomAddress As System.Windows.Forms.Label
    Friend WithEvents lblSdRomAddressLabel As System.Windows.Forms.Label
    Friend WithEvents lblCreation As System.Windows.Forms.Label
    Friend WithEvents lblCreationLabel As System.Windows.Forms.Label
    Friend WithEvents lblFileIndex As System.Windows.Forms.Label
    Friend WithEvents lblFileIndexLabel As System.Windows.Forms.Label
    Friend WithEvents lblSmpRomAddress As System.Windows.Forms.Label
    Friend WithEvents lblSmpRomAddressLabel As System.Windows.Forms.Label
    Friend WithEvents lblSmpSpcAddress As System.Windows.Forms.Label
    Friend WithEvents lblSmpRomOffset As System.Windows.Forms.Label
    Friend WithEvents lblSmpSpcAddressLabel As System.Windows.Forms.Label
    Friend WithEvents lblSmpRomOffsetLabel As System.Windows.Forms.Label
    Friend WithEvents lblLoopAddress As System.Windows.Forms.Label
    Friend WithEvents lblLoopAddressLabel As System.Windows.Forms.Label
    Friend WithEvents lblWaveLength As System.Windows.Forms.Label
    Friend WithEvents lblWaveLengthLabel As System.Windows.Forms.Label
    Friend WithEvents lblCommon2 As System.Windows.Forms.Label
    Friend WithEvents lblCommon2Label As System.Windows.Forms.Label
    Friend WithEvents lblCommon1 As System.Windows.Forms.Label
    Friend WithEvents lblCommon1Label As System.Windows.Forms.Label

End Class
End Namespace
