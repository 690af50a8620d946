' Serves as a project item view for a project collection. LoadCollection stores the collection,
' Reset clears it, and the IProjectItemView members expose it as the active item.
Imports System.ComponentModel
Imports SMME.Interfaces

Namespace Controls
    <Docking(DockingBehavior.Ask)>
    Partial Public Class ctlCollectionView
        Implements IProjectItemView

        Private WithEvents _ProjectCollection As Project.Collection
        ''' <summary>
        ''' Hidden from the Properties window and from designer serialization, so the collection is
        ''' set only at run time, through LoadCollection or this setter.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property ProjectCollection As Project.Collection
            Get
                Return _ProjectCollection
            End Get
            Set(value As Project.Collection)
                _ProjectCollection = value
            End Set
        End Property
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property ActiveItem As Project.ProjectItem Implements Interfaces.IProjectItemView.ActiveItem
            Get
                ' Returns the loaded collection, or Nothing before LoadCollection or after Reset.
                Return ProjectCollection
            End Get
        End Property

        Private Sub ctlCollectionView_Load(sender As Object, e As EventArgs) Handles Me.Load
        End Sub

        Private Sub ctlCollectionView_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated
        End Sub

        Public Sub RefreshItemData() Implements Interfaces.IProjectItemView.RefreshItemData

        End Sub

        Public Sub LoadCollection(ByVal Collection As SMME.Project.Collection)
            Me.ProjectCollection = Collection
        End Sub

        Public Sub Reset()
            ' Drops the reference so ActiveItem reports Nothing.
            Me.ProjectCollection = Nothing
        End Sub

        Public Sub NotifyKeyDown(sender As Object, e As KeyEventArgs) Implements Interfaces.IProjectItemView.NotifyKeyDown

        End Sub

        Public Sub NotifyKeyUp(sender As Object, e As KeyEventArgs) Implements Interfaces.IProjectItemView.NotifyKeyUp

        End Sub

        Public Sub NotifyDeactivate() Implements Interfaces.IProjectItemView.NotifyDeactivate

        End Sub
    End Class
End Namespace
