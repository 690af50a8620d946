Imports SMME.Forms

''' <summary>
''' Shows crash text in a modal window with buttons to copy it to the clipboard or close it;
''' ShowException creates, shows and disposes a new window on each call.
''' </summary>
Public Class frmCrash
    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        Clipboard.SetText(rtbCrash.Text)
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Public Overloads Shared Sub ShowException(ByVal Text As String)
        Dim CrashForm As New frmCrash
        CrashForm.rtbCrash.Text = Text
        ' Modal, so the caller waits until the window is closed.
        CrashForm.ShowDialog()
        ' A form shown with ShowDialog is not disposed when closed, so it is released here.
        CrashForm.Dispose()
    End Sub
End Class
