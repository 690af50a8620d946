Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTestSampleStream
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        DOCL("frmTestSampleStream.Dispose(" & disposing.ToString & ")", TraceCategories.ObjectLifetime)
        Try
            Try
                MyDispose()
            Catch ex As Exception

            End Try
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
        Dim Label1 As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Dim Label6 As System.Windows.Forms.Label
        Dim Label8 As System.Windows.Forms.Label
        Dim Label10 As System.Windows.Forms.Label
        Dim Label12 As System.Windows.Forms.Label
        Dim Label14 As System.Windows.Forms.Label
        Dim Label16 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim Label5 As System.Windows.Forms.Label
        Me.btnResampler = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.btnNote = New System.Windows.Forms.Button()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.btnStartStop = New System.Windows.Forms.Button()
        Me.btnDispose = New System.Windows.Forms.Button()
        Me.lblPlayMinus = New System.Windows.Forms.Label()
        Me.lblPlayPlus = New System.Windows.Forms.Label()
        Me.lblPlay = New System.Windows.Forms.Label()
        Me.lblHit = New System.Windows.Forms.Label()
        Me.btnET = New System.Windows.Forms.Button()
        Me.lblDbg1 = New System.Windows.Forms.Label()
        Me.lblDbg2 = New System.Windows.Forms.Label()
        Me.lblDbg3 = New System.Windows.Forms.Label()
        Me.lblDbg4 = New System.Windows.Forms.Label()
        Me.lblDbg5 = New System.Windows.Forms.Label()
        Me.lblDbg6 = New System.Windows.Forms.Label()
        Me.lblDbg7 = New System.Windows.Forms.Label()
        Me.lblDbg8 = New System.Windows.Forms.Label()
        Me.lblDbg9 = New System.Windows.Forms.Label()
        Me.lblDbg10 = New System.Windows.Forms.Label()
        Me.btnBrr = New System.Windows.Forms.Button()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.bttBrrEnc = New System.Windows.Forms.Button()
        Label1 = New System.Windows.Forms.Label()
        Label4 = New System.Windows.Forms.Label()
        Label6 = New System.Windows.Forms.Label()
        Label8 = New System.Windows.Forms.Label()
        Label10 = New System.Windows.Forms.Label()
        Label12 = New System.Windows.Forms.Label()
        Label14 = New System.Windows.Forms.Label()
        Label16 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        Label5 = New System.Windows.Forms.Label()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(320, 8)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(71, 13)
        Label1.TabIndex = 25
        Label1.Text = "LoopCounter:"
        '
        'Label4
        '
        Label4.AutoSize = True
        Label4.Location = New System.Drawing.Point(320, 24)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(76, 13)
        Label4.TabIndex = 27
        Label4.Text = "PrePlayCursor:"
        '
        'Label6
        '
        Label6.AutoSize = True
        Label6.Location = New System.Drawing.Point(320, 40)
        Label6.Name = "Label6"
        Label6.Size = New System.Drawing.Size(81, 13)
        Label6.TabIndex = 29
        Label6.Text = "PreWriteCursor:"
        '
        'Label8
        '
        Label8.AutoSize = True
        Label8.Location = New System.Drawing.Point(320, 56)
        Label8.Name = "Label8"
        Label8.Size = New System.Drawing.Size(81, 13)
        Label8.TabIndex = 31
        Label8.Text = "PostPlayCursor:"
        '
        'Label10
        '
        Label10.AutoSize = True
        Label10.Location = New System.Drawing.Point(320, 72)
        Label10.Name = "Label10"
        Label10.Size = New System.Drawing.Size(86, 13)
        Label10.TabIndex = 33
        Label10.Text = "PostWriteCursor:"
        '
        'Label12
        '
        Label12.AutoSize = True
        Label12.Location = New System.Drawing.Point(320, 88)
        Label12.Name = "Label12"
        Label12.Size = New System.Drawing.Size(63, 13)
        Label12.TabIndex = 35
        Label12.Text = "NotifyIndex:"
        '
        'Label14
        '
        Label14.AutoSize = True
        Label14.Location = New System.Drawing.Point(320, 104)
        Label14.Name = "Label14"
        Label14.Size = New System.Drawing.Size(74, 13)
        Label14.TabIndex = 37
        Label14.Text = "NotifyPosition:"
        '
        'Label16
        '
        Label16.AutoSize = True
        Label16.Location = New System.Drawing.Point(320, 120)
        Label16.Name = "Label16"
        Label16.Size = New System.Drawing.Size(61, 13)
        Label16.TabIndex = 39
        Label16.Text = "Timestamp:"
        '
        'Label3
        '
        Label3.AutoSize = True
        Label3.Location = New System.Drawing.Point(320, 136)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(72, 13)
        Label3.TabIndex = 41
        Label3.Text = "WritePosition:"
        '
        'Label5
        '
        Label5.AutoSize = True
        Label5.Location = New System.Drawing.Point(320, 152)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(67, 13)
        Label5.TabIndex = 43
        Label5.Text = "CurrentTime:"
        '
        'btnResampler
        '
        Me.btnResampler.Location = New System.Drawing.Point(16, 136)
        Me.btnResampler.Name = "btnResampler"
        Me.btnResampler.Size = New System.Drawing.Size(75, 23)
        Me.btnResampler.TabIndex = 5
        Me.btnResampler.Text = "Resampler"
        Me.btnResampler.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(16, 168)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(264, 20)
        Me.TextBox1.TabIndex = 6
        Me.TextBox1.Text = "C:\Users\SampleUser\Desktop\testwav.wav"
        '
        'btnNote
        '
        Me.btnNote.Location = New System.Drawing.Point(16, 32)
        Me.btnNote.Name = "btnNote"
        Me.btnNote.Size = New System.Drawing.Size(48, 24)
        Me.btnNote.TabIndex = 9
        Me.btnNote.Text = "Note"
        Me.btnNote.UseVisualStyleBackColor = True
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(16, 8)
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(48, 20)
        Me.NumericUpDown1.TabIndex = 10
        Me.NumericUpDown1.Value = New Decimal(New Integer() {40, 0, 0, 0})
        '
        'btnStartStop
        '
        Me.btnStartStop.Location = New System.Drawing.Point(16, 96)
        Me.btnStartStop.Name = "btnStartStop"
        Me.btnStartStop.Size = New System.Drawing.Size(56, 24)
        Me.btnStartStop.TabIndex = 11
        Me.btnStartStop.Text = "Start"
        Me.btnStartStop.UseVisualStyleBackColor = True
        '
        'btnDispose
        '
        Me.btnDispose.Location = New System.Drawing.Point(80, 96)
        Me.btnDispose.Name = "btnDispose"
        Me.btnDispose.Size = New System.Drawing.Size(56, 23)
        Me.btnDispose.TabIndex = 13
        Me.btnDispose.Text = "Dispose"
        Me.btnDispose.UseVisualStyleBackColor = True
        '
        'lblPlayMinus
        '
        Me.lblPlayMinus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPlayMinus.Location = New System.Drawing.Point(88, 56)
        Me.lblPlayMinus.Name = "lblPlayMinus"
        Me.lblPlayMinus.Size = New System.Drawing.Size(56, 19)
        Me.lblPlayMinus.TabIndex = 16
        Me.lblPlayMinus.Text = "Play -1"
        Me.lblPlayMinus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPlayPlus
        '
        Me.lblPlayPlus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPlayPlus.Location = New System.Drawing.Point(88, 8)
        Me.lblPlayPlus.Name = "lblPlayPlus"
        Me.lblPlayPlus.Size = New System.Drawing.Size(56, 19)
        Me.lblPlayPlus.TabIndex = 17
        Me.lblPlayPlus.Text = "Play +1"
        Me.lblPlayPlus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPlay
        '
        Me.lblPlay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPlay.Location = New System.Drawing.Point(88, 32)
        Me.lblPlay.Name = "lblPlay"
        Me.lblPlay.Size = New System.Drawing.Size(56, 19)
        Me.lblPlay.TabIndex = 18
        Me.lblPlay.Text = "Play 0"
        Me.lblPlay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHit
        '
        Me.lblHit.AutoSize = True
        Me.lblHit.Location = New System.Drawing.Point(168, 8)
        Me.lblHit.Name = "lblHit"
        Me.lblHit.Size = New System.Drawing.Size(39, 13)
        Me.lblHit.TabIndex = 23
        Me.lblHit.Text = "Label1"
        '
        'btnET
        '
        Me.btnET.Location = New System.Drawing.Point(240, 8)
        Me.btnET.Name = "btnET"
        Me.btnET.Size = New System.Drawing.Size(56, 24)
        Me.btnET.TabIndex = 24
        Me.btnET.Text = "ET"
        Me.btnET.UseVisualStyleBackColor = True
        '
        'lblDbg1
        '
        Me.lblDbg1.AutoSize = True
        Me.lblDbg1.Location = New System.Drawing.Point(408, 8)
        Me.lblDbg1.Name = "lblDbg1"
        Me.lblDbg1.Size = New System.Drawing.Size(0, 13)
        Me.lblDbg1.TabIndex = 26
        '
        'lblDbg2
        '
        Me.lblDbg2.AutoSize = True
        Me.lblDbg2.Location = New System.Drawing.Point(408, 24)
        Me.lblDbg2.Name = "lblDbg2"
        Me.lblDbg2.Size = New System.Drawing.Size(0, 13)
        Me.lblDbg2.TabIndex = 28
        '
        'lblDbg3
        '
        Me.lblDbg3.AutoSize = True
        Me.lblDbg3.Location = New System.Drawing.Point(408, 40)
        Me.lblDbg3.Name = "lblDbg3"
        Me.lblDbg3.Size = New System.Drawing.Size(0, 13)
        Me.lblDbg3.TabIndex = 30
        '
        'lblDbg4
        '
        Me.lblDbg4.AutoSize = True
        Me.lblDbg4.Location = New System.Drawing.Point(408, 56)
        Me.lblDbg4.Name = "lblDbg4"
        Me.lblDbg4.Size = New System.Drawing.Size(0, 13)
        Me.lblDbg4.TabIndex = 32
        '
        'lblDbg5
        '
        Me.lblDbg5.AutoSize = True
        Me.lblDbg5.Location = New System.Drawing.Point(408, 72)
        Me.lblDbg5.Name = "lblDbg5"
        Me.lblDbg5.Size = New System.Drawing.Size(0, 13)
        Me.lblDbg5.TabIndex = 34
        '
        'lblDbg6
        '
        Me.lblDbg6.AutoSize = True
        Me.lblDbg6.Location = New System.Drawing.Point(408, 88)
        Me.lblDbg6.Name = "lblDbg6"
        Me.lblDbg6.Size = New System.Drawing.Size(0, 13)
        Me.lblDbg6.TabIndex = 36
        '
        'lblDbg7
        '
        Me.lblDbg7.AutoSize = True
        Me.lblDbg7.Location = New System.Drawing.Point(408, 104)
        Me.lblDbg7.Name = "lblDbg7"
        Me.lblDbg7.Size = New System.Drawing.Size(0, 13)
        Me.lblDbg7.TabIndex = 38
        '
        'lblDbg8
        '
        Me.lblDbg8.AutoSize = True
        Me.lblDbg8.Location = New System.Drawing.Point(408, 120)
        Me.lblDbg8.Name = "lblDbg8"
        Me.lblDbg8.Size = New System.Drawing.Size(0, 13)
        Me.lblDbg8.TabIndex = 40
        '
        'lblDbg9
        '
        Me.lblDbg9.AutoSize = True
        Me.lblDbg9.Location = New System.Drawing.Point(408, 136)
        Me.lblDbg9.Name = "lblDbg9"
        Me.lblDbg9.Size = New System.Drawing.Size(0, 13)
        Me.lblDbg9.TabIndex = 42
        '
        'lblDbg10
        '
        Me.lblDbg10.AutoSize = True
        Me.lblDbg10.Location = New System.Drawing.Point(408, 152)
        Me.lblDbg10.Name = "lblDbg10"
        Me.lblDbg10.Size = New System.Drawing.Size(0, 13)
        Me.lblDbg10.TabIndex = 44
        '
        'btnBrr
        '
        Me.btnBrr.Location = New System.Drawing.Point(16, 56)
        Me.btnBrr.Name = "btnBrr"
        Me.btnBrr.Size = New System.Drawing.Size(48, 24)
        Me.btnBrr.TabIndex = 45
        Me.btnBrr.Text = "BRR"
        Me.btnBrr.UseVisualStyleBackColor = True
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(240, 40)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(56, 23)
        Me.btnTest.TabIndex = 46
        Me.btnTest.Text = "Test"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'bttBrrEnc
        '
        Me.bttBrrEnc.Location = New System.Drawing.Point(240, 72)
        Me.bttBrrEnc.Name = "bttBrrEnc"
        Me.bttBrrEnc.Size = New System.Drawing.Size(56, 24)
        Me.bttBrrEnc.TabIndex = 47
        Me.bttBrrEnc.Text = "Brr Enc"
        Me.bttBrrEnc.UseVisualStyleBackColor = True
        '
        'frmTestSampleStream
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(544, 209)
        Me.Controls.Add(Me.bttBrrEnc)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.btnBrr)
        Me.Controls.Add(Me.lblDbg10)
        Me.Controls.Add(Label5)
        Me.Controls.Add(Me.lblDbg9)
        Me.Controls.Add(Label3)
        Me.Controls.Add(Me.lblDbg8)
        Me.Controls.Add(Label16)
        Me.Controls.Add(Me.lblDbg7)
        Me.Controls.Add(Label14)
        Me.Controls.Add(Me.lblDbg6)
        Me.Controls.Add(Label12)
        Me.Controls.Add(Me.lblDbg5)
        Me.Controls.Add(Label10)
        Me.Controls.Add(Me.lblDbg4)
        Me.Controls.Add(Label8)
        Me.Controls.Add(Me.lblDbg3)
        Me.Controls.Add(Label6)
        Me.Controls.Add(Me.lblDbg2)
        Me.Controls.Add(Label4)
        Me.Controls.Add(Me.lblDbg1)
        Me.Controls.Add(Label1)
        Me.Controls.Add(Me.btnET)
        Me.Controls.Add(Me.lblHit)
        Me.Controls.Add(Me.lblPlay)
        Me.Controls.Add(Me.lblPlayPlus)
        Me.Controls.Add(Me.lblPlayMinus)
        Me.Controls.Add(Me.btnDispose)
        Me.Controls.Add(Me.btnStartStop)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.btnNote)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.btnResampler)
        Me.Name = "frmTestSampleStream"
        Me.Text = "Test Sample Stream"
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnResampler As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents btnNote As System.Windows.Forms.Button
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnStartStop As System.Windows.Forms.Button
    Friend WithEvents btnDispose As System.Windows.Forms.Button
    Friend WithEvents lblPlayMinus As System.Windows.Forms.Label
    Friend WithEvents lblPlayPlus As System.Windows.Forms.Label
    Friend WithEvents lblPlay As System.Windows.Forms.Label
    Friend WithEvents lblHit As System.Windows.Forms.Label
    Friend WithEvents btnET As System.Windows.Forms.Button
    Friend WithEvents lblDbg1 As System.Windows.Forms.Label
    Friend WithEvents lblDbg2 As System.Windows.Forms.Label
    Friend WithEvents lblDbg3 As System.Windows.Forms.Label
    Friend WithEvents lblDbg4 As System.Windows.Forms.Label
    Friend WithEvents lblDbg5 As System.Windows.Forms.Label
    Friend WithEvents lblDbg6 As System.Windows.Forms.Label
    Friend WithEvents lblDbg7 As System.Windows.Forms.Label
    Friend WithEvents lblDbg8 As System.Windows.Forms.Label
    Friend WithEvents lblDbg9 As System.Windows.Forms.Label
    Friend WithEvents lblDbg10 As System.Windows.Forms.Label
    Friend WithEvents btnBrr As System.Windows.Forms.Button
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents bttBrrEnc As System.Windows.Forms.Button
End Class
End Namespace
