' Handles the project tree's item operations: deleting, reverting, context-menu node lookup,
' copying or moving sound files and instruments between collections, and reordering siblings.
' Deletes and reverts change the project item first and then bring its TreeNode in line with it. A
' FromScratch item loses its node outright; any other item keeps its node, is flagged Deleted and
' is restyled. Context-menu lookups prefer RightClickedNode and fall back to the tree's selected
' node, and most other routines here go through them. Reordering swaps the model order with
' SwapChildOrder and then moves the TreeNode one slot, so tree order and ItemIndex order have to
' stay in step.
Imports SMME.Globals
Imports SMME.Project
Imports System.IO
Imports SMME.Forms
Imports SMME.Project.ProjectItemCreationTypes
Imports SMME.Project.Song
Imports NAudio.Wave


Namespace Controls
Partial Public Class ctlProjectTreeView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Removes a song from its collection, then updates the tree based on the creation state the
    ''' song had before this call. An already Deleted song is left as is. A FromScratch song has its
    ''' node removed and unlinked. Any other state marks the song Deleted and restyles its node, so
    ''' it can still be reverted later.
    ''' </summary>
    Public Sub DeleteSong(ByVal sng As Song)
        ' Captured before DeleteSong runs so the branch below sees the state the song had on
        ' entry, not whatever the collection call may leave behind.
        Dim Creation As ProjectItemCreationTypes = sng.Creation
        Select Case Creation
            Case Deleted
                ' Nothing to do
                Exit Sub
            Case Else

                ' Delete the song
                sng.Collection.DeleteSong(sng, True)

                ' Flag the song as deleted
                If Creation = FromScratch Then
                    ' Delete the song completely if it was newly created
                    sng.TreeViewItem.Remove()
                    sng.TreeViewItem = Nothing
                    sng = Nothing
                Else

                    sng.Creation = Deleted

                    ' Set the appropriate treeview text
                    If sng.TreeViewItem IsNot Nothing Then
                        ApplyCreationFlag(sng.TreeViewItem, Deleted)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Same flow as DeleteSong, one level down: the sheet is removed from its owning song, and the
    ''' tree is then updated from the sheet's creation state on entry.
    ''' </summary>
    Public Sub DeleteSheet(ByVal sht As Sheet)
        Dim Creation As ProjectItemCreationTypes = sht.Creation
        Select Case Creation
            Case Deleted
                Exit Sub
            Case Else

                ' Delete the sheet
                sht.Song.DeleteSheet(sht, True)

                ' Flag the sheet as deleted
                If Creation = FromScratch Then
                    ' Delete the sheet completely if it was newly created
                    sht.TreeViewItem.Remove()
                    sht.TreeViewItem = Nothing
                    sht = Nothing
                Else

                    sht.Creation = Deleted

                    ' Set the appropriate treeview text
                    If sht.TreeViewItem IsNot Nothing Then
                        ApplyCreationFlag(sht.TreeViewItem, Deleted)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Same flow as DeleteSong for a pattern, removed through its sheet. Unlike the song and sheet
    ''' cases, no second argument is passed to the delete call.
    ''' </summary>
    Public Sub DeletePattern(ByVal pat As Pattern)
        Dim Creation As ProjectItemCreationTypes = pat.Creation
        Select Case Creation
            Case Deleted
                Exit Sub
            Case Else

                ' Delete the pattern
                pat.Sheet.DeletePattern(pat)

                ' Flag the pattern as deleted
                If Creation = FromScratch Then
                    ' Delete the pattern completely if it was newly created
                    pat.TreeViewItem.Remove()
                    pat.TreeViewItem = Nothing
                    pat = Nothing
                Else

                    pat.Creation = Deleted

                    ' Set the appropriate treeview text
                    If pat.TreeViewItem IsNot Nothing Then
                        ApplyCreationFlag(pat.TreeViewItem, Deleted)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Reference-counted wrapper around the tree's BeginUpdate so nested callers can bracket work
    ''' without ending each other's batch. Example: Begin, Begin, End, End calls BeginUpdate once on
    ''' the first Begin and EndUpdate once on the last End. When DrawingControl is false, the
    ''' counter is not touched.
    ''' </summary>
    Public Sub BeginTreeUpdate()
        If Not Me.DrawingControl Then Return
        If BeginUpdateCount = 0 Then
            tvProjectTree.BeginUpdate()
        End If
        BeginUpdateCount += 1
    End Sub

    Public Sub EndTreeUpdate()
        If Not Me.DrawingControl Then Return
        BeginUpdateCount -= 1

        ' Clamps the count at zero so an unmatched End cannot push it negative; otherwise a later
        ' Begin would not reach zero and BeginUpdate would be skipped.
        If BeginUpdateCount < 0 Then
            BeginUpdateCount = 0
        End If

        If BeginUpdateCount = 0 Then
            tvProjectTree.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' True for any node whose Tag is a ProjectItem or a subclass of it; nodes with no Tag or any
    ''' other Tag cannot be renamed.
    ''' </summary>
    Public Function CanRenameNode(ByVal Node As TreeNode) As Boolean
        If Node.Tag Is Nothing OrElse Not IsObjectExactTypeOrInheritedFromType(Of ProjectItem)(Node.Tag) Then Return False
        Return True
    End Function

#Region "Context Menu Functions"

    ''' <summary>
    ''' Reverts the clicked or selected node and everything beneath it, but only items in the
    ''' Deleted or Modified state, after the user confirms a list of their paths. When nothing
    ''' qualifies, an information box is shown and nothing changes.
    ''' </summary>
    Public Sub RevertNodeAndDescendants()
        Dim Items As ProjectItem() = GetNodeAndDescendantItems()
        Dim ItemsToRevert As New List(Of ProjectItem)

        For Each ProjItm As ProjectItem In Items
            If ProjItm.Creation = Deleted OrElse ProjItm.Creation = Modified Then
                ItemsToRevert.Add(ProjItm)
            End If
        Next

        If ItemsToRevert.Count < 1 Then
            MsgBox("No items to revert", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim Message As New System.Text.StringBuilder
        Message.AppendLine("The following items will be reverted:")
        Message.AppendLine()

        For Each ProjItm As ProjectItem In ItemsToRevert
            ' Indents each path with five non-breaking spaces (Chr 160), one for each pass of 0 To
            ' 4.
            For i As Integer = 0 To 4
                Message.Append(Chr(160))
            Next
            Message.AppendLine(ProjItm.FullItemPath)
        Next

        Message.AppendLine()
        Message.AppendLine("Continue?")

        ' Ordinary spaces are replaced with Chr(160) so the message box does not break lines at
        ' spaces inside paths or sentences.
        If MsgBox(Message.ToString.Replace(" ", Chr(160)), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Revert") = MsgBoxResult.Yes Then
            RevertItems(ItemsToRevert.ToArray)
        End If
    End Sub

    ''' <summary>
    ''' Expects ancestors to come before their descendants, as the pre-order list from
    ''' GetNodeAndDescendantItems provides. Example: after "A\B" is reverted, "A\B\C" starts with
    ''' "A\B\" and is skipped. The trailing backslash keeps a sibling such as "A\Bx" from matching.
    ''' </summary>
    Public Sub RevertItems(ByVal Items As ProjectItem())
        Dim Reverted As New List(Of ProjectItem)
        For Each Item As ProjectItem In Items
            ' Reverting an item rebuilds all of its descendants from the base ROM, so a descendant
            ' listed after it (its old object, no longer in the tree) is not reverted again.
            If Reverted.Any(Function(r) Item.FullItemPath.StartsWith(r.FullItemPath & "\")) Then Continue For
            RevertItem(Item)
            Reverted.Add(Item)
        Next
    End Sub

    ''' <summary>
    ''' Reverts one item to its base ROM state and resyncs its node's colours, text and expansion.
    ''' Listeners are then told through the project's ItemReverted event.
    ''' </summary>
    Public Sub RevertItem(ByVal Item As ProjectItem)
        If Item Is Nothing OrElse Not IsObjectExactTypeOrInheritedFromType(Of ProjectItem)(Item) Then Return

        Dim Node As TreeNode = Item.TreeViewItem

        Dim IsExpanded As Boolean = False
        ' Expansion state and name are read before RevertToBaseRom so they can be compared and
        ' restored once the item has been rebuilt.
        If Node IsNot Nothing Then IsExpanded = Node.IsExpanded

        Dim OrigName As String = Item.Name

        Item.RevertToBaseRom()

        ' Set the correct colors for the node
        ColorNode(Node)

        ' Set the name
        If Item.Name <> OrigName Then
            Node.Text = Item.Name
        End If

        ' Restore the expanded state of the node
        If IsExpanded Then
            Node.Expand()
        End If

        Me.Project.RaiseItemReverted(Item, True)
    End Sub

    ''' <summary>
    ''' Uses the right-clicked node when there is one, otherwise the selected node. With neither,
    ''' the overload receives Nothing and returns an empty array.
    ''' </summary>
    Public Function GetNodeAndDescendantItems() As ProjectItem()
        If RightClickedNode IsNot Nothing Then
            Return GetNodeAndDescendantItems(RightClickedNode)
        Else
            Return GetNodeAndDescendantItems(tvProjectTree.SelectedNode)
        End If
    End Function

    ''' <summary>
    ''' Returns the ProjectItems of a node and its whole subtree in pre-order (parent before
    ''' children). Nodes whose Tag is not a ProjectItem are skipped, but their children are still
    ''' visited.
    ''' </summary>
    Public Function GetNodeAndDescendantItems(ByVal RootNode As TreeNode) As ProjectItem()
        Dim Nodes As TreeNode() = GetNodeAndDescendants(RootNode)
        Dim Items As New List(Of ProjectItem)

        For Each Node As TreeNode In Nodes
            If IsObjectExactTypeOrInheritedFromType(Of ProjectItem)(Node.Tag) Then Items.Add(DirectCast(Node.Tag, ProjectItem))
        Next

        Return Items.ToArray
    End Function

    Public Function GetNodeAndDescendants(ByVal Node As TreeNode) As TreeNode()
        Dim NodeList As New List(Of TreeNode)

        EnumNodeAndDescendants(NodeList, Node)

        Return NodeList.ToArray
    End Function

    ''' <summary>
    ''' Depth-first pre-order walk that appends into the caller's list. A Nothing node adds nothing,
    ''' so a Nothing root yields an empty result.
    ''' </summary>
    Private Sub EnumNodeAndDescendants(ByRef NodeList As List(Of TreeNode), ByVal Node As TreeNode)
        If Node Is Nothing Then Exit Sub

        NodeList.Add(Node)

        Dim TN As TreeNode
        For Each TN In Node.Nodes
            EnumNodeAndDescendants(NodeList, TN)
        Next
    End Sub

    ''' <summary>
    ''' Right-clicked node first, then the selected node, otherwise Nothing.
    ''' </summary>
    Public Function GetRightClickedNode() As TreeNode
        If Me.RightClickedNode IsNot Nothing Then
            Return Me.RightClickedNode
        ElseIf tvProjectTree.SelectedNode IsNot Nothing Then
            Return tvProjectTree.SelectedNode
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Typed lookup that needs the node's Tag to be exactly T, not a subclass. If a right-clicked
    ''' node exists but has the wrong type, the result is Nothing; it does not fall back to the
    ''' selected node.
    ''' </summary>
    Public Function GetRightClickedNode(Of T As {ProjectItem})() As TreeNode
        Dim RCN As TreeNode = Nothing
        If Me.RightClickedNode IsNot Nothing Then
            If IsObjectExactType(Of T)(RightClickedNode.Tag) Then RCN = RightClickedNode
        ElseIf tvProjectTree.SelectedNode IsNot Nothing Then
            If IsObjectExactType(Of T)(tvProjectTree.SelectedNode.Tag) Then
                RCN = tvProjectTree.SelectedNode
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
        Return RCN
    End Function

    ''' <summary>
    ''' Returns the Tag of the typed right-clicked node cast to T, or Nothing when no node of
    ''' exactly type T is found.
    ''' </summary>
    Public Function GetRightClickedItem(Of T As {ProjectItem})() As T
        Dim TReturn As T = Nothing

        Dim RCN As TreeNode = GetRightClickedNode(Of T)()
        If RCN Is Nothing Then Return Nothing

        TReturn = CType(RCN.Tag, T)

        If Not IsObjectExactType(Of T)(TReturn) Then Return Nothing
        Return TReturn
    End Function

    ''' <summary>
    ''' Walks upward from the parent of the clicked or selected node and returns the nearest
    ''' ancestor whose Tag is exactly T. The starting node itself is never returned, and reaching
    ''' the root without a match gives Nothing.
    ''' </summary>
    Public Function GetRightClickedAncestorNode(Of T As {ProjectItem})() As TreeNode

        Dim RCN As TreeNode = Nothing
        If Me.RightClickedNode IsNot Nothing Then
            RCN = Me.RightClickedNode
        ElseIf tvProjectTree.SelectedNode IsNot Nothing Then
            RCN = tvProjectTree.SelectedNode
        Else
            Return Nothing
        End If

        If RCN Is Nothing Then Return Nothing

        Dim ANode As TreeNode = RCN.Parent

        ' Besides ending at the root, the walk also stops if an ancestor's FullPath equals the
        ' starting node's FullPath.
        Do Until ANode Is Nothing OrElse RCN.FullPath = ANode.FullPath
            If IsObjectExactType(Of T)(ANode.Tag) Then Return ANode
            ANode = ANode.Parent
        Loop

        Return Nothing

    End Function

    ''' <summary>
    ''' Ancestor counterpart of GetRightClickedItem: the Tag of the nearest exact-T ancestor, or
    ''' Nothing.
    ''' </summary>
    Public Function GetRightClickedAncestorItem(Of T As {ProjectItem})() As T

        Dim TReturn As T = Nothing

        Dim RCN As TreeNode = GetRightClickedAncestorNode(Of T)()
        If RCN Is Nothing Then Return Nothing

        TReturn = CType(RCN.Tag, T)

        If Not IsObjectExactType(Of T)(TReturn) Then Return Nothing
        Return TReturn
    End Function

    ''' <summary>
    ''' Asks for confirmation, then dispatches on the item's exact runtime type to the matching
    ''' delete routine. Items of any other type, including subclasses of the listed ones, do nothing
    ''' even after the user answers Yes.
    ''' </summary>
    Public Sub DeleteNodeItem(ByVal Node As TreeNode)
        Dim Item As ProjectItem = GetNodeItem(Node)

        If Item Is Nothing Then Exit Sub

        If MsgBox("Are you sure you want to delete """ & Item.Name & """?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Exit Sub

        Dim itemType As Type = Item.GetType
        If itemType Is GetType(SoundFile) Then
            DeleteSoundFile(DirectCast(Item, SoundFile))
        ElseIf itemType Is GetType(Instrument) Then
            DeleteInstrument(DirectCast(Item, Instrument))
        ElseIf itemType Is GetType(Song) Then
            DeleteSong(DirectCast(Item, Song))
        ElseIf itemType Is GetType(Sheet) Then
            DeleteSheet(DirectCast(Item, Sheet))
        ElseIf itemType Is GetType(Pattern) Then
            DeletePattern(DirectCast(Item, Pattern))
        End If
    End Sub

    ''' <summary>
    ''' Unlike the typed lookups, this accepts a ProjectItem or any subclass. It returns Nothing for
    ''' a missing node, a missing Tag or any other Tag.
    ''' </summary>
    Public Function GetNodeItem(ByVal Node As TreeNode) As ProjectItem
        If Node Is Nothing OrElse Node.Tag Is Nothing Then Return Nothing

        If IsObjectExactTypeOrInheritedFromType(Of ProjectItem)(Node.Tag) Then
            Return DirectCast(Node.Tag, ProjectItem)
        End If

        Return Nothing
    End Function

    <Obsolete("unused")> Public Function IsCommonItemNode() As Boolean
        Return IsCommonItemNode(GetRightClickedNode())
    End Function

    <Obsolete("unused")> Public Function IsCommonItemNode(ByVal Node As TreeNode) As Boolean
        If Node Is Nothing OrElse Node.Tag Is Nothing OrElse Not IsObjectExactTypeOrInheritedFromType(Of ProjectItem)(Node.Tag) Then Return False

        Return DirectCast(Node.Tag, ProjectItem).IsCommonItem
    End Function

    ''' <summary>
    ''' Applies IsCommonNode to the right-clicked node, falling back to the selected node.
    ''' </summary>
    Public Function IsCommonNode() As Boolean
        Return IsCommonNode(GetRightClickedNode())
    End Function

    ''' <summary>
    ''' True only when the nearest Collection at or above the node has IsCommon set; nodes outside
    ''' any collection give False.
    ''' </summary>
    Public Function IsCommonNode(ByVal Node As TreeNode) As Boolean
        Dim Coll As Project.Collection = GetCollectionAncestorNode(Node)
        If Coll Is Nothing OrElse Not Coll.IsCommon Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Starts at the node itself, so a collection node returns its own Collection, and climbs
    ''' parents until a Tag of exactly Project.Collection is found. It returns the Collection item,
    ''' not its node.
    ''' </summary>
    Public Function GetCollectionAncestorNode(ByVal Node As TreeNode) As Project.Collection
        Dim ANode As TreeNode = Node
        Do Until ANode Is Nothing
            If IsObjectExactType(Of Project.Collection)(ANode.Tag) Then Return DirectCast(ANode.Tag, Project.Collection)
            ANode = ANode.Parent
        Loop

        Return Nothing
    End Function

#End Region

#Region "Copy/Move Items"

    ''' <summary>
    ''' After linking, the open view is refreshed when the target instrument is the active item.
    ''' That cast assumes the active view is then a ctlInstrumentView.
    ''' </summary>
    Private Sub LinkSoundFileToInstrument(ByVal SourceSoundFile As SoundFile, ByVal TargetInstrument As Instrument)
        TargetInstrument.SetSoundFile(SourceSoundFile)

        If Me.HostSmmeForm.ActiveItem Is TargetInstrument Then
            DirectCast(Me.HostSmmeForm.ActiveView, ctlInstrumentView).RefreshItemData()
        End If
    End Sub

    ''' <summary>
    ''' Only TooManySoundFilesException is caught and reported; any other exception from the add
    ''' reaches the caller.
    ''' </summary>
    Private Sub CopySoundFileToCollection(ByVal SourceSoundFile As SoundFile, ByVal TargetCollection As Project.Collection)
        Try
            TargetCollection.AddSoundFileFromSoundFile(SourceSoundFile)
        Catch ex As Exceptions.TooManySoundFilesException
            MsgBox("Cannot copy sound file. There are too many sound files in the collection.", MsgBoxStyle.Critical, "Error Adding Sound File")
        End Try
    End Sub

    ''' <summary>
    ''' A move is an add followed by a delete of the source. The source is deleted only when the
    ''' target's sound file count grew (for example 3 before, 4 after). A throwing add or one that
    ''' adds nothing keeps the original.
    ''' </summary>
    Private Sub MoveSoundFileToCollection(ByVal SourceSoundFile As SoundFile, ByVal TargetCollection As Project.Collection)
        Try
            Dim Count As Integer = TargetCollection.SoundFiles.Length
            TargetCollection.AddSoundFileFromSoundFile(SourceSoundFile)
            If TargetCollection.SoundFiles.Length > Count Then DeleteSoundFile(SourceSoundFile)
        Catch ex As Exceptions.TooManySoundFilesException
            MsgBox("Cannot move sound file. There are too many sound files in the collection.", MsgBoxStyle.Critical, "Error Adding Sound File")
        End Try
    End Sub

    ''' <summary>
    ''' Only TooManyInstrumentsException is caught and reported; other exceptions propagate.
    ''' </summary>
    Private Sub CopyInstrumentToCollection(ByVal SourceInstrument As Instrument, ByVal TargetCollection As Project.Collection)
        Try
            TargetCollection.AddInstrumentFromInstrument(SourceInstrument)
        Catch ex As Exceptions.TooManyInstrumentsException
            MsgBox("Cannot copy instrument. There are too many instruments in the collection.", MsgBoxStyle.Critical, "Error Adding Instrument")
        End Try
    End Sub

    ''' <summary>
    ''' Same add-then-delete check as MoveSoundFileToCollection, using the instrument count: the
    ''' source is deleted only if the target gained an entry.
    ''' </summary>
    Private Sub MoveInstrumentToCollection(ByVal SourceInstrument As Instrument, ByVal TargetCollection As Project.Collection)
        Try
            Dim Count As Integer = TargetCollection.Instruments.Length
            TargetCollection.AddInstrumentFromInstrument(SourceInstrument)
            If TargetCollection.Instruments.Length > Count Then DeleteInstrument(SourceInstrument)
        Catch ex As Exceptions.TooManyInstrumentsException
            MsgBox("Cannot move instrument. There are too many instruments in the collection.", MsgBoxStyle.Critical, "Error Adding Instrument")
        End Try
    End Sub

#End Region

#Region "Move Song/SoundFile/Instrument Up/Down"

    ''' <summary>
    ''' False for a missing item or one with no tree node; otherwise the answer comes from the node
    ''' check.
    ''' </summary>
    Private Function CanItemMoveUp(ByVal Item As ProjectItem) As Boolean
        If Item Is Nothing OrElse Item.TreeViewItem Is Nothing Then Return False
        Return CanNodeMoveUp(Item.TreeViewItem)
    End Function

    Private Function CanItemMoveDown(ByVal Item As ProjectItem) As Boolean
        If Item Is Nothing OrElse Item.TreeViewItem Is Nothing Then Return False
        Return CanNodeMoveDown(Item.TreeViewItem)
    End Function

    ''' <summary>
    ''' Songs, instruments, sound files and sheets can move up only when their ItemIndex is above 0.
    ''' Any other node type, such as a pattern, and a Tag that does not match the node type give
    ''' False.
    ''' </summary>
    Private Function CanNodeMoveUp(ByVal Node As TreeNode) As Boolean
        If Node Is Nothing Then Return False

        Select Case GetNodeTypeFromNode(Node)
            Case NodeTypes.Song
                Dim Song As Project.Song = DirectCast(GetProjectItemFromNode(Node), Project.Song)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Song)(Song) Then Return False

                Return Song.ItemIndex > 0

            Case NodeTypes.Instrument
                Dim Instrument As Project.Instrument = DirectCast(GetProjectItemFromNode(Node), Project.Instrument)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Instrument)(Instrument) Then Return False

                Return Instrument.ItemIndex > 0

            Case NodeTypes.SoundFile
                Dim SoundFile As Project.SoundFile = DirectCast(GetProjectItemFromNode(Node), Project.SoundFile)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.SoundFile)(SoundFile) Then Return False

                Return SoundFile.ItemIndex > 0

            Case NodeTypes.Sheet
                Dim Sheet As Project.Sheet = DirectCast(GetProjectItemFromNode(Node), Project.Sheet)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Sheet)(Sheet) Then Return False

                Return Sheet.ItemIndex > 0
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Moving down needs ItemIndex below the last index of the owning list. Example: with 4 songs
    ''' (indexes 0 to 3), only indexes 0, 1 and 2 can move down. Sheets are measured against their
    ''' song's Sheets, the others against their collection's arrays.
    ''' </summary>
    Private Function CanNodeMoveDown(ByVal Node As TreeNode) As Boolean
        If Node Is Nothing Then Return False

        Select Case GetNodeTypeFromNode(Node)
            Case NodeTypes.Song
                Dim Song As Project.Song = DirectCast(GetProjectItemFromNode(Node), Project.Song)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Song)(Song) Then Return False

                Return Song.ItemIndex < Song.Collection.Songs.Length - 1

            Case NodeTypes.Instrument
                Dim Instrument As Project.Instrument = DirectCast(GetProjectItemFromNode(Node), Project.Instrument)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Instrument)(Instrument) Then Return False

                Return Instrument.ItemIndex < Instrument.Collection.Instruments.Length - 1

            Case NodeTypes.SoundFile
                Dim SoundFile As Project.SoundFile = DirectCast(GetProjectItemFromNode(Node), Project.SoundFile)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.SoundFile)(SoundFile) Then Return False

                Return SoundFile.ItemIndex < SoundFile.Collection.SoundFiles.Length - 1

            Case NodeTypes.Sheet
                Dim Sheet As Project.Sheet = DirectCast(GetProjectItemFromNode(Node), Project.Sheet)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Sheet)(Sheet) Then Return False

                Return Sheet.ItemIndex < Sheet.Song.Sheets.Length - 1
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Swaps the item with the one before it in both the model and the tree. PrevNode is assumed to
    ''' hold the item whose ItemIndex is one lower, so tree order must match model order. The model
    ''' swap runs first; if either Tag check fails, nothing is changed.
    ''' </summary>
    Private Sub MoveNodeUp(ByVal Node As TreeNode)
        If CanNodeMoveUp(Node) = False Then Exit Sub

        Dim ParentNode As TreeNode = Node.Parent
        ' Saved so the selection can be restored at the end, since removing and reinserting a node
        ' can change the tree's selection.
        Dim SelectedNode As TreeNode = tvProjectTree.SelectedNode

        Select Case GetNodeTypeFromNode(Node)
            Case NodeTypes.Song
                ' Switch item indexes
                Dim Song As Project.Song = DirectCast(GetProjectItemFromNode(Node), Project.Song)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Song)(Song) Then Exit Sub
                Dim OtherSong As Project.Song = DirectCast(GetProjectItemFromNode(Node.PrevNode), Project.Song)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Song)(OtherSong) Then Exit Sub

                Song.Collection.SwapChildOrder(Song, OtherSong)

                ' Switch node placement
                Dim origNodeIndex = Node.Index
                ParentNode.Nodes.Remove(Node)
                ParentNode.Nodes.Insert(origNodeIndex - 1, Node)

            Case NodeTypes.Instrument
                ' Switch item indexes
                Dim Instrument As Project.Instrument = DirectCast(GetProjectItemFromNode(Node), Project.Instrument)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Instrument)(Instrument) Then Exit Sub
                Dim OtherInstrument As Project.Instrument = DirectCast(GetProjectItemFromNode(Node.PrevNode), Project.Instrument)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Instrument)(OtherInstrument) Then Exit Sub

                Instrument.Collection.SwapChildOrder(Instrument, OtherInstrument)

                ' Switch node placement
                Dim origNodeIndex = Node.Index
                ParentNode.Nodes.Remove(Node)
                ParentNode.Nodes.Insert(origNodeIndex - 1, Node)

            Case NodeTypes.SoundFile
                ' Switch item indexes
                Dim SoundFile As Project.SoundFile = DirectCast(GetProjectItemFromNode(Node), Project.SoundFile)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.SoundFile)(SoundFile) Then Exit Sub
                Dim OtherSoundFile As Project.SoundFile = DirectCast(GetProjectItemFromNode(Node.PrevNode), Project.SoundFile)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.SoundFile)(OtherSoundFile) Then Exit Sub

                SoundFile.Collection.SwapChildOrder(SoundFile, OtherSoundFile)

                ' Switch node placement
                Dim origNodeIndex = Node.Index
                ParentNode.Nodes.Remove(Node)
                ParentNode.Nodes.Insert(origNodeIndex - 1, Node)

            Case NodeTypes.Sheet
                ' Switch item indexes
                Dim Sheet As Project.Sheet = DirectCast(GetProjectItemFromNode(Node), Project.Sheet)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Sheet)(Sheet) Then Exit Sub
                Dim OtherSheet As Project.Sheet = DirectCast(GetProjectItemFromNode(Node.PrevNode), Project.Sheet)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Sheet)(OtherSheet) Then Exit Sub

                Sheet.Song.SwapChildOrder(Sheet, OtherSheet)

                ' Switch node placement
                Dim origNodeIndex = Node.Index
                ParentNode.Nodes.Remove(Node)
                ParentNode.Nodes.Insert(origNodeIndex - 1, Node)

            Case Else
                Exit Sub
        End Select

        tvProjectTree.SelectedNode = SelectedNode 'Reselect the original node
    End Sub

    ''' <summary>
    ''' Mirror of MoveNodeUp that swaps with NextNode. It has the same precondition that tree order
    ''' matches ItemIndex order and the same model-first sequence.
    ''' </summary>
    Private Sub MoveNodeDown(ByVal Node As TreeNode)
        If CanNodeMoveDown(Node) = False Then Exit Sub

        Dim ParentNode As TreeNode = Node.Parent
        Dim SelectedNode As TreeNode = tvProjectTree.SelectedNode

        Select Case GetNodeTypeFromNode(Node)
            Case NodeTypes.Song
                ' Switch item indexes
                Dim Song As Project.Song = DirectCast(GetProjectItemFromNode(Node), Project.Song)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Song)(Song) Then Exit Sub
                Dim OtherSong As Project.Song = DirectCast(GetProjectItemFromNode(Node.NextNode), Project.Song)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Song)(OtherSong) Then Exit Sub

                Song.Collection.SwapChildOrder(Song, OtherSong)

                ' Switch node placement
                Dim origNodeIndex = Node.Index
                ParentNode.Nodes.Remove(Node)
                ParentNode.Nodes.Insert(origNodeIndex + 1, Node)

            Case NodeTypes.Instrument
                ' Switch item indexes
                Dim Instrument As Project.Instrument = DirectCast(GetProjectItemFromNode(Node), Project.Instrument)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Instrument)(Instrument) Then Exit Sub
                Dim OtherInstrument As Project.Instrument = DirectCast(GetProjectItemFromNode(Node.NextNode), Project.Instrument)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Instrument)(OtherInstrument) Then Exit Sub

                Instrument.Collection.SwapChildOrder(Instrument, OtherInstrument)

                ' Switch node placement
                Dim origNodeIndex = Node.Index
                ParentNode.Nodes.Remove(Node)
                ParentNode.Nodes.Insert(origNodeIndex + 1, Node)

            Case NodeTypes.SoundFile
                ' Switch item indexes
                Dim SoundFile As Project.SoundFile = DirectCast(GetProjectItemFromNode(Node), Project.SoundFile)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.SoundFile)(SoundFile) Then Exit Sub
                Dim OtherSoundFile As Project.SoundFile = DirectCast(GetProjectItemFromNode(Node.NextNode), Project.SoundFile)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.SoundFile)(OtherSoundFile) Then Exit Sub

                SoundFile.Collection.SwapChildOrder(SoundFile, OtherSoundFile)

                ' Switch node placement
                Dim origNodeIndex = Node.Index
                ParentNode.Nodes.Remove(Node)
                ParentNode.Nodes.Insert(origNodeIndex + 1, Node)

            Case NodeTypes.Sheet
                ' Switch item indexes
                Dim Sheet As Project.Sheet = DirectCast(GetProjectItemFromNode(Node), Project.Sheet)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Sheet)(Sheet) Then Exit Sub
                Dim OtherSheet As Project.Sheet = DirectCast(GetProjectItemFromNode(Node.NextNode), Project.Sheet)
                If Not IsObjectExactTypeOrInheritedFromType(Of Project.Sheet)(OtherSheet) Then Exit Sub

                Sheet.Song.SwapChildOrder(Sheet, OtherSheet)

                ' Switch node placement
                Dim origNodeIndex = Node.Index
                ParentNode.Nodes.Remove(Node)
                ParentNode.Nodes.Insert(origNodeIndex + 1, Node)

            Case Else
                Exit Sub
        End Select

        ' Restores whichever node was selected before the move, which may differ from the node
        ' that was moved.
        tvProjectTree.SelectedNode = SelectedNode 'Reselect the original node
    End Sub

#End Region

End Class
End Namespace
