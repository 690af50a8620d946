Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExportWarnings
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
        Me.lvWarnings = New System.Windows.Forms.ListView()
        Me.btnIgnore = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.splWarnings = New System.Windows.Forms.SplitContainer()
        Me.colWarning = New System.Windows.Forms.ColumnHeader()
        Me.colItem = New System.Windows.Forms.ColumnHeader()
        CType(Me.splWarnings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splWarnings.Panel1.SuspendLayout()
        Me.splWarnings.Panel2.SuspendLayout()
        Me.splWarnings.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvWarnings
        '
        Me.lvWarnings.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colWarning, Me.colItem})
        Me.lvWarnings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvWarnings.GridLines = True
        Me.lvWarnings.LabelWrap = False
        Me.lvWarnings.Location = New System.Drawing.Point(0, 0)
        Me.lvWarnings.Name = "lvWarnings"
        Me.lvWarnings.Size = New System.Drawing.Size(615, 517)
        Me.lvWarnings.TabIndex = 0
        Me.lvWarnings.UseCompatibleStateImageBehavior = False
        Me.lvWarnings.View = System.Windows.Forms.View.Details
        '
        'btnIgnore
        '
        Me.btnIgnore.DialogResult = System.Windows.Forms.DialogResult.Ignore
        Me.btnIgnore.Location = New System.Drawing.Point(456, 8)
        Me.btnIgnore.Name = "btnIgnore"
        Me.btnIgnore.Size = New System.Drawing.Size(72, 24)
        Me.btnIgnore.TabIndex = 1
        Me.btnIgnore.Text = "Ignore"
        Me.btnIgnore.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(536, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'splWarnings
        '
        Me.splWarnings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splWarnings.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.splWarnings.IsSplitterFixed = True
        Me.splWarnings.Location = New System.Drawing.Point(0, 0)
        Me.splWarnings.Name = "splWarnings"
        Me.splWarnings.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splWarnings.Panel1
        '
        Me.splWarnings.Panel1.Controls.Add(Me.lvWarnings)
        '
        'splWarnings.Panel2
        '
        Me.splWarnings.Panel2.Controls.Add(Me.btnIgnore)
        Me.splWarnings.Panel2.Controls.Add(Me.btnCancel)
        Me.splWarnings.Size = New System.Drawing.Size(615, 562)
        Me.splWarnings.SplitterDistance = 517
        Me.splWarnings.TabIndex = 3
        '
        'colWarning
        '
        Me.colWarning.Text = "Warning"
        '
        'colItem
        '
        Me.colItem.Text = "Item"
        '
        'frmExportWarnings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(615, 562)
        Me.Controls.Add(Me.splWarnings)
        Me.MinimizeBox = False
        Me.Name = "frmExportWarnings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Warnings"
        Me.splWarnings.Panel1.ResumeLayout(False)
        Me.splWarnings.Panel2.ResumeLayout(False)
        CType(Me.splWarnings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splWarnings.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvWarnings As System.Windows.Forms.ListView
    Friend WithEvents btnIgnore As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents splWarnings As System.Windows.Forms.SplitContainer
    Friend WithEvents colWarning As System.Windows.Forms.ColumnHeader
    Friend WithEvents colItem As System.Windows.Forms.ColumnHeader

End Class
End Namespace
