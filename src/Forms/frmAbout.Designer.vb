Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Me.lblProductName = New System.Windows.Forms.Label()
        Me.lblProductVersion = New System.Windows.Forms.Label()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.pbSmme = New System.Windows.Forms.PictureBox()
        Me.lblPreAlpha = New System.Windows.Forms.Label()
        Me.lblRights = New System.Windows.Forms.Label()
        Me.llGitPage = New System.Windows.Forms.LinkLabel()
        Me.llDiscord = New System.Windows.Forms.LinkLabel()
        CType(Me.pbSmme, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.Location = New System.Drawing.Point(247, 181)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(72, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblProductName
        '
        Me.lblProductName.AutoSize = True
        Me.lblProductName.Location = New System.Drawing.Point(96, 16)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.Size = New System.Drawing.Size(134, 13)
        Me.lblProductName.TabIndex = 1
        Me.lblProductName.Text = "Super Metroid Music Editor"
        '
        'lblProductVersion
        '
        Me.lblProductVersion.AutoSize = True
        Me.lblProductVersion.Location = New System.Drawing.Point(96, 32)
        Me.lblProductVersion.Name = "lblProductVersion"
        Me.lblProductVersion.Size = New System.Drawing.Size(45, 13)
        Me.lblProductVersion.TabIndex = 2
        Me.lblProductVersion.Text = "Version:"
        '
        'lblCopyright
        '
        Me.lblCopyright.AutoSize = True
        Me.lblCopyright.Location = New System.Drawing.Point(96, 80)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(64, 13)
        Me.lblCopyright.TabIndex = 3
        Me.lblCopyright.Text = "By Jordan Avery"
        '
        'pbSmme
        '
        Me.pbSmme.Image = My.Resources.Resources.SMME64
        Me.pbSmme.Location = New System.Drawing.Point(16, 16)
        Me.pbSmme.Name = "pbSmme"
        Me.pbSmme.Size = New System.Drawing.Size(64, 64)
        Me.pbSmme.TabIndex = 4
        Me.pbSmme.TabStop = False
        '
        'lblPreAlpha
        '
        Me.lblPreAlpha.AutoSize = True
        Me.lblPreAlpha.Location = New System.Drawing.Point(96, 48)
        Me.lblPreAlpha.Name = "lblPreAlpha"
        Me.lblPreAlpha.Size = New System.Drawing.Size(67, 13)
        Me.lblPreAlpha.TabIndex = 5
        Me.lblPreAlpha.Text = "PRE-ALPHA"
        '
        'lblRights
        '
        Me.lblRights.AutoSize = True
        Me.lblRights.Location = New System.Drawing.Point(96, 96)
        Me.lblRights.Name = "lblRights"
        Me.lblRights.Size = New System.Drawing.Size(103, 13)
        Me.lblRights.TabIndex = 6
        Me.lblRights.Text = "All Rights Reserved."
        '
        'llGitPage
        '
        Me.llGitPage.AutoSize = True
        Me.llGitPage.Location = New System.Drawing.Point(96, 128)
        Me.llGitPage.Name = "llGitPage"
        Me.llGitPage.Size = New System.Drawing.Size(48, 13)
        Me.llGitPage.TabIndex = 7
        Me.llGitPage.TabStop = True
        Me.llGitPage.Text = "Git Page"
        '
        'llDiscord
        '
        Me.llDiscord.AutoSize = True
        Me.llDiscord.Location = New System.Drawing.Point(96, 152)
        Me.llDiscord.Name = "llDiscord"
        Me.llDiscord.Size = New System.Drawing.Size(43, 13)
        Me.llDiscord.TabIndex = 8
        Me.llDiscord.TabStop = True
        Me.llDiscord.Text = "Discord"
        '
        'frmAbout
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(335, 221)
        Me.Controls.Add(Me.llDiscord)
        Me.Controls.Add(Me.llGitPage)
        Me.Controls.Add(Me.lblRights)
        Me.Controls.Add(Me.lblPreAlpha)
        Me.Controls.Add(Me.pbSmme)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblProductVersion)
        Me.Controls.Add(Me.lblProductName)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.Text = "About Super Metroid Music Editor"
        CType(Me.pbSmme, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblProductName As System.Windows.Forms.Label
    Friend WithEvents lblProductVersion As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents pbSmme As System.Windows.Forms.PictureBox
    Friend WithEvents lblPreAlpha As System.Windows.Forms.Label
    Friend WithEvents lblRights As System.Windows.Forms.Label
    Friend WithEvents llGitPage As System.Windows.Forms.LinkLabel
    Friend WithEvents llDiscord As System.Windows.Forms.LinkLabel
End Class
End Namespace
