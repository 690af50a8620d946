#Region " Imports "

Imports SMME.SFX.BRR
Imports SMME.SFX.Wave
Imports SMME.CodeGeneration

Imports System
Imports System.Drawing.Drawing2D

#End Region

Namespace Controls

    Partial Public Class ctlProjectTreeView
        Inherits System.Windows.Forms.UserControl

#Region " Constructors "

        ''' <summary>
        ''' Runs once for the type. The fonts and colours are shared by every tree view, so setting
        ''' one of these properties changes all instances.
        ''' </summary>
        Shared Sub New()
            UnmodifiedNodeFont = New Font(SystemFonts.DefaultFont, FontStyle.Regular)
            FromScratchNodeFont = New Font(SystemFonts.DefaultFont, FontStyle.Bold)
            DeletedNodeFont = New Font(SystemFonts.DefaultFont, FontStyle.Strikeout)
            ModifiedNodeFont = New Font(SystemFonts.DefaultFont, FontStyle.Bold Or FontStyle.Italic)
            UnmodifiedNodeColor = Color.Black
            ModifiedNodeColor = Color.Blue
            FromScratchNodeColor = Color.DarkGreen
            DeletedNodeColor = Color.DarkRed
            ' Pale blue background used while a node is hovered. The node's own colours are saved
            ' first so they can be restored.
            HighlightedNodeBackColor = Color.FromArgb(224, 248, 255)
            HighlightedNodeForeColor = Color.Black
        End Sub

#End Region

#Region " Events "

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the project shown by this ProjectTreeView.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Project() As Project.Project
            Get
                ' The project is not stored here. Every read goes to the main form, so the tree
                ' always reflects whatever project that form currently holds.
                Return Forms.frmSmme.MainForm.Project
            End Get
        End Property

        ''' <summary>
        ''' Gets the currently selected node.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property SelectedNode() As TreeNode
            Get
                Return tvProjectTree.SelectedNode
            End Get
        End Property

        ''' <summary>
        ''' Gets the current collection (the collection where the currently selected node is in).
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CurrentCollection() As Project.Collection
            Get
                ' Walks up from the selection to the first node whose tag is exactly a Collection.
                ' Folder, song, instrument and sound file nodes are passed through. Returns
                ' Nothing if nothing is selected, or if the walk reaches the project node without
                ' finding a collection.
                Dim Node As TreeNode = Me.tvProjectTree.SelectedNode
                While Node IsNot Nothing
                    ' The exact type check means a subclass of Collection would not stop the walk.
                    If IsObjectExactType(Of Project.Collection)(Node.Tag) Then
                        Return DirectCast(Node.Tag, Project.Collection)
                    End If
                    Node = Node.Parent
                End While
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the tree node that represents the project.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Private Property ProjectNode() As TreeNode
            Get
                Return _ProjectNode
            End Get
            Set(ByVal value As TreeNode)
                _ProjectNode = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the font used by unmodified nodes.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shared Property UnmodifiedNodeFont() As Font
            Get
                Return _UnmodifiedNodeFont
            End Get
            Set(ByVal value As Font)
                _UnmodifiedNodeFont = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the font used by nodes from scratch.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shared Property FromScratchNodeFont() As Font
            Get
                Return _FromScratchNodeFont
            End Get
            Set(ByVal value As Font)
                _FromScratchNodeFont = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the font used by deleted nodes.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shared Property DeletedNodeFont() As Font
            Get
                Return _DeletedNodeFont
            End Get
            Set(ByVal value As Font)
                _DeletedNodeFont = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the font used by modified nodes.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shared Property ModifiedNodeFont() As Font
            Get
                Return _ModifiedNodeFont
            End Get
            Set(ByVal value As Font)
                _ModifiedNodeFont = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the foreground color used by unmodified nodes.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shared Property UnmodifiedNodeColor() As Color
            Get
                Return _UnmodifiedNodeColor
            End Get
            Set(ByVal value As Color)
                _UnmodifiedNodeColor = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the foreground color used by modified nodes.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shared Property ModifiedNodeColor() As Color
            Get
                Return _ModifiedNodeColor
            End Get
            Set(ByVal value As Color)
                _ModifiedNodeColor = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Forecolor used by nodes from scratch.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shared Property FromScratchNodeColor() As Color
            Get
                Return _FromScratchNodeColor
            End Get
            Set(ByVal value As Color)
                _FromScratchNodeColor = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Forecolor used by deleted nodes.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shared Property DeletedNodeColor() As Color
            Get
                Return _DeletedNodeColor
            End Get
            Set(ByVal value As Color)
                _DeletedNodeColor = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the back color used for highlighted items.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shared Property HighlightedNodeBackColor() As Color
            Get
                Return _HighlightedNodeBackColor
            End Get
            Set(ByVal value As Color)
                _HighlightedNodeBackColor = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the fore color used for highlighted nodes.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Shared Property HighlightedNodeForeColor() As Color
            Get
                Return _HighlightedNodeForeColor
            End Get
            Set(ByVal value As Color)
                _HighlightedNodeForeColor = value
            End Set
        End Property

        ''' <summary>
        ''' The node which was right-clicked last.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Private Property RightClickedNode() As TreeNode
            Get
                Return _RightClickedNode
            End Get
            Set(ByVal value As TreeNode)
                _RightClickedNode = value
            End Set
        End Property
        ''' <summary>
        ''' Kept because the context menu handlers run after the click, when the selected node may
        ''' differ from the one clicked.
        ''' </summary>
        Private _RightClickedNode As TreeNode

        ''' <summary>
        ''' Gets the host form, that is, if any, which hosts this ProjectTreeView.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property HostForm() As Form
            Get
                Return Globals.GetHostForm(Me)
            End Get
        End Property

        ''' <summary>
        ''' Gets the host form, that is, if any, which hosts this ProjectTreeView.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property HostSmmeForm() As Forms.frmSmme
            Get
                ' Returns Nothing when there is no host form, or when the host is not frmSmme or
                ' derived from it.
                Dim Form As Form = GetHostForm(Me)
                If IsObjectExactTypeOrInheritedFromType(Of Forms.frmSmme)(Form) Then
                    Return DirectCast(Form, Forms.frmSmme)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the BeginUpdate counter used to track the
        ''' current level of begin/end update levels in calls to
        ''' either BeginUpdate() or EndUpdate().
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
         <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
         Private Property BeginUpdateCount() As Integer
            Get
                Return _BeginUpdateCount
            End Get
            Set(ByVal value As Integer)
                _BeginUpdateCount = value
            End Set
        End Property
        ''' <summary>
        ''' Counts nested update calls. It starts at 0 when the control loads.
        ''' </summary>
        Private _BeginUpdateCount As Integer

        ''' <summary>
        ''' Gets or sets the node which -as of the last OnMouseMove event- was hovered.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Private Property PrevHoverNode() As TreeNode
            Get
                Return _PrevHoverNode
            End Get
            Set(ByVal value As TreeNode)
                _PrevHoverNode = value
            End Set
        End Property
        ''' <summary>
        ''' The hovered node is remembered so its highlight can be removed when the mouse moves to
        ''' another node.
        ''' </summary>
        Private _PrevHoverNode As TreeNode

        ''' <summary>
        ''' Gets or sets the previous hover node's backcolor as saved on last MouseOver.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
       Private Property PrevHoverNodeBackColor() As Color
            Get
                Return _PrevHoverNodeBackColor
            End Get
            Set(ByVal value As Color)
                _PrevHoverNodeBackColor = value
            End Set
        End Property
        ''' <summary>
        ''' Saved before highlighting, so the hovered node gets back its creation-state colour
        ''' afterwards.
        ''' </summary>
        Private _PrevHoverNodeBackColor As Color

        ''' <summary>
        ''' Gets or sets the previous hover node's forecolor as saved on last MouseOver.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Private Property PrevHoverNodeForeColor() As Color
            Get
                Return _PrevHoverNodeForeColor
            End Get
            Set(ByVal value As Color)
                _PrevHoverNodeForeColor = value
            End Set
        End Property
        Private _PrevHoverNodeForeColor As Color

#End Region

#Region " Methods "

        ''' <summary>
        ''' Initializes the control and builds the project tree.
        ''' </summary>
        Private Sub ctlProjectTreeView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            'Initialize the BeginUpdateCount to 0
            BeginUpdateCount = 0

            'Initialize PrevHoverNode
            PrevHoverNode = Nothing

            ' Node image keys are resolved against this list, so it is filled and attached before
            ' the tree is built.
            BuildImageList()
            RefreshProjectTree()

        End Sub

        ''' <summary>
        ''' Recreates the imagelist used by the project tree.
        ''' </summary>
        Public Sub BuildImageList()
            ' These keys must match the ImageKey and SelectedImageKey strings used when nodes are
            ' created.
            ilNodes.Images.Add("tnMusicCabinet", SMME.Resources.Global_Resources.tnMusicCabinet)
            ilNodes.Images.Add("tnMusicFolder", SMME.Resources.Global_Resources.tnMusicFolder)
            ilNodes.Images.Add("tnMusicSheet", SMME.Resources.Global_Resources.tnMusicSheet)
            ilNodes.Images.Add("tnInstrument", SMME.Resources.Global_Resources.tnInstrument)
            ilNodes.Images.Add("tnSoundFile", SMME.Resources.Global_Resources.tnSoundFile)
            Me.tvProjectTree.ImageList = Me.ilNodes
        End Sub

        ''' <summary>
        ''' Clear and rebuild the project treeview.
        ''' </summary>
        Public Sub RefreshProjectTree(Optional ByVal Expand As Boolean? = Nothing)

            ' In the designer no project exists, so the tree is left empty rather than reaching
            ' the main form.
            If Me.DesignMode = True Then Exit Sub

            If tvProjectTree Is Nothing Then Exit Sub

            tvProjectTree.BeginUpdate()

            'Clear all nodes and remove the project node reference
            ProjectNode = Nothing
            ' Clearing detaches the old nodes. Items keep their old TreeViewItem until the loop
            ' below reassigns it. Mono keeps a cleared node selected (its FullPath then throws, as
            ' on Exit after Close), so the selection is dropped first.
            tvProjectTree.SelectedNode = Nothing
            tvProjectTree.Nodes.Clear()

            'If there's no project, stop here.
            If Project Is Nothing Then
                ' Every exit after BeginUpdate needs a matching EndUpdate, or the tree stays
                ' frozen and never repaints.
                tvProjectTree.EndUpdate()
                Exit Sub
            End If

            'Projectnode
            ProjectNode = New TreeNode(Project.Name)
            ProjectNode.ImageKey = "tnMusicCabinet"
            ProjectNode.SelectedImageKey = "tnMusicCabinet"
            ProjectNode.Name = Project.Name
            ProjectNode.Tag = Project
            ' This back-reference is how RefreshCollectionTree and RefreshSongTree find the node
            ' to rebuild. Items that never got a node are skipped by those methods.
            Project.TreeViewItem = ProjectNode
            ProjectNode.ContextMenuStrip = Me.ctxProjectMenu

            'Collectionnodes
            Dim i As Integer
            ' Collections is an array. When it is empty, the tree shows only the project node.
            For i = 0 To Project.Collections.Length - 1
                Dim CollectionNode As TreeNode
                Dim Collection As Project.Collection = Project.Collections(i)
                ' The node key is the collection name, so a lookup by key returns the first
                ' collection with that name.
                CollectionNode = ProjectNode.Nodes.Add(Collection.Name, Collection.Name, "tnMusicFolder", "tnMusicFolder")
                CollectionNode.Tag = Collection
                Collection.TreeViewItem = CollectionNode
                CollectionNode.ContextMenuStrip = ctxCollectionMenu
                ApplyCreationFlag(CollectionNode, Collection.Creation)
                'Songnodes
                Dim SongsFolderNode As TreeNode = CollectionNode.Nodes.Add("Songs", "Songs", "tnMusicFolder", "tnMusicFolder")
                ' A fresh folder object is created on every rebuild and is given no tree node
                ' reference. Its only link is back to the owning collection, which the folder
                ' context menus need.
                SongsFolderNode.Tag = New Project.SongsFolder()
                DirectCast(SongsFolderNode.Tag, Project.SongsFolder).Collection = Collection
                SongsFolderNode.ContextMenuStrip = ctxSongsFolderMenu
                Me.AddSongsToCollection(CollectionNode, Collection.Songs, Expand)
                'Instrumentnodes
                Dim InstrumentsFolderNode As TreeNode = CollectionNode.Nodes.Add("Instruments", "Instruments", "tnMusicFolder", "tnMusicFolder")
                InstrumentsFolderNode.Tag = New Project.InstrumentsFolder()
                DirectCast(InstrumentsFolderNode.Tag, Project.InstrumentsFolder).Collection = Collection
                InstrumentsFolderNode.ContextMenuStrip = ctxInstrumentsFolderMenu
                Me.AddInstrumentsToCollection(CollectionNode, Collection.Instruments, Expand)
                'SoundFilenodes
                Dim SoundFilesFolderNode As TreeNode = CollectionNode.Nodes.Add("Sound Files", "Sound Files", "tnMusicFolder", "tnMusicFolder")
                SoundFilesFolderNode.Tag = New Project.SoundFilesFolder()
                DirectCast(SoundFilesFolderNode.Tag, Project.SoundFilesFolder).Collection = Collection
                SoundFilesFolderNode.ContextMenuStrip = ctxSoundFilesFolderMenu
                Me.AddSoundFilesToCollection(CollectionNode, Collection.SoundFiles, Expand)

                ' With Expand Nothing, the new nodes keep the default collapsed state, except
                ' where the Add methods change it.
                If Expand.HasValue = True Then
                    If Expand.Value = True Then
                        CollectionNode.Expand()
                        SongsFolderNode.Expand()
                        InstrumentsFolderNode.Expand()
                        SoundFilesFolderNode.Expand()
                    Else
                        CollectionNode.Collapse()
                        SongsFolderNode.Collapse()
                        InstrumentsFolderNode.Collapse()
                        SoundFilesFolderNode.Collapse()
                    End If
                End If
            Next i
            ' The project node is attached only after all collection subtrees are complete.
            tvProjectTree.Nodes.Add(ProjectNode)
            ' The project node is always expanded, whatever Expand says, so the collections stay
            ' visible.
            ProjectNode.Expand()

            tvProjectTree.EndUpdate()

        End Sub

        ''' <summary>
        ''' Clear and rebuild the project treeview node for the specified collection.
        ''' </summary>
        ''' <param name="col">The collection to expand.</param>
        Public Sub RefreshCollectionTree(ByVal col As Project.Collection, Optional ByVal Expand As Boolean? = Nothing)

            If Me.DesignMode = True Then Exit Sub

            If tvProjectTree Is Nothing Then Exit Sub

            ' Without a project there is no tree to update.
            If Me.Project Is Nothing Then
                Exit Sub
            End If

            ' col itself must not be Nothing. Only RefreshItemTree checks for that before calling
            ' here.
            If col.TreeViewItem Is Nothing Then Exit Sub

            tvProjectTree.BeginUpdate()

            Dim CollectionNode As TreeNode = col.TreeViewItem
            ' The creation state may have changed since the node was built, so font and colour are
            ' applied again.
            ApplyCreationFlag(CollectionNode, col.Creation)
            ' This removes the three folder nodes too. They are recreated below, in the same order
            ' as in RefreshProjectTree.
            col.TreeViewItem.Nodes.Clear()

            'Songnodes
            Dim SongsFolderNode As TreeNode = CollectionNode.Nodes.Add("Songs", "Songs", "tnMusicFolder", "tnMusicFolder")
            SongsFolderNode.Tag = New Project.SongsFolder()
            DirectCast(SongsFolderNode.Tag, Project.SongsFolder).Collection = col
            SongsFolderNode.ContextMenuStrip = ctxSongsFolderMenu
            Me.AddSongsToCollection(CollectionNode, col.Songs, Expand)
            'Instrumentnodes
            Dim InstrumentsFolderNode As TreeNode = CollectionNode.Nodes.Add("Instruments", "Instruments", "tnMusicFolder", "tnMusicFolder")
            InstrumentsFolderNode.Tag = New Project.InstrumentsFolder()
            DirectCast(InstrumentsFolderNode.Tag, Project.InstrumentsFolder).Collection = col
            InstrumentsFolderNode.ContextMenuStrip = ctxInstrumentsFolderMenu
            Me.AddInstrumentsToCollection(CollectionNode, col.Instruments, Expand)
            'SoundFilenodes
            Dim SoundFilesFolderNode As TreeNode = CollectionNode.Nodes.Add("Sound Files", "Sound Files", "tnMusicFolder", "tnMusicFolder")
            SoundFilesFolderNode.Tag = New Project.SoundFilesFolder()
            DirectCast(SoundFilesFolderNode.Tag, Project.SoundFilesFolder).Collection = col
            SoundFilesFolderNode.ContextMenuStrip = ctxSoundFilesFolderMenu
            Me.AddSoundFilesToCollection(CollectionNode, col.SoundFiles, Expand)

            ' Unlike the full refresh, only the collection node is expanded or collapsed here. The
            ' recreated folder nodes are left to the Add methods.
            If Expand.HasValue = True Then
                If Expand.Value = True Then
                    CollectionNode.Expand()
                Else
                    CollectionNode.Collapse()
                End If
            End If

            tvProjectTree.EndUpdate()

        End Sub

        ''' <summary>
        ''' Clear and rebuild the project treeview node for the specified song.
        ''' </summary>
        ''' <param name="sng">The song to expand.</param>
        Public Sub RefreshSongTree(ByVal sng As Project.Song, Optional ByVal Expand As Boolean? = Nothing)

            If Me.DesignMode = True Then Exit Sub

            If tvProjectTree Is Nothing Then Exit Sub

            If Me.Project Is Nothing Then
                Exit Sub
            End If

            ' A song with no node yet is not in the tree, so there is nothing to rebuild.
            If sng.TreeViewItem Is Nothing Then Exit Sub

            tvProjectTree.BeginUpdate()

            Dim SongNode As TreeNode = sng.TreeViewItem
            ' The creation state may have changed since the node was built, so font and colour are
            ' applied again.
            ApplyCreationFlag(SongNode, sng.Creation)
            ' All sheet nodes are dropped and rebuilt from sng.Sheets. sng must not be Nothing.
            sng.TreeViewItem.Nodes.Clear()

            Me.AddSheetsToSong(SongNode, sng.Sheets, Expand)

            If Expand.HasValue = True Then
                If Expand.Value = True Then
                    SongNode.Expand()
                Else
                    SongNode.Collapse()
                End If
            End If

            tvProjectTree.EndUpdate()

        End Sub

        ''' <summary>
        ''' Refresh the tree node of the specified project item.
        ''' </summary>
        ''' <param name="Item">The project item to refresh.</param>
        Public Sub RefreshItemTree(ByVal Item As Project.ProjectItem, Optional ByVal Expand As Boolean? = Nothing)

            If Item Is Nothing Then Exit Sub

            ' Folder items and unknown types throw NotImplementedException, so callers must not
            ' pass them.
            Select Case Item.ItemType
                Case SMME.Project.ProjectItemTypes.Project
                    ' The item itself is not used. The whole tree is rebuilt from the current
                    ' project.
                    Call Me.RefreshProjectTree(Expand)
                Case SMME.Project.ProjectItemTypes.Collection
                    Me.RefreshCollectionTree(DirectCast(Item, Project.Collection), Expand)
                Case SMME.Project.ProjectItemTypes.Song
                    Me.RefreshSongTree(DirectCast(Item, Project.Song), Expand)
                Case SMME.Project.ProjectItemTypes.Sheet
                    ' A reverted sheet holds new pattern objects, so its pattern nodes are rebuilt.
                    If Item.TreeViewItem Is Nothing Then Exit Sub
                    ApplyCreationFlag(Item.TreeViewItem, Item.Creation)
                    Item.TreeViewItem.Nodes.Clear()
                    Me.AddPatternsToSheet(Item.TreeViewItem, DirectCast(Item, Project.Sheet).Patterns, Expand)
                Case SMME.Project.ProjectItemTypes.Pattern, SMME.Project.ProjectItemTypes.Instrument, SMME.Project.ProjectItemTypes.SoundFile
                    ' These nodes have no children: only their text and flag follow the item.
                    If Item.TreeViewItem Is Nothing Then Exit Sub
                    Item.TreeViewItem.Text = Item.Name
                    ApplyCreationFlag(Item.TreeViewItem, Item.Creation)
                Case SMME.Project.ProjectItemTypes.SongsFolder
                    Throw New NotImplementedException()
                Case SMME.Project.ProjectItemTypes.InstrumentsFolder
                    Throw New NotImplementedException()
                Case SMME.Project.ProjectItemTypes.SoundFilesFolder
                    Throw New NotImplementedException()
                Case Else
                    Throw New NotImplementedException()
            End Select

        End Sub

        ''' <summary>
        ''' Adds SoundFileNodes with the specified sound files to the specified collectionnode.
        ''' </summary>
        ''' <param name="CollectionNode">The collectionnode to add the soundfiles to.</param>
        ''' <param name="SoundFiles">The soundfiles to add.</param>
        ''' <param name="Expand">Expand Soundfiles and / or CollectionNode?</param>
        Public Sub AddSoundFilesToCollection(ByVal CollectionNode As TreeNode, ByVal SoundFiles() As Project.SoundFile, Optional ByVal Expand As Boolean? = Nothing)

            ' Must stay paired with EndTreeUpdate below. This runs inside the
            ' BeginUpdate/EndUpdate of the refresh methods, so calls nest.
            Me.BeginTreeUpdate()

            ' The folder is looked up by its key, so this only works if the caller has already
            ' added a child keyed exactly "Sound Files" to CollectionNode. If that child is
            ' missing, this returns Nothing and the loop below fails on the first sound file.
            Dim SoundFilesNode As TreeNode = CollectionNode.Nodes("Sound Files")

            Dim SoundFile As Project.SoundFile
            ' SoundFiles must not be Nothing. An empty array adds no nodes but still applies
            ' Expand.
            For Each SoundFile In SoundFiles
                ' The key is the file name. Duplicate names are accepted, but a lookup by key
                ' finds only the first.
                Dim SoundFileNode As TreeNode = SoundFilesNode.Nodes.Add(SoundFile.Name, SoundFile.Name, "tnSoundFile", "tnSoundFile")
                SoundFileNode.Tag = SoundFile
                SoundFile.TreeViewItem = SoundFileNode
                SoundFileNode.ContextMenuStrip = ctxSoundFileMenu
                ApplyCreationFlag(SoundFileNode, SoundFile.Creation)
            Next

            ' Despite the parameter description, this expands or collapses the collection node,
            ' not the Sound Files folder. With Nothing, the node keeps its current state.
            If Expand.HasValue = True Then
                If Expand.Value = True Then
                    CollectionNode.Expand()
                Else
                    CollectionNode.Collapse()
                End If
            End If

            Me.EndTreeUpdate()

        End Sub

#End Region

    End Class

End Namespace
