' A project that marks itself as the base project and indexes the items beneath it by original ROM
' address. It builds that index lazily on first access and reports item index 0.
Namespace Project
    Public Class BaseProject
        Inherits Project

        Public Sub New()

        End Sub

        Protected Overrides ReadOnly Property IsBaseProject As Boolean
            Get
                Return True
            End Get
        End Property

        Private _ItemsByRomAddress As Dictionary(Of UInteger, ProjectItem)
        Public ReadOnly Property ItemsByRomAddress As Dictionary(Of UInteger, ProjectItem)
            Get
                ' Built on first read only; later changes to the item tree are not reflected until
                ' BuildItemByAddressDict runs again.
                If _ItemsByRomAddress Is Nothing Then BuildItemByAddressDict()
                Return _ItemsByRomAddress
            End Get
        End Property

        Public Sub BuildItemByAddressDict()
            _ItemsByRomAddress = New Dictionary(Of UInteger, ProjectItem)()
            EnumItemForDict(Me)
        End Sub

        Private Sub EnumItemForDict(item As ProjectItem)
            ' Depth-first walk from this project: items with address 0 are skipped, and when two
            ' items share an address the first one visited keeps it.
            If item IsNot Nothing AndAlso item.OriginalRomAddress > 0 AndAlso Not _ItemsByRomAddress.ContainsKey(CType(item.OriginalRomAddress, UInt32)) Then
                _ItemsByRomAddress.Add(CType(item.OriginalRomAddress, UInt32), item)
            End If

            For Each i As ProjectItem In item.Children
                EnumItemForDict(i)
            Next
        End Sub

        Public Overrides ReadOnly Property ItemIndex As Integer
            Get
                Return 0
            End Get
        End Property
    End Class
End Namespace
