Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDebugPattern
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
        Me.splDebugPattern = New System.Windows.Forms.SplitContainer
        Me.rtbLeft = New System.Windows.Forms.RichTextBox
        Me.rtbRight = New System.Windows.Forms.RichTextBox
        CType(Me.splDebugPattern, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splDebugPattern.Panel1.SuspendLayout()
        Me.splDebugPattern.Panel2.SuspendLayout()
        Me.splDebugPattern.SuspendLayout()
        Me.SuspendLayout()
        '
        'splDebugPattern
        '
        Me.splDebugPattern.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splDebugPattern.Location = New System.Drawing.Point(0, 0)
        Me.splDebugPattern.Name = "splDebugPattern"
        '
        'splDebugPattern.Panel1
        '
        Me.splDebugPattern.Panel1.Controls.Add(Me.rtbLeft)
        '
        'splDebugPattern.Panel2
        '
        Me.splDebugPattern.Panel2.Controls.Add(Me.rtbRight)
        Me.splDebugPattern.Size = New System.Drawing.Size(1008, 601)
        Me.splDebugPattern.SplitterDistance = 504
        Me.splDebugPattern.TabIndex = 0
        '
        'rtbLeft
        '
        Me.rtbLeft.BackColor = System.Drawing.SystemColors.Window
        Me.rtbLeft.DetectUrls = False
        Me.rtbLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbLeft.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbLeft.Location = New System.Drawing.Point(0, 0)
        Me.rtbLeft.Name = "rtbLeft"
        Me.rtbLeft.ReadOnly = True
        Me.rtbLeft.Size = New System.Drawing.Size(504, 601)
        Me.rtbLeft.TabIndex = 0
        Me.rtbLeft.Text = ""
        Me.rtbLeft.WordWrap = False
        '
        'rtbRight
        '
        Me.rtbRight.BackColor = System.Drawing.SystemColors.Window
        Me.rtbRight.DetectUrls = False
        Me.rtbRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbRight.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbRight.Location = New System.Drawing.Point(0, 0)
        Me.rtbRight.Name = "rtbRight"
        Me.rtbRight.ReadOnly = True
        Me.rtbRight.Size = New System.Drawing.Size(500, 601)
        Me.rtbRight.TabIndex = 1
        Me.rtbRight.Text = ""
        Me.rtbRight.WordWrap = False
        '
        'frmDebugPattern
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 601)
        Me.Controls.Add(Me.splDebugPattern)
        Me.Name = "frmDebugPattern"
        Me.Text = "Pattern Debug"
        Me.splDebugPattern.Panel1.ResumeLayout(False)
        Me.splDebugPattern.Panel2.ResumeLayout(False)
        CType(Me.splDebugPattern, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splDebugPattern.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents splDebugPattern As System.Windows.Forms.SplitContainer
    Friend WithEvents rtbLeft As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbRight As System.Windows.Forms.RichTextBox
End Class
End Namespace
