' Describes one configuration entry: its registry key, value type, display text, category and
' default, plus an optional extra parameter. Config groups these by Category and by Key and reads
' the registry value named by Key, falling back to DefaultValue when it is absent. Config also
' uses Type to parse Booleans and coerce Integers.
Imports System.ComponentModel

Namespace Configuration
    Public Class Setting
        ''' <summary>
        ''' Only Boolean and Integer change how Config reads or stores a value; Config gives the
        ''' other members no special handling.
        ''' </summary>
        Public Enum SettingTypes
            [Boolean]
            [String]
            [Integer]
            Path
            BaseRomPath
            ExePath
            FolderPath
            DropDown
            Unknown
        End Enum

        Public Property Key As String

        Public Property Type As SettingTypes

        Public Property FriendlyName As String

        Public Property Description As String

        Public Property Category As String

        ''' <summary>
        ''' Config.Load uses this value when the registry has none, so it should already have the
        ''' setting's runtime type; an Integer setting's default still passes through CInt.
        ''' </summary>
        Public Property DefaultValue As Object
            Get
                Return _DefaultValue
            End Get
            Set(value As Object)
                _DefaultValue = value
            End Set
        End Property
        Private _DefaultValue As Object

        Public Property Param As Object
            Get
                Return _Param
            End Get
            Set(value As Object)
                _Param = value
            End Set
        End Property
        Private _Param As Object

        ''' <summary>
        ''' Every field is stored exactly as given, with no validation; Param defaults to Nothing.
        ''' </summary>
        Public Sub New(Key As String,
                       Type As SettingTypes,
                       FriendlyName As String,
                       Description As String,
                       Category As String,
                       DefaultValue As Object,
                       Optional Param As Object = Nothing)
            With Me
                .Key = Key
                .Type = Type
                .FriendlyName = FriendlyName
                .Description = Description
                .Category = Category
                .DefaultValue = DefaultValue
                .Param = Param
            End With
        End Sub
    End Class
End Namespace
