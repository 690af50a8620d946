Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBusy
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
        Me.lblBusy = New System.Windows.Forms.Label()
        Me.splBusy = New System.Windows.Forms.SplitContainer()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.splBusy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splBusy.Panel1.SuspendLayout()
        Me.splBusy.Panel2.SuspendLayout()
        Me.splBusy.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblBusy
        '
        Me.lblBusy.AutoEllipsis = True
        Me.lblBusy.Location = New System.Drawing.Point(8, 16)
        Me.lblBusy.Name = "lblBusy"
        Me.lblBusy.Size = New System.Drawing.Size(144, 48)
        Me.lblBusy.TabIndex = 0
        Me.lblBusy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'splBusy
        '
        Me.splBusy.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.splBusy.IsSplitterFixed = True
        Me.splBusy.Location = New System.Drawing.Point(8, 8)
        Me.splBusy.Name = "splBusy"
        Me.splBusy.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splBusy.Panel1
        '
        Me.splBusy.Panel1.Controls.Add(Me.lblBusy)
        '
        'splBusy.Panel2
        '
        Me.splBusy.Panel2.Controls.Add(Me.btnCancel)
        Me.splBusy.Size = New System.Drawing.Size(168, 120)
        Me.splBusy.SplitterDistance = 76
        Me.splBusy.TabIndex = 1
        Me.splBusy.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(60, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(48, 24)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.TabStop = False
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmBusy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(192, 140)
        Me.Controls.Add(Me.splBusy)
        Me.Cursor = System.Windows.Forms.Cursors.AppStarting
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBusy"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Busy..."
        Me.splBusy.Panel1.ResumeLayout(False)
        Me.splBusy.Panel2.ResumeLayout(False)
        CType(Me.splBusy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splBusy.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblBusy As System.Windows.Forms.Label
    Friend WithEvents splBusy As System.Windows.Forms.SplitContainer
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
End Namespace
