' Drives the right-click context menus of the project tree. A right mouse click stores the node
' under the cursor in RightClickedNode. Each menu's Opening handler reads the typed item from that
' node and then shows or hides entries, or cancels the menu. Each Click handler reads the node
' again and passes the item or node to a helper, or to MainSmmeForm for project-wide actions.
' Every handler depends on RightClickedNode having been set by the right-click handler.
Imports System.Windows.Forms
Imports SMME.Project
Imports SMME.Conversions
Imports System.IO

Namespace Controls
Partial Public Class ctlProjectTreeView
	Inherits System.Windows.Forms.UserControl

	''' <summary>
	''' Members take integer values in declaration order, so Project is 0 and Unknown is 10.
	''' Inserting a member shifts the value of every later one.
	''' </summary>
	Public Enum NodeTypes
		Project
		Collection
		SoundFile
		Instrument
		Song
		Sheet
		Pattern

		SoundFilesFolder
		InstrumentsFolder
		SongsFolder

		Unknown
	End Enum

#Region "Treeview events"
	''' <summary>
	''' Drag-and-drop onto tree view events
	''' </summary>
	Private Sub tvProjectTreeOnDragLeave(sender As Object, e As System.EventArgs) Handles tvProjectTree.DragLeave
		' Once the drag leaves the control there is no node under the cursor, so Nothing is passed
		' in place of a node.
		HightlightHoveredNode(Nothing)
	End Sub

	''' <summary>
	''' Remember which node was right clicked
	''' </summary>
	Private Sub tvProjectTreeOnMouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tvProjectTree.MouseClick
		If e.Button = Windows.Forms.MouseButtons.Right Then
			' GetNodeAt returns Nothing when the click lands on empty space, so RightClickedNode
			' can be Nothing. Left clicks never update it, so it keeps the last right-clicked node
			' until the next right click.
			RightClickedNode = tvProjectTree.GetNodeAt(e.Location)
		End If
	End Sub

	Private Sub tvProjectTreeOnMouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tvProjectTree.MouseDown
	End Sub

	''' <summary>
	''' Context menus items are enabled/disabled and added/removed as appropriate
	''' </summary>
	Private Sub ctxCollectionMenuOnOpening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxCollectionMenu.Opening
		'Check to see if this collection can be renamed
		Dim item As Collection = GetRightClickedItem(Of Collection)()
		' If the node is not a Collection, nothing is changed here, and the entries keep whatever
		' visibility they had the last time this menu opened.
		If item IsNot Nothing Then
			If item.IsReadOnly Then
				miCollectionRename.Visible = False
			Else
				miCollectionRename.Visible = True
			End If
			If item.IsRevertable Then
				miCollectionRevertToBaseROM.Visible = True
			Else
				miCollectionRevertToBaseROM.Visible = False
			End If
		End If
	End Sub

	''' <summary>
	''' Song Folder context menu
	''' </summary>
	Private Sub ctxSongsFolderMenuOnOpening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxSongsFolderMenu.Opening
		' When IsCommonNode is true the whole menu is suppressed, so no Add entry is offered under
		' that node.
		If IsCommonNode() Then e.Cancel = True : Return
	End Sub

	Private Sub ctxSongMenuOnOpening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxSongMenu.Opening
		Dim sng As Song = GetRightClickedItem(Of Song)()
		' If the node is not a Song, the handler returns before any entry is touched, and the menu
		' opens with its previous visibility.
		If sng Is Nothing Then Return
		If sng.IsRevertable Then
			miSongRevertToBaseROM.Visible = True
		Else
			miSongRevertToBaseROM.Visible = False
		End If

		If CanItemMoveUp(sng) Then
			miSongMoveUp.Visible = True
		Else
			miSongMoveUp.Visible = False
		End If
		If CanItemMoveDown(sng) Then
			miSongMoveDown.Visible = True
		Else
			miSongMoveDown.Visible = False
		End If

		' There are three states. A read-only song shows only the two export entries. A deleted
		' song hides all five entries. Any other song shows all five. Read-only is tested first,
		' so a song that is both read-only and deleted still offers export.
		If sng.IsReadOnly Then
			miSongDelete.Visible = False
			miSongRename.Visible = False
			miSongExportSPC.Visible = True
			miSongExportSPCAndPlay.Visible = True
			miSongAddSheet.Visible = False
		ElseIf sng.Creation = ProjectItemCreationTypes.Deleted Then
			miSongDelete.Visible = False
			miSongRename.Visible = False
			miSongExportSPC.Visible = False
			miSongExportSPCAndPlay.Visible = False
			miSongAddSheet.Visible = False
		Else
			miSongDelete.Visible = True
			miSongRename.Visible = True
			miSongExportSPC.Visible = True
			miSongExportSPCAndPlay.Visible = True
			miSongAddSheet.Visible = True
		End If
	End Sub

	Private Sub ctxSheetMenuOnOpening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxSheetMenu.Opening
		'check which ones exist in the sheet
		'if the item is in a read only collection, get outta here
		'determine which entries to enable/disable in the context menu
		Dim sht As Sheet = GetRightClickedItem(Of Sheet)()
		If sht Is Nothing Then Return

		' Sheets are also looked up as tree nodes, because their move checks use the node's
		' position (CanNodeMoveUp) rather than CanItemMoveUp on the item.
		Dim node As TreeNode = GetRightClickedNode(Of Sheet)()
		If node Is Nothing Then Return

		' For a read-only sheet the menu is cancelled outright, so no entry can act on it.
		If sht.IsReadOnly Then
			'Set e.Cancel to prevent the menu from opening and then do nothing more
			e.Cancel = True
			Return
		End If

		If CanNodeMoveUp(node) Then
			miSheetMoveUp.Visible = True
		Else
			miSheetMoveUp.Visible = False
		End If
		If CanNodeMoveDown(node) Then
			miSheetMoveDown.Visible = True
		Else
			miSheetMoveDown.Visible = False
		End If

		If sht.IsRevertable Then
			miSheetRevertToBaseROM.Visible = True
		Else
			miSheetRevertToBaseROM.Visible = False
		End If

		If sht.Creation = ProjectItemCreationTypes.Deleted Then
			miSheetDelete.Visible = False
		Else
			miSheetDelete.Visible = True
		End If

		' Starts at zero and collects one bit per channel already used by a pattern. After the
		' inversion at the Not step, it holds the free channels instead.
		Dim chansUnsed As Byte
		Dim m1 As ToolStripMenuItem() = New ToolStripMenuItem() {miSheetAddChannel1, miSheetAddChannel2, _
																miSheetAddChannel3, miSheetAddChannel4, _
																miSheetAddChannel5, miSheetAddChannel6, _
																miSheetAddChannel7, miSheetAddChannel8}

		For Each ptrn As Pattern In sht.Patterns
			' A pattern with Channel -1 is skipped, so it claims no bit.
			If ptrn Is Nothing Then Continue For
			If ptrn.Channel <> -1 Then
				' For example, patterns on channels 0 and 2 set bits 1 and 4, giving binary
				' 00000101 (5). Channels 0 to 7 map onto the eight bits of the Byte.
				chansUnsed = chansUnsed Or (1 << ptrn.Channel)
			End If
		Next
		' Inverting the example value 5 gives 250 (binary 11111010), so each set bit now marks a
		' channel with no pattern.
		chansUnsed = Not chansUnsed

		' Zero means all eight channels already have a pattern. In that case Add Pattern is
		' disabled and the per-channel entries are left as they were.
		If chansUnsed = 0 Then
			miSheetAddPattern.Enabled = False
		Else
			miSheetAddPattern.Enabled = True
			For i As Integer = 0 To 7
				' The nonzero Integer result is read as True. With the example value 250, i = 0
				' gives 0 and hides entry 1, while i = 1 gives 2 and shows entry 2. The array
				' order must match the bit order.
				If (chansUnsed And (1 << i)) Then
					m1(i).Visible = True
				Else
					m1(i).Visible = False
				End If
			Next
		End If
	End Sub

	Private Sub ctxPatternMenuOnOpening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxPatternMenu.Opening
		Dim ptrn As Pattern = GetRightClickedItem(Of Pattern)()
		If ptrn Is Nothing Then Return
		' A read-only pattern gets no menu at all, because e.Cancel stops it from opening.
		If ptrn.IsReadOnly Then
			'Set e.Cancel to prevent the menu from opening and then do nothing more
			e.Cancel = True
			Return
		End If

		If ptrn.IsRevertable Then
			miPatternRevertToBaseROM.Visible = True
		Else
			miPatternRevertToBaseROM.Visible = False
		End If

		' A pattern already marked deleted cannot be deleted again, so the Delete entry is hidden.
		If ptrn.Creation = ProjectItemCreationTypes.Deleted Then
			miPatternDelete.Visible = False
		Else
			miPatternDelete.Visible = True
		End If
	End Sub

	Private Sub ctxInstrumentsFolderMenuOnOpening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxInstrumentsFolderMenu.Opening
		' This uses the same IsCommonNode rule as the songs folder.
		If IsCommonNode() Then e.Cancel = True : Return
	End Sub

	Private Sub ctxInstrumentMenuOnOpening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxInstrumentMenu.Opening
		Dim inst As Instrument = GetRightClickedItem(Of Instrument)()
		If inst Is Nothing Then Return
		' Unlike songs, a read-only instrument has nothing to offer, so its menu is cancelled
		' instead of trimmed.
		If inst.IsReadOnly Then
			'Set e.Cancel to prevent the menu from opening and then do nothing more
			e.Cancel = True
			Return
		End If

		If CanItemMoveUp(inst) Then
			miInstrumentMoveUp.Visible = True
		Else
			miInstrumentMoveUp.Visible = False
		End If
		If CanItemMoveDown(inst) Then
			miInstrumentMoveDown.Visible = True
		Else
			miInstrumentMoveDown.Visible = False
		End If

		If inst.IsRevertable Then
			miInstrumentRevertToBaseROM.Visible = True
		Else
			miInstrumentRevertToBaseROM.Visible = False
		End If

		If inst.Creation = ProjectItemCreationTypes.Deleted Then
			miInstrumentDelete.Visible = False
		Else
			miInstrumentDelete.Visible = True
		End If
	End Sub

	Private Sub ctxSoundFilesFolderMenuOnOpening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxSoundFilesFolderMenu.Opening
		' This uses the same IsCommonNode rule as the other folder menus.
		If IsCommonNode() Then e.Cancel = True : Return
	End Sub

	''' <summary>
	''' Context menu for sound files
	''' </summary>
	Private Sub ctxSoundFileMenuOnOpening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxSoundFileMenu.Opening
		Dim sf As SoundFile = GetRightClickedItem(Of SoundFile)()
		If sf Is Nothing Then Return

		' A read-only sound file still opens its menu, so the save-as-wave and save-as-BRR entries
		' stay usable. The separator is hidden along with the editing entries below it.
		If sf.IsReadOnly Then
			miSoundFileSep1.Visible = False
		Else
			miSoundFileSep1.Visible = True
		End If

		If CanItemMoveUp(sf) Then
			miSoundFileMoveUp.Visible = True
		Else
			miSoundFileMoveUp.Visible = False
		End If
		If CanItemMoveDown(sf) Then
			miSoundFileMoveDown.Visible = True
		Else
			miSoundFileMoveDown.Visible = False
		End If

		' Read-only is tested here as well as IsRevertable, so a read-only sound file never offers
		' revert.
		If sf.IsRevertable AndAlso Not sf.IsReadOnly Then
			miSoundFileRevertToBaseROM.Visible = True
		Else
			miSoundFileRevertToBaseROM.Visible = False
		End If

		' Delete and Rename are both hidden when the file is deleted or read-only.
		If sf.Creation = ProjectItemCreationTypes.Deleted OrElse sf.IsReadOnly Then
			miSoundFileDelete.Visible = False
			miSoundFileRename.Visible = False
		Else
			miSoundFileDelete.Visible = True
			miSoundFileRename.Visible = True
		End If
	End Sub
#End Region


	Private Sub miRenameOnClick(sender As Object, e As EventArgs) Handles miInstrumentRename.Click, miSheetRename.Click, miPatternRename.Click, miSongRename.Click, miSoundFileRename.Click _
		, miCollectionRename.Click, miProjectRename.Click

		If RightClickedNode IsNot Nothing Then
			' A single handler serves every Rename entry. It acts on the stored node without
			' checking its type. BeginEdit only works while the TreeView's LabelEdit is enabled,
			' and throws InvalidOperationException otherwise.
			RightClickedNode.BeginEdit()
		End If
	End Sub

	Private Sub miRevertToBaseROMOnClick(sender As Object, e As EventArgs) Handles miInstrumentRevertToBaseROM.Click, miSheetRevertToBaseROM.Click, miPatternRevertToBaseROM.Click, miSongRevertToBaseROM.Click, miSoundFileRevertToBaseROM.Click _
		, miCollectionRevertToBaseROM.Click

		' A single handler serves every Revert entry. It receives no item, so it works from the
		' stored right-clicked node.
		RevertNodeAndDescendants()
	End Sub


#Region "Context menus"
	Private Sub miProjectSaveOnClick(sender As Object, e As EventArgs) Handles miProjectSave.Click
		MainSmmeForm.SaveProject()
	End Sub
	Private Sub miProjectSaveAsOnClick(sender As Object, e As EventArgs) Handles miProjectSaveAs.Click
		MainSmmeForm.SaveProjectAs()
	End Sub
	Private Sub miProjectCloseOnClick(sender As Object, e As EventArgs) Handles miProjectClose.Click
		MainSmmeForm.CloseProject()
	End Sub
	Private Sub miProjectExportROMOnClick(sender As Object, e As EventArgs) Handles miProjectExportROM.Click
		Dim p As Project.Project = GetRightClickedItem(Of Project.Project)()
		' The result is Nothing when the right-clicked node is not a project, and then nothing is
		' exported.
		If p Is Nothing OrElse MainSmmeForm Is Nothing Then Return
		MainSmmeForm.ExportRom(p)
	End Sub
	Private Sub miProjectExportIPSOnClick(sender As Object, e As EventArgs) Handles miProjectExportIPS.Click
		Dim p As Project.Project = GetRightClickedItem(Of Project.Project)()
		If p Is Nothing OrElse MainSmmeForm Is Nothing Then Return
		MainSmmeForm.ExportIps(p)
	End Sub


	'Collection Menu
	Private Sub miCollectionImportSoundFileOnClick(sender As Object, e As EventArgs) Handles miCollectionImportSoundFile.Click
		' The collection comes from the clicked node itself, unlike the folder handlers below,
		' which look upward.
		Dim c As Collection = GetRightClickedItem(Of Collection)()
		If c Is Nothing Then Return
		ImportSoundFileToCollection(c)
	End Sub
	Private Sub miCollectionDisassemblyOnClick(sender As Object, e As EventArgs) Handles miCollectionDisassembly.Click
		Dim c As Collection = GetRightClickedItem(Of Collection)()
		If c Is Nothing Then Return
		DisassembleCollection(c)
	End Sub
	Private Sub miCollectionTestCompressionOnClick(sender As Object, e As EventArgs) Handles miCollectionTestCompression.Click
		Dim c As Collection = GetRightClickedItem(Of Collection)()
		If c Is Nothing Then Return
		TestCompression(c)
	End Sub


	Private Sub miSongsFolderAddOnClick(sender As Object, e As EventArgs) Handles miSongsFolderAdd.Click
		' The clicked node is a folder, so the owning Collection is taken from its ancestors
		' rather than from the node itself.
		Dim c As Collection = GetRightClickedAncestorItem(Of Collection)()
		If c Is Nothing Then Return
		AddNewSong(c)
	End Sub

	Private Sub miInstrumentsFolderAddOnClick(sender As Object, e As EventArgs) Handles miInstrumentsFolderAdd.Click
		Dim c As Collection = GetRightClickedAncestorItem(Of Collection)()
		If c Is Nothing Then Return
		AddNewInstrument(c)

	End Sub
	Private Sub miSoundFilesFolderImportOnClick(sender As Object, e As EventArgs) Handles miSoundFilesFolderImport.Click
		Dim c As Collection = GetRightClickedAncestorItem(Of Collection)()
		If c Is Nothing Then Return
		ImportSoundFileToCollection(c)
	End Sub

	'Instrument
	Private Sub miInstrumentDeleteOnClick(sender As Object, e As EventArgs) Handles miInstrumentDelete.Click
		' Delete handlers pass the TreeNode, not the item, because DeleteNodeItem takes a node.
		' The typed lookup still returns Nothing if the node holds some other kind of item.
		Dim nd As TreeNode = GetRightClickedNode(Of Instrument)()
		If nd Is Nothing Then Return
		DeleteNodeItem(nd)
	End Sub
	'Sound Files
	Private Sub miSoundFileDeleteOnClick(sender As Object, e As EventArgs) Handles miSoundFileDelete.Click
		Dim nd As TreeNode = GetRightClickedNode(Of SoundFile)()
		If nd Is Nothing Then Return
		DeleteNodeItem(nd)
	End Sub
	Private Sub miSoundFileSaveWaveOnClick(sender As Object, e As EventArgs) Handles miSoundFileSaveWave.Click
		' Export handlers need only the item, not its node.
		Dim s As SoundFile = GetRightClickedItem(Of SoundFile)()
		If s Is Nothing Then Return
		ExportWaveFile(s)
	End Sub
	Private Sub miSoundFileSaveBRROnClick(sender As Object, e As EventArgs) Handles miSoundFileSaveBRR.Click
		Dim s As SoundFile = GetRightClickedItem(Of SoundFile)()
		If s Is Nothing Then Return
		ExportBrrFile(s)
	End Sub

	'Song
	Private Sub miSongAddSheetOnClick(sender As Object, e As EventArgs) Handles miSongAddSheet.Click
		Dim sng As Song = GetRightClickedItem(Of Song)()
		If sng Is Nothing Then Return
		' The new sheet is added to the right-clicked song.
		AddNewSheet(sng)
	End Sub
	Private Sub miSongDeleteOnClick(sender As Object, e As EventArgs) Handles miSongDelete.Click
		Dim nd As TreeNode = GetRightClickedNode(Of Song)()
		If nd Is Nothing Then Return
		DeleteNodeItem(nd)
	End Sub
	Private Sub miSongExportSPCOnClick(sender As Object, e As EventArgs) Handles miSongExportSPC.Click
		Dim s As Song = GetRightClickedItem(Of Song)()
		If s Is Nothing Then Return
		ExportSpcFile(s, False)
	End Sub
	Private Sub miSongExportSPCAndPlayOnClick(sender As Object, e As EventArgs) Handles miSongExportSPCAndPlay.Click
		Dim s As Song = GetRightClickedItem(Of Song)()
		If s Is Nothing Then Return
		ExportSpcFileAndPlay(s)
	End Sub

	'Sheet
	Private Sub miSheetAddChannelOnClick(sender As Object, e As EventArgs) Handles miSheetAddChannel1.Click, miSheetAddChannel2.Click, miSheetAddChannel3.Click, _
		miSheetAddChannel4.Click, miSheetAddChannel5.Click, miSheetAddChannel6.Click, miSheetAddChannel7.Click, miSheetAddChannel8.Click

		Dim sht As Sheet = GetRightClickedItem(Of Sheet)()
		If sht Is Nothing Then Return
		' All eight Add Channel entries share this handler. The channel is found by matching the
		' sender's Name against each entry's Name. For example, miSheetAddChannel3 gives chan = 2.
		Dim spl As String = DirectCast(sender, ToolStripMenuItem).Name

		Dim chan As Integer
		Select Case spl
			Case miSheetAddChannel1.Name
				chan = 0
			Case miSheetAddChannel2.Name
				chan = 1
			Case miSheetAddChannel3.Name
				chan = 2
			Case miSheetAddChannel4.Name
				chan = 3
			Case miSheetAddChannel5.Name
				chan = 4
			Case miSheetAddChannel6.Name
				chan = 5
			Case miSheetAddChannel7.Name
				chan = 6
			Case miSheetAddChannel8.Name
				chan = 7
			Case Else
				chan = -1
		End Select
		' The exception is reached only if this handler is attached to an entry outside the eight
		' listed.
		If chan = -1 Then Throw New Exception("Invalid channel")

		' Channel values 0 to 7 fit in a signed byte, so CSByte cannot overflow here.
		AddNewPattern(sht, CSByte(chan))
	End Sub
	Private Sub miSheetDeleteOnClick(sender As Object, e As EventArgs) Handles miSheetDelete.Click
		Dim nd As TreeNode = GetRightClickedNode(Of Sheet)()
		If nd Is Nothing Then Return
		DeleteNodeItem(nd)
	End Sub

	'Pattern
	Private Sub miPatternDeleteOnClick(sender As Object, e As EventArgs) Handles miPatternDelete.Click
		Dim nd As TreeNode = GetRightClickedNode(Of Pattern)()
		If nd Is Nothing Then Return
		DeleteNodeItem(nd)
	End Sub
	Private Sub miPatternComparisonOnClick(sender As Object, e As EventArgs) Handles miPatternComparison.Click
		Dim ptn As Pattern = GetRightClickedItem(Of Pattern)()
		If ptn Is Nothing Then Return
		' The pattern is passed on without any read-only or deletion check. The Opening handler
		' has already cancelled the menu for read-only patterns.
		DoPatternComparison(ptn)
	End Sub
	Private Sub miPatternExportSPCAndPlayOnClick(sender As Object, e As EventArgs) Handles miPatternExportSPCAndPlay.Click
		Dim ptn As Pattern = GetRightClickedItem(Of Pattern)()
		If ptn Is Nothing Then Return

		' The project builds a Song around just this pattern. Its SPC bytes are then written to
		' testnew.spc in the current working directory. File.WriteAllBytes creates that file or
		' overwrites it.
		Dim s As Song = ptn.Project.MakeTempProjectForItem(ptn)
		File.WriteAllBytes("testnew.spc", s.ExportSpcDataNoPreExport())
	End Sub
#End Region

#Region "Moving items"
	Private Sub miInstrumentMoveUpOnClick(sender As System.Object, e As System.EventArgs) Handles miInstrumentMoveUp.Click
		' The move handlers do not check again whether a move is possible. They rely on the
		' Opening handlers having hidden Move Up and Move Down when the move is not allowed.
		Dim inst As TreeNode = GetRightClickedNode(Of Instrument)()
		If inst Is Nothing Then Return
		MoveNodeUp(inst)
	End Sub
	Private Sub miInstrumentMoveDownOnClick(sender As System.Object, e As System.EventArgs) Handles miInstrumentMoveDown.Click
		Dim inst As TreeNode = GetRightClickedNode(Of Instrument)()
		If inst Is Nothing Then Return
		MoveNodeDown(inst)
	End Sub

	Private Sub miSoundFileMoveUpOnClick(sender As System.Object, e As System.EventArgs) Handles miSoundFileMoveUp.Click
		Dim snd As TreeNode = GetRightClickedNode(Of SoundFile)()
		If snd Is Nothing Then Return
		MoveNodeUp(snd)
	End Sub
	Private Sub miSoundFileMoveDownOnClick(sender As System.Object, e As System.EventArgs) Handles miSoundFileMoveDown.Click
		Dim snd As TreeNode = GetRightClickedNode(Of SoundFile)()
		If snd Is Nothing Then Return
		MoveNodeDown(snd)
	End Sub

	Private Sub miSongMoveUpOnClick(sender As System.Object, e As System.EventArgs) Handles miSongMoveUp.Click
		Dim snd As TreeNode = GetRightClickedNode(Of Song)()
		If snd Is Nothing Then Return
		MoveNodeUp(snd)
	End Sub
	Private Sub miSongMoveDownOnClick(sender As System.Object, e As System.EventArgs) Handles miSongMoveDown.Click
		Dim snd As TreeNode = GetRightClickedNode(Of Song)()
		If snd Is Nothing Then Return
		MoveNodeDown(snd)
	End Sub

	Private Sub miSheetMoveUpOnClick(sender As System.Object, e As System.EventArgs) Handles miSheetMoveUp.Click
		' Sheet moves act on the node, matching the node-based CanNodeMoveUp and CanNodeMoveDown
		' checks used when the sheet menu opens.
		Dim snd As TreeNode = GetRightClickedNode(Of Sheet)()
		If snd Is Nothing Then Return
		MoveNodeUp(snd)
	End Sub
	Private Sub miSheetMoveDownOnClick(sender As System.Object, e As System.EventArgs) Handles miSheetMoveDown.Click
		Dim snd As TreeNode = GetRightClickedNode(Of Sheet)()
		If snd Is Nothing Then Return
		MoveNodeDown(snd)
	End Sub
#End Region

	''' <summary>
	''' The signature matches the standard EventHandler shape of a sender plus EventArgs.
	''' </summary>
	Public Delegate Sub SelectionChangedEventHandler(sender As Object, e As EventArgs)
End Class
End Namespace
