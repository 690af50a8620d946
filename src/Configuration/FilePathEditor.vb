' Lets a property grid edit a file path through an open-file dialog. The constructor picks the
' dialog filter from FilePathType, and for base ROMs also a start folder. EditValue then uses
' both, and for base ROMs it rejects files that fail the compatibility check and keeps the old
' value.
Imports System.Drawing.Design
Imports System.ComponentModel

Namespace Configuration
    Public Class FilePathEditor
        Inherits UITypeEditor

        Public Enum FilePathTypes
            Generic
            BaseRom
            Exe
        End Enum

        Public Property FilePathType As FilePathTypes
        Public Property FileFilter As String
        Public Property StartFolder As String

        Public Sub New()
            Me.New(FilePathTypes.Generic)
        End Sub

        ''' <summary>
        ''' StartFolder is read from GlobalConfig once, here, so a later change to the remembered
        ''' ROM folder does not reach an editor that already exists.
        ''' </summary>
        Public Sub New(FilePathType As FilePathTypes)
            Me.FilePathType = FilePathType
            Select Case Me.FilePathType
                Case FilePathTypes.BaseRom
                    FileFilter = "ROM Files (*.smc;*.sfc)|*.smc;*.sfc|All Files (*.*)|*.*"
                    StartFolder = GlobalConfig.LastFolder_ROMs
                Case FilePathTypes.Exe
                    FileFilter = "EXE Files (*.exe)|*.exe|All Files (*.*)|*.*"
                Case FilePathTypes.Generic
                    FileFilter = "All Files (*.*)|*.*"
                Case Else
                    FileFilter = "All Files (*.*)|*.*"
            End Select
        End Sub

        ''' <summary>
        ''' Modal shows the button that opens EditValue; with no component instance there is nothing
        ''' to edit, so no button appears.
        ''' </summary>
        Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
            If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
                Return UITypeEditorEditStyle.Modal
            End If

            Return UITypeEditorEditStyle.None
        End Function

        <RefreshProperties(RefreshProperties.All)>
        Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
            ' Without full context the call falls back to the base editor, which returns the value
            ' unchanged.
            If context Is Nothing OrElse provider Is Nothing OrElse context.Instance Is Nothing Then
                Return MyBase.EditValue(provider, value)
            End If

            Using ofd As OpenFileDialog = New OpenFileDialog
                With ofd
                    .Title = "Select " & context.PropertyDescriptor.DisplayName
                    .FileName = value
                    .Filter = FileFilter
                    ' The current file's folder wins over StartFolder. Exe and Generic editors
                    ' have no StartFolder, so with an empty value the dialog chooses its own
                    ' folder.
                    If Not String.IsNullOrEmpty(value) Then
                        .InitialDirectory = IO.Path.GetDirectoryName(value)
                    ElseIf Not String.IsNullOrEmpty(StartFolder) Then
                        .InitialDirectory = StartFolder
                    End If

                    If .ShowDialog = DialogResult.OK Then
                        Dim Valid = True

                        ' Only BaseRom paths are checked; a rejected file shows an error, and the
                        ' old value is returned just as on Cancel.
                        Select Case FilePathType
                            Case FilePathTypes.BaseRom
                                If Not SM.Verify.IsRomCompatible(.FileName) Then
                                    MsgBox("The selected file is not a compatible ROM file.", MsgBoxStyle.Critical, "ERROR")
                                    Valid = False
                                End If
                        End Select

                        If Valid Then
                            value = .FileName
                        End If
                    End If
                End With
            End Using

            Return value
        End Function
    End Class
End Namespace
