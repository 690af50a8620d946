' Main window of the editor: it holds the open project, keeps the project tree in step with it,
' and shows one editing view at a time for the selected tree node. Menu and toolbar clicks go to
' the cmd* methods, which run the unsaved-changes prompt (DirtyCheck) before the project is
' replaced, then call the New, Open, Save and Export routines. Selecting a node calls HandleView,
' which deactivates the current view, loads the node's item into the matching view and records it
' in the ActiveView/ActiveViewType pair; key routing and the GetActive* lookups read that pair.
' Events raised by the project (item added, removed or reverted, dirty state, save) update the
' tree, the view and the title. Window placement, last folders and the last selected node are kept
' in GlobalConfig between runs.
Imports System.Security.Permissions
Imports System.Text
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports SMME.Common
Imports SMME.Controls
Imports SMME.Configuration
Imports SMME.Exceptions
Imports SMME.Interfaces
Imports SMME.Project
Imports SMME.Formats
Imports SMME.SM
Imports SMME.NSPC

Namespace Forms
    ''' <summary>
    ''' Load stores the instance in the shared _MainForm, so other code can reach the main window
    ''' through MainForm.
    ''' </summary>
    Public Class frmSmme

#Region "Constants"

        ''' <summary>
        ''' Start of every window title; the Title property adds the dirty mark in front and the
        ''' project name after it.
        ''' </summary>
        Private Const TitleBase As String = "Super Metroid Music Editor"
        Public Const KeepFocusOnProjectTree As Boolean = False
        Public Const AutoSaveAfterSoundFileImport As Boolean = False

#End Region

#Region "Classwide Private Fields"

        ''' <summary>
        ''' Set in the Load handler and returned by MainForm; it is Nothing until the form has
        ''' loaded.
        ''' </summary>
        Private Shared _MainForm As frmSmme
        ''' <summary>
        ''' Declared WithEvents, so assigning a new project through the Project property detaches
        ''' the Handles _Project.* handlers from the old project and attaches them to the new one.
        ''' Nothing means no project is open.
        ''' </summary>
        Dim WithEvents _Project As Project.Project
        Private _SavedPianoRollZoom As Double = 1
        Private _IsFormClosing As Boolean = False
        ''' <summary>
        ''' Used only by the obsolete busy form methods: created by the first CreateBusyForm and set
        ''' back to Nothing by DestroyBusyForm.
        ''' </summary>
        <Obsolete("Don't use busy form. Use worker form")> Dim _BusyForm As frmBusy = Nothing
        Dim _ExportThread As System.Threading.Thread = Nothing
        ''' <summary>
        ''' Help viewer started by cmdHelpContents. It is brought to the front while it runs and
        ''' closed or killed when the form closes.
        ''' </summary>
        Dim _HelpProcess As Process = Nothing
        ''' <summary>
        ''' The pattern view's own tool strip, cached on first use by SwitchOnPatternView so that
        ''' the same strip is moved in and out of the main tool strip panel.
        ''' </summary>
        Dim _PatternViewToolStrip As ToolStrip

#End Region

#Region "Private Instance Fields"

        ''' <summary>
        ''' ActiveView and ActiveViewType are set together by each SwitchOn* method and cleared
        ''' together by SwitchOffActiveView. Code that reads one of them assumes the other matches.
        ''' </summary>
        Dim _ActiveView As Control
        Dim _ActiveViewType As ViewTypes = ViewTypes.None

#End Region

#Region "Constructors"

        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
        End Sub

#End Region

#Region "Instance Methods"

        'Shouldn't be here, because of events!!
        Private Sub frmSmme_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Published first, so code run during the rest of startup can already reach this form
            ' through MainForm.
            _MainForm = Me
            IsFormClosing = False
            MainForm_Init()
            ' Menus are set for the no-project state first; once a project opens, the
            ' ProjectOpened handler runs MenuCheck again.
            MenuCheck()

            CheckStartupAction()

            TestInit()

            UpdateTitle()

            ' Runs last, so the node selected in the previous session is looked up in the tree
            ' that the startup project has just filled. The closing handler stored this path.
            SelectNodePath(ProjectTreeView.tvProjectTree, GlobalConfig.LastProjectItem)
        End Sub

        Private Sub frmSmme_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
            ' DirtyCheck returns False when the user cancels or abandons the Save As dialog.
            ' Cancelling the close at this point leaves the project, threads and config untouched.
            If Not Me.DirtyCheck() Then
                e.Cancel = True
                Return
            Else
                IsFormClosing = True
                ' The placement string is taken while the form still has its final state and size;
                ' LoadFormSize reads it back at the next start.
                GlobalConfig("FormSize") = SaveFormSize()

                ' A running export thread is aborted and given up to 5000 ms to finish. If it is
                ' still alive after that, the exception ends this handler before the config is
                ' saved.
                If ExportThread IsNot Nothing AndAlso (ExportThread.ThreadState = System.Threading.ThreadState.Running OrElse ExportThread.IsAlive) Then
                    ExportThread.Abort()
                    If Not ExportThread.Join(5000) Then Throw New Exception("Couldn't abort export thread")
                End If

                If DebugWindow IsNot Nothing Then
                    DebugWindow.Close()
                    DebugWindow = Nothing
                End If

                If HelpProcess IsNot Nothing AndAlso Not HelpProcess.HasExited Then
                    ' CloseMainWindow only asks the viewer to close. When it returns False, the
                    ' process is killed and the reference is dropped.
                    If Not HelpProcess.CloseMainWindow() Then
                        DOCL("Couldn't close help process. Killing...", TraceCategories.Threads)
                        HelpProcess.Kill()
                        HelpProcess = Nothing
                    End If
                End If

                If ProjectTreeView.tvProjectTree.SelectedNode IsNot Nothing Then
                    GlobalConfig.LastProjectItem = ProjectTreeView.tvProjectTree.SelectedNode.FullPath
                End If

                ' Saved after the form size and the last node path have been stored, so both reach
                ' disk in one write.
                GlobalConfig.Save()

                ' The active view is told it is being deactivated only after the config has been
                ' saved.
                If ActiveView IsNot Nothing Then CType(ActiveView, IProjectItemView).NotifyDeactivate()
            End If
        End Sub

        Private Sub frmSmme_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
            ' FormClosed fires only when the close was not cancelled, so temporary files are
            ' deleted only when the program really ends.
            DeleteTempFiles()
        End Sub

        Private Sub MainForm_Init()
            ' The update check at startup is silent, so a failed check or an up-to-date version
            ' shows no message box.
            LoadFormSize(CStr(GlobalConfig("FormSize")))
            If GlobalConfig("CheckForUpdates") = True Then CheckForUpdates(True)
        End Sub

        Private Sub CheckStartupAction()
            ' GetCommandLineArgs puts the program path at index 0, so the first user argument is
            ' index 1. A first argument that is not an existing file falls through to a new
            ' project.
            Dim Args() As String = System.Environment.GetCommandLineArgs()
            If Args.Length > 1 AndAlso File.Exists(Args(1)) Then
                ' A refused file leaves the program at its main window with no project.
                OpenProject(Args(1))
            Else
                ' cmdNew runs the dirty check, which passes at once because no project is open
                ' yet, and then the base ROM check before creating a project.
                cmdNew()
            End If
        End Sub

        Private Sub LoadFormSize(StateString As String)
            ' The saved string is comma separated: "1,screen" for maximized or
            ' "2,x,y,width,height" for normal. Spaces are removed and empty parts dropped, so "2,
            ' 10,,20,800,600" becomes five parts. Val reads only a leading number, so a
            ' non-numeric part becomes 0.
            Dim VStringSplit() As String = StateString.Replace(" ", "").Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            If VStringSplit.Length < 1 Then Exit Sub
            Dim WindowState As Integer = CInt(Val(VStringSplit(0)))
            Dim ScreenIndex As Integer
            Dim TargetScreen As Screen
            ' State 0, or any value other than 1 and 2, keeps the designer's placement.
            Select Case WindowState
                Case 0
                    Exit Sub
                Case 1
                    ' Moving the window onto the target screen's working area before maximizing
                    ' makes it maximize on that screen. An index beyond the screens now attached
                    ' skips the move, and the window maximizes where it is. Example: "1,1" with
                    ' two screens targets Screen.AllScreens(1).
                    If VStringSplit.Length >= 2 Then
                        ScreenIndex = CInt(Val(VStringSplit(1)))
                        If ScreenIndex <= Screen.AllScreens.Length - 1 Then
                            TargetScreen = Screen.AllScreens(ScreenIndex)
                            Me.Location = TargetScreen.WorkingArea.Location
                            Me.Size = TargetScreen.WorkingArea.Size
                        End If
                    End If
                    Me.WindowState = FormWindowState.Maximized
                Case 2
                    ' Fewer than five parts leaves the placement unchanged. With
                    ' "2,100,50,800,600" the window is restored to normal at (100,50) with size
                    ' 800x600.
                    If VStringSplit.Length >= 5 Then
                        Dim NewX As Integer = CInt(Val(VStringSplit(1)))
                        Dim NewY As Integer = CInt(Val(VStringSplit(2)))
                        Dim NewW As Integer = CInt(Val(VStringSplit(3)))
                        Dim NewH As Integer = CInt(Val(VStringSplit(4)))
                        Me.WindowState = FormWindowState.Normal
                        Me.Location = New Point(NewX, NewY)
                        Me.Size = New Size(NewW, NewH)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Builds the string that LoadFormSize parses. Any state other than maximized, minimized
        ''' included, takes the "2" branch and stores the current location and size.
        ''' </summary>
        Private Function SaveFormSize() As String
            Dim VStringList As New List(Of String)
            If Me.WindowState = FormWindowState.Maximized Then
                VStringList.Add("1")
                Dim Index As Integer = Globals.ControlToScreenIndex(Me)
                ' When ControlToScreenIndex returns -1, only "1" is written, and LoadFormSize then
                ' maximizes without moving the window.
                If Index <> -1 Then VStringList.Add(Index.ToString)
            Else
                VStringList.Add("2")
                VStringList.Add(CStr(Me.Location.X))
                VStringList.Add(CStr(Me.Location.Y))
                VStringList.Add(CStr(Me.Size.Width))
                VStringList.Add(CStr(Me.Size.Height))
            End If
            Return String.Join(",", VStringList.ToArray)
        End Function

        Private Sub TestInit()
            ' The debug menu is hidden on every start.
            miDebug.Visible = False
        End Sub

        Private Function DirtyCheck() As Boolean
            ' Edits still held in the project view are pushed into the project first, so that
            ' IsDirty takes them into account.
            ProjectView.BeforeUnload()
            Select Case IsDirty
                Case True
                    ' MsgBoxStyle.AbortRetryIgnore (2) Or OkCancel (1) gives 3, the value of
                    ' YesNoCancel, so the dialog shows Yes, No and Cancel. Yes returns whatever
                    ' SaveProjectAs returns, so abandoning its file dialog also stops the caller.
                    ' No lets the caller discard the changes, and Cancel or any other result stops
                    ' it.
                    Select Case MsgBox("You have unsaved changes. Save now?", MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "Unsaved Changes")
                        Case MsgBoxResult.Yes
                            Return SaveProjectAs()
                        Case MsgBoxResult.No
                            Return True
                        Case MsgBoxResult.Cancel
                            Return False
                        Case Else
                            Return False
                    End Select
                Case False
                    ' With no project, or no unsaved changes, the caller may go ahead without a
                    ' prompt.
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Returns True only once the stored base ROM path names an existing file that
        ''' Verify.IsRomCompatible accepts, and that path is then saved. A refused path is cleared
        ''' and saved as empty, so the next check starts from the "not set" case.
        ''' </summary>
        Private Function BaseRomCheck() As Boolean
            Dim RomPath As String = GlobalConfig.BaseRomPath

            Do
                ' FirstTime is judged from the path at the top of each pass. An empty path gets a
                ' plain notice before browsing. A missing or incompatible file gets a Yes/No
                ' prompt, and No leaves the loop, which returns False.
                Dim FirstTime As Boolean = (RomPath = "")
                Dim Exists As Boolean = File.Exists(RomPath)
                Dim IsCompatible As Boolean = If(Exists, Verify.IsRomCompatible(RomPath), False)
                If Exists AndAlso IsCompatible Then
                    GlobalConfig.BaseRomPath = RomPath
                    GlobalConfig.Save()
                    Return True
                Else
                    RomPath = ""
                    GlobalConfig.BaseRomPath = RomPath
                    GlobalConfig.Save()
                End If
                If FirstTime Then
                    MsgBox("Default base ROM not set." & vbNewLine & "Please browse to a compatible Super Metroid ROM file in the next window.", vbInformation, Nothing)
                Else
                    If Not Exists Then
                        If MsgBox("Default base ROM not found." & vbNewLine & _
                               "You must provide a compatible ROM file before you can create a project." & vbNewLine & _
                               "Would you like to browse for a base ROM file?.", vbCritical Or vbYesNo, _
                              Nothing) = MsgBoxResult.No Then
                            Exit Do
                        End If
                    ElseIf Not IsCompatible Then
                        If MsgBox("This ROM file is not compatible with SMME." & vbNewLine & _
                               "You must provide a compatible ROM file before you can create a project." & vbNewLine & _
                               "Would you like to browse for a base ROM file?.", vbCritical Or vbYesNo) = MsgBoxResult.No Then
                            Exit Do
                        End If
                    End If
                End If

                ' RomPath, as it stands after the browse call, is checked again on the next pass.
                ' Cancelling the browse returns False at once.
                If Not Config.BrowseForBaseRom(RomPath) Then
                    MsgBox("Canceled browsing for ROM file." & vbNewLine & _
                           "You must provide a compatible ROM file before you can create a project.", vbInformation, Nothing)
                    Return False
                End If
            Loop
            Return False
        End Function


#Region "Loading/Closing/Saving"

        Public Function SaveProjectAs() As Boolean
            ' Runs before the dialog opens, so the saved file includes edits still held in the
            ' project view.
            ProjectView.BeforeUnload()
            Using sfd As New SaveFileDialog
                sfd.Title = "Save Project As"
                sfd.Filter = "SMME Project Files (*.SmmeProj)|*.SmmeProj|All Files (*.*)|*.*"
                sfd.FilterIndex = 0
                sfd.DefaultExt = "SmmeProj"

                ' The dialog opens in the project's own folder when that folder exists, otherwise
                ' in the last project folder from the config, passed through EEV.
                If (Project.ProjectFolder IsNot Nothing AndAlso Not String.IsNullOrEmpty(Project.ProjectFolder)) _
                   AndAlso Directory.Exists(Project.ProjectFolder) Then
                    sfd.InitialDirectory = Project.ProjectFolder
                Else
                    sfd.InitialDirectory = EEV(GlobalConfig.LastFolder_Projects)
                End If

                ' A new project that already has a name offers that name. A saved project offers
                ' its current file name.
                If Project.IsNew AndAlso Project.NameSet Then
                    If Project.NameSet Then
                        sfd.FileName = Project.Name
                    End If
                ElseIf Project.ProjectFilename IsNot Nothing AndAlso Not String.IsNullOrEmpty(Project.ProjectFilename) Then
                    sfd.FileName = Project.ProjectFilename
                End If

                If sfd.ShowDialog = DialogResult.OK Then
                    GlobalConfig.LastFolder_Projects = Path.GetDirectoryName(sfd.FileName)
                    ' An unnamed new project takes the chosen file name, without extension, as its
                    ' name when ValidateProjectName accepts it. The title is refreshed and a
                    ' content change is raised so that views show the new name. A rejected name
                    ' keeps the old one, and the save still goes ahead.
                    If Project.IsNew AndAlso Not Project.NameSet Then
                        Dim NewProjectName As String = Path.GetFileNameWithoutExtension(sfd.FileName)
                        If Project.ValidateProjectName(NewProjectName) Then
                            Project.Rename(NewProjectName, True)
                            MainSmmeForm.UpdateTitle()
                            Project.RaiseContentChanged()
                        End If
                    End If

                    ' SaveProject(Path) returns True after the call, so errors inside
                    ' Project.SaveProject reach the caller as their own exceptions.
                    If Not SaveProject(sfd.FileName) Then
                        Throw New Exception("Error saving project")
                    End If
                Else
                    ' Nothing was saved: the unsaved-changes prompt must not go on to close.
                    Return False
                End If
            End Using
            Return True
        End Function

        Public Function SaveProject() As Boolean
            ' A new project has no file yet, so it takes the Save As route, which asks for a path.
            If Project Is Nothing OrElse Project.IsNew Then
                Return SaveProjectAs()
            Else
                Return SaveProject(Project.ProjectFilePath)
            End If
        End Function

        Public Function SaveProject(Path As String) As Boolean
            Project.SaveProject(Path)
            Return True
        End Function

        Public Sub NewProject()
            ' Without an existing, compatible base ROM no project is created, and the current
            ' state is kept.
            If Not BaseRomCheck() Then Exit Sub
            splProject.Visible = True
            ' The Project setter rebuilds the tree. The ProjectOpened handler then refreshes
            ' menus, title and views.
            Project = SMME.Project.Project.NewProject(GlobalConfig.BaseRomPath)
            RaiseEvent ProjectOpened(Me, EventArgs.Empty)
        End Sub

        Public Sub NewProjectFromSpc()
            ' The file dialog and the import run in ImportSpcSubproc. A cancelled dialog or a
            ' Nothing result keeps the current project.
            If Not ImportSpcSubproc() Then Exit Sub
            ProjectTreeView.ExpandNodePathsFromProject()
            HandleView()
            RaiseEvent ProjectOpened(Me, EventArgs.Empty)
        End Sub

        Public Sub NewProjectFromSpc(ByVal Path As String)
            If Not ImportSpcSubproc(Path) Then Exit Sub
            HandleView()
            RaiseEvent ProjectOpened(Me, EventArgs.Empty)
        End Sub

        Public Sub OpenProject()

            ' OpenProjectSubproc returns False for a cancelled dialog, a missing base ROM, invalid
            ' data or a Nothing result, and the current project then stays open.
            If Not OpenProjectSubproc() Then Exit Sub

            ' The node that was selected when the project was saved is reselected before
            ' HandleView reads the selection, so that item's view opens.
            If Not String.IsNullOrEmpty(Project.LastNodePath) Then
                ProjectTreeView.SelectNodePath(Project.LastNodePath)
            End If
            ' Restores the tree expansion stored with the project (see FlushExpandedNodes).
            ProjectTreeView.ExpandNodePathsFromProject()
            HandleView()
            RaiseEvent ProjectOpened(Me, EventArgs.Empty)
        End Sub

        Public Sub OpenProject(Path As String)
            If Not OpenProjectSubproc(Path) Then Exit Sub
            If Not String.IsNullOrEmpty(Project.LastNodePath) Then
                ProjectTreeView.SelectNodePath(Project.LastNodePath)
            End If
            HandleView()
            RaiseEvent ProjectOpened(Me, EventArgs.Empty)
        End Sub

        Private Function OpenProjectSubproc() As Boolean
            Using ofd As New OpenFileDialog
                ofd.Title = "Open Project"
                ofd.Filter = "SMME Project Files (*.SmmeProj)|*.SmmeProj|All Files (*.*)|*.*"
                ofd.FilterIndex = 0
                ofd.DefaultExt = "SmmeProj"
                ofd.InitialDirectory = EEV(GlobalConfig.LastFolder_Projects)
                If ofd.ShowDialog = DialogResult.OK Then
                    ' The last project folder is remembered only when a file is chosen.
                    GlobalConfig.LastFolder_Projects = Path.GetDirectoryName(ofd.FileName)
                    Return OpenProjectSubproc(ofd.FileName)
                Else
                    Return False
                End If
            End Using
        End Function

        Private Function OpenProjectSubproc(Path As String) As Boolean
            Dim prj As Project.Project
            ' Only BaseRomException and InvalidDataException become message boxes. Any other
            ' exception from OpenProject reaches the caller, with the current project still
            ' assigned.
            Try
                prj = SMME.Project.Project.OpenProject(Path)
            Catch ex As BaseRomException
                MsgBox("Orignal base ROM not found." & vbNewLine & "Project opening canceled.", MsgBoxStyle.Critical, "ERROR")
                Return False
            Catch ex As InvalidDataException
                MsgBox(ex.Message, MsgBoxStyle.Critical, "ERROR")
                Return False
            End Try
            ' Nothing from Project.Project.OpenProject leaves the current project in place.
            If prj Is Nothing Then Return False
            Project = prj
            Return True
        End Function

        Private Function ImportSpcSubproc() As Boolean
            Using ofd As New OpenFileDialog
                ofd.Title = "Import SPC File"
                ofd.Filter = "SPC Files (*.spc)|*.spc|All Files (*.*)|*.*"
                ofd.FilterIndex = 0
                ofd.DefaultExt = "spc"
                ofd.InitialDirectory = EEV(GlobalConfig.LastFolder_SPCFiles)
                If ofd.ShowDialog = DialogResult.OK Then
                    ' The last SPC folder is remembered only when a file is chosen.
                    GlobalConfig.LastFolder_SPCFiles = Path.GetDirectoryName(ofd.FileName)
                    Return ImportSpcSubproc(ofd.FileName)
                Else
                    Return False
                End If
            End Using
        End Function

        Private Function ImportSpcSubproc(Path As String) As Boolean
            ' Exceptions from NewProjectFromSpcFile are not caught here; they reach the menu
            ' handler.
            Dim prj As Project.Project = SMME.Project.Project.NewProjectFromSpcFile(Path)
            If prj Is Nothing Then Return False
            Project = prj
            Return True
        End Function

        ''' <summary>
        ''' Returns False only when the unsaved-changes prompt stops the close. With no project open
        ''' it returns True and raises no event.
        ''' </summary>
        Public Function CloseProject() As Boolean
            If Project IsNot Nothing Then
                If Not DirtyCheck() Then
                    Return False
                End If
                ' The active view is deactivated while its item still belongs to the project,
                ' before the project reference is dropped.
                SwitchOffActiveView()
                splProject.Visible = False
                Project = Nothing
                Me.Invalidate()
                RaiseEvent ProjectClosed(Me, EventArgs.Empty)
            End If
            Return True
        End Function

        ''' <summary>
        ''' With AutoEvents set, events are added to a deep copy made by MakeDeepCopy2, so the open
        ''' project and its dirty state are left as they are. Otherwise the same project instance is
        ''' exported.
        ''' </summary>
        Private Function PreProcessProject(Project As Project.Project, Options As Project.Project.ExportOptions) As Project.Project
            If Options.AutoEvents Then
                Dim pr As Project.Project = Project.MakeDeepCopy2(True)
                pr.AutoAddEvents()
                Return pr
            Else
                Return Project
            End If
        End Function

        Public Sub ExportRom()
            If Project IsNot Nothing Then ExportRom(Project)
        End Sub

        Public Sub ExportRom(prj As Project.Project)
            ' Options are read from the configuration on each call. Warnings are checked on the
            ' project that will actually be exported, auto-added events included, and before the
            ' file dialog opens, so leaving the warnings dialog without Ignore shows no file
            ' dialog.
            Dim Options As Project.Project.ExportOptions = SMME.Project.Project.ExportOptions.FromConfig
            Dim prj2 As Project.Project = PreProcessProject(prj, Options)
            If Not Options.SupressWarnings Then
                If Not CheckForWarnings(prj2) Then Exit Sub
            End If

            Using sfd As New SaveFileDialog
                sfd.Title = "Export ROM"
                sfd.Filter = "ROM Files (*.smc;*.sfc)|*.smc;*.sfc|All files (*.*)|*.*"
                sfd.FilterIndex = 0
                sfd.DefaultExt = "smc"
                sfd.InitialDirectory = EEV(GlobalConfig.LastFolder_Export)
                If sfd.ShowDialog <> DialogResult.OK Then Return

                GlobalConfig.LastFolder_Export = Path.GetDirectoryName(sfd.FileName)
                ' Export failures are shown in a message box and not rethrown. The last export
                ' folder has already been updated by then.
                Try
                    prj2.ExportRom(sfd.FileName, Options)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Exporting ROM")
                End Try
            End Using
        End Sub

        Public Sub ExportIps()
            If Project IsNot Nothing Then ExportIps(Project)
        End Sub

        Public Sub ExportIps(prj As Project.Project)
            ' Same order as ExportRom: options, preprocessing, warnings, file dialog, then the
            ' export, with errors shown as a message.
            Dim Options As Project.Project.ExportOptions = SMME.Project.Project.ExportOptions.FromConfig
            Dim prj2 As Project.Project = PreProcessProject(prj, Options)
            If Not Options.SupressWarnings Then
                If Not CheckForWarnings(prj2) Then Exit Sub
            End If

            Using sfd As New SaveFileDialog
                sfd.Title = "Export IPS File"
                sfd.Filter = "IPS Files (*.ips)|*.ips|All files (*.*)|*.*"
                sfd.FilterIndex = 0
                sfd.DefaultExt = "ips"
                sfd.InitialDirectory = EEV(GlobalConfig.LastFolder_Export)
                If sfd.ShowDialog <> DialogResult.OK Then Return

                GlobalConfig.LastFolder_Export = Path.GetDirectoryName(sfd.FileName)
                Try
                    prj2.ExportIps(sfd.FileName, Options)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Exporting IPS")
                End Try
            End Using
        End Sub

#End Region

        Public Sub UpdateTitle()
            ' Title is rebuilt from the dirty flag and the project name on each call.
            Me.Text = Title
        End Sub

        ''' <summary>
        ''' Keys holds the full key data, so Pause with a modifier does not match and goes to the
        ''' active view. A True result tells the KeyDown handler that the key was consumed.
        ''' </summary>
        Private Function ProcessKeys(Keys As Keys) As Boolean
            Select Case Keys
                Case Keys.Pause
                    System.Diagnostics.Debugger.Break()
                    Return True
                Case Else
                    Return SendKeysToActiveView(Keys)
            End Select
        End Function

        Private Function SendKeysToActiveView(Keys As Keys) As Boolean
            If ActiveView Is Nothing Then Return False
            ' A view that does not implement IKeyProcessor never consumes keys.
            If Not IsObjectExactTypeOrInheritedFromType(Of IKeyProcessor)(ActiveView) Then Return False
            Return CType(ActiveView, IKeyProcessor).ProcessKeys(Keys)
        End Function

        ''' <summary>
        ''' True when the node's item is the one the active view shows: same view type and same
        ''' FullItemPath. Paths are compared rather than references. Nodes with no item, and items
        ''' that map to no view (folders, sheets), give False.
        ''' </summary>
        Public Function IsNodesViewActive(ByVal Node As TreeNode) As Boolean
            Dim CurrentType As ViewTypes
            Dim ProjectItem As ProjectItem = CType(Node.Tag, ProjectItem)
            If ProjectItem Is Nothing Then Return False
            CurrentType = ProjectItemTypeToViewType(ProjectItem.ItemType)
            If CurrentType = ViewTypes.None Then Return False
            If ActiveViewType <> ProjectItemTypeToViewType(ProjectItem.ItemType) Then Return False
            Dim ActiveItem As ProjectItem = GetActiveViewProjectItem()
            If ActiveItem Is Nothing Then Return False
            Return ProjectItem.FullItemPath = ActiveItem.FullItemPath
        End Function

        Public Function ProjectItemTypeToViewType(ByVal ProjectItemType As ProjectItemTypes) As ViewTypes
            ' Folder nodes, sheets and invalid items map to None, so selecting them opens no view.
            Select Case ProjectItemType
                Case ProjectItemTypes.Collection : Return ViewTypes.Collection
                Case ProjectItemTypes.SongsFolder : Return ViewTypes.None
                Case ProjectItemTypes.InstrumentsFolder : Return ViewTypes.None
                Case ProjectItemTypes.SoundFilesFolder : Return ViewTypes.None
                Case ProjectItemTypes.Instrument : Return ViewTypes.Instrument
                Case ProjectItemTypes.Pattern : Return ViewTypes.Pattern
                Case ProjectItemTypes.Project : Return ViewTypes.Project
                Case ProjectItemTypes.Sheet : Return ViewTypes.None
                Case ProjectItemTypes.Song : Return ViewTypes.Song
                Case ProjectItemTypes.SoundFile : Return ViewTypes.SoundFile
                Case ProjectItemTypes.Invalid : Return ViewTypes.None
                Case Else : Return ViewTypes.None
            End Select
        End Function

        Public Function ViewTypeToControl(ByVal ViewType As ViewTypes) As Control
            Select Case ViewType
                Case ViewTypes.Collection : Return CollectionView
                Case ViewTypes.Instrument : Return InstrumentView
                Case ViewTypes.Pattern : Return PatternView
                Case ViewTypes.Project : Return ProjectView
                Case ViewTypes.Song : Return SongView
                Case ViewTypes.SoundFile : Return SoundFileView
                Case ViewTypes.None : Return Nothing
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' The pattern view holds either a pattern or a whole sheet, and its Mode decides which
        ''' item is returned. A sheet can therefore be active even though sheets have no view type
        ''' of their own.
        ''' </summary>
        Public Function GetActiveViewProjectItem() As ProjectItem
            If ActiveView IsNot Nothing Then
                Select Case ActiveViewType
                    Case ViewTypes.Collection : Return CollectionView.ProjectCollection
                    Case ViewTypes.Instrument : Return InstrumentView.Instrument
                    Case ViewTypes.Pattern
                        Select Case PatternView.Mode
                            Case ctlPatternView.Modes.Pattern : Return PatternView.ProjectPattern
                            Case ctlPatternView.Modes.Sheet : Return PatternView.ProjectSheet
                            Case Else : Return Nothing
                        End Select
                    Case ViewTypes.Project : Return ProjectView.ProjectObject
                    Case ViewTypes.Song : Return SongView.ProjectSong
                    Case ViewTypes.SoundFile : Return SoundFileView.SoundFile
                    Case ViewTypes.None : Return Nothing
                    Case Else : Return Nothing
                End Select
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' The project's list is replaced, not merged, with the tree's currently expanded node
        ''' paths. OnProjectBeforeSave calls this so the saved file holds the expansion that
        ''' OpenProject later restores.
        ''' </summary>
        Private Sub FlushExpandedNodes()
            If Project IsNot Nothing AndAlso ProjectTreeView IsNot Nothing Then
                Dim NodesList As String() = ProjectTreeView.GetExpandedNodePaths
                Project.ExpandedNodes.Clear()
                Project.ExpandedNodes.AddRange(NodesList)
            End If
        End Sub

#End Region

#Region "Functions"

        ''' <summary>
        ''' Starts at the active view's item and climbs ParentItem until it reaches a collection.
        ''' The walk returns Nothing at the top of the chain, or when an item's parent is the item
        ''' itself. For example, with a pattern open, the first collection among its ancestors is
        ''' returned.
        ''' </summary>
        Public Function GetActiveCollection() As Project.Collection
            Dim ActiveProjectItem As ProjectItem = GetActiveViewProjectItem()
            Dim OriginalActiveProjectItem As ProjectItem = ActiveProjectItem
            While True
                If ActiveProjectItem.ItemType = ProjectItemTypes.Collection Then
                    Return DirectCast(ActiveProjectItem, Project.Collection)
                Else
                    ActiveProjectItem = ActiveProjectItem.ParentItem
                    If ActiveProjectItem Is Nothing OrElse ActiveProjectItem Is OriginalActiveProjectItem Then Return Nothing
                    OriginalActiveProjectItem = ActiveProjectItem
                End If
            End While
        End Function

        ''' <summary>
        ''' Same upward walk as GetActiveCollection, stopping at the first Song.
        ''' </summary>
        Public Function GetActiveSong() As Project.Song
            Dim ActiveProjectItem As ProjectItem = GetActiveViewProjectItem()
            Dim OriginalActiveProjectItem As ProjectItem = ActiveProjectItem
            While True
                If ActiveProjectItem.ItemType = ProjectItemTypes.Song Then
                    Return DirectCast(ActiveProjectItem, Project.Song)
                Else
                    ActiveProjectItem = ActiveProjectItem.ParentItem
                    If ActiveProjectItem Is Nothing OrElse ActiveProjectItem Is OriginalActiveProjectItem Then Return Nothing
                    OriginalActiveProjectItem = ActiveProjectItem
                End If
            End While
        End Function

        ''' <summary>
        ''' Same upward walk, stopping at the first Sheet; with the pattern view in sheet mode, the
        ''' active item is already that sheet.
        ''' </summary>
        Public Function GetActiveSheet() As Project.Sheet
            Dim ActiveProjectItem As ProjectItem = GetActiveViewProjectItem()
            Dim OriginalActiveProjectItem As ProjectItem = ActiveProjectItem
            While True
                If ActiveProjectItem.ItemType = ProjectItemTypes.Sheet Then
                    Return DirectCast(ActiveProjectItem, Project.Sheet)
                Else
                    ActiveProjectItem = ActiveProjectItem.ParentItem
                    If ActiveProjectItem Is Nothing OrElse ActiveProjectItem Is OriginalActiveProjectItem Then Return Nothing
                    OriginalActiveProjectItem = ActiveProjectItem
                End If
            End While
        End Function

        ''' <summary>
        ''' Same upward walk, stopping at the first Pattern; in practice only the active item itself
        ''' can match.
        ''' </summary>
        Public Function GetActivePattern() As Project.Pattern
            Dim ActiveProjectItem As ProjectItem = GetActiveViewProjectItem()
            Dim OriginalActiveProjectItem As ProjectItem = ActiveProjectItem
            While True
                If ActiveProjectItem.ItemType = ProjectItemTypes.Pattern Then
                    Return DirectCast(ActiveProjectItem, Project.Pattern)
                Else
                    ActiveProjectItem = ActiveProjectItem.ParentItem
                    If ActiveProjectItem Is Nothing OrElse ActiveProjectItem Is OriginalActiveProjectItem Then Return Nothing
                    OriginalActiveProjectItem = ActiveProjectItem
                End If
            End While
        End Function

        ''' <summary>
        ''' Same upward walk, stopping at the first Instrument.
        ''' </summary>
        Public Function GetActiveInstrument() As Project.Instrument
            Dim ActiveProjectItem As ProjectItem = GetActiveViewProjectItem()
            Dim OriginalActiveProjectItem As ProjectItem = ActiveProjectItem
            While True
                If ActiveProjectItem.ItemType = ProjectItemTypes.Instrument Then
                    Return DirectCast(ActiveProjectItem, Project.Instrument)
                Else
                    ActiveProjectItem = ActiveProjectItem.ParentItem
                    If ActiveProjectItem Is Nothing OrElse ActiveProjectItem Is OriginalActiveProjectItem Then Return Nothing
                    OriginalActiveProjectItem = ActiveProjectItem
                End If
            End While
        End Function

        ''' <summary>
        ''' Same upward walk, stopping at the first SoundFile.
        ''' </summary>
        Public Function GetActiveSoundFile() As Project.SoundFile
            Dim ActiveProjectItem As ProjectItem = GetActiveViewProjectItem()
            Dim OriginalActiveProjectItem As ProjectItem = ActiveProjectItem
            While True
                If ActiveProjectItem.ItemType = ProjectItemTypes.SoundFile Then
                    Return DirectCast(ActiveProjectItem, Project.SoundFile)
                Else
                    ActiveProjectItem = ActiveProjectItem.ParentItem
                    If ActiveProjectItem Is Nothing OrElse ActiveProjectItem Is OriginalActiveProjectItem Then Return Nothing
                    OriginalActiveProjectItem = ActiveProjectItem
                End If
            End While
        End Function

        ''' <summary>
        ''' Returns True when there are no warnings, or when the user closes the warnings dialog
        ''' with Ignore. Any other dialog result, or a Nothing project, cancels the export.
        ''' </summary>
        Public Function CheckForWarnings(Project As Project.Project) As Boolean
            If Project Is Nothing Then Return False
            Dim Warns As New Project.Warnings(Project)
            Warns.Check()
            If Warns.HasWarnings Then
                Using rw As New frmExportWarnings
                    rw.Warnings = Warns
                    Return (rw.ShowDialog = Windows.Forms.DialogResult.Ignore)
                End Using
            Else
                Return True
            End If
        End Function

        Public Sub CheckForUpdates(Optional Silent As Boolean = False)
            Try
                System.Net.ServicePointManager.Expect100Continue = True
                ' TLS 1.2 is set on ServicePointManager, which affects later web requests
                ' throughout the process, not only this download.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                Dim VersionStr As String
                Dim DownloadUrl As String
                Dim VersionFileUrl As String = GlobalConfig("UpdateCheckUrl")
                Dim VersionFileContents As String
                Using WC As New Net.WebClient
                    VersionFileContents = WC.DownloadString(VersionFileUrl)
                End Using
                ' The downloaded text must have at least two lines: the newest version number
                ' first, then the download address. Fewer lines count as a format error and go to
                ' the Catch block.
                Dim VersionLines As String() = GetLines(VersionFileContents)
                If VersionLines.Length < 2 Then
                    Throw New Exception("Invalid Format")
                End If
                VersionStr = VersionLines(0)
                DownloadUrl = VersionLines(1)
                If IsNewerVersion(VersionStr) Then
                    If MsgBox("There is a new version of SMME available." & vbCrLf & "Version: " & VersionStr & vbCrLf & "Open the download page?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        ' The second line is handed to the system as is and opens with its default
                        ' handler.
                        OpenWithSystem(DownloadUrl)
                    End If
                Else
                    ' Silent hides the "latest version" message and any error, but a newer version
                    ' is always offered.
                    If Not Silent Then
                        MsgBox("You have the latest version of SMME.", MsgBoxStyle.Information)
                    End If
                End If
            Catch ex As Exception
                If Not Silent Then
                    MsgBox("Error checking for update." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "ERROR")
                End If
            End Try
        End Sub

        Private Function IsNewerVersion(CurrentVersion As String) As Boolean
            Dim CS1 As String() = CurrentVersion.Split(".".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            Dim CIM As Integer = 0
            Dim CIn As Integer = 0
            Dim CIB As Integer = 0
            Dim CIR As Integer = 0
            If CS1.Length >= 1 Then CIM = CInt(Val(CS1(0)))
            If CS1.Length >= 2 Then CIn = CInt(Val(CS1(1)))
            If CS1.Length >= 3 Then CIB = CInt(Val(CS1(2)))
            If CS1.Length >= 4 Then CIR = CInt(Val(CS1(3)))
            Dim AV As Version = My.Application.Info.Version
            Dim AIM As Integer = AV.Major
            Dim AIn As Integer = AV.Minor
            Dim AIB As Integer = AV.Build
            Dim AIR As Integer = AV.Revision

            If CIM > AIM Then Return True
            If CIM < AIM Then Return False
            If CIn > AIn Then Return True
            If CIn < AIn Then Return False
            If CIB > AIB Then Return True
            If CIB < AIB Then Return False
            If CIR > AIR Then Return True
            If CIR < AIR Then Return False
            Return False
        End Function

#End Region

#Region "Instance Event Handlers"

#Region "General Event Handlers"

        Private Sub HandleView()

            ' Shows the project panel again if a project is open but the panel is hidden.
            If IsProjectOpen Then If Not splProject.Visible Then splProject.Visible = True

            ' The selection is stored in the project so the next open can restore it. No selection
            ' stores an empty path.
            Dim SelectedNode As TreeNode = ProjectTreeView.SelectedNode
            If Project IsNot Nothing Then
                If SelectedNode Is Nothing Then
                    Project.LastNodePath = ""
                Else
                    Project.LastNodePath = SelectedNode.FullPath
                End If
            End If

            ' The previous view is always deactivated first, even when the same node is reloaded.
            ' ActiveViewType stays None until a SwitchOn method runs.
            SwitchOffActiveView()

            If ProjectTreeView.SelectedNode Is Nothing Then
                HideAllButActiveView()
                Exit Sub
            End If

            Dim NodeObject As Object = ProjectTreeView.SelectedNode.Tag

            ' A node whose item has been deleted shows no view.
            If IsObjectExactTypeOrInheritedFromType(Of ProjectItem)(NodeObject) AndAlso DirectCast(NodeObject, ProjectItem).Creation = ProjectItemCreationTypes.Deleted Then
                HideAllButActiveView()
                Exit Sub
            End If
            If NodeObject IsNot Nothing Then
                ' Matching is on the exact runtime type, so a subclass of one of these types opens
                ' no view. A Sheet node also leaves ActiveViewType at None, so every view ends up
                ' hidden.
                Select Case NodeObject.GetType
                    Case GetType(Project.Project)
                        Dim Project1 As Project.Project = NodeObject
                        ProjectView.Reset()
                        ProjectView.LoadProject(Project1)
                        SwitchOnProjectView()
                    Case GetType(Project.Collection)
                        Dim Collection1 As Project.Collection = NodeObject
                        CollectionView.Reset()
                        CollectionView.LoadCollection(Collection1)
                        SwitchOnCollectionView()
                    Case GetType(Project.Song)
                        Dim Song1 As Project.Song = NodeObject
                        SongView.Reset()
                        SongView.LoadSong(Song1)
                        SwitchOnSongView()
                    Case GetType(Project.Sheet)
                        Dim Sheet1 As Project.Sheet = NodeObject
                    Case GetType(Project.Pattern)
                        Dim Pattern1 As Project.Pattern = NodeObject
                        PatternView.Reset(True)
                        ' The pattern view is reset and loaded with the pattern's own channel.
                        PatternView.LoadPattern(Pattern1, True, Pattern1.Channel, True)
                        SwitchOnPatternView()
                    Case GetType(Project.Instrument)
                        Dim Instrument1 As Project.Instrument = NodeObject
                        InstrumentView.LoadInstrument(Instrument1)
                        SwitchOnInstrumentView()
                    Case GetType(Project.SoundFile)
                        Dim SoundFile1 As Project.SoundFile = NodeObject
                        SoundFileView.LoadSoundFile(SoundFile1)
                        SwitchOnSoundFileView()
                End Select
            End If
            ' Hides every view except the one just switched on; with no match, all are hidden.
            HideAllButActiveView()
        End Sub

        ''' <summary>
        ''' Only views that are visible and differ from ActiveViewType are hidden. The active one
        ''' stays as its SwitchOn method set it.
        ''' </summary>
        Private Sub HideAllButActiveView()
            If ActiveViewType <> ViewTypes.Collection AndAlso CollectionView.Visible Then CollectionView.Visible = False
            If ActiveViewType <> ViewTypes.Instrument AndAlso InstrumentView.Visible Then InstrumentView.Visible = False
            If ActiveViewType <> ViewTypes.Pattern AndAlso PatternView.Visible Then PatternView.Visible = False
            If ActiveViewType <> ViewTypes.Project AndAlso ProjectView.Visible Then ProjectView.Visible = False
            If ActiveViewType <> ViewTypes.Song AndAlso SongView.Visible Then SongView.Visible = False
            If ActiveViewType <> ViewTypes.SoundFile AndAlso SoundFileView.Visible Then SoundFileView.Visible = False
        End Sub

        ''' <summary>
        ''' Hides the active view and calls its NotifyDeactivate, then clears both ActiveView and
        ''' ActiveViewType. A value outside the enum throws before anything is cleared.
        ''' </summary>
        Private Sub SwitchOffActiveView()
            Select Case ActiveViewType
                Case frmSmme.ViewTypes.None
                Case frmSmme.ViewTypes.Project : SwitchOffProjectView()
                Case frmSmme.ViewTypes.Collection : SwitchOffCollectionView()
                Case frmSmme.ViewTypes.Song : SwitchOffSongView()
                Case frmSmme.ViewTypes.Pattern : SwitchOffPatternView()
                Case frmSmme.ViewTypes.Instrument : SwitchOffInstrumentView()
                Case frmSmme.ViewTypes.SoundFile : SwitchOffSoundFileView()
                Case Else : Throw New Exception("Invalid active view type")
            End Select
            ActiveView = Nothing
            ActiveViewType = ViewTypes.None
        End Sub

        Private Sub SwitchOnProjectView()
            If Not ProjectView.Visible Then ProjectView.Visible = True
            ActiveView = ProjectView
            ActiveViewType = ViewTypes.Project
        End Sub

        Private Sub SwitchOffProjectView()
            If ProjectView.Visible Then ProjectView.Visible = False
            ProjectView.NotifyDeactivate()
        End Sub

        Private Sub SwitchOnCollectionView()
            If Not CollectionView.Visible Then CollectionView.Visible = True
            ActiveView = CollectionView
            ActiveViewType = ViewTypes.Collection
        End Sub

        Private Sub SwitchOffCollectionView()
            If CollectionView.Visible Then CollectionView.Visible = False
            CollectionView.NotifyDeactivate()
        End Sub

        Private Sub SwitchOnSongView()
            If Not SongView.Visible Then SongView.Visible = True
            ActiveView = SongView
            ActiveViewType = ViewTypes.Song
        End Sub

        Private Sub SwitchOffSongView()
            If SongView.Visible Then SongView.Visible = False
            SongView.NotifyDeactivate()
        End Sub

        Private Sub SwitchOnPatternView()
            ' The pattern view's tool strip is fetched once and cached in PatternViewToolStrip.
            If PatternViewToolStrip Is Nothing AndAlso PatternView IsNot Nothing Then PatternViewToolStrip = PatternView.MainToolStrip
            ToolStripMain.Left = 0
            ToolStripMain.Top = 0
            ' The strip is docked to the right of ToolStripMain in the top panel only if it is not
            ' already there, so repeated switches never add it twice.
            If PatternViewToolStrip IsNot Nothing AndAlso Not tscMainToolStrip.TopToolStripPanel.Contains(PatternViewToolStrip) Then
                With tscMainToolStrip.TopToolStripPanel
                    PatternViewToolStrip.Top = 0
                    PatternViewToolStrip.Left = ToolStripMain.Right
                    .Controls.Add(PatternViewToolStrip)
                End With
            End If
            If Not PatternView.Visible Then PatternView.Visible = True
            ActiveView = PatternView
            ActiveViewType = ViewTypes.Pattern
        End Sub

        Private Sub SwitchOffPatternView()
            ' The pattern strip is taken out whenever the pattern view is deactivated, so it only
            ' shows together with that view. ToolStripMain is then put back at the top-left
            ' corner.
            If PatternViewToolStrip IsNot Nothing AndAlso tscMainToolStrip.TopToolStripPanel.Contains(PatternViewToolStrip) Then
                With tscMainToolStrip.TopToolStripPanel
                    .Controls.Remove(PatternViewToolStrip)
                End With
            End If
            ToolStripMain.Left = 0
            ToolStripMain.Top = 0
            If PatternView.Visible Then PatternView.Visible = False
            PatternView.NotifyDeactivate()
        End Sub

        Private Sub SwitchOnInstrumentView()
            If Not InstrumentView.Visible Then InstrumentView.Visible = True
            ActiveView = InstrumentView
            ActiveViewType = ViewTypes.Instrument
        End Sub

        Private Sub SwitchOffInstrumentView()
            If InstrumentView.Visible Then InstrumentView.Visible = False
            InstrumentView.NotifyDeactivate()
        End Sub

        Private Sub SwitchOnSoundFileView()
            If Not SoundFileView.Visible Then SoundFileView.Visible = True
            ActiveView = SoundFileView
            ActiveViewType = ViewTypes.SoundFile
        End Sub

        Private Sub SwitchOffSoundFileView()
            If SoundFileView.Visible Then SoundFileView.Visible = False
            SoundFileView.NotifyDeactivate()
        End Sub

        ''' <summary>
        ''' Runs on load and after each project open or close, so the menu states follow whether a
        ''' project is open.
        ''' </summary>
        Private Sub MenuCheck()
            FileMenuCheck()
            EditMenuCheck()
            ToolsMenuCheck()
            DebugMenuCheck()
            HelpMenuCheck()
        End Sub

        Private Sub FileMenuCheck()
            ' Save, Save As, Close and both exports need a project, so they follow IsProjectOpen.
            If IsProjectOpen Then
                miFileSave.Enabled = True
                miFileSaveAs.Enabled = True
                miFileClose.Enabled = True
                miFileExportIPS.Enabled = True
                miFileExportROM.Enabled = True
            Else
                miFileSave.Enabled = False
                miFileSaveAs.Enabled = False
                miFileClose.Enabled = False
                miFileExportIPS.Enabled = False
                miFileExportROM.Enabled = False
            End If
        End Sub

        Private Sub EditMenuCheck()
            ' Edit items are disabled whatever the project state.
            miEditUndo.Enabled = False
            miEditRedo.Enabled = False
            miEditCut.Enabled = False
            miEditCopy.Enabled = False
            miEditPaste.Enabled = False
            miEditSelectAll.Enabled = False
        End Sub

        Private Sub ToolsMenuCheck()
            miToolsCustomize.Enabled = False
        End Sub

        Private Sub DebugMenuCheck()
        End Sub

        Private Sub HelpMenuCheck()
            miHelpIndex.Enabled = False
            miHelpSearch.Enabled = False
        End Sub

#End Region

#Region "Form Event Handlers"

        Private Sub frmSmme_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            ' The view gets only the key code, because KeyValue carries no modifier flags.
            ' ProcessKeys below gets the full KeyData, modifiers included. KeyPreview is on, so
            ' the form sees keys before the focused child control does.
            ' While the tree's label editor (a TextBox child of the tree under Mono) shows, keys are its own.
            If ProjectTreeView.tvProjectTree.Controls.OfType(Of TextBox)().Any(Function(t) t.Visible) Then Return
            If ActiveView IsNot Nothing Then CType(ActiveView, IProjectItemView).NotifyKeyDown(sender, New KeyEventArgs(CType(e.KeyValue, Keys)))
            If ProcessKeys(e.KeyData) Then
                e.Handled = True
                e.SuppressKeyPress = True
            End If
        End Sub

        Private Sub frmSmme_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
            ' Key up reaches the active view with the same key-code-only arguments as key down.
            If ActiveView IsNot Nothing Then CType(ActiveView, IProjectItemView).NotifyKeyUp(sender, New KeyEventArgs(CType(e.KeyValue, Keys)))
        End Sub

        Private Sub frmSmme_PreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        End Sub

        Private Sub frmSmme_MenuStart(sender As Object, e As System.EventArgs) Handles Me.MenuStart

        End Sub

        Private Sub frmSmme_ProjectOpened() Handles Me.ProjectOpened
            ' Runs after every successful new, open or import: refreshes the menus and title and
            ' hides every view except the active one.
            MenuCheck()
            UpdateTitle()
            HideAllButActiveView()
        End Sub

        Private Sub frmSmme_ProjectClosed() Handles Me.ProjectClosed
            MenuCheck()
            UpdateTitle()
            ' CloseProject has already switched the view off, so with ActiveViewType at None this
            ' changes nothing on that path.
            SwitchOffActiveView()
        End Sub

        Private Sub OnFileNewClick(sender As Object, e As System.EventArgs) Handles mnuFileNew.Click, NewToolStripButton.Click
            ' The menu item and the toolbar button share this handler, so both go through cmdNew
            ' and its dirty check.
            cmdNew()
        End Sub

        Private Sub OnFileOpenClick(sender As Object, e As System.EventArgs) Handles miFileOpen.Click, OpenToolStripButton.Click
            cmdOpen()
        End Sub

        Private Sub OnFileImportSpcClick(sender As Object, e As System.EventArgs) Handles miFileImportSpc.Click
            cmdImportSpc()
        End Sub

        Private Sub OnFileSaveClick(sender As Object, e As System.EventArgs) Handles miFileSave.Click, SaveToolStripButton.Click
            cmdSave()
        End Sub

        Private Sub OnFileSaveAsClick(sender As Object, e As System.EventArgs) Handles miFileSaveAs.Click
            cmdSaveAs()
        End Sub

        Private Sub OnFileCloseClick(sender As Object, e As System.EventArgs) Handles miFileClose.Click
            cmdClose()
        End Sub

        Private Sub OnFileExportIPSClick(sender As Object, e As System.EventArgs) Handles miFileExportIPS.Click
            cmdExportIPS()
        End Sub

        Private Sub OnFileExportROMClick(sender As Object, e As System.EventArgs) Handles miFileExportROM.Click
            cmdExportROM()
        End Sub

        Private Sub OnFileExitClick(sender As Object, e As System.EventArgs) Handles miFileExit.Click
            cmdExit()
        End Sub

        ' Edit
        Private Sub OnEditUndoClick(sender As Object, e As System.EventArgs) Handles miEditUndo.Click
            cmdUndo()
        End Sub
        Private Sub OnEditRedoClick(sender As Object, e As System.EventArgs) Handles miEditRedo.Click
            cmdRedo()
        End Sub
        Private Sub OnEditCutClick(sender As Object, e As System.EventArgs) Handles miEditCut.Click
            cmdCut()
        End Sub
        Private Sub OnEditCopyClick(sender As Object, e As System.EventArgs) Handles miEditCopy.Click
            cmdCopy()
        End Sub
        Private Sub OnEditPasteClick(sender As Object, e As System.EventArgs) Handles miEditPaste.Click
            cmdPaste()
        End Sub
        Private Sub OnEditSelectAllClick(sender As Object, e As System.EventArgs) Handles miEditSelectAll.Click
            cmdSelectAll()
        End Sub

        ' Tools
        Private Sub OnToolsCustomizeClick(sender As Object, e As System.EventArgs) Handles miToolsCustomize.Click
            cmdCustomize()
        End Sub
        Private Sub OnToolsOptionsClick(sender As Object, e As System.EventArgs) Handles miToolsOptions.Click
            cmdOptions()
        End Sub

        ' Debug
        Private Sub OnDebugBreakClick(sender As Object, e As System.EventArgs) Handles miDebugBreak.Click
            cmdBreak()
        End Sub
        Private Sub OnDebugSoundTestClick(sender As Object, e As System.EventArgs) Handles miDebugSoundTest.Click
            cmdSoundTest()
        End Sub
        Private Sub OnDebugConvertTestClick(sender As Object, e As System.EventArgs) Handles miDebugConvertTest.Click
            Try
                Dim NData As NspcData
                ' Debug: converts the current collection to N-SPC data at the file offset of its
                ' original LoROM address, copies a text dump to the clipboard and writes
                ' testln.spc to the working directory. Any error is shown as a message.
                Dim Collection As Project.Collection = ProjectTreeView.CurrentCollection
                If Collection Is Nothing Then Return

                Dim co As UInteger = _
                   Snes.SnesRom.LoROMToOffset(CUInt(Collection.OriginalRomAddress))


                NData = Collection.ToNspcData(co, -1, False, Nothing)
                Clipboard.SetText(NData.DumpToPjText(32))
                Formats.Converter.ToSpcFile(NData, "testln.spc", 0)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ERROR")
            End Try
        End Sub
        Private Sub OnDebugTimeStepTestClick(sender As Object, e As System.EventArgs) Handles miTimeStepTest.Click
            Dim Node As TreeNode = ProjectTreeView.SelectedNode
            ' Only a node whose tag is exactly a Pattern is handled. The pattern is rebuilt by
            ' time step, converted to bytes and disassembled, and the text goes to the clipboard.
            If Node.Tag IsNot Nothing AndAlso IsObjectExactType(Of Pattern)(Node.Tag) Then
                Dim Pattern As Pattern = CType(Node.Tag, Pattern)
                Dim pbts As Project.PatternByTimeStep = PatternByTimeStep.BuildFromPattern(Pattern)

                Dim pbtsbytes As Byte() = pbts.ToBytes()

                Dim nspcdisasm As String = NSPC.NspcGlobals.DisassembleNspcPattern(pbtsbytes, -1)

                Clipboard.SetText(nspcdisasm)
            End If
        End Sub
        Private Sub OnDebugMiscTestClick(sender As Object, e As System.EventArgs) Handles miMiscTest.Click
            ' Debug: writes 256 byte values in a fixed order, then builds the inverse table, in
            ' which entry b holds the position at which b was written. That table is copied to the
            ' clipboard as a literal of the form {&Hxx,&Hxx,...}.
            Dim PjTbl1Bytes As Byte()
            Using ms As New IO.MemoryStream
                Using bw As New BinaryWriter(ms)
                    bw.Write(CByte(&HFE))

                    bw.Write(CByte(&HE4))
                    bw.Write(CByte(&HEC))
                    bw.Write(CByte(&HFA))
                    bw.Write(CByte(&HE5))
                    bw.Write(CByte(&HE7))
                    bw.Write(CByte(&HE6))
                    bw.Write(CByte(&HE8))
                    bw.Write(CByte(&HE9))
                    bw.Write(CByte(&HF5))
                    bw.Write(CByte(&HF6))
                    bw.Write(CByte(&HF7))
                    bw.Write(CByte(&HF8))
                    bw.Write(CByte(&HE0))
                    bw.Write(CByte(&HE1))
                    bw.Write(CByte(&HE2))
                    bw.Write(CByte(&HE3))
                    bw.Write(CByte(&HEA))
                    bw.Write(CByte(&HEB))
                    bw.Write(CByte(&HED))
                    bw.Write(CByte(&HEE))
                    bw.Write(CByte(&HF0))
                    bw.Write(CByte(&HF4))
                    bw.Write(CByte(&HFC))
                    bw.Write(CByte(&HF3))
                    bw.Write(CByte(&HF1))
                    bw.Write(CByte(&HF2))

                    For i As Byte = &H1 To &H7F
                        bw.Write(CByte(i))
                    Next
                    For i As Byte = &H80 To &HC7
                        bw.Write(CByte(i))
                    Next
                    bw.Write(CByte(&HC8))
                    bw.Write(CByte(&HC9))

                    For i As Byte = &HCA To &HDF
                        bw.Write(CByte(i))
                    Next

                    bw.Write(CByte(&HF9))
                    bw.Write(CByte(&HFD))
                    bw.Write(CByte(&HEF))
                    bw.Write(CByte(&HFB))

                    bw.Write(CByte(&H0))
                    bw.Write(CByte(&HFF))

                    ' ToArray is taken inside the Using blocks, before the writer and the stream
                    ' are disposed.
                    PjTbl1Bytes = ms.ToArray
                    bw.Close()
                End Using
            End Using

            Dim PjTbl2Bytes(255) As Byte

            ' PjTbl2Bytes(PjTbl1Bytes(i)) = i inverts the order: if the value 5 was written at
            ' position 3, entry 5 becomes 3. A value written twice keeps its last position, and a
            ' value never written stays 0.
            For i As Integer = 0 To 255
                PjTbl2Bytes(PjTbl1Bytes(i)) = CByte(i)
            Next

            Dim PjTbl1Parts As New List(Of String)

            For i As Integer = 0 To 255
                PjTbl1Parts.Add("&H" & PjTbl2Bytes(i).ToString("X2"))
            Next

            Dim PjTbl1 As String = "{" & String.Join(",", PjTbl1Parts.ToArray) & "}"
            Clipboard.SetText(PjTbl1)


        End Sub
        Private Sub OnDebugColCompTestClick(sender As Object, e As System.EventArgs) Handles miColCompTest.Click
            ' Runs the collection comparer test on the selected collection's N-SPC data; when that
            ' call returns Nothing, nothing happens.
            Dim Nspc As NspcData = ProjectTreeView.SelectedCollectionToNspcData()
            If Nspc Is Nothing Then Exit Sub
            Test.TestingModule.TestCollectionComparer(Nspc)
        End Sub

        Private Sub OnDebugShowDebugWindowClick(sender As Object, e As System.EventArgs) Handles miDebugShowDebugWindow.Click
            DebugWindow.Hidden = False
        End Sub

        Private Sub OnDebugCopyTestClick(sender As Object, e As System.EventArgs) Handles miDebugCopyTest.Click
            ' Only exercises MakeDeepCopy2; the copy is discarded.
            Dim np As Project.Project = Project.MakeDeepCopy2()
        End Sub

        Private Sub OnDebugCompTestClick(sender As Object, e As System.EventArgs) Handles miDebugCompTest.Click
            ' Debug: converts the current collection, picks the first block whose SPC address
            ' equals the fixed value, and compresses it with the VQT routine. The uncompressed and
            ' compressed dumps go to the clipboard in turn, each held by a message box so it can
            ' be pasted. The compressed data and two SPC files, one from before ApplyInPlace and
            ' one from after, are written to the working directory.
            Dim cl As Project.Collection = CurrentCollection
            If cl Is Nothing Then Exit Sub

            Dim d As NspcData = cl.ToNspcData(Snes.SnesRom.LoROMToOffset(CUInt(cl.OriginalRomAddress)), -1, False, Nothing)
            Dim rdb As NspcBlock = Nothing
            For Each blk As NspcBlock In d.Blocks
                If blk.MapEntry.SpcAddress = &H5828 Then
                    rdb = blk
                    Exit For
                End If
            Next
            ' No block at that address ends the test without a message.
            If rdb Is Nothing Then Exit Sub
            Dim c As New NSPC.Compression.Compressor(rdb)
            c.Prep()
            c.GoUsingVQT()
            Dim cb As NspcBlock = c.CompressedBlock
            Dim txt As String = rdb.DumpToPjText(16, Nothing)
            Clipboard.SetText(txt)
            MsgBox("uncomp")
            txt = cb.DumpToPjText(16, Nothing)
            Clipboard.SetText(txt)
            MsgBox("comp")
            IO.File.WriteAllBytes("comptest.dat", cb.Data)
            Formats.Converter.ToSpcFile(d, "testc1.spc", 0)
            c.ApplyInPlace()
            Formats.Converter.ToSpcFile(d, "testc2.spc", 0)
        End Sub

        Private Sub OnDebugIpsTestClick(sender As Object, e As System.EventArgs) Handles miDebugIpsTest.Click
            Dim ips As New IpsFile("C:\Users\tester\Desktop\1.IPS")
            ' Shows the IPS dump in a message box; the button result is not used.
            Dim r As DialogResult = CType(MsgBox(ips.Dump()), DialogResult)
        End Sub

        Private Sub OnDebugDisasmTestClick(sender As Object, e As System.EventArgs) Handles miDebugDisasmTest.Click
            Test.TestingModule.TestNewDisasm()
        End Sub

        Private Sub OnDebugThrowClick(sender As Object, e As System.EventArgs) Handles miDebugThrow.Click
            ' The outer exception wraps an inner one that carries two Data entries. It is not
            ' caught here, so it propagates out of the click handler.
            Dim MyExc As New Exception("Test Exception")
            MyExc.Data.Add("Test", "Stuff")
            MyExc.Data.Add("Test 2", " Other Stuff")
            Dim MyExc2 As New Exception("Outer Test Exception", MyExc)
            Throw MyExc2
        End Sub

        Private Sub OnDebugReindexClick(sender As Object, e As System.EventArgs) Handles miDebugReindex.Click
            Test.TestingModule.TestReindexing(Project)
        End Sub

        Private Sub OnDebugDeepCopyClick(sender As Object, e As System.EventArgs) Handles miDebugDeepCopy.Click
            Test.TestingModule.TestProjectDeepCopy(Project)
        End Sub

        Private Sub OnDebugRebuildUsedByClick(sender As Object, e As System.EventArgs) Handles miDebugRebuildUsedBy.Click
            If Project IsNot Nothing Then
                Project.RebuildUsedByDictionaries(False, False)
            End If
        End Sub

        Private Sub OnDebugNameCodeClick(sender As Object, e As System.EventArgs) Handles miDebugNameCode.Click
            Test.TestingModule.MakeNamingCode(Project)
        End Sub

        Private Sub OnDebugMakeInsNamesClick(sender As Object, e As System.EventArgs) Handles miDebugMakeInsNames.Click
            If Project IsNot Nothing Then
                Test.TestingModule.MakeInstrumentNames(Project)
            End If
        End Sub

        Private Sub OnDebugSPCNetClick(sender As Object, e As System.EventArgs) Handles miDebugSPCNet.Click
            Test.TestingModule.TestSPCNet()
        End Sub

        Private Sub OnDebugFormTestClick(sender As Object, e As System.EventArgs) Handles miDebugFormTest.Click
            Using frm As New frmNoteVolRing
                frm.ShowDialog()
            End Using
        End Sub
        Private Sub OnDebugInsertEventsClick(sender As Object, e As System.EventArgs) Handles miDebugInsertEvents.Click
            If ActiveItem IsNot Nothing AndAlso ActiveItem.ItemType = ProjectItemTypes.Pattern Then
                Dim pat As Pattern = CType(ActiveItem, Pattern)
                ' Adds two events at position 0 of the active pattern, using raw numeric event
                ' types.
                pat.AddEvent(0, 0, CType(23, EventTypes), 0, Nothing, Nothing)
                pat.AddEvent(0, 0, CType(12, EventTypes), 0, Nothing, Nothing)
            End If
        End Sub

        ' Help
        Private Sub OnHelpContentsClick(sender As Object, e As System.EventArgs) Handles miHelpContents.Click, HelpToolStripButton.Click
            cmdHelpContents()
        End Sub
        Private Sub OnHelpIndexClick(sender As Object, e As System.EventArgs) Handles miHelpIndex.Click
            cmdHelpIndex()
        End Sub
        Private Sub OnHelpSearchClick(sender As Object, e As System.EventArgs) Handles miHelpSearch.Click
            cmdHelpSearch()
        End Sub
        Private Sub OnHelpCheckForUpdatesClick(sender As Object, e As System.EventArgs) Handles miHelpCheckForUpdates.Click
            ' The menu command is not silent, so "latest version" and error messages are shown.
            CheckForUpdates(False)
        End Sub
        Private Sub OnHelpAboutClick(sender As Object, e As System.EventArgs) Handles miHelpAbout.Click
            cmdAbout()
        End Sub

#End Region

#Region "Data Object Event Handlers"

        ''' <summary>
        ''' The project view's pending edits and the tree expansion state are copied into the project
        ''' just before saving, so they are stored with the project file.
        ''' </summary>
        Private Sub OnProjectBeforeSave(sender As Object, e As System.EventArgs) Handles _Project.BeforeSave
            ProjectView.BeforeUnload()
            FlushExpandedNodes()
        End Sub

        Private Sub OnProjectHierarchyChanged(sender As Object, e As Project.ProjectHierarchyChangedEventArgs) Handles _Project.HierarchyChanged
            ' The selected node's path is captured before the refresh because RefreshItemTree may
            ' rebuild the nodes; afterwards the node is found again by that path.
            If e.Item Is Nothing Then Exit Sub
            Dim tn1 As TreeNode = e.Item.TreeViewItem
            Dim tn2 As TreeNode = e.Item.TreeViewItem.TreeView.SelectedNode
            Dim SelPath As String = ""
            If tn2 IsNot Nothing Then SelPath = tn2.FullPath

            If ProjectTreeView Is Nothing Then Exit Sub

            ProjectTreeView.RefreshItemTree(e.Item)
            Dim sel As TreeNode = Nothing
            If Not String.IsNullOrEmpty(SelPath) Then sel = GetNodeFromPath(tn1.TreeView, SelPath)

            ' If the old selection no longer exists, the changed item's own node is selected
            ' instead, provided it still belongs to a tree.
            If sel IsNot Nothing AndAlso sel.TreeView IsNot Nothing Then
                sel.TreeView.SelectedNode = sel
                sel.EnsureVisible()
            ElseIf tn1 IsNot Nothing AndAlso tn1.TreeView IsNot Nothing Then
                tn1.TreeView.SelectedNode = tn1
                tn1.EnsureVisible()
            End If

        End Sub

        Private Sub OnProjectItemAdded(sender As Object, e As Project.ProjectItemAddedEventArgs) Handles _Project.ItemAdded
            ' Each new item gets a tree node under its parent's node. Item types not listed here
            ' add no node.
            Select Case e.NewItem.ItemType
                Case ProjectItemTypes.Instrument : ProjectTreeView.AddInstrumentToCollection(DirectCast(e.NewItem, Project.Instrument).Collection.TreeViewItem, DirectCast(e.NewItem, Project.Instrument), True, Nothing)
                Case ProjectItemTypes.Pattern : ProjectTreeView.AddPatternToSheet(DirectCast(e.NewItem, Project.Pattern).Sheet.TreeViewItem, DirectCast(e.NewItem, Project.Pattern), True, Nothing)
                Case ProjectItemTypes.Sheet : ProjectTreeView.AddSheetToSong(DirectCast(e.NewItem, Project.Sheet).Song.TreeViewItem, DirectCast(e.NewItem, Project.Sheet), True, Nothing)
                Case ProjectItemTypes.Song : ProjectTreeView.AddSongToCollection(DirectCast(e.NewItem, Project.Song).Collection.TreeViewItem, DirectCast(e.NewItem, Project.Song), True, Nothing)
                Case ProjectItemTypes.SoundFile : ProjectTreeView.AddSoundFileToCollection(DirectCast(e.NewItem, Project.SoundFile).Collection.TreeViewItem, DirectCast(e.NewItem, Project.SoundFile), True, Nothing)
            End Select
        End Sub

        Private Sub OnProjectItemRemoved(sender As Object, e As Project.ProjectItemRemovedEventArgs) Handles _Project.ItemRemoved
            ' If the removed item is the one on screen, its view is switched off so that it no
            ' longer shows that item.
            If ActiveView IsNot Nothing AndAlso CType(ActiveView, IProjectItemView).ActiveItem Is e.DeletedItem Then SwitchOffActiveView()
        End Sub

        Private Sub OnProjectItemReverted(sender As Object, e As Project.ProjectItemRevertedEventArgs) Handles _Project.ItemReverted
            ' A revert reloads the view for the selected node whenever that node holds a project
            ' item, whether or not it is the reverted one.
            If ProjectTreeView.tvProjectTree.SelectedNode IsNot Nothing AndAlso ProjectTreeView.tvProjectTree.SelectedNode.Tag IsNot Nothing AndAlso IsObjectExactTypeOrInheritedFromType(Of ProjectItem)(ProjectTreeView.tvProjectTree.SelectedNode.Tag) Then
                HandleView()
            End If
        End Sub

        Private Sub OnProjectDirtyChanged(sender As Object, e As System.EventArgs) Handles _Project.DirtyChanged
            ' The leading "*" in the title follows the dirty state.
            UpdateTitle()
        End Sub

        Private Sub OnProjectShouldBeSaved(sender As Object, e As System.EventArgs) Handles _Project.ShouldBeSaved
            ' Declining leaves the project unsaved. cmdSave goes through Save As for a new
            ' project.
            If MsgBox("Project must be saved before the current operation can be completed. Save now?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                cmdSave()
            End If
        End Sub

#End Region

        Private Sub ProjectTreeView_SelectionChanged(sender As Object, e As System.EventArgs) Handles ProjectTreeView.SelectionChanged
            ' Every selection change in the project tree goes through HandleView.
            HandleView()
        End Sub

        Private Sub PatternView_PlaybackStarted(sender As Object, e As System.EventArgs) Handles PatternView.PlaybackStarted
        End Sub

#End Region

#Region "Shared Methods"

        <Obsolete("Don't use busy form. Use worker form")> Public Sub CreateBusyForm()
            ' When called from another thread, the method runs itself again on the UI thread
            ' through Invoke and returns.
            If Me.InvokeRequired Then
                Me.Invoke(New XsubDelegate(AddressOf CreateBusyForm))
                Exit Sub
            End If
            ' An existing busy form is reused, so a second call only centers it and shows it
            ' again.
            If _BusyForm Is Nothing Then _BusyForm = New frmBusy
            ' Centers the busy form over this form. With a form 801 wide and a busy form 300 wide,
            ' (801-300)/2 = 250.5, and CInt rounds halves to even, giving 250.
            Dim dx As Integer = CInt((Me.Width - _BusyForm.Width) / 2)
            Dim dy As Integer = CInt((Me.Height - _BusyForm.Height) / 2)

            _BusyForm.StartPosition = FormStartPosition.Manual
            _BusyForm.Location = New Point(Me.Left + dx, Me.Top + dy)

            _BusyForm.Show()
        End Sub

        <Obsolete("Don't use busy form. Use worker form")> Public Sub DestroyBusyForm()
            If Me.InvokeRequired Then
                Me.Invoke(New XsubDelegate(AddressOf DestroyBusyForm))
                Exit Sub
            End If
            If BusyForm IsNot Nothing Then
                _BusyForm.ShouldClose = True
                _BusyForm.Close()
                _BusyForm = Nothing
            End If
        End Sub

        <Obsolete("Don't use busy form. Use worker form")> Public Sub SetBusyText(ByVal Text As String)
            ' Does nothing when no busy form exists. Unlike CreateBusyForm and DestroyBusyForm, it
            ' calls SetText on the calling thread.
            If _BusyForm IsNot Nothing Then
                _BusyForm.SetText(Text)
            End If
        End Sub

        ''' <summary>
        ''' Reads a collection straight from the ROM into N-SPC data and writes song SongIndex of it
        ''' as an SPC file. The ROM is closed in Finally even when the conversion throws, and the
        ''' exception then reaches the caller.
        ''' </summary>
        Public Sub Rom2Nd2Spc(RomPath As String, SpcPath As String, CollectionIndex As Integer, Optional SongIndex As Integer = 0)
            Dim Rom As New SmRom(RomPath)
            Try
                Dim Data As NspcData = Formats.Converter.ToNspcDataByIndex(Rom, CollectionIndex)
                Formats.Converter.ToSpcFile(Data, SpcPath, SongIndex)
            Finally
                Rom.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Same output as Rom2Nd2Spc, but routed through a new project built from the ROM, whose
        ''' collection is converted back at the address GetMusicAddress reports. Errors are shown as
        ''' a message instead of being thrown, and Finally still closes the ROM.
        ''' </summary>
        Public Sub Rom2Nd2Proj2Spc(RomPath As String, SpcPath As String, CollectionIndex As Integer, Optional SongIndex As Integer = 0)
            Dim Rom As New SmRom(RomPath)
            Try
                Dim Proj As Project.Project = SMME.Project.Project.NewProject(RomPath)
                Dim Data As NspcData = Proj.Collections(CollectionIndex).ToNspcData(CUInt(GetMusicAddress(Rom, CollectionIndex)), -1, False, Nothing)
                Formats.Converter.ToSpcFile(Data, SpcPath, SongIndex)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ERROR")
            Finally
                Rom.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Returns the 16-wide text dump of the collection read directly from the ROM; exceptions
        ''' reach the caller after the ROM is closed.
        ''' </summary>
        Public Function Rom2Nd2Pj(RomPath As String, CollectionIndex As Integer) As String
            Dim Rom As New SmRom(RomPath)
            Try
                Dim Data As NspcData = Formats.Converter.ToNspcDataByIndex(Rom, CollectionIndex)
                Return Data.DumpToPjText(16)
            Finally
                Rom.Close()
            End Try
        End Function

        ''' <summary>
        ''' Project-routed counterpart of Rom2Nd2Pj. On any error it shows the message and returns
        ''' Nothing, and Finally still closes the ROM.
        ''' </summary>
        Public Function Rom2Nd2Proj2Pj(RomPath As String, CollectionIndex As Integer) As String
            Dim Rom As New SmRom(RomPath)
            Try
                Dim Proj As Project.Project = SMME.Project.Project.NewProject(RomPath)
                Dim Data As NspcData = Proj.Collections(CollectionIndex).ToNspcData(CUInt(GetMusicAddress(Rom, CollectionIndex)), -1, False, Nothing)
                Return Data.DumpToPjText(16)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ERROR")
                Return Nothing
            Finally
                Rom.Close()
            End Try
        End Function
#End Region

#Region "Command Event Handlers"

        Public Sub cmdNew()
            ' cmdNew, cmdOpen and cmdImportSpc all run the unsaved-changes prompt first. New and
            ' Import switch the view off before the project changes. Open leaves that to
            ' HandleView after a successful load, so a cancelled open keeps the current view.
            If Not DirtyCheck() Then Exit Sub
            SwitchOffActiveView()
            NewProject()
        End Sub

        Public Sub cmdOpen()
            If Not DirtyCheck() Then Exit Sub
            OpenProject()
        End Sub

        Public Sub cmdImportSpc()
            If Not DirtyCheck() Then Exit Sub
            SwitchOffActiveView()
            NewProjectFromSpc()
        End Sub

        Public Sub cmdSave()
            ' The result is ignored; a cancelled Save As leaves the project dirty.
            SaveProject()
        End Sub

        Public Sub cmdSaveAs()
            SaveProjectAs()
        End Sub

        Public Sub cmdClose()
            CloseProject()
        End Sub

        Public Sub cmdExportROM()
            ExportRom()
        End Sub

        Public Sub cmdExportIPS()
            ExportIps()
        End Sub

        Public Sub cmdExit()
            ' Closing goes through frmSmme_FormClosing, so the unsaved-changes prompt and the
            ' config save apply here too.
            Me.Close()
        End Sub

        ' Edit
        Public Sub cmdUndo()
        End Sub
        Public Sub cmdRedo()
        End Sub
        Public Sub cmdCut()
        End Sub
        Public Sub cmdCopy()
        End Sub
        Public Sub cmdPaste()
        End Sub
        Public Sub cmdSelectAll()
        End Sub

        ' Tools
        Public Sub cmdCustomize()
        End Sub

        Public Sub cmdOptions()
            Using frm As New frmOptions()
                frm.ShowDialog()
            End Using
        End Sub

        ' Help
        Public Sub cmdHelpContents()
            ' A running help viewer is brought to the front instead of being started again. A
            ' relative file name is resolved against the current working directory.
            ' Outside Windows the file goes to xdg-open (OpenWithSystem); that viewer is not tracked.
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then
                OpenWithSystem("SMME.chm")
            ElseIf HelpProcess Is Nothing OrElse HelpProcess.HasExited Then
                HelpProcess = Process.Start("SMME.chm")
            Else
                Win32.SwitchToThisWindow(HelpProcess.MainWindowHandle, True)
            End If
        End Sub

        Public Sub cmdHelpIndex()
        End Sub

        Public Sub cmdHelpSearch()
        End Sub

        Public Sub cmdAbout()
            Using frm As New frmAbout()
                frm.ShowDialog()
            End Using
        End Sub

        Public Sub cmdBreak()
            System.Diagnostics.Debugger.Break()
        End Sub

        Public Sub cmdSoundTest()
        End Sub

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' ProjectOpened is raised after a successful new, open or import. ProjectClosed is raised
        ''' only by CloseProject.
        ''' </summary>
        Public Event ProjectOpened(sender As Object, e As EventArgs)
        Public Event ProjectClosed(sender As Object, e As EventArgs)

#Region "Static Read-Only Properties"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> Public Shared ReadOnly Property MainForm As frmSmme
            Get
                Return _MainForm
            End Get
        End Property

#End Region

#Region "Properties"

        ''' <summary>
        ''' Assigning a project, or Nothing, rebuilds the whole tree through RefreshProjectTree.
        ''' Because _Project is WithEvents, the project event handlers move to the new instance as
        ''' well.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Property Project() As Project.Project
            Get
                Return _Project
            End Get
            Set(value As Project.Project)
                _Project = value
                If ProjectTreeView IsNot Nothing Then ProjectTreeView.RefreshProjectTree(Nothing)
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property IsDirty As Boolean
            Get
                ' False when no project is open, so DirtyCheck and the title treat that case as
                ' clean.
                Return Project IsNot Nothing AndAlso Project.IsDirty
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> Private ReadOnly Property Title As String
            Get
                ' Example: a dirty project named Demo gives "*" & TitleBase & " - Demo". With no
                ' project open, only TitleBase is shown.
                Dim Ret As New StringBuilder
                If IsDirty Then Ret.Append("*")
                Ret.Append(TitleBase)
                If IsProjectOpen Then
                    Ret.Append(" - ")
                    Ret.Append(Project.Name)
                End If
                Return Ret.ToString()
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Private ReadOnly Property IsProjectOpen() As Boolean
            Get
                ' Reads the field directly; gives the same answer as Project IsNot Nothing.
                Return _Project IsNot Nothing
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Private Property SavedPianoRollZoom() As Double
            Get
                Return _SavedPianoRollZoom
            End Get
            Set(value As Double)
                _SavedPianoRollZoom = value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> Public Property IsFormClosing() As Boolean
            Get
                Return _IsFormClosing
            End Get
            Set(value As Boolean)
                _IsFormClosing = value
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property CurrentCollection As Project.Collection
            Get
                ' Taken from the tree's current collection, not from the active view;
                ' GetActiveCollection gives the active view's collection instead.
                Return ProjectTreeView.CurrentCollection
            End Get
        End Property

        <Browsable(False), Obsolete("Don't use busy form. Use worker form"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Private Property BusyForm As frmBusy
            <Obsolete("Don't use busy form. Use worker form")> Get
                Return _BusyForm
            End Get
            <Obsolete("Don't use busy form. Use worker form")> Set(value As frmBusy)
                _BusyForm = value
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Property ExportThread As System.Threading.Thread
            Get
                ' Read by the closing handler, which aborts the thread if it is still running.
                Return _ExportThread
            End Get
            Set(value As System.Threading.Thread)
                _ExportThread = value
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Private Property HelpProcess As Process
            Get
                Return _HelpProcess
            End Get
            Set(value As Process)
                _HelpProcess = value
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Private Property PatternViewToolStrip As ToolStrip
            Get
                Return _PatternViewToolStrip
            End Get
            Set(value As ToolStrip)
                _PatternViewToolStrip = value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> Public Property ActiveView As Control
            Get
                Return _ActiveView
            End Get
            Set(value As Control)
                _ActiveView = value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> Public Property ActiveViewType As ViewTypes
            Get
                Return _ActiveViewType
            End Get
            Set(value As ViewTypes)
                _ActiveViewType = value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> Public ReadOnly Property ActiveItem As ProjectItem
            Get
                ' Asks the active view for its item through IProjectItemView, and returns Nothing
                ' when no view is active.
                If ActiveViewType = ViewTypes.None Then Return Nothing
                If ActiveView Is Nothing Then Return Nothing
                Return CType(ActiveView, IProjectItemView).ActiveItem
            End Get
        End Property

#End Region

#End Region

#Region "Enums"

        ''' <summary>
        ''' Values 1 to 6 each map to one view control in ViewTypeToControl. None means no view is
        ''' active.
        ''' </summary>
        Public Enum ViewTypes As Integer
            None = 0
            Project = 1
            Collection = 2
            Song = 3
            Pattern = 4
            Instrument = 5
            SoundFile = 6
        End Enum

#End Region

    End Class

End Namespace
