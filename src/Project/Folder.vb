' Defines the folder kinds of a project tree: each subclass reports its own FolderType, and the
' equality operators compare folders by that kind alone. Two different folder objects of the same
' kind are therefore equal, while a folder compared with an object of another runtime type is
' unequal.
Namespace Project
Public Class Folder
    Private _Collection As [Collection]


#Region "Properties"

    Public Overridable ReadOnly Property FolderType() As FolderTypes
        Get
            Return FolderTypes.Folder
        End Get
    End Property

    Public Property Collection() As [Collection]
        Get
            Return Me._Collection
        End Get
        Set(ByVal value As [Collection])
            Me._Collection = value
        End Set
    End Property


    ''' <summary>
    ''' Equality by kind only: two separate SongsFolder objects compare equal, but a SongsFolder and
    ''' an InstrumentsFolder do not. Both operands must be non-Nothing, because FolderType is read
    ''' from each.
    ''' </summary>
    Public Shared Operator =(ByVal obj1 As Folder, ByVal obj2 As Folder) As Boolean
        Return obj1.FolderType = obj2.FolderType
    End Operator

    Public Shared Operator <>(ByVal obj1 As Folder, ByVal obj2 As Folder) As Boolean
        Return obj1.FolderType <> obj2.FolderType
    End Operator

    ''' <summary>
    ''' The runtime types must match before FolderType is read, so comparing a folder with a string
    ''' gives False; FolderType on the Object operand is resolved at run time.
    ''' </summary>
    Public Shared Operator =(ByVal obj1 As Folder, ByVal obj2 As Object) As Boolean
        If Not obj1.GetType Is obj2.GetType Then Return False
        If Not obj1.GetType = obj2.GetType Then Return False
        Return obj1.FolderType = obj2.FolderType
    End Operator

    Public Shared Operator <>(ByVal obj1 As Folder, ByVal obj2 As Object) As Boolean
        Return Not obj1 = obj2
    End Operator

    Public Shared Operator =(ByVal obj1 As Object, ByVal obj2 As Folder) As Boolean
        If Not obj1.GetType Is obj2.GetType Then Return False
        If Not obj1.GetType = obj2.GetType Then Return False
        Return obj1.FolderType = obj2.FolderType
    End Operator

    Public Shared Operator <>(ByVal obj1 As Object, ByVal obj2 As Folder) As Boolean
        Return Not obj1 = obj2
    End Operator

#End Region
End Class


Public Class SongsFolder
    Inherits Folder

    Public Overrides ReadOnly Property FolderType() As FolderTypes
        Get
            Return FolderTypes.SongsFolder
        End Get
    End Property
End Class

Public Class InstrumentsFolder
    Inherits Folder

    Public Overrides ReadOnly Property FolderType() As FolderTypes
        Get
            Return FolderTypes.InstrumentsFolder
        End Get
    End Property
End Class

Public Class SoundFilesFolder
    Inherits Folder

    Public Overrides ReadOnly Property FolderType() As FolderTypes
        Get
            Return FolderTypes.SoundFilesFolder
        End Get
    End Property
End Class
End Namespace
