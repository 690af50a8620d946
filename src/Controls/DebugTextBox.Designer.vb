Namespace Controls
    Partial Class DebugTextBox
        Inherits Control

        Private Sub InitializeComponent()

            Me.SuspendLayout()
            '
            'ctlDebugTextBox
            '
            Me.BackColor = System.Drawing.SystemColors.Window
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
