Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPan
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
        Me.txtTime = New System.Windows.Forms.TextBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.tbPan = New System.Windows.Forms.TrackBar()
        Me.lblValue = New System.Windows.Forms.Label()
        Me.chkInvertLeft = New System.Windows.Forms.CheckBox()
        Me.chkInvertRight = New System.Windows.Forms.CheckBox()
        Dim lblEvent As System.Windows.Forms.Label
        Dim lblValueLabel As System.Windows.Forms.Label
        lblValueLabel = New System.Windows.Forms.Label()
        lblEvent = New System.Windows.Forms.Label()
        CType(Me.tbPan, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblValueLabel
        '
        lblValueLabel.AutoSize = True
        lblValueLabel.Location = New System.Drawing.Point(16, 48)
        lblValueLabel.Name = "lblValueLabel"
        lblValueLabel.Size = New System.Drawing.Size(37, 13)
        lblValueLabel.TabIndex = 2
        lblValueLabel.Text = "Value:"
        '
        'lblEvent
        '
        lblEvent.AutoSize = True
        lblEvent.Location = New System.Drawing.Point(16, 16)
        lblEvent.Name = "lblTime"
        lblEvent.Size = New System.Drawing.Size(33, 13)
        lblEvent.TabIndex = 0
        lblEvent.Text = "Time:"
        '
        'txtTime
        '
        Me.txtTime.Location = New System.Drawing.Point(64, 16)
        Me.txtTime.Name = "txtTime"
        Me.txtTime.Size = New System.Drawing.Size(72, 20)
        Me.txtTime.TabIndex = 1
        Me.txtTime.Text = "0"
        Me.txtTime.WordWrap = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(208, 174)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(59, 24)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(144, 174)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(59, 24)
        Me.btnOK.TabIndex = 7
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'tbPan
        '
        Me.tbPan.LargeChange = 3
        Me.tbPan.Location = New System.Drawing.Point(16, 72)
        Me.tbPan.Minimum = -10
        Me.tbPan.Name = "tbPan"
        Me.tbPan.Size = New System.Drawing.Size(256, 45)
        Me.tbPan.TabIndex = 4
        Me.tbPan.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'lblValue
        '
        Me.lblValue.AutoSize = True
        Me.lblValue.Location = New System.Drawing.Point(64, 48)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(38, 13)
        Me.lblValue.TabIndex = 3
        Me.lblValue.Text = "Center"
        '
        'chkInvertLeft
        '
        Me.chkInvertLeft.AutoSize = True
        Me.chkInvertLeft.Location = New System.Drawing.Point(16, 128)
        Me.chkInvertLeft.Name = "chkInvertLeft"
        Me.chkInvertLeft.Size = New System.Drawing.Size(74, 17)
        Me.chkInvertLeft.TabIndex = 5
        Me.chkInvertLeft.Text = "Invert Left"
        Me.chkInvertLeft.UseVisualStyleBackColor = True
        '
        'chkInvertRight
        '
        Me.chkInvertRight.AutoSize = True
        Me.chkInvertRight.Location = New System.Drawing.Point(104, 128)
        Me.chkInvertRight.Name = "chkInvertRight"
        Me.chkInvertRight.Size = New System.Drawing.Size(81, 17)
        Me.chkInvertRight.TabIndex = 6
        Me.chkInvertRight.Text = "Invert Right"
        Me.chkInvertRight.UseVisualStyleBackColor = True
        '
        'frmPan
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(284, 211)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkInvertRight)
        Me.Controls.Add(Me.chkInvertLeft)
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.tbPan)
        Me.Controls.Add(lblValueLabel)
        Me.Controls.Add(Me.txtTime)
        Me.Controls.Add(lblEvent)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPan"
        Me.ShowInTaskbar = False
        Me.Text = "Pan"
        CType(Me.tbPan, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtTime As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents tbPan As System.Windows.Forms.TrackBar
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents chkInvertLeft As System.Windows.Forms.CheckBox
    Friend WithEvents chkInvertRight As System.Windows.Forms.CheckBox
End Class
End Namespace
