Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlProjectView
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
        Me.txtName = New System.Windows.Forms.TextBox
        Me.txtAuthor = New System.Windows.Forms.TextBox
        Me.txtNotes = New System.Windows.Forms.TextBox
        Me.txtBaseRom = New System.Windows.Forms.TextBox
        Me.btnBrowseBaseRom = New System.Windows.Forms.Button
        Dim Label1 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim lblBaseRom As System.Windows.Forms.Label
        Label1 = New System.Windows.Forms.Label
        Label2 = New System.Windows.Forms.Label
        Label3 = New System.Windows.Forms.Label
        lblBaseRom = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.Location = New System.Drawing.Point(16, 8)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(48, 16)
        Label1.TabIndex = 0
        Label1.Text = "Name:"
        Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Label2.Location = New System.Drawing.Point(232, 8)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(48, 16)
        Label2.TabIndex = 2
        Label2.Text = "Author:"
        Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Label3.Location = New System.Drawing.Point(16, 56)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(48, 16)
        Label3.TabIndex = 7
        Label3.Text = "Notes:"
        Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblBaseRom
        '
        lblBaseRom.Location = New System.Drawing.Point(0, 32)
        lblBaseRom.Name = "lblBaseRom"
        lblBaseRom.Size = New System.Drawing.Size(64, 16)
        lblBaseRom.TabIndex = 4
        lblBaseRom.Text = "Base ROM:"
        lblBaseRom.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(72, 8)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(152, 20)
        Me.txtName.TabIndex = 1
        '
        'txtAuthor
        '
        Me.txtAuthor.Location = New System.Drawing.Point(280, 8)
        Me.txtAuthor.Name = "txtAuthor"
        Me.txtAuthor.Size = New System.Drawing.Size(152, 20)
        Me.txtAuthor.TabIndex = 3
        '
        'txtNotes
        '
        Me.txtNotes.Location = New System.Drawing.Point(72, 56)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(360, 152)
        Me.txtNotes.TabIndex = 8
        '
        'txtBaseRom
        '
        Me.txtBaseRom.Enabled = False
        Me.txtBaseRom.Location = New System.Drawing.Point(72, 32)
        Me.txtBaseRom.Name = "txtBaseRom"
        Me.txtBaseRom.ReadOnly = True
        Me.txtBaseRom.Size = New System.Drawing.Size(328, 20)
        Me.txtBaseRom.TabIndex = 5
        '
        'btnBrowseBaseRom
        '
        Me.btnBrowseBaseRom.Enabled = False
        Me.btnBrowseBaseRom.Location = New System.Drawing.Point(400, 32)
        Me.btnBrowseBaseRom.Name = "btnBrowseBaseRom"
        Me.btnBrowseBaseRom.Size = New System.Drawing.Size(32, 20)
        Me.btnBrowseBaseRom.TabIndex = 6
        Me.btnBrowseBaseRom.Text = "..."
        Me.btnBrowseBaseRom.UseVisualStyleBackColor = True
        '
        'ctlProjectView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnBrowseBaseRom)
        Me.Controls.Add(Me.txtBaseRom)
        Me.Controls.Add(lblBaseRom)
        Me.Controls.Add(Me.txtNotes)
        Me.Controls.Add(Me.txtAuthor)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Label3)
        Me.Controls.Add(Label2)
        Me.Controls.Add(Label1)
        Me.Name = "ctlProjectView"
        Me.Size = New System.Drawing.Size(444, 222)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtAuthor As System.Windows.Forms.TextBox
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents txtBaseRom As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseBaseRom As System.Windows.Forms.Button

End Class
End Namespace
