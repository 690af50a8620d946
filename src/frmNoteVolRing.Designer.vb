<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNoteVolRing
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
        Dim lblVolume15 As System.Windows.Forms.Label
        Dim lblVolume14 As System.Windows.Forms.Label
        Dim lblVolume13 As System.Windows.Forms.Label
        Dim lblVolume12 As System.Windows.Forms.Label
        Dim lblVolume11 As System.Windows.Forms.Label
        Dim lblVolume10 As System.Windows.Forms.Label
        Dim lblRing7 As System.Windows.Forms.Label
        Dim lblRing6 As System.Windows.Forms.Label
        Dim lblRing5 As System.Windows.Forms.Label
        Dim lblRing4 As System.Windows.Forms.Label
        Dim lblRing3 As System.Windows.Forms.Label
        Dim lblRing2 As System.Windows.Forms.Label
        Dim lblVolume9 As System.Windows.Forms.Label
        Dim lblVolume8 As System.Windows.Forms.Label
        Dim lblVolume7 As System.Windows.Forms.Label
        Dim lblVolume6 As System.Windows.Forms.Label
        Dim lblVolume5 As System.Windows.Forms.Label
        Dim lblVolume4 As System.Windows.Forms.Label
        Dim lblVolume3 As System.Windows.Forms.Label
        Dim lblVolume2 As System.Windows.Forms.Label
        Dim lblVolume1 As System.Windows.Forms.Label
        Dim lblVolume0 As System.Windows.Forms.Label
        Dim lblRing1 As System.Windows.Forms.Label
        Dim lblRing0 As System.Windows.Forms.Label
        Dim lblVolumeCurve As System.Windows.Forms.Label
        Dim lblRingCurve As System.Windows.Forms.Label
        Me.grpNoteVolume = New System.Windows.Forms.GroupBox
        Me.tbVolume15 = New System.Windows.Forms.TrackBar
        Me.nudVolume15 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume14 = New System.Windows.Forms.TrackBar
        Me.nudVolume14 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume13 = New System.Windows.Forms.TrackBar
        Me.nudVolume13 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume12 = New System.Windows.Forms.TrackBar
        Me.nudVolume12 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume11 = New System.Windows.Forms.TrackBar
        Me.nudVolume11 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume10 = New System.Windows.Forms.TrackBar
        Me.nudVolume10 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume9 = New System.Windows.Forms.TrackBar
        Me.nudVolume9 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume8 = New System.Windows.Forms.TrackBar
        Me.nudVolume8 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume7 = New System.Windows.Forms.TrackBar
        Me.nudVolume7 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume6 = New System.Windows.Forms.TrackBar
        Me.nudVolume6 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume5 = New System.Windows.Forms.TrackBar
        Me.nudVolume5 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume4 = New System.Windows.Forms.TrackBar
        Me.nudVolume4 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume3 = New System.Windows.Forms.TrackBar
        Me.nudVolume3 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume2 = New System.Windows.Forms.TrackBar
        Me.nudVolume2 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume1 = New System.Windows.Forms.TrackBar
        Me.nudVolume1 = New System.Windows.Forms.NumericUpDown
        Me.tbVolume0 = New System.Windows.Forms.TrackBar
        Me.nudVolume0 = New System.Windows.Forms.NumericUpDown
        Me.grpNoteRing = New System.Windows.Forms.GroupBox
        Me.tbRing7 = New System.Windows.Forms.TrackBar
        Me.nudRing7 = New System.Windows.Forms.NumericUpDown
        Me.tbRing6 = New System.Windows.Forms.TrackBar
        Me.nudRing6 = New System.Windows.Forms.NumericUpDown
        Me.tbRing5 = New System.Windows.Forms.TrackBar
        Me.nudRing5 = New System.Windows.Forms.NumericUpDown
        Me.tbRing4 = New System.Windows.Forms.TrackBar
        Me.nudRing4 = New System.Windows.Forms.NumericUpDown
        Me.tbRing3 = New System.Windows.Forms.TrackBar
        Me.nudRing3 = New System.Windows.Forms.NumericUpDown
        Me.tbRing2 = New System.Windows.Forms.TrackBar
        Me.nudRing2 = New System.Windows.Forms.NumericUpDown
        Me.tbRing1 = New System.Windows.Forms.TrackBar
        Me.nudRing1 = New System.Windows.Forms.NumericUpDown
        Me.tbRing0 = New System.Windows.Forms.TrackBar
        Me.nudRing0 = New System.Windows.Forms.NumericUpDown
        Me.grpCurves = New System.Windows.Forms.GroupBox
        Me.pnlRingCurve = New System.Windows.Forms.Panel
        Me.pnlVolumeCurve = New System.Windows.Forms.Panel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        lblVolume15 = New System.Windows.Forms.Label
        lblVolume14 = New System.Windows.Forms.Label
        lblVolume13 = New System.Windows.Forms.Label
        lblVolume12 = New System.Windows.Forms.Label
        lblVolume11 = New System.Windows.Forms.Label
        lblVolume10 = New System.Windows.Forms.Label
        lblVolume9 = New System.Windows.Forms.Label
        lblVolume8 = New System.Windows.Forms.Label
        lblVolume7 = New System.Windows.Forms.Label
        lblVolume6 = New System.Windows.Forms.Label
        lblVolume5 = New System.Windows.Forms.Label
        lblVolume4 = New System.Windows.Forms.Label
        lblVolume3 = New System.Windows.Forms.Label
        lblVolume2 = New System.Windows.Forms.Label
        lblVolume1 = New System.Windows.Forms.Label
        lblVolume0 = New System.Windows.Forms.Label
        lblRing7 = New System.Windows.Forms.Label
        lblRing6 = New System.Windows.Forms.Label
        lblRing5 = New System.Windows.Forms.Label
        lblRing4 = New System.Windows.Forms.Label
        lblRing3 = New System.Windows.Forms.Label
        lblRing2 = New System.Windows.Forms.Label
        lblRing1 = New System.Windows.Forms.Label
        lblRing0 = New System.Windows.Forms.Label
        lblVolumeCurve = New System.Windows.Forms.Label
        lblRingCurve = New System.Windows.Forms.Label
        Me.grpNoteVolume.SuspendLayout()
        CType(Me.tbVolume15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVolume0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpNoteRing.SuspendLayout()
        CType(Me.tbRing7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRing7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbRing6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRing6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbRing5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRing5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbRing4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRing4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbRing3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRing3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbRing2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRing2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbRing1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRing1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbRing0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRing0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCurves.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblVolume15
        '
        lblVolume15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume15.Location = New System.Drawing.Point(736, 24)
        lblVolume15.Name = "lblVolume15"
        lblVolume15.Size = New System.Drawing.Size(45, 20)
        lblVolume15.TabIndex = 45
        lblVolume15.Text = "16"
        lblVolume15.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume14
        '
        lblVolume14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume14.Location = New System.Drawing.Point(688, 24)
        lblVolume14.Name = "lblVolume14"
        lblVolume14.Size = New System.Drawing.Size(45, 20)
        lblVolume14.TabIndex = 42
        lblVolume14.Text = "15"
        lblVolume14.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume13
        '
        lblVolume13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume13.Location = New System.Drawing.Point(640, 24)
        lblVolume13.Name = "lblVolume13"
        lblVolume13.Size = New System.Drawing.Size(45, 20)
        lblVolume13.TabIndex = 39
        lblVolume13.Text = "14"
        lblVolume13.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume12
        '
        lblVolume12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume12.Location = New System.Drawing.Point(592, 24)
        lblVolume12.Name = "lblVolume12"
        lblVolume12.Size = New System.Drawing.Size(45, 20)
        lblVolume12.TabIndex = 36
        lblVolume12.Text = "13"
        lblVolume12.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume11
        '
        lblVolume11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume11.Location = New System.Drawing.Point(544, 24)
        lblVolume11.Name = "lblVolume11"
        lblVolume11.Size = New System.Drawing.Size(45, 20)
        lblVolume11.TabIndex = 33
        lblVolume11.Text = "12"
        lblVolume11.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume10
        '
        lblVolume10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume10.Location = New System.Drawing.Point(496, 24)
        lblVolume10.Name = "lblVolume10"
        lblVolume10.Size = New System.Drawing.Size(45, 20)
        lblVolume10.TabIndex = 30
        lblVolume10.Text = "11"
        lblVolume10.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume9
        '
        lblVolume9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume9.Location = New System.Drawing.Point(448, 24)
        lblVolume9.Name = "lblVolume9"
        lblVolume9.Size = New System.Drawing.Size(45, 20)
        lblVolume9.TabIndex = 27
        lblVolume9.Text = "10"
        lblVolume9.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume8
        '
        lblVolume8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume8.Location = New System.Drawing.Point(400, 24)
        lblVolume8.Name = "lblVolume8"
        lblVolume8.Size = New System.Drawing.Size(45, 20)
        lblVolume8.TabIndex = 24
        lblVolume8.Text = "9"
        lblVolume8.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume7
        '
        lblVolume7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume7.Location = New System.Drawing.Point(352, 24)
        lblVolume7.Name = "lblVolume7"
        lblVolume7.Size = New System.Drawing.Size(45, 20)
        lblVolume7.TabIndex = 21
        lblVolume7.Text = "8"
        lblVolume7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume6
        '
        lblVolume6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume6.Location = New System.Drawing.Point(304, 24)
        lblVolume6.Name = "lblVolume6"
        lblVolume6.Size = New System.Drawing.Size(45, 20)
        lblVolume6.TabIndex = 18
        lblVolume6.Text = "7"
        lblVolume6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume5
        '
        lblVolume5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume5.Location = New System.Drawing.Point(256, 24)
        lblVolume5.Name = "lblVolume5"
        lblVolume5.Size = New System.Drawing.Size(45, 20)
        lblVolume5.TabIndex = 15
        lblVolume5.Text = "6"
        lblVolume5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume4
        '
        lblVolume4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume4.Location = New System.Drawing.Point(208, 24)
        lblVolume4.Name = "lblVolume4"
        lblVolume4.Size = New System.Drawing.Size(45, 20)
        lblVolume4.TabIndex = 12
        lblVolume4.Text = "5"
        lblVolume4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume3
        '
        lblVolume3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume3.Location = New System.Drawing.Point(160, 24)
        lblVolume3.Name = "lblVolume3"
        lblVolume3.Size = New System.Drawing.Size(45, 20)
        lblVolume3.TabIndex = 9
        lblVolume3.Text = "4"
        lblVolume3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume2
        '
        lblVolume2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume2.Location = New System.Drawing.Point(112, 24)
        lblVolume2.Name = "lblVolume2"
        lblVolume2.Size = New System.Drawing.Size(45, 20)
        lblVolume2.TabIndex = 6
        lblVolume2.Text = "3"
        lblVolume2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume1
        '
        lblVolume1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume1.Location = New System.Drawing.Point(64, 24)
        lblVolume1.Name = "lblVolume1"
        lblVolume1.Size = New System.Drawing.Size(45, 20)
        lblVolume1.TabIndex = 3
        lblVolume1.Text = "2"
        lblVolume1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolume0
        '
        lblVolume0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblVolume0.Location = New System.Drawing.Point(16, 24)
        lblVolume0.Name = "lblVolume0"
        lblVolume0.Size = New System.Drawing.Size(45, 20)
        lblVolume0.TabIndex = 0
        lblVolume0.Text = "1"
        lblVolume0.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRing7
        '
        lblRing7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblRing7.Location = New System.Drawing.Point(352, 24)
        lblRing7.Name = "lblRing7"
        lblRing7.Size = New System.Drawing.Size(45, 20)
        lblRing7.TabIndex = 21
        lblRing7.Text = "8"
        lblRing7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRing6
        '
        lblRing6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblRing6.Location = New System.Drawing.Point(304, 24)
        lblRing6.Name = "lblRing6"
        lblRing6.Size = New System.Drawing.Size(45, 20)
        lblRing6.TabIndex = 18
        lblRing6.Text = "7"
        lblRing6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRing5
        '
        lblRing5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblRing5.Location = New System.Drawing.Point(256, 24)
        lblRing5.Name = "lblRing5"
        lblRing5.Size = New System.Drawing.Size(45, 20)
        lblRing5.TabIndex = 15
        lblRing5.Text = "6"
        lblRing5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRing4
        '
        lblRing4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblRing4.Location = New System.Drawing.Point(208, 24)
        lblRing4.Name = "lblRing4"
        lblRing4.Size = New System.Drawing.Size(45, 20)
        lblRing4.TabIndex = 12
        lblRing4.Text = "5"
        lblRing4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRing3
        '
        lblRing3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblRing3.Location = New System.Drawing.Point(160, 24)
        lblRing3.Name = "lblRing3"
        lblRing3.Size = New System.Drawing.Size(45, 20)
        lblRing3.TabIndex = 9
        lblRing3.Text = "4"
        lblRing3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRing2
        '
        lblRing2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblRing2.Location = New System.Drawing.Point(112, 24)
        lblRing2.Name = "lblRing2"
        lblRing2.Size = New System.Drawing.Size(45, 20)
        lblRing2.TabIndex = 6
        lblRing2.Text = "3"
        lblRing2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRing1
        '
        lblRing1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblRing1.Location = New System.Drawing.Point(64, 24)
        lblRing1.Name = "lblRing1"
        lblRing1.Size = New System.Drawing.Size(45, 20)
        lblRing1.TabIndex = 3
        lblRing1.Text = "2"
        lblRing1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRing0
        '
        lblRing0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblRing0.Location = New System.Drawing.Point(16, 24)
        lblRing0.Name = "lblRing0"
        lblRing0.Size = New System.Drawing.Size(45, 20)
        lblRing0.TabIndex = 0
        lblRing0.Text = "1"
        lblRing0.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVolumeCurve
        '
        lblVolumeCurve.AutoSize = True
        lblVolumeCurve.Location = New System.Drawing.Point(16, 24)
        lblVolumeCurve.Name = "lblVolumeCurve"
        lblVolumeCurve.Size = New System.Drawing.Size(45, 13)
        lblVolumeCurve.TabIndex = 0
        lblVolumeCurve.Text = "Volume:"
        '
        'lblRingCurve
        '
        lblRingCurve.AutoSize = True
        lblRingCurve.Location = New System.Drawing.Point(16, 208)
        lblRingCurve.Name = "lblRingCurve"
        lblRingCurve.Size = New System.Drawing.Size(32, 13)
        lblRingCurve.TabIndex = 2
        lblRingCurve.Text = "Ring:"
        '
        'grpNoteVolume
        '
        Me.grpNoteVolume.Controls.Add(Me.tbVolume15)
        Me.grpNoteVolume.Controls.Add(lblVolume15)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume15)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume14)
        Me.grpNoteVolume.Controls.Add(lblVolume14)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume14)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume13)
        Me.grpNoteVolume.Controls.Add(lblVolume13)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume13)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume12)
        Me.grpNoteVolume.Controls.Add(lblVolume12)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume12)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume11)
        Me.grpNoteVolume.Controls.Add(lblVolume11)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume11)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume10)
        Me.grpNoteVolume.Controls.Add(lblVolume10)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume10)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume9)
        Me.grpNoteVolume.Controls.Add(lblVolume9)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume9)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume8)
        Me.grpNoteVolume.Controls.Add(lblVolume8)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume8)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume7)
        Me.grpNoteVolume.Controls.Add(lblVolume7)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume7)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume6)
        Me.grpNoteVolume.Controls.Add(lblVolume6)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume6)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume5)
        Me.grpNoteVolume.Controls.Add(lblVolume5)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume5)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume4)
        Me.grpNoteVolume.Controls.Add(lblVolume4)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume4)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume3)
        Me.grpNoteVolume.Controls.Add(lblVolume3)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume3)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume2)
        Me.grpNoteVolume.Controls.Add(lblVolume2)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume2)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume1)
        Me.grpNoteVolume.Controls.Add(lblVolume1)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume1)
        Me.grpNoteVolume.Controls.Add(Me.tbVolume0)
        Me.grpNoteVolume.Controls.Add(lblVolume0)
        Me.grpNoteVolume.Controls.Add(Me.nudVolume0)
        Me.grpNoteVolume.Location = New System.Drawing.Point(8, 8)
        Me.grpNoteVolume.Name = "grpNoteVolume"
        Me.grpNoteVolume.Size = New System.Drawing.Size(792, 232)
        Me.grpNoteVolume.TabIndex = 0
        Me.grpNoteVolume.TabStop = False
        Me.grpNoteVolume.Text = "Note Volume"
        '
        'tbVolume15
        '
        Me.tbVolume15.Location = New System.Drawing.Point(736, 48)
        Me.tbVolume15.Maximum = 255
        Me.tbVolume15.Name = "tbVolume15"
        Me.tbVolume15.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume15.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume15.TabIndex = 46
        Me.tbVolume15.Tag = "15"
        Me.tbVolume15.TickFrequency = 32
        Me.tbVolume15.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume15
        '
        Me.nudVolume15.Location = New System.Drawing.Point(736, 200)
        Me.nudVolume15.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume15.Name = "nudVolume15"
        Me.nudVolume15.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume15.TabIndex = 47
        Me.nudVolume15.Tag = "15"
        '
        'tbVolume14
        '
        Me.tbVolume14.Location = New System.Drawing.Point(688, 48)
        Me.tbVolume14.Maximum = 255
        Me.tbVolume14.Name = "tbVolume14"
        Me.tbVolume14.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume14.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume14.TabIndex = 43
        Me.tbVolume14.Tag = "14"
        Me.tbVolume14.TickFrequency = 32
        Me.tbVolume14.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume14
        '
        Me.nudVolume14.Location = New System.Drawing.Point(688, 200)
        Me.nudVolume14.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume14.Name = "nudVolume14"
        Me.nudVolume14.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume14.TabIndex = 44
        Me.nudVolume14.Tag = "14"
        '
        'tbVolume13
        '
        Me.tbVolume13.Location = New System.Drawing.Point(640, 48)
        Me.tbVolume13.Maximum = 255
        Me.tbVolume13.Name = "tbVolume13"
        Me.tbVolume13.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume13.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume13.TabIndex = 40
        Me.tbVolume13.Tag = "13"
        Me.tbVolume13.TickFrequency = 32
        Me.tbVolume13.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume13
        '
        Me.nudVolume13.Location = New System.Drawing.Point(640, 200)
        Me.nudVolume13.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume13.Name = "nudVolume13"
        Me.nudVolume13.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume13.TabIndex = 41
        Me.nudVolume13.Tag = "13"
        '
        'tbVolume12
        '
        Me.tbVolume12.Location = New System.Drawing.Point(592, 48)
        Me.tbVolume12.Maximum = 255
        Me.tbVolume12.Name = "tbVolume12"
        Me.tbVolume12.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume12.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume12.TabIndex = 37
        Me.tbVolume12.Tag = "12"
        Me.tbVolume12.TickFrequency = 32
        Me.tbVolume12.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume12
        '
        Me.nudVolume12.Location = New System.Drawing.Point(592, 200)
        Me.nudVolume12.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume12.Name = "nudVolume12"
        Me.nudVolume12.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume12.TabIndex = 38
        Me.nudVolume12.Tag = "12"
        '
        'tbVolume11
        '
        Me.tbVolume11.Location = New System.Drawing.Point(544, 48)
        Me.tbVolume11.Maximum = 255
        Me.tbVolume11.Name = "tbVolume11"
        Me.tbVolume11.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume11.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume11.TabIndex = 34
        Me.tbVolume11.Tag = "11"
        Me.tbVolume11.TickFrequency = 32
        Me.tbVolume11.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume11
        '
        Me.nudVolume11.Location = New System.Drawing.Point(544, 200)
        Me.nudVolume11.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume11.Name = "nudVolume11"
        Me.nudVolume11.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume11.TabIndex = 35
        Me.nudVolume11.Tag = "11"
        '
        'tbVolume10
        '
        Me.tbVolume10.Location = New System.Drawing.Point(496, 48)
        Me.tbVolume10.Maximum = 255
        Me.tbVolume10.Name = "tbVolume10"
        Me.tbVolume10.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume10.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume10.TabIndex = 31
        Me.tbVolume10.Tag = "10"
        Me.tbVolume10.TickFrequency = 32
        Me.tbVolume10.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume10
        '
        Me.nudVolume10.Location = New System.Drawing.Point(496, 200)
        Me.nudVolume10.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume10.Name = "nudVolume10"
        Me.nudVolume10.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume10.TabIndex = 32
        Me.nudVolume10.Tag = "10"
        '
        'tbVolume9
        '
        Me.tbVolume9.Location = New System.Drawing.Point(448, 48)
        Me.tbVolume9.Maximum = 255
        Me.tbVolume9.Name = "tbVolume9"
        Me.tbVolume9.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume9.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume9.TabIndex = 28
        Me.tbVolume9.Tag = "9"
        Me.tbVolume9.TickFrequency = 32
        Me.tbVolume9.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume9
        '
        Me.nudVolume9.Location = New System.Drawing.Point(448, 200)
        Me.nudVolume9.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume9.Name = "nudVolume9"
        Me.nudVolume9.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume9.TabIndex = 29
        Me.nudVolume9.Tag = "9"
        '
        'tbVolume8
        '
        Me.tbVolume8.Location = New System.Drawing.Point(400, 48)
        Me.tbVolume8.Maximum = 255
        Me.tbVolume8.Name = "tbVolume8"
        Me.tbVolume8.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume8.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume8.TabIndex = 25
        Me.tbVolume8.Tag = "8"
        Me.tbVolume8.TickFrequency = 32
        Me.tbVolume8.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume8
        '
        Me.nudVolume8.Location = New System.Drawing.Point(400, 200)
        Me.nudVolume8.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume8.Name = "nudVolume8"
        Me.nudVolume8.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume8.TabIndex = 26
        Me.nudVolume8.Tag = "8"
        '
        'tbVolume7
        '
        Me.tbVolume7.Location = New System.Drawing.Point(352, 48)
        Me.tbVolume7.Maximum = 255
        Me.tbVolume7.Name = "tbVolume7"
        Me.tbVolume7.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume7.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume7.TabIndex = 22
        Me.tbVolume7.Tag = "7"
        Me.tbVolume7.TickFrequency = 32
        Me.tbVolume7.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume7
        '
        Me.nudVolume7.Location = New System.Drawing.Point(352, 200)
        Me.nudVolume7.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume7.Name = "nudVolume7"
        Me.nudVolume7.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume7.TabIndex = 23
        Me.nudVolume7.Tag = "7"
        '
        'tbVolume6
        '
        Me.tbVolume6.Location = New System.Drawing.Point(304, 48)
        Me.tbVolume6.Maximum = 255
        Me.tbVolume6.Name = "tbVolume6"
        Me.tbVolume6.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume6.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume6.TabIndex = 19
        Me.tbVolume6.Tag = "6"
        Me.tbVolume6.TickFrequency = 32
        Me.tbVolume6.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume6
        '
        Me.nudVolume6.Location = New System.Drawing.Point(304, 200)
        Me.nudVolume6.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume6.Name = "nudVolume6"
        Me.nudVolume6.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume6.TabIndex = 20
        Me.nudVolume6.Tag = "6"
        '
        'tbVolume5
        '
        Me.tbVolume5.Location = New System.Drawing.Point(256, 48)
        Me.tbVolume5.Maximum = 255
        Me.tbVolume5.Name = "tbVolume5"
        Me.tbVolume5.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume5.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume5.TabIndex = 16
        Me.tbVolume5.Tag = "5"
        Me.tbVolume5.TickFrequency = 32
        Me.tbVolume5.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume5
        '
        Me.nudVolume5.Location = New System.Drawing.Point(256, 200)
        Me.nudVolume5.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume5.Name = "nudVolume5"
        Me.nudVolume5.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume5.TabIndex = 17
        Me.nudVolume5.Tag = "5"
        '
        'tbVolume4
        '
        Me.tbVolume4.Location = New System.Drawing.Point(208, 48)
        Me.tbVolume4.Maximum = 255
        Me.tbVolume4.Name = "tbVolume4"
        Me.tbVolume4.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume4.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume4.TabIndex = 13
        Me.tbVolume4.Tag = "4"
        Me.tbVolume4.TickFrequency = 32
        Me.tbVolume4.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume4
        '
        Me.nudVolume4.Location = New System.Drawing.Point(208, 200)
        Me.nudVolume4.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume4.Name = "nudVolume4"
        Me.nudVolume4.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume4.TabIndex = 14
        Me.nudVolume4.Tag = "4"
        '
        'tbVolume3
        '
        Me.tbVolume3.Location = New System.Drawing.Point(160, 48)
        Me.tbVolume3.Maximum = 255
        Me.tbVolume3.Name = "tbVolume3"
        Me.tbVolume3.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume3.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume3.TabIndex = 10
        Me.tbVolume3.Tag = "3"
        Me.tbVolume3.TickFrequency = 32
        Me.tbVolume3.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume3
        '
        Me.nudVolume3.Location = New System.Drawing.Point(160, 200)
        Me.nudVolume3.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume3.Name = "nudVolume3"
        Me.nudVolume3.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume3.TabIndex = 11
        Me.nudVolume3.Tag = "3"
        '
        'tbVolume2
        '
        Me.tbVolume2.Location = New System.Drawing.Point(112, 48)
        Me.tbVolume2.Maximum = 255
        Me.tbVolume2.Name = "tbVolume2"
        Me.tbVolume2.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume2.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume2.TabIndex = 7
        Me.tbVolume2.Tag = "2"
        Me.tbVolume2.TickFrequency = 32
        Me.tbVolume2.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume2
        '
        Me.nudVolume2.Location = New System.Drawing.Point(112, 200)
        Me.nudVolume2.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume2.Name = "nudVolume2"
        Me.nudVolume2.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume2.TabIndex = 8
        Me.nudVolume2.Tag = "2"
        '
        'tbVolume1
        '
        Me.tbVolume1.Location = New System.Drawing.Point(64, 48)
        Me.tbVolume1.Maximum = 255
        Me.tbVolume1.Name = "tbVolume1"
        Me.tbVolume1.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume1.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume1.TabIndex = 4
        Me.tbVolume1.Tag = "1"
        Me.tbVolume1.TickFrequency = 32
        Me.tbVolume1.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume1
        '
        Me.nudVolume1.Location = New System.Drawing.Point(64, 200)
        Me.nudVolume1.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume1.Name = "nudVolume1"
        Me.nudVolume1.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume1.TabIndex = 5
        Me.nudVolume1.Tag = "1"
        '
        'tbVolume0
        '
        Me.tbVolume0.Location = New System.Drawing.Point(16, 48)
        Me.tbVolume0.Maximum = 255
        Me.tbVolume0.Name = "tbVolume0"
        Me.tbVolume0.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbVolume0.Size = New System.Drawing.Size(45, 152)
        Me.tbVolume0.TabIndex = 1
        Me.tbVolume0.Tag = "0"
        Me.tbVolume0.TickFrequency = 32
        Me.tbVolume0.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudVolume0
        '
        Me.nudVolume0.Location = New System.Drawing.Point(16, 200)
        Me.nudVolume0.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudVolume0.Name = "nudVolume0"
        Me.nudVolume0.Size = New System.Drawing.Size(45, 20)
        Me.nudVolume0.TabIndex = 2
        Me.nudVolume0.Tag = "0"
        '
        'grpNoteRing
        '
        Me.grpNoteRing.Controls.Add(lblRing7)
        Me.grpNoteRing.Controls.Add(lblRing6)
        Me.grpNoteRing.Controls.Add(lblRing5)
        Me.grpNoteRing.Controls.Add(lblRing4)
        Me.grpNoteRing.Controls.Add(lblRing3)
        Me.grpNoteRing.Controls.Add(lblRing2)
        Me.grpNoteRing.Controls.Add(lblRing1)
        Me.grpNoteRing.Controls.Add(lblRing0)
        Me.grpNoteRing.Controls.Add(Me.tbRing7)
        Me.grpNoteRing.Controls.Add(Me.nudRing7)
        Me.grpNoteRing.Controls.Add(Me.tbRing6)
        Me.grpNoteRing.Controls.Add(Me.nudRing6)
        Me.grpNoteRing.Controls.Add(Me.tbRing5)
        Me.grpNoteRing.Controls.Add(Me.nudRing5)
        Me.grpNoteRing.Controls.Add(Me.tbRing4)
        Me.grpNoteRing.Controls.Add(Me.nudRing4)
        Me.grpNoteRing.Controls.Add(Me.tbRing3)
        Me.grpNoteRing.Controls.Add(Me.nudRing3)
        Me.grpNoteRing.Controls.Add(Me.tbRing2)
        Me.grpNoteRing.Controls.Add(Me.nudRing2)
        Me.grpNoteRing.Controls.Add(Me.tbRing1)
        Me.grpNoteRing.Controls.Add(Me.nudRing1)
        Me.grpNoteRing.Controls.Add(Me.tbRing0)
        Me.grpNoteRing.Controls.Add(Me.nudRing0)
        Me.grpNoteRing.Location = New System.Drawing.Point(8, 248)
        Me.grpNoteRing.Name = "grpNoteRing"
        Me.grpNoteRing.Size = New System.Drawing.Size(408, 232)
        Me.grpNoteRing.TabIndex = 1
        Me.grpNoteRing.TabStop = False
        Me.grpNoteRing.Text = "Note Ring"
        '
        'tbRing7
        '
        Me.tbRing7.Location = New System.Drawing.Point(352, 48)
        Me.tbRing7.Maximum = 255
        Me.tbRing7.Name = "tbRing7"
        Me.tbRing7.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbRing7.Size = New System.Drawing.Size(45, 152)
        Me.tbRing7.TabIndex = 22
        Me.tbRing7.Tag = "23"
        Me.tbRing7.TickFrequency = 32
        Me.tbRing7.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudRing7
        '
        Me.nudRing7.Location = New System.Drawing.Point(352, 200)
        Me.nudRing7.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRing7.Name = "nudRing7"
        Me.nudRing7.Size = New System.Drawing.Size(45, 20)
        Me.nudRing7.TabIndex = 23
        Me.nudRing7.Tag = "23"
        '
        'tbRing6
        '
        Me.tbRing6.Location = New System.Drawing.Point(304, 48)
        Me.tbRing6.Maximum = 255
        Me.tbRing6.Name = "tbRing6"
        Me.tbRing6.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbRing6.Size = New System.Drawing.Size(45, 152)
        Me.tbRing6.TabIndex = 19
        Me.tbRing6.Tag = "22"
        Me.tbRing6.TickFrequency = 32
        Me.tbRing6.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudRing6
        '
        Me.nudRing6.Location = New System.Drawing.Point(304, 200)
        Me.nudRing6.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRing6.Name = "nudRing6"
        Me.nudRing6.Size = New System.Drawing.Size(45, 20)
        Me.nudRing6.TabIndex = 20
        Me.nudRing6.Tag = "22"
        '
        'tbRing5
        '
        Me.tbRing5.Location = New System.Drawing.Point(256, 48)
        Me.tbRing5.Maximum = 255
        Me.tbRing5.Name = "tbRing5"
        Me.tbRing5.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbRing5.Size = New System.Drawing.Size(45, 152)
        Me.tbRing5.TabIndex = 16
        Me.tbRing5.Tag = "21"
        Me.tbRing5.TickFrequency = 32
        Me.tbRing5.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudRing5
        '
        Me.nudRing5.Location = New System.Drawing.Point(256, 200)
        Me.nudRing5.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRing5.Name = "nudRing5"
        Me.nudRing5.Size = New System.Drawing.Size(45, 20)
        Me.nudRing5.TabIndex = 17
        Me.nudRing5.Tag = "21"
        '
        'tbRing4
        '
        Me.tbRing4.Location = New System.Drawing.Point(208, 48)
        Me.tbRing4.Maximum = 255
        Me.tbRing4.Name = "tbRing4"
        Me.tbRing4.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbRing4.Size = New System.Drawing.Size(45, 152)
        Me.tbRing4.TabIndex = 13
        Me.tbRing4.Tag = "20"
        Me.tbRing4.TickFrequency = 32
        Me.tbRing4.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudRing4
        '
        Me.nudRing4.Location = New System.Drawing.Point(208, 200)
        Me.nudRing4.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRing4.Name = "nudRing4"
        Me.nudRing4.Size = New System.Drawing.Size(45, 20)
        Me.nudRing4.TabIndex = 14
        Me.nudRing4.Tag = "20"
        '
        'tbRing3
        '
        Me.tbRing3.Location = New System.Drawing.Point(160, 48)
        Me.tbRing3.Maximum = 255
        Me.tbRing3.Name = "tbRing3"
        Me.tbRing3.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbRing3.Size = New System.Drawing.Size(45, 152)
        Me.tbRing3.TabIndex = 10
        Me.tbRing3.Tag = "19"
        Me.tbRing3.TickFrequency = 32
        Me.tbRing3.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudRing3
        '
        Me.nudRing3.Location = New System.Drawing.Point(160, 200)
        Me.nudRing3.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRing3.Name = "nudRing3"
        Me.nudRing3.Size = New System.Drawing.Size(45, 20)
        Me.nudRing3.TabIndex = 11
        Me.nudRing3.Tag = "19"
        '
        'tbRing2
        '
        Me.tbRing2.Location = New System.Drawing.Point(112, 48)
        Me.tbRing2.Maximum = 255
        Me.tbRing2.Name = "tbRing2"
        Me.tbRing2.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbRing2.Size = New System.Drawing.Size(45, 152)
        Me.tbRing2.TabIndex = 7
        Me.tbRing2.Tag = "18"
        Me.tbRing2.TickFrequency = 32
        Me.tbRing2.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudRing2
        '
        Me.nudRing2.Location = New System.Drawing.Point(112, 200)
        Me.nudRing2.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRing2.Name = "nudRing2"
        Me.nudRing2.Size = New System.Drawing.Size(45, 20)
        Me.nudRing2.TabIndex = 8
        Me.nudRing2.Tag = "18"
        '
        'tbRing1
        '
        Me.tbRing1.Location = New System.Drawing.Point(64, 48)
        Me.tbRing1.Maximum = 255
        Me.tbRing1.Name = "tbRing1"
        Me.tbRing1.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbRing1.Size = New System.Drawing.Size(45, 152)
        Me.tbRing1.TabIndex = 4
        Me.tbRing1.Tag = "17"
        Me.tbRing1.TickFrequency = 32
        Me.tbRing1.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudRing1
        '
        Me.nudRing1.Location = New System.Drawing.Point(64, 200)
        Me.nudRing1.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRing1.Name = "nudRing1"
        Me.nudRing1.Size = New System.Drawing.Size(45, 20)
        Me.nudRing1.TabIndex = 5
        Me.nudRing1.Tag = "17"
        '
        'tbRing0
        '
        Me.tbRing0.Location = New System.Drawing.Point(16, 48)
        Me.tbRing0.Maximum = 255
        Me.tbRing0.Name = "tbRing0"
        Me.tbRing0.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbRing0.Size = New System.Drawing.Size(45, 152)
        Me.tbRing0.TabIndex = 1
        Me.tbRing0.Tag = "16"
        Me.tbRing0.TickFrequency = 32
        Me.tbRing0.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'nudRing0
        '
        Me.nudRing0.Location = New System.Drawing.Point(16, 200)
        Me.nudRing0.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRing0.Name = "nudRing0"
        Me.nudRing0.Size = New System.Drawing.Size(45, 20)
        Me.nudRing0.TabIndex = 2
        Me.nudRing0.Tag = "16"
        '
        'grpCurves
        '
        Me.grpCurves.BackColor = System.Drawing.Color.Transparent
        Me.grpCurves.Controls.Add(lblRingCurve)
        Me.grpCurves.Controls.Add(lblVolumeCurve)
        Me.grpCurves.Controls.Add(Me.pnlRingCurve)
        Me.grpCurves.Controls.Add(Me.pnlVolumeCurve)
        Me.grpCurves.Location = New System.Drawing.Point(424, 248)
        Me.grpCurves.Name = "grpCurves"
        Me.grpCurves.Size = New System.Drawing.Size(376, 400)
        Me.grpCurves.TabIndex = 2
        Me.grpCurves.TabStop = False
        Me.grpCurves.Text = "Curves"
        '
        'pnlRingCurve
        '
        Me.pnlRingCurve.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlRingCurve.Location = New System.Drawing.Point(16, 224)
        Me.pnlRingCurve.Name = "pnlRingCurve"
        Me.pnlRingCurve.Size = New System.Drawing.Size(344, 160)
        Me.pnlRingCurve.TabIndex = 3
        Me.pnlRingCurve.Visible = False
        '
        'pnlVolumeCurve
        '
        Me.pnlVolumeCurve.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlVolumeCurve.Location = New System.Drawing.Point(16, 40)
        Me.pnlVolumeCurve.Name = "pnlVolumeCurve"
        Me.pnlVolumeCurve.Size = New System.Drawing.Size(344, 160)
        Me.pnlVolumeCurve.TabIndex = 1
        Me.pnlVolumeCurve.Visible = False
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(632, 656)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 24)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(720, 656)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 24)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmNoteVolRing
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(815, 693)
        Me.Controls.Add(Me.grpCurves)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpNoteRing)
        Me.Controls.Add(Me.grpNoteVolume)
        Me.Name = "frmNoteVolRing"
        Me.Text = "Note Volume/Ring Curve"
        Me.grpNoteVolume.ResumeLayout(False)
        Me.grpNoteVolume.PerformLayout()
        CType(Me.tbVolume15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVolume0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpNoteRing.ResumeLayout(False)
        Me.grpNoteRing.PerformLayout()
        CType(Me.tbRing7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRing7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbRing6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRing6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbRing5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRing5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbRing4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRing4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbRing3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRing3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbRing2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRing2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbRing1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRing1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbRing0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRing0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCurves.ResumeLayout(False)
        Me.grpCurves.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbVolume0 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume0 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume15 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume15 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume14 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume14 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume13 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume13 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume12 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume12 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume11 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume11 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume10 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume10 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume9 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume9 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume8 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume8 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume7 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume7 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume6 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume6 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume5 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume5 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume4 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume3 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume2 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbVolume1 As System.Windows.Forms.TrackBar
    Friend WithEvents nudVolume1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbRing7 As System.Windows.Forms.TrackBar
    Friend WithEvents nudRing7 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbRing6 As System.Windows.Forms.TrackBar
    Friend WithEvents nudRing6 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbRing5 As System.Windows.Forms.TrackBar
    Friend WithEvents nudRing5 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbRing4 As System.Windows.Forms.TrackBar
    Friend WithEvents nudRing4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbRing3 As System.Windows.Forms.TrackBar
    Friend WithEvents nudRing3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbRing2 As System.Windows.Forms.TrackBar
    Friend WithEvents nudRing2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbRing1 As System.Windows.Forms.TrackBar
    Friend WithEvents nudRing1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbRing0 As System.Windows.Forms.TrackBar
    Friend WithEvents nudRing0 As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlRingCurve As System.Windows.Forms.Panel
    Friend WithEvents pnlVolumeCurve As System.Windows.Forms.Panel
    Friend WithEvents grpNoteVolume As System.Windows.Forms.GroupBox
    Friend WithEvents grpNoteRing As System.Windows.Forms.GroupBox
    Friend WithEvents grpCurves As System.Windows.Forms.GroupBox
End Class
