Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class frmNoteProperties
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
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.nudVolume = New System.Windows.Forms.NumericUpDown
        Me.nudRing = New System.Windows.Forms.NumericUpDown
        Me.nudTime = New System.Windows.Forms.NumericUpDown
        Me.nudLength = New System.Windows.Forms.NumericUpDown
        Dim lblTime As System.Windows.Forms.Label
        Dim lblLength As System.Windows.Forms.Label
        Dim lblVolume As System.Windows.Forms.Label
        Dim lblRing As System.Windows.Forms.Label
        lblTime = New System.Windows.Forms.Label
        lblLength = New System.Windows.Forms.Label
        lblVolume = New System.Windows.Forms.Label
        lblRing = New System.Windows.Forms.Label
        CType(Me.nudVolume, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRing, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLength, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTime
        '
        lblTime.AutoSize = True
        lblTime.Location = New System.Drawing.Point(16, 16)
        lblTime.Name = "lblTime"
        lblTime.Size = New System.Drawing.Size(33, 13)
        lblTime.TabIndex = 0
        lblTime.Text = "Time:"
        '
        'lblLength
        '
        lblLength.AutoSize = True
        lblLength.Location = New System.Drawing.Point(16, 48)
        lblLength.Name = "lblLength"
        lblLength.Size = New System.Drawing.Size(43, 13)
        lblLength.TabIndex = 2
        lblLength.Text = "Length:"
        '
        'lblVolume
        '
        lblVolume.AutoSize = True
        lblVolume.Location = New System.Drawing.Point(16, 80)
        lblVolume.Name = "lblVolume"
        lblVolume.Size = New System.Drawing.Size(45, 13)
        lblVolume.TabIndex = 4
        lblVolume.Text = "Volume:"
        '
        'lblRing
        '
        lblRing.AutoSize = True
        lblRing.Location = New System.Drawing.Point(128, 80)
        lblRing.Name = "lblRing"
        lblRing.Size = New System.Drawing.Size(32, 13)
        lblRing.TabIndex = 6
        lblRing.Text = "Ring:"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(103, 118)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(59, 24)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(167, 118)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(59, 24)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'nudVolume
        '
        Me.nudVolume.Location = New System.Drawing.Point(72, 80)
        Me.nudVolume.Maximum = New Decimal(New Integer() {16, 0, 0, 0})
        Me.nudVolume.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudVolume.Name = "nudVolume"
        Me.nudVolume.Size = New System.Drawing.Size(40, 20)
        Me.nudVolume.TabIndex = 5
        Me.nudVolume.Value = New Decimal(New Integer() {16, 0, 0, 0})
        '
        'nudRing
        '
        Me.nudRing.Location = New System.Drawing.Point(168, 80)
        Me.nudRing.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.nudRing.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudRing.Name = "nudRing"
        Me.nudRing.Size = New System.Drawing.Size(40, 20)
        Me.nudRing.TabIndex = 7
        Me.nudRing.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'nudTime
        '
        Me.nudTime.Location = New System.Drawing.Point(72, 16)
        Me.nudTime.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudTime.Name = "nudTime"
        Me.nudTime.Size = New System.Drawing.Size(96, 20)
        Me.nudTime.TabIndex = 10
        '
        'nudLength
        '
        Me.nudLength.Location = New System.Drawing.Point(72, 48)
        Me.nudLength.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudLength.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLength.Name = "nudLength"
        Me.nudLength.Size = New System.Drawing.Size(96, 20)
        Me.nudLength.TabIndex = 11
        Me.nudLength.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'frmNoteProperties
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(240, 157)
        Me.ControlBox = False
        Me.Controls.Add(Me.nudLength)
        Me.Controls.Add(Me.nudTime)
        Me.Controls.Add(Me.nudRing)
        Me.Controls.Add(lblRing)
        Me.Controls.Add(Me.nudVolume)
        Me.Controls.Add(lblVolume)
        Me.Controls.Add(lblLength)
        Me.Controls.Add(lblTime)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNoteProperties"
        Me.ShowInTaskbar = False
        Me.Text = "Note Properties"
        CType(Me.nudVolume, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRing, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLength, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents nudVolume As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudRing As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLength As System.Windows.Forms.NumericUpDown
End Class
End Namespace
