Imports System.ComponentModel
Imports SMME.Project

Namespace Controls
''' <summary>
''' Allows the user to select a project sheet. Also allows the user to specify the number of times 
''' another sheet should jump to the selected sheet, if applicable.
''' </summary>
''' <remarks>This class can be used to select either a sheet to add or a sheet to loop back to.</remarks>
Public Class frmSelectSheet

    <Browsable(False)> <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Protected Property SongView As ctlSongView
    <Browsable(False)> <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Protected Property Mode As SelectSheetModes
    '''<summary>Stores the sheet selected by the user, or Nothing if the user didn't select one yet.</summary>
    <Browsable(False)> <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Protected Property SelectedSheet As Sheet
    '''<summary>Stores the index selected by the user, or -1 if the user didn't select one yet.</summary>
    <Browsable(False)> <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Protected Property SelectedIndex As Integer
    <Browsable(False)> <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Protected Property JumpTimes As Integer

    Public Enum SelectSheetModes
        AddSheet
        [Loop]
    End Enum

    Private Sub frmSelectSheet_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub frmSelectSheet_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub

    Private Sub frmSelectSheet_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub

    ''' <summary>
    ''' Only the fields for the chosen mode are set; the others keep their defaults, so
    ''' SelectedIndex is 0 (not -1) after an AddSheet call.
    ''' </summary>
    Public Structure SelectSheetResult
        Dim Result As DialogResult
        Dim SelectedIndex As Integer
        Dim SelectedSheet As Sheet
        Dim JumpTimes As Integer
    End Structure
    ''' <summary>
    ''' Shadows rather than overrides, so a call through a Form reference skips this setup.
    ''' </summary>
    Public Shadows Function ShowDialog(SongView As ctlSongView, Mode As SelectSheetModes) As SelectSheetResult
        Me.SongView = SongView
        Me.Mode = Mode
        Me.SelectedSheet = Nothing
        Me.SelectedIndex = -1
        Me.JumpTimes = Convert.ToInt32(nudJumpCount.Value)

        lvSheets.Items.Clear()

        If Mode = SelectSheetModes.Loop Then
            'Make the list box take up both rows
            tlpSelectSheet.SetRowSpan(lvSheets, 2)
            pnlCount.Visible = False
        Else
            'Make the list box take up only the first row
            tlpSelectSheet.SetRowSpan(lvSheets, 1)
            pnlCount.Visible = True
        End If

        If Mode = SelectSheetModes.AddSheet Then
            'Populate the listbox with sheets
            For i As Integer = 0 To SongView.ProjectSong.Sheets.Length - 1
                Dim sht As Sheet = SongView.ProjectSong.Sheets(i)
                ' Deleted sheets are skipped, so list positions need not match Sheets indices;
                ' that is why each item's Tag holds the Sheet itself.
                If sht.Creation <> ProjectItemCreationTypes.Deleted Then
                    Dim Txt As String = sht.Name
                    Dim NewItem As New ListViewItem(Txt)
                    NewItem.Text = Txt
                    NewItem.SubItems.Item(0).Text = Txt
                    NewItem.Tag = sht
                    lvSheets.Items.Add(NewItem)
                End If
            Next
        Else
            'Populate the listbox with the playlist entries
            For i As Integer = 0 To SongView.lvPlaylist.Items.Count - 1
                Dim Txt = SongView.lvPlaylist.Items(i).Text
                Dim NewItem As New ListViewItem(Txt)
                NewItem.Text = Txt
                NewItem.SubItems.Item(0).Text = Txt
                ' Every playlist entry is added in order, so the list position read later equals
                ' the playlist index.
                NewItem.Tag = i
                lvSheets.Items.Add(NewItem)
            Next
        End If

        Dim Spacing As Single = lvSheets.Font.GetHeight()
        ' One extra row of spacing, with a floor at the minimum height: 10 items at 13 px give
        ' Ceiling(11 * 13) = 143.
        lvSheets.Height = Math.Max(System.Math.Ceiling((lvSheets.Items.Count + 1) * Spacing), lvSheets.MinimumSize.Height)

        If lvSheets.Items.Count < 1 Then
            btnOK.Enabled = False
        Else
            ' Preselecting the first item lets OK return a valid choice without a click.
            lvSheets.Items(0).Selected = True
            If Mode = SelectSheetModes.AddSheet Then
                SelectedSheet = lvSheets.Items(0).Tag
            Else
                SelectedIndex = 0
            End If
            btnOK.Enabled = True
        End If

        Dim Res As New SelectSheetResult
        ' This blocks until the form closes; the result is filled in whether the user pressed OK
        ' or Cancel, so callers must check Result first.
        Res.Result = MyBase.ShowDialog()
        If Mode = SelectSheetModes.AddSheet Then
            Res.SelectedSheet = Me.SelectedSheet
            Res.JumpTimes = Me.JumpTimes
        Else  'Loop
            Res.SelectedIndex = Me.SelectedIndex
        End If
        Return Res

    End Function

    Private Sub lvSheets_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvSheets.SelectedIndexChanged
        If lvSheets.SelectedItems.Count > 0 Then
            If Mode = SelectSheetModes.AddSheet Then
                SelectedSheet = lvSheets.Items(lvSheets.SelectedIndices(0)).Tag
            Else
                SelectedIndex = lvSheets.SelectedIndices(0)
            End If
        Else
            ' Only SelectedSheet is cleared; in Loop mode SelectedIndex keeps its last value.
            SelectedSheet = Nothing
        End If
    End Sub

    Private Sub nudJumpCount_ValueChanged(sender As Object, e As EventArgs) Handles nudJumpCount.ValueChanged
        ' The control's range is 1 to 127, so this conversion cannot overflow.
        JumpTimes = Convert.ToInt32(nudJumpCount.Value)
    End Sub
End Class
End Namespace
