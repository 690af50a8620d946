' Adapts a Setting definition into a PropertyDescriptor so a property grid can show and edit it,
' reading and writing the options form's temporary configuration instead of the component the grid
' passes in. FromSettingDef is the only way to build one: it attaches default and description
' attributes, then maps the setting kind to a value type plus an optional path editor or drop-down
' converter. The value members all look up Def.Key on frmOptions.TempConfig, so that object must
' exist while the grid is shown, and edits land there.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports SMME.Forms

Namespace Configuration
    Public Class SmmePropertyDescriptor
        Inherits PropertyDescriptor

        ''' <summary>
        ''' Its Key addresses the stored value and its DefaultValue drives reset and serialization.
        ''' </summary>
        Public Def As Setting
        Private ValueType As Type
        ''' <summary>
        ''' Set only for drop-down settings; otherwise Converter falls back to the base lookup for
        ''' PropertyType.
        ''' </summary>
        Private Convert As TypeConverter
        ''' <summary>
        ''' Set only for path kinds; otherwise GetEditor defers to the base class.
        ''' </summary>
        Private Editor As UITypeEditor

        ''' <summary>
        ''' Typed as Object, so the Setting indexer calls below bind late at run time against
        ''' whatever TempConfig holds.
        ''' </summary>
        Public ReadOnly Property Config As Object
            Get
                Return frmOptions.TempConfig
            End Get
        End Property

        Private Sub New(ByVal Name As String, ByVal attrs() As Attribute)
            MyBase.New(Name, attrs)
        End Sub

        Private Shared Function BuildAttrsForDef(ByVal Def As Setting) As Attribute()
            Dim a As New List(Of Attribute)
            ' Attributes are added only when there is something to show, so a setting with neither
            ' default nor description yields an empty array.
            If Def.DefaultValue IsNot Nothing Then
                a.Add(New DefaultValueAttribute(Def.DefaultValue.GetType, Def.DefaultValue))
            End If
            If Not String.IsNullOrEmpty(Def.Description) Then
                a.Add(New DescriptionAttribute(Def.Description))
            End If
            Return a.ToArray
        End Function

        Public Shared Function FromSettingDef(ByVal Def As Setting) As SmmePropertyDescriptor
            Dim attrs As Attribute() = BuildAttrsForDef(Def)
            Dim spd As SmmePropertyDescriptor = New SmmePropertyDescriptor(Def.FriendlyName, attrs)
            spd.Def = Def
            ' Each path kind becomes String and differs only in its editor: BaseRomPath gets a
            ' FilePathEditor in BaseRom mode, FolderPath a FolderPathEditor. Unknown and any
            ' unlisted kind fall back to Object with neither editor nor converter.
            Select Case Def.Type
                Case Setting.SettingTypes.Boolean
                    spd.ValueType = GetType(Boolean)
                Case Setting.SettingTypes.Integer
                    spd.ValueType = GetType(Integer)
                Case Setting.SettingTypes.Path
                    spd.ValueType = GetType(String)
                    spd.Editor = New FilePathEditor
                Case Setting.SettingTypes.BaseRomPath
                    spd.ValueType = GetType(String)
                    spd.Editor = New FilePathEditor(FilePathEditor.FilePathTypes.BaseRom)
                Case Setting.SettingTypes.ExePath
                    spd.ValueType = GetType(String)
                    spd.Editor = New FilePathEditor(FilePathEditor.FilePathTypes.Exe)
                Case Setting.SettingTypes.FolderPath
                    spd.ValueType = GetType(String)
                    spd.Editor = New FolderPathEditor
                Case Setting.SettingTypes.String
                    spd.ValueType = GetType(String)
                Case Setting.SettingTypes.DropDown
                    spd.ValueType = GetType(String)
                    spd.Convert = New DropDownConverter(Def.Param)
                Case Setting.SettingTypes.Unknown
                    spd.ValueType = GetType(Object)
                Case Else
                    spd.ValueType = GetType(Object)
            End Select
            Return spd
        End Function

        Overrides ReadOnly Property ComponentType() As Type
            Get
                Return Me.GetType
            End Get
        End Property

        Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

        Overrides ReadOnly Property PropertyType() As Type
            Get
                Return ValueType
            End Get
        End Property

        Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return (Def.DefaultValue IsNot Nothing)
        End Function

        Overrides Function GetValue(ByVal component As Object) As Object
            ' Returns Nothing when TempConfig or Def is unset or the key holds no value.
            If Config IsNot Nothing AndAlso Def IsNot Nothing Then
                If Config.Setting(Def.Key) IsNot Nothing Then
                    Return Config.Setting(Def.Key)
                End If
            End If
            Return Nothing
        End Function

        Overrides Sub ResetValue(ByVal component As Object)
            If Config IsNot Nothing AndAlso Def IsNot Nothing Then
                ' Only a key already holding a value is overwritten; a missing key is not created,
                ' and SetValue below follows the same rule.
                If Config.Setting(Def.Key) IsNot Nothing Then
                    Config.Setting(Def.Key) = Def.DefaultValue
                End If
            End If
        End Sub

        Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            If Config IsNot Nothing AndAlso Def IsNot Nothing Then
                If Config.Setting(Def.Key) IsNot Nothing Then
                    Config.Setting(Def.Key) = value
                End If
            End If
        End Sub

        Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            If Def IsNot Nothing AndAlso Def.DefaultValue IsNot Nothing Then
                If Config.Setting(Def.Key) IsNot Nothing Then
                    ' Compares with Equals: a stored Integer 5 against a default of 5 gives False,
                    ' while 6 gives True; settings without a default never serialize.
                    Return Not Config.Setting(Def.Key).Equals(Def.DefaultValue)
                End If
            End If
            Return False
        End Function

        Public Overrides ReadOnly Property Converter() As TypeConverter
            Get
                If Convert Is Nothing Then
                    Return MyBase.Converter
                End If
                Return Convert
            End Get
        End Property

        Public Overrides Function GetEditor(ByVal editorBaseType As System.Type) As Object
            If Editor Is Nothing Then
                Return MyBase.GetEditor(editorBaseType)
            End If
            Return Editor
        End Function
    End Class
End Namespace
