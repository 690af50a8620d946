Imports SMME.Interfaces

Namespace Controls
<System.Windows.Forms.Docking(System.Windows.Forms.DockingBehavior.Ask)> _
Public Class ctlProjectView
    Implements IProjectItemView

#Region "Private  fields"

    ''' <summary>
    ''' Declared WithEvents, so assigning a project through ProjectObject moves the ContentChanged
    ''' handler to that project, and assigning Nothing detaches it.
    ''' </summary>
    Private WithEvents _ProjectObject As Project.Project
    Private _IsLoaded As Boolean = False
    ''' <summary>
    ''' Empty until Load fills it, so a BeforeUnload that runs before Load saves nothing.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private Property AllTextBoxes() As TextBox() = New TextBox(-1) {}

#End Region

#Region "Properties"

#Region "Private properties"

    ''' <summary>
    ''' Holds the project that we will load when this control finishes loading
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Private Property ProjectToLoad() As Project.Project

#End Region

#Region "Public Properties"

#Region "Implementing properties defined by the Interfaces"

    ''' <summary>
    ''' The associated project.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ProjectObject() As SMME.Project.Project
        Get
            Return _ProjectObject
        End Get
        Set(ByVal value As SMME.Project.Project)
            _ProjectObject = value
        End Set
    End Property
    ''' <summary>
    ''' Signals when the project view has finished loading.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property IsLoaded() As Boolean
        Get
            Return _IsLoaded
        End Get
        Set(ByVal value As Boolean)
            _IsLoaded = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Redirects to the IProjectItemView.ProjectObject Property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ActiveItem() As Project.ProjectItem Implements Interfaces.IProjectItemView.ActiveItem
        Get
            Return ProjectObject
        End Get
    End Property

#End Region

#End Region

#Region "Event Handlers"

    Private Sub ctlProjectView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        TraceMethodStart("ctlProjectView.Load")
        ' This must come before Reset, because Reset calls BeforeUnload, which walks this array.
        AllTextBoxes = New TextBox() {Me.txtName, Me.txtAuthor, Me.txtBaseRom, Me.txtNotes}
        Reset()
        ' From here on LoadProject applies a project at once instead of storing it in
        ' ProjectToLoad.
        IsLoaded = True
        ' A project passed to LoadProject before Load is applied here. Only the last one passed
        ' survives, since each earlier call overwrote ProjectToLoad.
        If ProjectToLoad IsNot Nothing Then
            LoadProject(ProjectToLoad)
            ProjectToLoad = Nothing
        End If
        TraceMethodEnd()
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Unitializes the Project View to a state in which no Project is active.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        TraceMethodStart("ctlProjectView.Reset")
        ' Pending edits are written to the current project before it is dropped. Clearing the
        ' boxes first would lose them.
        BeforeUnload()
        ProjectObject = Nothing
        RefreshValuesFromProject()
        Me.txtName.Clear()
        Me.txtAuthor.Clear()
        Me.txtNotes.Clear()
        TraceMethodEnd()
    End Sub

    ''' <summary>
    ''' Loads the provided project and updates the project view to show the
    ''' current state of the project. If no project is provided, the project
    ''' view is initialized to the "no project is open" state.
    ''' </summary>
    ''' <param name="Project"></param>
    ''' <remarks></remarks>
    Public Sub LoadProject(ByVal Project As Project.Project)
        TraceMethodStart("ctlProjectView.LoadProject")
        If Me.IsLoaded Then
            ' Saves the old project's box values before the swap. After the swap they would be
            ' written into the new project.
            BeforeUnload()
            Me.ProjectObject = Project
            RefreshValuesFromProject()
        Else
            ' The boxes may not exist in a usable state yet, so the project waits for the Load
            ' handler.
            ProjectToLoad = Project
        End If
        TraceMethodEnd()
    End Sub

    ''' <summary>
    ''' Saves the values of all text boxes to the open project before
    ''' the project view loads a different project.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BeforeUnload()
        TraceMethodStart("ctlProjectView.BeforeUnload")
        If Me.ProjectObject IsNot Nothing Then
            ' Every box in this array needs a matching Case in SaveTextBoxValue, or the Case Else
            ' throws.
            For Each txt As TextBox In AllTextBoxes
                SaveTextBoxValue(txt)
            Next
        End If
        TraceMethodEnd()
    End Sub

    ''' <summary>
    ''' Used to load values from the open project into the project view's controls
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshValuesFromProject()
        If ProjectObject IsNot Nothing Then
            Me.txtName.Text = ProjectObject.Name
            Me.txtAuthor.Text = ProjectObject.Author
            Me.txtBaseRom.Text = ProjectObject.BaseRomPath
            Me.txtNotes.Text = ProjectObject.Notes

            ' txtBaseRom is not toggled here. It keeps the disabled state set in the designer.
            Me.txtName.Enabled = True
            Me.txtAuthor.Enabled = True
            Me.txtNotes.Enabled = True
        Else
            Me.txtName.Text = ""
            Me.txtAuthor.Text = ""
            Me.txtBaseRom.Text = ""
            Me.txtNotes.Text = ""

            Me.txtName.Enabled = False
            Me.txtAuthor.Enabled = False
            Me.txtNotes.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' It makes sense to tell the form about this!
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnChangeBaseRom(ByVal NewRomPath As String)
        Throw New NotImplementedException("Need to finish frmSmme.ChangeProjectBaseRom()")
    End Sub

    ''' <summary>
    ''' Reloads the view's values from the project.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshItemData() Implements Interfaces.IProjectItemView.RefreshItemData
        RefreshValuesFromProject()
    End Sub

    ''' <summary>
    ''' Default action - don't do anything
    ''' </summary>
    ''' <param name="sender">The Keyboard Manager which sent this event</param>
    ''' <param name="e">Information concerning the event</param>
    ''' <remarks></remarks>
    Sub NotifyKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Implements Interfaces.IProjectItemView.NotifyKeyDown
        ' By default, don't do anything.
    End Sub

    ''' <summary>
    ''' Default action - don't do anything
    ''' </summary>
    ''' <param name="sender">The Keyboard Manager which sent this event</param>
    ''' <param name="e">Information concerning the event</param>
    ''' <remarks></remarks>
    Sub NotifyKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Implements Interfaces.IProjectItemView.NotifyKeyUp
        ' By default, don't do anything.
    End Sub

#End Region

#Region "Private methods"
    ''' <summary>
    ''' Handles the Lost Focus event for all the project view's text boxes.
    ''' </summary>
    ''' <param name="sender">The text box that has lost focus.</param>
    ''' <param name="e">Ignored.</param>
    ''' <remarks>There isn't enough code here to warrant a separate function for each individual text box, so we just handle them all individually in this (the LostFocus) method.</remarks>
    Private Sub TextBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtName.LostFocus, txtAuthor.LostFocus, txtNotes.LostFocus, txtBaseRom.LostFocus
        ' Handles the base ROM box too, but a disabled control can't take focus. Its value is
        ' saved through BeforeUnload.
        If ProjectObject IsNot Nothing Then
            SaveTextBoxValue(DirectCast(sender, TextBox))
        End If
    End Sub

    ''' <summary>
    ''' Handles Key Down events for the project view's single-line text boxes.
    ''' </summary>
    ''' <param name="sender">The text box that received the key.</param>
    ''' <param name="e">Information about the key that was pressed.</param>
    ''' <remarks>Pressing Enter saves the text box's value.</remarks>
    Private Sub TextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtName.KeyDown, txtAuthor.KeyDown, txtBaseRom.KeyDown
        ' KeyData includes modifiers, so Shift+Enter or Ctrl+Enter does not match. txtNotes is not
        ' hooked, so Enter still adds a new line to the multiline notes.
        If e.KeyData = Keys.Enter Then
            If ProjectObject IsNot Nothing Then
                SaveTextBoxValue(DirectCast(sender, TextBox))
            End If
            ' Mark the key as handled
            e.Handled = True
            ' and keep it from reaching the text box.
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' Takes the provided text box and tries to figure out which property in the Project the value should be saved to
    ''' </summary>
    ''' <param name="tb">The text box that is being saved</param>
    ''' <remarks>There isn't enough code here to warrant a separate function for each individual text box, so we just handle them all in this method.</remarks>
    Private Sub SaveTextBoxValue(ByVal tb As TextBox)
        If ProjectObject IsNot Nothing Then
            ' Dispatch depends on the designer control names. Renaming a box in the designer sends
            ' it to Case Else, which throws.
            Select Case tb.Name
                Case "txtName"
                    If ProjectObject.Name <> txtName.Text Then
                        ' Project name has changed.
                        If ProjectObject.ValidateProjectName(txtName.Text) Then
                            ' Rename comes first, so the tree entry and the window title only
                            ' change after the project has taken the new name.
                            ProjectObject.Rename(txtName.Text)
                            ProjectObject.TreeViewItem.Text = txtName.Text
                            MainSmmeForm.UpdateTitle()
                            ProjectObject.IsDirty = True
                        Else
                            MsgBox("Invalid project name", MsgBoxStyle.Exclamation)
                            txtName.Text = ProjectObject.Name
                        End If
                    End If
                Case "txtAuthor"
                    If ProjectObject.Author <> txtAuthor.Text Then
                        ProjectObject.Author = txtAuthor.Text
                        ProjectObject.IsDirty = True
                    End If
                Case "txtBaseRom"
                    Dim fiOld As IO.FileInfo = If(String.IsNullOrEmpty(ProjectObject.BaseRomPath), Nothing, New IO.FileInfo(ProjectObject.BaseRomPath))
                    Dim fiNew As IO.FileInfo = If(String.IsNullOrEmpty(txtBaseRom.Text), Nothing, New IO.FileInfo(txtBaseRom.Text))
                    ' Full paths are compared case-insensitively. For example, "rom.smc" and
                    ' "ROM.SMC" in the same folder count as the same file, and so do a relative
                    ' path and the absolute path it resolves to.
                    If (fiOld Is Nothing) <> (fiNew Is Nothing) OrElse (fiOld IsNot Nothing AndAlso fiNew IsNot Nothing AndAlso fiOld.FullName.ToLower <> fiNew.FullName.ToLower) Then
                        ' Base ROM has changed.
                        DOCL("Base ROM changed", TraceCategories.Uncategorized)
                        ' An empty path clears the base ROM. Any other path must name an existing
                        ' file, or the box reverts.
                        If String.IsNullOrEmpty(txtBaseRom.Text) OrElse IO.File.Exists(txtBaseRom.Text) Then
                            If IsLoaded Then
                                OnChangeBaseRom(txtBaseRom.Text)
                            Else
                                ProjectObject.BaseRomPath = txtBaseRom.Text
                            End If
                        Else
                            MsgBox("ROM file not found", MsgBoxStyle.Exclamation)
                            txtBaseRom.Text = ProjectObject.BaseRomPath
                        End If
                    End If
                Case "txtNotes"
                    If ProjectObject.Notes <> txtNotes.Text Then
                        ProjectObject.Notes = txtNotes.Text
                        ProjectObject.IsDirty = True
                    End If
                Case Else
                    Throw New Exception("Unrecognized text box")
            End Select
        End If
    End Sub

    Private Sub ctlProjectView_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        TraceMethodStart("ctlProjectView.VisibleChanged")
        ' Only hiding does anything: the boxes' pending edits are saved to the project.
        If Me.Visible Then
        Else
            BeforeUnload()
        End If
        TraceMethodEnd()
    End Sub


    Private Sub btnBrowseBaseRom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowseBaseRom.Click
        If ProjectObject Is Nothing Then Return
        Using ofd As New OpenFileDialog
            Dim ProjectBaseRomPath As String = ProjectObject.BaseRomPath
            ' Opens in the current ROM's folder when it exists, otherwise in the last folder used
            ' for ROMs.
            If Not String.IsNullOrEmpty(ProjectBaseRomPath) AndAlso IO.Directory.Exists(IO.Path.GetDirectoryName(ProjectBaseRomPath)) Then
                ofd.InitialDirectory = IO.Path.GetDirectoryName(ProjectBaseRomPath)
            Else
                ofd.InitialDirectory = EEV(GlobalConfig.LastFolder_ROMs)
            End If
            ofd.Title = "Open ROM File"
            ofd.Filter = "ROM Files (*.smc;*.sfc)|*.smc;*.sfc|All Files (*.*)|*.*"
            ofd.FilterIndex = 0
            ofd.DefaultExt = "smc"
            If ofd.ShowDialog = Windows.Forms.DialogResult.OK AndAlso IO.File.Exists(ofd.FileName) Then
                GlobalConfig.LastFolder_ROMs = IO.Path.GetDirectoryName(ofd.FileName)
                ' This only fills the box. The project takes the path when the box value is saved,
                ' through BeforeUnload, LostFocus or Enter.
                txtBaseRom.Text = ofd.FileName
            End If
        End Using
    End Sub

    Private Sub OnProjectContentChanged(ByVal sender As Object, ByVal e As Project.ProjectContentChangedEventArgs) Handles _ProjectObject.ContentChanged
        ' Only changes to this project itself refresh the boxes, not changes to other items.
        ' Refreshing replaces the boxes' text with the project's values.
        If Me.ActiveItem IsNot Nothing AndAlso Me.ActiveItem Is e.Item Then
            RefreshValuesFromProject()
        End If
    End Sub
    Public Sub NotifyDeactivate() Implements Interfaces.IProjectItemView.NotifyDeactivate
    End Sub
#End Region
End Class
End Namespace
