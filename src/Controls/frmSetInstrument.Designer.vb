Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class frmSetInstrument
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
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.cboInstrument = New System.Windows.Forms.ComboBox
        Me.lblInstrument = New System.Windows.Forms.Label
        Me.txtTime = New System.Windows.Forms.TextBox
        Dim lblTime As System.Windows.Forms.Label
        lblTime = New System.Windows.Forms.Label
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
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(167, 80)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(59, 24)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(103, 80)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(59, 24)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'cboInstrument
        '
        Me.cboInstrument.BackColor = System.Drawing.SystemColors.Window
        Me.cboInstrument.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInstrument.FormattingEnabled = True
        Me.cboInstrument.Location = New System.Drawing.Point(80, 48)
        Me.cboInstrument.Name = "cboInstrument"
        Me.cboInstrument.Size = New System.Drawing.Size(144, 21)
        Me.cboInstrument.TabIndex = 3
        '
        'lblInstrument
        '
        Me.lblInstrument.AutoSize = True
        Me.lblInstrument.Location = New System.Drawing.Point(16, 48)
        Me.lblInstrument.Name = "lblInstrument"
        Me.lblInstrument.Size = New System.Drawing.Size(59, 13)
        Me.lblInstrument.TabIndex = 2
        Me.lblInstrument.Text = "Instrument:"
        '
        'txtTime
        '
        Me.txtTime.Location = New System.Drawing.Point(80, 16)
        Me.txtTime.Name = "txtTime"
        Me.txtTime.Size = New System.Drawing.Size(64, 20)
        Me.txtTime.TabIndex = 1
        Me.txtTime.Text = "0"
        Me.txtTime.WordWrap = False
        '
        'frmSetInstrument
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(240, 119)
        Me.ControlBox = False
        Me.Controls.Add(Me.cboInstrument)
        Me.Controls.Add(Me.txtTime)
        Me.Controls.Add(lblTime)
        Me.Controls.Add(Me.lblInstrument)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetInstrument"
        Me.ShowInTaskbar = False
        Me.Text = "Set Instrument"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents cboInstrument As System.Windows.Forms.ComboBox
    Friend WithEvents lblInstrument As System.Windows.Forms.Label
    Friend WithEvents txtTime As System.Windows.Forms.TextBox
End Class
End Namespace
