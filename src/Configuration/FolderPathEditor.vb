' Lets a property grid pick a folder through a folder browser, offering the editor only when a
' component instance is being edited.
Imports System.Drawing.Design
Imports System.ComponentModel

Namespace Configuration
    Public Class FolderPathEditor
        Inherits UITypeEditor

        Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
            If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
                Return UITypeEditorEditStyle.Modal
            End If

            Return UITypeEditorEditStyle.None
        End Function

        <RefreshProperties(RefreshProperties.All)>
        Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
            If context Is Nothing OrElse provider Is Nothing OrElse context.Instance Is Nothing Then
                Return MyBase.EditValue(provider, value)
            End If

            Using fbd As FolderBrowserDialog = New FolderBrowserDialog
                ' Environment variables are expanded, so a stored value like %USERPROFILE%\Music
                ' opens at the real folder. A confirmed pick is returned expanded, while Cancel
                ' returns the original text unchanged.
                fbd.SelectedPath = Environment.ExpandEnvironmentVariables(value)
                fbd.ShowNewFolderButton = True

                If fbd.ShowDialog = DialogResult.OK Then
                    value = fbd.SelectedPath
                End If
            End Using

            Return value
        End Function
    End Class
End Namespace
