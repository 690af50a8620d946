' Shows a project's warnings in a list view: assigning Warnings replaces the displayed items with
' the collection's list-view items.
Namespace Forms
Public Class frmExportWarnings
    Private _Warnings As SMME.Project.Warnings
    Public Property Warnings() As Project.Warnings
        Get
            Return _Warnings
        End Get
        Set(ByVal value As Project.Warnings)
            _Warnings = value
            lvWarnings.Items.Clear()
            lvWarnings.Items.AddRange(_Warnings.ToListViewItems)
            ' Runs after the items are added, since ColumnContent sizes columns to the items
            ' present.
            lvWarnings.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        End Set
    End Property

    Private Sub frmExportWarnings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class


End Namespace
