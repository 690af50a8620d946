Namespace Common
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRichTextMessageBox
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
        Me.pnlMsgBox = New System.Windows.Forms.TableLayoutPanel()
        Me.rtbMsgBox = New System.Windows.Forms.RichTextBox()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.pnlMsgBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMsgBox
        '
        Me.pnlMsgBox.ColumnCount = 1
        Me.pnlMsgBox.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlMsgBox.Controls.Add(Me.rtbMsgBox, 0, 0)
        Me.pnlMsgBox.Controls.Add(Me.pnlButtons, 0, 1)
        Me.pnlMsgBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMsgBox.Location = New System.Drawing.Point(0, 0)
        Me.pnlMsgBox.Name = "pnlMsgBox"
        Me.pnlMsgBox.RowCount = 2
        Me.pnlMsgBox.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlMsgBox.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.pnlMsgBox.Size = New System.Drawing.Size(314, 291)
        Me.pnlMsgBox.TabIndex = 0
        '
        'rtbMsgBox
        '
        Me.rtbMsgBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbMsgBox.DetectUrls = False
        Me.rtbMsgBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbMsgBox.Location = New System.Drawing.Point(3, 3)
        Me.rtbMsgBox.Name = "rtbMsgBox"
        Me.rtbMsgBox.ReadOnly = True
        Me.rtbMsgBox.ShortcutsEnabled = False
        Me.rtbMsgBox.Size = New System.Drawing.Size(308, 254)
        Me.rtbMsgBox.TabIndex = 0
        Me.rtbMsgBox.TabStop = False
        Me.rtbMsgBox.Text = ""
        Me.rtbMsgBox.WordWrap = False
        '
        'pnlButtons
        '
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlButtons.Location = New System.Drawing.Point(0, 260)
        Me.pnlButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(314, 31)
        Me.pnlButtons.TabIndex = 1
        '
        'frmRichTextMessageBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(314, 291)
        Me.Controls.Add(Me.pnlMsgBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(119, 116)
        Me.Name = "frmRichTextMessageBox"
        Me.ShowInTaskbar = False
        Me.pnlMsgBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlMsgBox As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents rtbMsgBox As System.Windows.Forms.RichTextBox
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
End Class
End Namespace
