Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectSheet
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
        Me.tlpSelectSheet = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.pnlCount = New System.Windows.Forms.Panel()
        Me.nudJumpCount = New System.Windows.Forms.NumericUpDown()
        Me.lvSheets = New System.Windows.Forms.ListView()
        Dim Label1 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Me.tlpSelectSheet.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.pnlCount.SuspendLayout()
        CType(Me.nudJumpCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(25, 8)
        Label1.Name = "lblTimes"
        Label1.Size = New System.Drawing.Size(38, 13)
        Label1.TabIndex = 0
        Label1.Text = "Times:"
        '
        'tlpSelectSheet
        '
        Me.tlpSelectSheet.AutoSize = True
        Me.tlpSelectSheet.ColumnCount = 1
        Me.tlpSelectSheet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSelectSheet.Controls.Add(Me.pnlButtons, 0, 2)
        Me.tlpSelectSheet.Controls.Add(Me.pnlCount, 0, 1)
        Me.tlpSelectSheet.Controls.Add(Me.lvSheets, 0, 0)
        Me.tlpSelectSheet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSelectSheet.Location = New System.Drawing.Point(0, 0)
        Me.tlpSelectSheet.Name = "tlpSelectSheet"
        Me.tlpSelectSheet.RowCount = 3
        Me.tlpSelectSheet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSelectSheet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.tlpSelectSheet.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.tlpSelectSheet.Size = New System.Drawing.Size(154, 227)
        Me.tlpSelectSheet.TabIndex = 0
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Controls.Add(Me.btnOK)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlButtons.Location = New System.Drawing.Point(3, 182)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(148, 42)
        Me.pnlButtons.TabIndex = 2
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(79, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(58, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(15, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(56, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'pnlCount
        '
        Me.pnlCount.Controls.Add(Label1)
        Me.pnlCount.Controls.Add(Me.nudJumpCount)
        Me.pnlCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCount.Location = New System.Drawing.Point(3, 134)
        Me.pnlCount.Name = "pnlCount"
        Me.pnlCount.Size = New System.Drawing.Size(148, 42)
        Me.pnlCount.TabIndex = 1
        '
        'nudJumpCount
        '
        Me.nudJumpCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudJumpCount.Enabled = False
        Me.nudJumpCount.Location = New System.Drawing.Point(73, 8)
        Me.nudJumpCount.Maximum = New Decimal(New Integer() {127, 0, 0, 0})
        Me.nudJumpCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudJumpCount.Name = "nudJumpCount"
        Me.nudJumpCount.Size = New System.Drawing.Size(64, 20)
        Me.nudJumpCount.TabIndex = 1
        Me.nudJumpCount.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lvSheets
        '
        Me.lvSheets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvSheets.HideSelection = False
        Me.lvSheets.Location = New System.Drawing.Point(3, 3)
        Me.lvSheets.MinimumSize = New System.Drawing.Size(148, 125)
        Me.lvSheets.MultiSelect = False
        Me.lvSheets.Name = "lvSheets"
        Me.lvSheets.Size = New System.Drawing.Size(148, 125)
        Me.lvSheets.TabIndex = 0
        Me.lvSheets.UseCompatibleStateImageBehavior = False
        Me.lvSheets.View = System.Windows.Forms.View.List
        '
        'frmSelectSheet
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(154, 227)
        Me.Controls.Add(Me.tlpSelectSheet)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectSheet"
        Me.Text = "Select Sheet"
        Me.tlpSelectSheet.ResumeLayout(False)
        Me.pnlButtons.ResumeLayout(False)
        Me.pnlCount.ResumeLayout(False)
        Me.pnlCount.PerformLayout()
        CType(Me.nudJumpCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlpSelectSheet As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents pnlCount As System.Windows.Forms.Panel
    Friend WithEvents nudJumpCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents lvSheets As System.Windows.Forms.ListView
End Class
End Namespace
