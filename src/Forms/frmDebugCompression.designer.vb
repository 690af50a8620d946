Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDebugCompression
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
        Me.splCompDebug = New System.Windows.Forms.SplitContainer
        Me.lvCompDebug = New System.Windows.Forms.ListView
        Me.colAddress = New System.Windows.Forms.ColumnHeader
        Me.colLength = New System.Windows.Forms.ColumnHeader
        Me.rtbCompDebug = New System.Windows.Forms.RichTextBox
        CType(Me.splCompDebug, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splCompDebug.Panel1.SuspendLayout()
        Me.splCompDebug.Panel2.SuspendLayout()
        Me.splCompDebug.SuspendLayout()
        Me.SuspendLayout()
        '
        'splCompDebug
        '
        Me.splCompDebug.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splCompDebug.Location = New System.Drawing.Point(0, 0)
        Me.splCompDebug.Name = "splCompDebug"
        '
        'splCompDebug.Panel1
        '
        Me.splCompDebug.Panel1.Controls.Add(Me.lvCompDebug)
        '
        'splCompDebug.Panel2
        '
        Me.splCompDebug.Panel2.Controls.Add(Me.rtbCompDebug)
        Me.splCompDebug.Size = New System.Drawing.Size(1008, 601)
        Me.splCompDebug.SplitterDistance = 191
        Me.splCompDebug.TabIndex = 0
        '
        'lvCompDebug
        '
        Me.lvCompDebug.AutoArrange = False
        Me.lvCompDebug.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colAddress, Me.colLength})
        Me.lvCompDebug.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvCompDebug.FullRowSelect = True
        Me.lvCompDebug.GridLines = True
        Me.lvCompDebug.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvCompDebug.HideSelection = False
        Me.lvCompDebug.LabelWrap = False
        Me.lvCompDebug.Location = New System.Drawing.Point(0, 0)
        Me.lvCompDebug.Name = "lvCompDebug"
        Me.lvCompDebug.ShowGroups = False
        Me.lvCompDebug.Size = New System.Drawing.Size(191, 601)
        Me.lvCompDebug.TabIndex = 0
        Me.lvCompDebug.UseCompatibleStateImageBehavior = False
        Me.lvCompDebug.View = System.Windows.Forms.View.Details
        '
        'colAddress
        '
        Me.colAddress.Text = "Address"
        Me.colAddress.Width = 74
        '
        'colLength
        '
        Me.colLength.Text = "Length"
        Me.colLength.Width = 73
        '
        'rtbCompDebug
        '
        Me.rtbCompDebug.BackColor = System.Drawing.SystemColors.Window
        Me.rtbCompDebug.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbCompDebug.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbCompDebug.Location = New System.Drawing.Point(0, 0)
        Me.rtbCompDebug.Name = "rtbCompDebug"
        Me.rtbCompDebug.ReadOnly = True
        Me.rtbCompDebug.Size = New System.Drawing.Size(813, 601)
        Me.rtbCompDebug.TabIndex = 0
        Me.rtbCompDebug.Text = ""
        Me.rtbCompDebug.WordWrap = False
        '
        'frmDebugCompression
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 601)
        Me.Controls.Add(Me.splCompDebug)
        Me.Name = "frmDebugCompression"
        Me.Text = "Compression Debug"
        Me.splCompDebug.Panel1.ResumeLayout(False)
        Me.splCompDebug.Panel2.ResumeLayout(False)
        CType(Me.splCompDebug, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splCompDebug.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents splCompDebug As System.Windows.Forms.SplitContainer
    Friend WithEvents lvCompDebug As System.Windows.Forms.ListView
    Friend WithEvents rtbCompDebug As System.Windows.Forms.RichTextBox
    Friend WithEvents colAddress As System.Windows.Forms.ColumnHeader
    Friend WithEvents colLength As System.Windows.Forms.ColumnHeader
End Class
End Namespace
