Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlWaveView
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
        Me.HorzScrollbar = New System.Windows.Forms.HScrollBar
        Me.SuspendLayout()
        '
        'HorzScrollbar
        '
        Me.HorzScrollbar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HorzScrollbar.Location = New System.Drawing.Point(0, 130)
        Me.HorzScrollbar.Name = "HorzScrollbar"
        Me.HorzScrollbar.Size = New System.Drawing.Size(146, 16)
        Me.HorzScrollbar.TabIndex = 0
        '
        'ctlWaveView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.HorzScrollbar)
        Me.Name = "ctlWaveView"
        Me.Size = New System.Drawing.Size(146, 146)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HorzScrollbar As System.Windows.Forms.HScrollBar

End Class
End Namespace
