Namespace Forms
Public Class frmAbout

    Private Sub OnFrmAboutLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        lblProductName.Text = Application.ProductName
        ' Puts the word Version in front of the application's version string.
        lblProductVersion.Text = String.Format("Version {0}", Application.ProductVersion)
        lblCopyright.Text = SmmeCopyright
    End Sub

    ''' <summary>
    ''' The address goes to OpenWithSystem, which opens it in the default browser.
    ''' </summary>
    Private Sub llGitPage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llGitPage.LinkClicked
        OpenWithSystem("https://git.example/smme-binaries/")
    End Sub

    Private Sub llDiscord_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llDiscord.LinkClicked
        ' Opens the community chat page through the same helper as the other link.
        OpenWithSystem("https://chat.example/smme-community")
    End Sub

End Class
End Namespace
