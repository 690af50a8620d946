Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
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
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.splMain = New System.Windows.Forms.SplitContainer()
        Me.splTop = New System.Windows.Forms.SplitContainer()
        Me.lvCategories = New System.Windows.Forms.ListView()
        Me.colCategory = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pgSettings = New System.Windows.Forms.PropertyGrid()
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splMain.Panel1.SuspendLayout()
        Me.splMain.Panel2.SuspendLayout()
        Me.splMain.SuspendLayout()
        CType(Me.splTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splTop.Panel1.SuspendLayout()
        Me.splTop.Panel2.SuspendLayout()
        Me.splTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(528, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(56, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(592, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(56, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'splMain
        '
        Me.splMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.splMain.IsSplitterFixed = True
        Me.splMain.Location = New System.Drawing.Point(0, 0)
        Me.splMain.Name = "splMain"
        Me.splMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splMain.Panel1
        '
        Me.splMain.Panel1.Controls.Add(Me.splTop)
        '
        'splMain.Panel2
        '
        Me.splMain.Panel2.Controls.Add(Me.btnOK)
        Me.splMain.Panel2.Controls.Add(Me.btnCancel)
        Me.splMain.Size = New System.Drawing.Size(656, 569)
        Me.splMain.SplitterDistance = 524
        Me.splMain.TabIndex = 6
        '
        'splTop
        '
        Me.splTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splTop.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splTop.IsSplitterFixed = True
        Me.splTop.Location = New System.Drawing.Point(0, 0)
        Me.splTop.Name = "splTop"
        '
        'splTop.Panel1
        '
        Me.splTop.Panel1.Controls.Add(Me.lvCategories)
        '
        'splTop.Panel2
        '
        Me.splTop.Panel2.Controls.Add(Me.pgSettings)
        Me.splTop.Size = New System.Drawing.Size(656, 524)
        Me.splTop.SplitterDistance = 115
        Me.splTop.TabIndex = 0
        '
        'lvCategories
        '
        Me.lvCategories.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colCategory})
        Me.lvCategories.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvCategories.FullRowSelect = True
        Me.lvCategories.HideSelection = False
        Me.lvCategories.Location = New System.Drawing.Point(0, 0)
        Me.lvCategories.MultiSelect = False
        Me.lvCategories.Name = "lvCategories"
        Me.lvCategories.Size = New System.Drawing.Size(115, 524)
        Me.lvCategories.TabIndex = 0
        Me.lvCategories.UseCompatibleStateImageBehavior = False
        Me.lvCategories.View = System.Windows.Forms.View.List
        '
        'colCategory
        '
        Me.colCategory.Text = "Category"
        '
        'pgSettings
        '
        Me.pgSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgSettings.Location = New System.Drawing.Point(0, 0)
        Me.pgSettings.Name = "pgSettings"
        Me.pgSettings.PropertySort = System.Windows.Forms.PropertySort.Alphabetical
        Me.pgSettings.Size = New System.Drawing.Size(537, 524)
        Me.pgSettings.TabIndex = 0
        Me.pgSettings.ToolbarVisible = False
        '
        'frmOptions
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(656, 569)
        Me.Controls.Add(Me.splMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.Text = "Options"
        Me.splMain.Panel1.ResumeLayout(False)
        Me.splMain.Panel2.ResumeLayout(False)
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splMain.ResumeLayout(False)
        Me.splTop.Panel1.ResumeLayout(False)
        Me.splTop.Panel2.ResumeLayout(False)
        CType(Me.splTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents splMain As System.Windows.Forms.SplitContainer
    Friend WithEvents splTop As System.Windows.Forms.SplitContainer
    Friend WithEvents lvCategories As System.Windows.Forms.ListView
    Friend WithEvents pgSettings As System.Windows.Forms.PropertyGrid
    Friend WithEvents colCategory As System.Windows.Forms.ColumnHeader
End Class
End Namespace
