Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlSongView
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
        Me.components = New System.ComponentModel.Container()
        Me.lblInsertMark = New System.Windows.Forms.Label()
        Me.lvPlaylist = New System.Windows.Forms.ListView()
        Me.colSheet = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ctxPlaylist = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoopHereToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblPlaylist = New System.Windows.Forms.Label()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnSetLoop = New System.Windows.Forms.Button()
        Me.btnAddSheet = New System.Windows.Forms.Button()
        Me.btnMoveUp = New System.Windows.Forms.Button()
        Me.btnMoveDown = New System.Windows.Forms.Button()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.btnUnsetLoop = New System.Windows.Forms.Button()
        Me.lblInsertMarkValue = New System.Windows.Forms.Label()
        Me.timDebug = New System.Windows.Forms.Timer(Me.components)
        Me.lblInsertNearestValue = New System.Windows.Forms.Label()
        Me.lblInsertNearest = New System.Windows.Forms.Label()
        Me.lblDropNearestValue = New System.Windows.Forms.Label()
        Me.lblDropNearest = New System.Windows.Forms.Label()
        Me.lblDropMarkValue = New System.Windows.Forms.Label()
        Me.lblDropMark = New System.Windows.Forms.Label()
        Me.ctxPlaylist.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblInsertMark
        '
        Me.lblInsertMark.AutoSize = True
        Me.lblInsertMark.Location = New System.Drawing.Point(256, 256)
        Me.lblInsertMark.Name = "lblInsertMark"
        Me.lblInsertMark.Size = New System.Drawing.Size(36, 13)
        Me.lblInsertMark.TabIndex = 11
        Me.lblInsertMark.Text = "Insert:"
        Me.lblInsertMark.Visible = False
        '
        'lvPlaylist
        '
        Me.lvPlaylist.AllowDrop = True
        Me.lvPlaylist.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colSheet})
        Me.lvPlaylist.ContextMenuStrip = Me.ctxPlaylist
        Me.lvPlaylist.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvPlaylist.HideSelection = False
        Me.lvPlaylist.LabelWrap = False
        Me.lvPlaylist.Location = New System.Drawing.Point(8, 24)
        Me.lvPlaylist.Name = "lvPlaylist"
        Me.lvPlaylist.ShowGroups = False
        Me.lvPlaylist.Size = New System.Drawing.Size(232, 264)
        Me.lvPlaylist.TabIndex = 0
        Me.lvPlaylist.UseCompatibleStateImageBehavior = False
        Me.lvPlaylist.View = System.Windows.Forms.View.List
        '
        'colSheet
        '
        Me.colSheet.Text = "Sheet"
        '
        'ctxPlaylist
        '
        Me.ctxPlaylist.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RemoveToolStripMenuItem, Me.LoopHereToolStripMenuItem})
        Me.ctxPlaylist.Name = "ctxPlaylist"
        Me.ctxPlaylist.Size = New System.Drawing.Size(130, 48)
        '
        'RemoveToolStripMenuItem
        '
        Me.RemoveToolStripMenuItem.Enabled = False
        Me.RemoveToolStripMenuItem.Name = "RemoveToolStripMenuItem"
        Me.RemoveToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.RemoveToolStripMenuItem.Text = "Remove"
        '
        'LoopHereToolStripMenuItem
        '
        Me.LoopHereToolStripMenuItem.Enabled = False
        Me.LoopHereToolStripMenuItem.Name = "LoopHereToolStripMenuItem"
        Me.LoopHereToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.LoopHereToolStripMenuItem.Text = "Loop Here"
        '
        'lblPlaylist
        '
        Me.lblPlaylist.AutoSize = True
        Me.lblPlaylist.Location = New System.Drawing.Point(8, 8)
        Me.lblPlaylist.Name = "lblPlaylist"
        Me.lblPlaylist.Size = New System.Drawing.Size(42, 13)
        Me.lblPlaylist.TabIndex = 1
        Me.lblPlaylist.Text = "Playlist:"
        '
        'btnRemove
        '
        Me.btnRemove.Enabled = False
        Me.btnRemove.Location = New System.Drawing.Point(256, 120)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(104, 24)
        Me.btnRemove.TabIndex = 2
        Me.btnRemove.Text = "Remove"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnSetLoop
        '
        Me.btnSetLoop.Enabled = False
        Me.btnSetLoop.Location = New System.Drawing.Point(256, 56)
        Me.btnSetLoop.Name = "btnSetLoop"
        Me.btnSetLoop.Size = New System.Drawing.Size(104, 24)
        Me.btnSetLoop.TabIndex = 3
        Me.btnSetLoop.Text = "Set Loop"
        Me.btnSetLoop.UseVisualStyleBackColor = True
        '
        'btnAddSheet
        '
        Me.btnAddSheet.Location = New System.Drawing.Point(256, 24)
        Me.btnAddSheet.Name = "btnAddSheet"
        Me.btnAddSheet.Size = New System.Drawing.Size(104, 24)
        Me.btnAddSheet.TabIndex = 6
        Me.btnAddSheet.Text = "Add Sheet"
        Me.btnAddSheet.UseVisualStyleBackColor = True
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Enabled = False
        Me.btnMoveUp.Location = New System.Drawing.Point(256, 184)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(104, 24)
        Me.btnMoveUp.TabIndex = 7
        Me.btnMoveUp.Text = "Move Up"
        Me.btnMoveUp.UseVisualStyleBackColor = True
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Enabled = False
        Me.btnMoveDown.Location = New System.Drawing.Point(256, 216)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(104, 24)
        Me.btnMoveDown.TabIndex = 8
        Me.btnMoveDown.Text = "Move Down"
        Me.btnMoveDown.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Enabled = False
        Me.btnClear.Location = New System.Drawing.Point(256, 152)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(104, 24)
        Me.btnClear.TabIndex = 9
        Me.btnClear.Text = "Clear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnUnsetLoop
        '
        Me.btnUnsetLoop.Enabled = False
        Me.btnUnsetLoop.Location = New System.Drawing.Point(256, 88)
        Me.btnUnsetLoop.Name = "btnUnsetLoop"
        Me.btnUnsetLoop.Size = New System.Drawing.Size(104, 24)
        Me.btnUnsetLoop.TabIndex = 10
        Me.btnUnsetLoop.Text = "Unset Loop"
        Me.btnUnsetLoop.UseVisualStyleBackColor = True
        '
        'lblInsertMarkValue
        '
        Me.lblInsertMarkValue.AutoSize = True
        Me.lblInsertMarkValue.Location = New System.Drawing.Point(312, 256)
        Me.lblInsertMarkValue.Name = "lblInsertMarkValue"
        Me.lblInsertMarkValue.Size = New System.Drawing.Size(16, 13)
        Me.lblInsertMarkValue.TabIndex = 12
        Me.lblInsertMarkValue.Text = "-3"
        Me.lblInsertMarkValue.Visible = False
        '
        'timDebug
        '
        '
        'lblInsertNearestValue
        '
        Me.lblInsertNearestValue.AutoSize = True
        Me.lblInsertNearestValue.Location = New System.Drawing.Point(312, 272)
        Me.lblInsertNearestValue.Name = "lblInsertNearestValue"
        Me.lblInsertNearestValue.Size = New System.Drawing.Size(16, 13)
        Me.lblInsertNearestValue.TabIndex = 14
        Me.lblInsertNearestValue.Text = "-3"
        Me.lblInsertNearestValue.Visible = False
        '
        'lblInsertNearest
        '
        Me.lblInsertNearest.AutoSize = True
        Me.lblInsertNearest.Location = New System.Drawing.Point(256, 272)
        Me.lblInsertNearest.Name = "lblInsertNearest"
        Me.lblInsertNearest.Size = New System.Drawing.Size(47, 13)
        Me.lblInsertNearest.TabIndex = 13
        Me.lblInsertNearest.Text = "Nearest:"
        Me.lblInsertNearest.Visible = False
        '
        'lblDropNearestValue
        '
        Me.lblDropNearestValue.AutoSize = True
        Me.lblDropNearestValue.Location = New System.Drawing.Point(312, 304)
        Me.lblDropNearestValue.Name = "lblDropNearestValue"
        Me.lblDropNearestValue.Size = New System.Drawing.Size(16, 13)
        Me.lblDropNearestValue.TabIndex = 18
        Me.lblDropNearestValue.Text = "-3"
        Me.lblDropNearestValue.Visible = False
        '
        'lblDropNearest
        '
        Me.lblDropNearest.AutoSize = True
        Me.lblDropNearest.Location = New System.Drawing.Point(256, 304)
        Me.lblDropNearest.Name = "lblDropNearest"
        Me.lblDropNearest.Size = New System.Drawing.Size(56, 13)
        Me.lblDropNearest.TabIndex = 17
        Me.lblDropNearest.Text = "DropNear:"
        Me.lblDropNearest.Visible = False
        '
        'lblDropMarkValue
        '
        Me.lblDropMarkValue.AutoSize = True
        Me.lblDropMarkValue.Location = New System.Drawing.Point(312, 288)
        Me.lblDropMarkValue.Name = "lblDropMarkValue"
        Me.lblDropMarkValue.Size = New System.Drawing.Size(16, 13)
        Me.lblDropMarkValue.TabIndex = 16
        Me.lblDropMarkValue.Text = "-3"
        Me.lblDropMarkValue.Visible = False
        '
        'lblDropMark
        '
        Me.lblDropMark.AutoSize = True
        Me.lblDropMark.Location = New System.Drawing.Point(256, 288)
        Me.lblDropMark.Name = "lblDropMark"
        Me.lblDropMark.Size = New System.Drawing.Size(33, 13)
        Me.lblDropMark.TabIndex = 15
        Me.lblDropMark.Text = "Drop:"
        Me.lblDropMark.Visible = False
        '
        'ctlSongView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lvPlaylist)
        Me.Controls.Add(Me.lblDropNearestValue)
        Me.Controls.Add(Me.lblDropNearest)
        Me.Controls.Add(Me.lblDropMarkValue)
        Me.Controls.Add(Me.lblDropMark)
        Me.Controls.Add(Me.lblInsertNearestValue)
        Me.Controls.Add(Me.lblInsertNearest)
        Me.Controls.Add(Me.lblInsertMarkValue)
        Me.Controls.Add(Me.lblInsertMark)
        Me.Controls.Add(Me.btnUnsetLoop)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnMoveDown)
        Me.Controls.Add(Me.btnMoveUp)
        Me.Controls.Add(Me.btnAddSheet)
        Me.Controls.Add(Me.btnSetLoop)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.lblPlaylist)
        Me.Name = "ctlSongView"
        Me.Size = New System.Drawing.Size(376, 333)
        Me.ctxPlaylist.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvPlaylist As System.Windows.Forms.ListView
    Friend WithEvents lblPlaylist As System.Windows.Forms.Label
    Friend WithEvents colSheet As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnSetLoop As System.Windows.Forms.Button
    Friend WithEvents ctxPlaylist As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RemoveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoopHereToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnAddSheet As System.Windows.Forms.Button
    Friend WithEvents btnMoveUp As System.Windows.Forms.Button
    Friend WithEvents btnMoveDown As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnUnsetLoop As System.Windows.Forms.Button
    Friend WithEvents lblInsertMarkValue As System.Windows.Forms.Label
    Friend WithEvents lblInsertMark As System.Windows.Forms.Label
    Friend WithEvents timDebug As System.Windows.Forms.Timer
    Friend WithEvents lblInsertNearestValue As System.Windows.Forms.Label
    Friend WithEvents lblInsertNearest As System.Windows.Forms.Label
    Friend WithEvents lblDropNearestValue As System.Windows.Forms.Label
    Friend WithEvents lblDropNearest As System.Windows.Forms.Label
    Friend WithEvents lblDropMarkValue As System.Windows.Forms.Label
    Friend WithEvents lblDropMark As System.Windows.Forms.Label

End Class
End Namespace
