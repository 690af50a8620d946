' Lists the compressible segments of a Compressor in a list view and, for the selected rows,
' writes a disassembly of each segment's bytes into a rich text box. LoadCompression stores the
' compressor and rebuilds the list. Selection changes only raise the ShouldUpdate flag; an
' Application.Idle handler, attached on load and detached on close, clears that flag and then does
' the disassembly. A burst of selection events therefore costs one rebuild. IsRefreshing makes
' HandleSelections return early while the list is being refilled.
Imports SMME.Common
Imports SMME.NSPC
Imports SMME.NSPC.Compression

Namespace Forms
Public Class frmDebugCompression

#Region "Properties"

    Private _Comp As Compressor
    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public Property Comp() As Compressor
        Get
            Return _Comp
        End Get
        Set(ByVal value As Compressor)
            _Comp = value
        End Set
    End Property

    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property Segments() As List(Of DataMarker)
        Get
            ' Reads straight through Comp, so Comp must already be set, normally by
            ' LoadCompression; otherwise this throws NullReferenceException.
            Return Comp.CompressableSegments
        End Get
    End Property

    ''' <summary>
    ''' True only while RefreshListView clears and refills the list, so selection work is ignored
    ''' during the rebuild.
    ''' </summary>
    Private _IsRefreshing As Boolean = False
    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Private Property IsRefreshing() As Boolean
        Get
            Return _IsRefreshing
        End Get
        Set(ByVal value As Boolean)
            _IsRefreshing = value
        End Set
    End Property

    ''' <summary>
    ''' Pending-work flag: set by SignalHandleSelections, cleared by OnIdle just before it runs
    ''' HandleSelections.
    ''' </summary>
    Private _ShouldUpdate As Boolean = False
    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Private Property ShouldUpdate() As Boolean
        Get
            Return _ShouldUpdate
        End Get
        Set(ByVal value As Boolean)
            _ShouldUpdate = value
        End Set
    End Property

#End Region

#Region "Methods"

    Public Sub LoadCompression(ByVal Comp As Compressor)
        ' Drop any pending update from the previous compressor before swapping it and clearing the
        ' output box.
        ShouldUpdate = False
        Me.Comp = Comp
        rtbCompDebug.Clear()
        RefreshListView()
    End Sub

    Public Sub RefreshListView()
        IsRefreshing = True
        lvCompDebug.BeginUpdate()
        lvCompDebug.Items.Clear()
        For Each Segment In Segments
            Dim toadd As New ListViewItem
            ' Address as four uppercase hex digits, for example 418 becomes "01A2"; used as both
            ' the item key and its visible text.
            Dim Title = Segment.Address.ToString("X4")
            toadd.Name = Title
            toadd.Text = Title

            toadd.SubItems.Add(Segment.Length.ToString)

            ' Keeps the DataMarker itself so HandleSelections can return from a row to its
            ' segment.
            toadd.Tag = Segment

            lvCompDebug.Items.Add(toadd)
        Next
        lvCompDebug.EndUpdate()
        lvCompDebug.Update()
        IsRefreshing = False
        ' The rebuilt items start unselected, so the next idle pass empties the text box.
        SignalHandleSelections()
    End Sub

    Private Sub SignalHandleSelections()
        ShouldUpdate = True
    End Sub

    Private Sub HandleSelections()
        Cursor = Cursors.WaitCursor

        If IsRefreshing = True Then Exit Sub

        Dim NewText As New List(Of String)
        For Each SelItem As ListViewItem In lvCompDebug.SelectedItems
            Dim Segm As DataMarker = SelItem.Tag
            If Segm Is Nothing Then Continue For
            ' Copies Length bytes starting at Address; for example Address &H200 and Length 16
            ' give bytes &H200 to &H20F of Comp.Data.
            Dim TheData As Byte() = New Byte(Segm.Length - 1) {}
            Buffer.BlockCopy(Comp.Data, Segm.Address, TheData, 0, Segm.Length)
            Dim Dis = DisassembleNspcPattern(TheData, Segm.Address)
            NewText.Add(Dis)
        Next
        Dim Builder As New Text.StringBuilder
        For Each Str As String In NewText
            Builder.Append(Str)
            ' Each disassembly is followed by a dashed separator line, including the last one.
            Builder.AppendLine("----------------------------------------------------------------------------------------------------------------------")
        Next
        rtbCompDebug.Text = Builder.ToString

        Cursor = Cursors.Default
    End Sub

    Private Sub frmDebugCompression_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Application.Idle is a shared event, which is why the handler is removed again in
        ' FormClosed; otherwise it would keep pointing at the closed form.
        AddHandler Application.Idle, AddressOf OnIdle
    End Sub

    Private Sub frmDebugCompression_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler Application.Idle, AddressOf OnIdle
    End Sub

    Private Sub lvCompDebug_ItemSelectionChanged(sender As Object, e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvCompDebug.ItemSelectionChanged
        SignalHandleSelections()
    End Sub

    Private Sub OnIdle(sender As Object, e As EventArgs)
        If ShouldUpdate = False Then Exit Sub
        ' The flag is cleared before the work, so a selection change raised during
        ' HandleSelections schedules another pass.
        ShouldUpdate = False
        HandleSelections()
    End Sub

#End Region

End Class
End Namespace
