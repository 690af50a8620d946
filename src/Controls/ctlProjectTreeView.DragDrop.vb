' Implements drag-and-drop, node coloring, label editing and keyboard handling for the project
' tree, mapping each tree node's Tag (a ProjectItem or a Folder) to a NodeTypes value and to the
' object that drag rules act on. A drag starts in tvProjectTreeOnItemDrag with the ProjectItem
' itself as payload. While the mouse moves, tvProjectTreeOnDragOver asks GetDragEffect which
' effect to show and highlights the hovered node. On release, tvProjectTreeOnDragDrop runs
' DoItemDrop, which repeats the same rules and performs the link, copy or move. The partial class
' shares PrevHoverNode, ModKeyState, RightClickedNode and ProjectNode with these handlers.
Imports SMME.Project
Imports SMME.Exceptions
Imports SMME.Common

Namespace Controls
Partial Public Class ctlProjectTreeView
    Inherits UserControl

#Region "Helper Functions"
#Region "Drag-Drop"
    ''' <summary>
    ''' Returns the effect the cursor shows for dropping Source on Target; Source is usually the
    ''' drag IDataObject and Target the TreeNode under the mouse. The rule branches here must stay
    ''' identical to DoItemDrop, otherwise the user sees one effect and gets another action. Any
    ''' branch whose conditions fail falls through to the final Return None, and so does every pair
    ''' not listed, e.g. a SoundFile dropped on a Song.
    ''' </summary>
    Private Function GetDragEffect(ByVal Source As Object, ByVal Target As Object) As DragDropEffects
        Dim tSource As NodeTypes = GetNodeTypeFromObject(Source) ' Probably WAY to easy to hest velden of name verkeerd te krijgen, cause soms handel je met nodes en soms met project items. Beter create meerdere wrapper functies zo die aanname conflicten voorkomt, zoals dit eigenlijk.
        Dim tTarget As NodeTypes = GetNodeTypeFromObject(Target)
        Dim tsItem = GetProjectItemFromObject(Source)
        Dim ttItem = GetProjectItemFromObject(Target)

        ' Node types come from GetNodeTypeFromObject, which throws for an unrecognised tag. A
        ' missing node or an unreadable payload gives Unknown, which matches no case here and
        ' yields None.
        Select Case tSource
            Case NodeTypes.SoundFile
                Select Case tTarget
                    Case NodeTypes.Instrument
                        ' A sound file can only be linked to an instrument outside the common
                        ' collection. The sound file must then sit in that instrument's own
                        ' collection or in a common one. Example: file in common collection C,
                        ' instrument in collection A (not common) gives Link; file in collection B
                        ' gives None.
                        If Not DirectCast(ttItem, SMME.Project.Instrument).Collection.IsCommon Then
                            If DirectCast(tsItem, SMME.Project.SoundFile).Collection Is DirectCast(ttItem, SMME.Project.Instrument).Collection OrElse DirectCast(tsItem, SMME.Project.SoundFile).Collection.IsCommon Then
                                Return DragDropEffects.Link
                            End If
                        End If
                    Case NodeTypes.Collection
                        If Not DirectCast(ttItem, SMME.Project.Collection).IsCommon Then
                            If DirectCast(tsItem, SMME.Project.SoundFile).Collection IsNot DirectCast(ttItem, SMME.Project.Collection) Then
                                ' Shift chooses Move and anything else chooses Copy; the test is
                                ' strict equality with ModKeyStates.Shift, so Shift combined with
                                ' another modifier counts as Copy. DragOver calls this on every
                                ' mouse move, so pressing or releasing Shift mid-drag updates the
                                ' cursor.
                                If ModKeyState = ModKeyStates.Shift Then
                                    Return DragDropEffects.Move
                                Else
                                    Return DragDropEffects.Copy
                                End If
                            End If
                        End If
                    ' A SoundFilesFolder target stands for its owning collection, so the rule is
                    ' the same as dropping on the collection node itself.
                    Case NodeTypes.SoundFilesFolder
                        If Not DirectCast(ttItem, SMME.Project.SoundFilesFolder).Collection.IsCommon Then
                            If DirectCast(tsItem, SMME.Project.SoundFile).Collection IsNot DirectCast(ttItem, SMME.Project.SoundFilesFolder).Collection Then
                                If ModKeyState = ModKeyStates.Shift Then
                                    Return DragDropEffects.Move
                                Else
                                    Return DragDropEffects.Copy
                                End If
                            End If
                        End If
                    ' These targets give no effect for a sound file and fall through to None.
                    Case NodeTypes.SoundFile
                    Case NodeTypes.Song
                    Case NodeTypes.Sheet
                    Case NodeTypes.Pattern

                End Select
            ' Instruments follow the sound-file collection rules, with InstrumentsFolder standing
            ' for its collection. Instruments have no link target.
            Case NodeTypes.Instrument
                Select Case tTarget
                    Case NodeTypes.Collection
                        If Not DirectCast(ttItem, SMME.Project.Collection).IsCommon Then
                            If DirectCast(tsItem, SMME.Project.Instrument).Collection IsNot DirectCast(ttItem, SMME.Project.Collection) Then
                                If ModKeyState = ModKeyStates.Shift Then
                                    Return DragDropEffects.Move
                                Else
                                    Return DragDropEffects.Copy
                                End If
                            End If
                        End If
                    Case NodeTypes.InstrumentsFolder
                        If Not DirectCast(ttItem, SMME.Project.InstrumentsFolder).Collection.IsCommon Then
                            If DirectCast(tsItem, SMME.Project.Instrument).Collection IsNot DirectCast(ttItem, SMME.Project.InstrumentsFolder).Collection Then
                                If ModKeyState = ModKeyStates.Shift Then
                                    Return DragDropEffects.Move
                                Else
                                    Return DragDropEffects.Copy
                                End If
                            End If
                        End If
                End Select

        End Select
        Return DragDropEffects.None
    End Function
    ''' <summary>
    ''' Shows drag hover feedback. The node that was highlighted before is reset when the hover
    ''' moves to another node or to Nothing. Then the new node gets the highlight colors. Hovering
    ''' the same node again just reapplies the highlight. Passing Nothing clears all feedback, which
    ''' is how the drop handler removes it.
    ''' </summary>
    Private Sub HightlightHoveredNode(ByVal Node As TreeNode)
        If Me.PrevHoverNode IsNot Nothing Then
            If Node Is Nothing OrElse Not Me.PrevHoverNode.Equals(Node) Then
                Me.PrevHoverNode.BackColor = Me.tvProjectTree.BackColor
                ' ColorNode restores the creation-type foreground color, so the reset node returns
                ' to its normal look and not just the tree default.
                ColorNode(Me.PrevHoverNode)
            End If
        End If

        If Node IsNot Nothing Then
            Node.BackColor = Me.HighlightedNodeBackColor
            Node.ForeColor = Me.HighlightedNodeForeColor
        End If

        ' The last hovered node is stored even when it is Nothing, so the next call has nothing to
        ' reset.
        Me.PrevHoverNode = Node
    End Sub
    ''' <summary>
    ''' Runs the action that GetDragEffect advertised, using the same type, collection and Shift
    ''' checks. Because the checks run again at drop time, a drop onto a node that GetDragEffect
    ''' rejected does nothing.
    ''' </summary>
    Public Sub DoItemDrop(ByVal Source As Object, ByVal Target As Object)
        Dim tSource As NodeTypes = GetNodeTypeFromObject(Source)
        Dim tTarget As NodeTypes = GetNodeTypeFromObject(Target)
        Dim tsItem = GetProjectItemFromObject(Source)
        Dim ttItem = GetProjectItemFromObject(Target)

        Dim handled As Boolean = False
        Select Case tSource
            Case NodeTypes.SoundFile
                Select Case tTarget
                    Case NodeTypes.Instrument
                        If Not DirectCast(ttItem, SMME.Project.Instrument).Collection.IsCommon Then
                            ' Same condition as the Link case in GetDragEffect. Only a file from
                            ' the instrument's own collection or from a common collection is
                            ' linked.
                            If DirectCast(tsItem, SMME.Project.SoundFile).Collection Is DirectCast(ttItem, SMME.Project.Instrument).Collection OrElse DirectCast(tsItem, SMME.Project.SoundFile).Collection.IsCommon Then
                                Call LinkSoundFileToInstrument(DirectCast(tsItem, SMME.Project.SoundFile), DirectCast(ttItem, SMME.Project.Instrument))
                            End If
                        End If
                    Case NodeTypes.Collection
                        If Not DirectCast(ttItem, SMME.Project.Collection).IsCommon Then
                            If DirectCast(tsItem, SMME.Project.SoundFile).Collection IsNot DirectCast(ttItem, SMME.Project.Collection) Then
                                If ModKeyState = ModKeyStates.Shift Then
                                    Call MoveSoundFileToCollection(DirectCast(tsItem, SMME.Project.SoundFile), DirectCast(ttItem, SMME.Project.Collection))
                                Else
                                    Call CopySoundFileToCollection(DirectCast(tsItem, SMME.Project.SoundFile), DirectCast(ttItem, SMME.Project.Collection))
                                End If
                            End If
                        End If
                    ' The folder is resolved to its Collection before the move or copy, so both
                    ' targets end up in the same collection-level helpers.
                    Case NodeTypes.SoundFilesFolder
                        If Not DirectCast(ttItem, SMME.Project.SoundFilesFolder).Collection.IsCommon Then
                            If DirectCast(tsItem, SMME.Project.SoundFile).Collection IsNot DirectCast(ttItem, SMME.Project.SoundFilesFolder).Collection Then
                                If ModKeyState = ModKeyStates.Shift Then
                                    Call MoveSoundFileToCollection(DirectCast(tsItem, SMME.Project.SoundFile), DirectCast(ttItem, SMME.Project.SoundFilesFolder).Collection)
                                Else
                                    Call CopySoundFileToCollection(DirectCast(tsItem, SMME.Project.SoundFile), DirectCast(ttItem, SMME.Project.SoundFilesFolder).Collection)
                                End If
                            End If
                        End If
                    Case NodeTypes.SoundFile
                    Case NodeTypes.Song
                    Case NodeTypes.Sheet
                    Case NodeTypes.Pattern

                End Select
            ' Instrument drops mirror the sound-file collection rules; dropping on an instrument
            ' or sound file node does nothing.
            Case NodeTypes.Instrument
                Select Case tTarget
                    Case NodeTypes.Collection
                        If Not DirectCast(ttItem, SMME.Project.Collection).IsCommon Then
                            If DirectCast(tsItem, SMME.Project.Instrument).Collection IsNot DirectCast(ttItem, SMME.Project.Collection) Then
                                If ModKeyState = ModKeyStates.Shift Then
                                    Call MoveInstrumentToCollection(DirectCast(tsItem, SMME.Project.Instrument), DirectCast(ttItem, SMME.Project.Collection))
                                Else
                                    Call CopyInstrumentToCollection(DirectCast(tsItem, SMME.Project.Instrument), DirectCast(ttItem, SMME.Project.Collection))
                                End If
                            End If
                        End If
                    Case NodeTypes.InstrumentsFolder
                        If Not DirectCast(ttItem, SMME.Project.InstrumentsFolder).Collection.IsCommon Then
                            If DirectCast(tsItem, SMME.Project.Instrument).Collection IsNot DirectCast(ttItem, SMME.Project.InstrumentsFolder).Collection Then
                                If ModKeyState = ModKeyStates.Shift Then
                                    Call MoveInstrumentToCollection(DirectCast(tsItem, SMME.Project.Instrument), DirectCast(ttItem, SMME.Project.InstrumentsFolder).Collection)
                                Else
                                    Call CopyInstrumentToCollection(DirectCast(tsItem, SMME.Project.Instrument), DirectCast(ttItem, SMME.Project.InstrumentsFolder).Collection)
                                End If
                            End If
                        End If
                End Select
            ' Song and Sheet sources have no drop action, and GetDragEffect gives them None.
            Case NodeTypes.Song
            Case NodeTypes.Sheet
        End Select
    End Sub
#End Region
    ''' <summary>
    ''' Resets a node to its resting look. The foreground comes from the tag's creation state, and
    ''' the background is set to a fully transparent white (alpha 0). A null node is ignored.
    ''' </summary>
    Public Shared Sub ColorNode(ByRef Node As TreeNode)
        If Node Is Nothing Then Return
        Node.ForeColor = GetCreationTypeForeColor(GetNodeCreationType(Node))
        Node.BackColor = Color.FromArgb(0, 255, 255, 255)
    End Sub
    ''' <summary>
    ''' A node whose Tag is not a ProjectItem, for example a Folder tag, reports None. So does a
    ''' null node.
    ''' </summary>
    Public Shared Function GetNodeCreationType(ByRef Node As TreeNode) As ProjectItemCreationTypes
        If Node Is Nothing Then Return ProjectItemCreationTypes.None

        If IsObjectExactTypeOrInheritedFromType(Of ProjectItem)(Node.Tag) Then
            Return DirectCast(Node.Tag, ProjectItem).Creation
        End If
        Return ProjectItemCreationTypes.None
    End Function
    ''' <summary>
    ''' Maps creation state to text color. None and any unlisted value fall back to black.
    ''' </summary>
    Public Shared Function GetCreationTypeForeColor(ByVal CreationType As ProjectItemCreationTypes) As Color
        Select Case CreationType
            Case ProjectItemCreationTypes.Deleted
                Return DeletedNodeColor
            Case ProjectItemCreationTypes.FromScratch
                Return FromScratchNodeColor
            Case ProjectItemCreationTypes.Modified
                Return ModifiedNodeColor
            Case ProjectItemCreationTypes.Unmodified
                Return UnmodifiedNodeColor
            Case Else
                Return Color.Black
        End Select
    End Function
    ''' <summary>
    ''' Sets both font and color. Only Deleted uses DeletedNodeFont; every other state uses
    ''' UnmodifiedNodeFont. An unrecognised value is shown in red and traced through DOCL. Node must
    ''' not be Nothing, because it is used without a check.
    ''' </summary>
    Public Shared Sub ApplyCreationFlag(ByRef Node As TreeNode, ByVal CreationType As ProjectItemCreationTypes)
        Select Case CreationType
            Case SMME.Project.ProjectItemCreationTypes.Deleted
                Node.NodeFont = DeletedNodeFont
                Node.ForeColor = DeletedNodeColor
            Case SMME.Project.ProjectItemCreationTypes.FromScratch
                Node.NodeFont = UnmodifiedNodeFont
                Node.ForeColor = FromScratchNodeColor
            Case SMME.Project.ProjectItemCreationTypes.Modified
                Node.NodeFont = UnmodifiedNodeFont
                Node.ForeColor = ModifiedNodeColor
            Case SMME.Project.ProjectItemCreationTypes.Unmodified
                Node.NodeFont = UnmodifiedNodeFont
                Node.ForeColor = UnmodifiedNodeColor
            Case SMME.Project.ProjectItemCreationTypes.None
                Node.NodeFont = UnmodifiedNodeFont
                Node.ForeColor = Color.Black
            Case Else
                Node.NodeFont = UnmodifiedNodeFont
                Node.ForeColor = Color.Red
                DOCL("Unrecognized creation type", TraceCategories.Uncategorized)
        End Select
    End Sub
    ''' <summary>
    ''' A TreeNode gives its Tag cast to ProjectItem, so the tag must be a ProjectItem or Nothing;
    ''' DirectCast throws on a Folder tag. A bare ProjectItem is returned as is, and anything else
    ''' gives Nothing.
    ''' </summary>
    Public Shared Function GetDragProjectItem(ByVal obj As Object) As ProjectItem
        If IsObjectExactTypeOrInheritedFromType(Of TreeNode)(obj) Then Return DirectCast(DirectCast(obj, TreeNode).Tag, ProjectItem)
        If IsObjectExactTypeOrInheritedFromType(Of ProjectItem)(obj) Then Return DirectCast(obj, ProjectItem)
        Return Nothing
    End Function
    Public Shared Function GetDragProjectItemType(ByVal obj As Object) As SMME.Project.ProjectItemTypes
        Dim it As SMME.Project.ProjectItem = GetDragProjectItem(obj)
        ' Invalid means the object held no ProjectItem.
        If it Is Nothing Then Return SMME.Project.ProjectItemTypes.Invalid Else Return it.ItemType
    End Function

    ''' <summary>
    ''' Unknown is returned only for a null node or an empty Tag. Any other tag goes to
    ''' GetNodeTypeFromTag, which can throw.
    ''' </summary>
    Public Shared Function GetNodeTypeFromNode(ByVal obj As TreeNode) As NodeTypes
        If obj Is Nothing Then Return NodeTypes.Unknown
        If Not IsObjectExactTypeOrInheritedFromType(Of TreeNode)(obj) Then Return NodeTypes.Unknown
        If obj.Tag Is Nothing Then Return NodeTypes.Unknown

        Return GetNodeTypeFromTag(obj.Tag)
    End Function
    ''' <summary>
    ''' ProjectItems map by ItemType and Folders map by FolderType. A ProjectItem whose ItemType is
    ''' a folder type throws, because folder nodes are tagged with Folder objects. Any other object
    ''' also throws, so callers must filter Nothing and unknown payloads first.
    ''' </summary>
    Public Shared Function GetNodeTypeFromTag(ByVal obj As Object) As NodeTypes
        If IsObjectExactTypeOrInheritedFromType(Of SMME.Project.ProjectItem)(obj) Then
            Select Case DirectCast(obj, SMME.Project.ProjectItem).ItemType
                Case SMME.Project.ProjectItemTypes.Project : Return NodeTypes.Project
                Case SMME.Project.ProjectItemTypes.Collection : Return NodeTypes.Collection
                Case SMME.Project.ProjectItemTypes.Instrument : Return NodeTypes.Instrument
                Case SMME.Project.ProjectItemTypes.SoundFile : Return NodeTypes.SoundFile
                Case SMME.Project.ProjectItemTypes.Song : Return NodeTypes.Song
                Case SMME.Project.ProjectItemTypes.Sheet : Return NodeTypes.Sheet
                Case SMME.Project.ProjectItemTypes.Pattern : Return NodeTypes.Pattern
                Case SMME.Project.ProjectItemTypes.SongsFolder, SMME.Project.ProjectItemTypes.InstrumentsFolder, SMME.Project.ProjectItemTypes.SoundFilesFolder : Throw New Exception("project items not expected for folders. this is prolly a good thing though.")
                Case Else : Throw New Exception("Unknown node type")
            End Select
        ElseIf IsObjectExactTypeOrInheritedFromType(Of SMME.Project.Folder)(obj) Then
            Select Case DirectCast(obj, SMME.Project.Folder).FolderType
                Case SMME.Project.FolderTypes.InstrumentsFolder : Return NodeTypes.InstrumentsFolder
                Case SMME.Project.FolderTypes.SongsFolder : Return NodeTypes.SongsFolder
                Case SMME.Project.FolderTypes.SoundFilesFolder : Return NodeTypes.SoundFilesFolder
                Case Else : Throw New Exception("Unknown node type")
            End Select
        Else : Throw New Exception("Unknown node type")
        End If
    End Function
    ''' <summary>
    ''' Unwraps a drag payload through GetDragDropObject and classifies the object inside. If that
    ''' call returns the data object itself, passing it to GetNodeTypeFromObject would land in this
    ''' function again without end, so that case gives Unknown.
    ''' </summary>
    Public Shared Function GetNodeTypeFromData(ByVal obj As Object) As NodeTypes
        If obj Is Nothing Then Return NodeTypes.Unknown
        If Not IsObjectExactTypeOrInheritedFromType(Of IDataObject)(obj) Then Return NodeTypes.Unknown

        Dim dta As IDataObject = DirectCast(obj, IDataObject)

        Dim o As Object = GetDragDropObject(dta)
        If o Is Nothing OrElse ReferenceEquals(dta, o) Then Return NodeTypes.Unknown
        Return GetNodeTypeFromObject(o)
    End Function
    ''' <summary>
    ''' Order matters here. TreeNode is tested first, then IDataObject, and anything else is treated
    ''' as a bare tag. In a drag, Source is the IDataObject from DragEventArgs and Target is the
    ''' TreeNode from GetNodeAt.
    ''' </summary>
    Public Shared Function GetNodeTypeFromObject(ByVal obj As Object) As NodeTypes
        If obj Is Nothing Then Return NodeTypes.Unknown

        If IsObjectExactTypeOrInheritedFromType(Of TreeNode)(obj) Then Return GetNodeTypeFromNode(DirectCast(obj, TreeNode))
        If IsObjectExactTypeOrInheritedFromType(Of IDataObject)(obj) Then Return GetNodeTypeFromData(obj)
        Return GetNodeTypeFromTag(obj)
    End Function

    ''' <summary>
    ''' Unlike the NodeTypes functions, the project-item lookups never throw. An unsupported tag
    ''' simply gives Nothing.
    ''' </summary>
    Public Shared Function GetProjectItemFromNode(ByVal obj As TreeNode) As Object
        If obj Is Nothing Then Return Nothing
        If Not IsObjectExactTypeOrInheritedFromType(Of TreeNode)(obj) Then Return Nothing
        If obj.Tag Is Nothing Then Return Nothing

        Return GetProjectItemFromTag(obj.Tag)
    End Function
    ''' <summary>
    ''' Both ProjectItem and Folder count as drag items, which is why the result is typed Object.
    ''' Callers cast it by the node type they got from the matching NodeTypes lookup.
    ''' </summary>
    Public Shared Function GetProjectItemFromTag(ByVal obj As Object) As Object
        If IsObjectExactTypeOrInheritedFromType(Of SMME.Project.ProjectItem)(obj) Then Return obj
        If IsObjectExactTypeOrInheritedFromType(Of SMME.Project.Folder)(obj) Then Return obj
        Return Nothing
    End Function
    Public Shared Function GetProjectItemFromData(ByVal obj As Object) As Object
        If obj Is Nothing Then Return Nothing
        If Not IsObjectExactTypeOrInheritedFromType(Of IDataObject)(obj) Then Return Nothing

        Dim dta As IDataObject = DirectCast(obj, IDataObject)

        Dim o As Object = GetDragDropObject(dta)
        ' As in GetNodeTypeFromData, a payload that returns the data object itself is rejected so
        ' the lookup cannot loop.
        If o Is Nothing OrElse ReferenceEquals(dta, o) Then Return Nothing
        Return GetProjectItemFromTag(o)
    End Function
    ''' <summary>
    ''' Uses the same dispatch order as GetNodeTypeFromObject, so the node type and the item are
    ''' always read from the same object.
    ''' </summary>
    Public Shared Function GetProjectItemFromObject(ByVal obj As Object) As Object
        If obj Is Nothing Then Return Nothing

        If IsObjectExactTypeOrInheritedFromType(Of TreeNode)(obj) Then Return GetProjectItemFromNode(DirectCast(obj, TreeNode))
        If IsObjectExactTypeOrInheritedFromType(Of IDataObject)(obj) Then Return GetProjectItemFromData(obj)
        Return GetProjectItemFromTag(obj)
    End Function

#End Region

#Region "Events"
#Region "TreeView"
    ''' <summary>
    ''' Commits a finished label edit. BeforeLabelEdit has already cancelled edits on nodes without
    ''' a ProjectItem tag, so the DirectCast here only sees ProjectItems.
    ''' </summary>
    Private Sub tvProjectTreeOnAfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvProjectTree.AfterLabelEdit
        Dim pItm As SMME.Project.ProjectItem = DirectCast(e.Node.Tag, SMME.Project.ProjectItem)
        If pItm Is Nothing Then
            e.CancelEdit = True
            Return
        End If
        ' Label is Nothing when the edit ended without a new text. Blank or whitespace-only names
        ' are rejected too, and the node keeps its old text.
        If e.Label Is Nothing OrElse String.IsNullOrWhiteSpace(e.Label) Then
            e.CancelEdit = True
            Return
        End If

        Try
            Select Case pItm.ItemType
                Case ProjectItemTypes.Project
                    ' The project name must pass IsValidFilename and is renamed through Me.Project
                    ' rather than the node's own item.
                    If IsValidFilename(e.Label) Then
                        Me.Project.Rename(e.Label)
                    Else
                        e.CancelEdit = True
                    End If
                ' Folder item types are never renamed.
                Case ProjectItemTypes.SongsFolder, ProjectItemTypes.InstrumentsFolder, ProjectItemTypes.SoundFilesFolder
                    e.CancelEdit = True
                Case ProjectItemTypes.Collection ' Project.Collection
                    pItm.Rename(e.Label)
                Case ProjectItemTypes.Song ' Project.Song
                    pItm.Rename(e.Label)
                Case ProjectItemTypes.Sheet ' Project.Sheet
                    pItm.Rename(e.Label)
                Case ProjectItemTypes.Pattern ' Project.Pattern
                    pItm.Rename(e.Label)
                Case ProjectItemTypes.Instrument ' Project.Instrument
                    pItm.Rename(e.Label)
                Case ProjectItemTypes.SoundFile ' Project.SoundFile
                    pItm.Rename(e.Label)
                Case Else
                    e.CancelEdit = True
            End Select
        Catch ex As NamingConflictException
            e.CancelEdit = True
            MsgBox("Name already exists", MsgBoxStyle.Critical, "Error")
        Catch ex As InvalidNameException
            e.CancelEdit = True
            MsgBox("Invalid name", MsgBoxStyle.Critical, "Error")
        End Try

    End Sub
    ''' <summary>
    ''' Decides whether a label edit may start. It refuses nodes without a ProjectItem tag,
    ''' read-only items, folder item types and any item type not listed.
    ''' </summary>
    Private Sub tvProjectTreeOnBeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvProjectTree.BeforeLabelEdit
        If e.Node.Tag Is Nothing OrElse Not IsObjectExactTypeOrInheritedFromType(Of SMME.Project.ProjectItem)(e.Node.Tag) Then
            e.CancelEdit = True
            Return
        End If

        Dim pItm As SMME.Project.ProjectItem = DirectCast(e.Node.Tag, SMME.Project.ProjectItem)
        If pItm Is Nothing Then
            e.CancelEdit = True
            Return
        End If
        If pItm.IsReadOnly Then
            e.CancelEdit = True
            Return
        End If


        ' Listed types other than the folders fall through and allow the edit.
        Select Case pItm.ItemType
            Case ProjectItemTypes.Project  ' Project.Project
            Case ProjectItemTypes.SongsFolder, ProjectItemTypes.InstrumentsFolder, ProjectItemTypes.SoundFilesFolder
                e.CancelEdit = True
                Return
            Case ProjectItemTypes.Collection  ' Project.Collection
            Case ProjectItemTypes.Song  ' Project.Song
            Case ProjectItemTypes.Sheet  ' Project.Sheet
            Case ProjectItemTypes.Pattern   ' Project.Pattern
            Case ProjectItemTypes.Instrument  ' Project.Instrument
            Case ProjectItemTypes.SoundFile  ' Project.SoundFile
            Case Else
                e.CancelEdit = True
                Return
        End Select

    End Sub
    ''' <summary>
    ''' Handles tree keyboard shortcuts. KeyData includes modifiers, so these cases match only the
    ''' bare key; Shift+F2, for example, is ignored.
    ''' </summary>
    Private Sub tvProjectTreeOnKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvProjectTree.KeyDown
        Select Case e.KeyData
            ' The numeric-keypad * key toggles the selected subtree between fully expanded and
            ' collapsed. Collapse(False) also collapses the child nodes. BeginUpdate and EndUpdate
            ' batch the redraws, and EnsureVisible scrolls the node back into view afterwards.
            Case Keys.Multiply
                Dim tn As TreeNode = Me.tvProjectTree.SelectedNode
                If tn IsNot Nothing Then
                    Me.tvProjectTree.BeginUpdate()
                    If IsFullyExpanded(tn) Then
                        e.Handled = True
                        e.SuppressKeyPress = True

                        tn.Collapse(False)
                    Else
                        e.Handled = True
                        e.SuppressKeyPress = True

                        tn.ExpandAll()
                    End If
                    Me.tvProjectTree.EndUpdate()
                    tn.EnsureVisible()
                End If
            ' The numeric-keypad / key collapses the selected node and all its children. On the
            ' project root node, BeforeCollapse cancels the collapse.
            Case Keys.Divide
                Dim tn As TreeNode = Me.tvProjectTree.SelectedNode
                If tn IsNot Nothing Then
                    e.Handled = True
                    e.SuppressKeyPress = True
                    Me.tvProjectTree.BeginUpdate()
                    tn.Collapse(False)
                    Me.tvProjectTree.EndUpdate()
                    tn.EnsureVisible()
                End If
            ' The context-menu key stores the selected node in RightClickedNode, so code reading
            ' that field acts on the keyboard selection as it does on a right-clicked node.
            Case Keys.Apps
                Me.RightClickedNode = Me.tvProjectTree.SelectedNode
            ' F2 starts an in-place rename only when CanRenameNode allows it; the key is consumed
            ' either way.
            Case Keys.F2
                If Me.tvProjectTree.SelectedNode IsNot Nothing Then
                    e.Handled = True
                    e.SuppressKeyPress = True

                    If CanRenameNode(tvProjectTree.SelectedNode) Then
                        Me.tvProjectTree.SelectedNode.BeginEdit()
                    End If
                End If
            ' Delete hands the selected node to DeleteNodeItem and consumes the key so the tree
            ' does not process it further.
            Case Keys.Delete
                If Me.tvProjectTree.SelectedNode IsNot Nothing Then
                    e.Handled = True
                    e.SuppressKeyPress = True

                    DeleteNodeItem(Me.tvProjectTree.SelectedNode)
                End If
        End Select
    End Sub
    Private Sub tvProjectTreeOnPreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles tvProjectTree.PreviewKeyDown
    End Sub
    ''' <summary>
    ''' Passes every selection change on as the control's own SelectionChanged event.
    ''' </summary>
    Private Sub tvProjectTreeOnAfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvProjectTree.AfterSelect
        RaiseEvent SelectionChanged(Me, EventArgs.Empty)
    End Sub
    Private Sub tvProjectTreeOnBeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvProjectTree.BeforeExpand
    End Sub
    Private Sub tvProjectTreeOnAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvProjectTree.AfterExpand
    End Sub
    ''' <summary>
    ''' Keeps the project root node expanded by cancelling any collapse of it, whether it comes from
    ''' the mouse or from the / and * keys.
    ''' </summary>
    Private Sub tvProjectTreeOnBeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvProjectTree.BeforeCollapse
        If Object.ReferenceEquals(Me.ProjectNode, e.Node) Then
            e.Cancel = True
        End If
    End Sub
    Private Sub tvProjectTreeOnLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvProjectTree.LostFocus
    End Sub
#Region "Drag-Drop"
    ''' <summary>
    ''' DragEventArgs gives screen coordinates, so they are converted to tree client coordinates
    ''' before the hit test. When no node is under the cursor, tn is Nothing. The highlight is then
    ''' cleared and the effect becomes None.
    ''' </summary>
    Private Sub tvProjectTreeOnDragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvProjectTree.DragOver
        Dim pLoc As Point = Me.tvProjectTree.PointToClient(New Point(e.X, e.Y))
        Dim tn As TreeNode = Me.tvProjectTree.GetNodeAt(pLoc)

        HightlightHoveredNode(tn)

        e.Effect = GetDragEffect(e.Data, tn)
    End Sub
    ''' <summary>
    ''' Clears hover feedback first, then hit-tests the drop point again, because the last DragOver
    ''' node may not be the final position. DoItemDrop repeats the drag rules before acting.
    ''' </summary>
    Private Sub tvProjectTreeOnDragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvProjectTree.DragDrop
        HightlightHoveredNode(Nothing)

        Dim pLoc As Point = Me.tvProjectTree.PointToClient(New Point(e.X, e.Y))
        Dim tn As TreeNode = Me.tvProjectTree.GetNodeAt(pLoc)

        DoItemDrop(e.Data, tn)
    End Sub
    ''' <summary>
    ''' Starts a drag only for nodes tagged with a ProjectItem that is not marked Deleted. The
    ''' payload is the ProjectItem itself, not the TreeNode. On drop it arrives wrapped in an
    ''' IDataObject and is unwrapped through GetDragDropObject.
    ''' </summary>
    Private Sub tvProjectTreeOnItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvProjectTree.ItemDrag
        If Not IsObjectExactTypeOrInheritedFromType(Of TreeNode)(e.Item) Then Return
        Dim nods As TreeNode = DirectCast(e.Item, TreeNode)
        Dim pItm = nods.Tag
        If Not IsObjectExactTypeOrInheritedFromType(Of SMME.Project.ProjectItem)(pItm) Then Return
        If DirectCast(pItm, SMME.Project.ProjectItem).Creation = SMME.Project.ProjectItemCreationTypes.Deleted Then Return

        ' The exact-type checks mean subclasses of these item types are not dragged. GetDragEffect
        ' has no rule for a Sheet source, so a sheet dragged over this tree always gets None.
        If IsObjectExactType(Of SMME.Project.SoundFile)(pItm) Then
            Me.DoDragDrop(pItm, DragDropEffects.Copy Or DragDropEffects.Move Or DragDropEffects.Link)
        ElseIf IsObjectExactType(Of SMME.Project.Instrument)(pItm) Then
            Me.DoDragDrop(pItm, DragDropEffects.Copy Or DragDropEffects.Move Or DragDropEffects.Link)
        ElseIf IsObjectExactType(Of SMME.Project.Sheet)(pItm) Then
            Me.DoDragDrop(pItm, DragDropEffects.Move Or DragDropEffects.Link)
        End If
    End Sub
    ''' <summary>
    ''' No effect is set on entry; DragOver runs right after and sets it from the hovered node.
    ''' </summary>
    Private Sub tvProjectTreeOnDragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvProjectTree.DragEnter
    End Sub
#End Region
#End Region
#End Region

End Class
End Namespace
