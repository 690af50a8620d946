' Supplies a property grid with an object whose properties are the settings of one category, each
' wrapped in an SmmePropertyDescriptor. Everything except property lookup is delegated back to the
' standard TypeDescriptor for this instance. The descriptor collection is built on the first read
' of Properties and cached, so settings added to the category afterwards appear only if Properties
' is reassigned.
Imports SMME.Configuration
Imports System.ComponentModel

Namespace Configuration
    Public Class SmmeTypeDescriptor
        Implements ICustomTypeDescriptor

        ''' <summary>
        ''' Filled by the category constructor; stays Nothing with the parameterless constructor.
        ''' </summary>
        Private SettingList As List(Of Setting)
        Private _Properties As PropertyDescriptorCollection = Nothing
        Public Property Properties As PropertyDescriptorCollection
            Get
                ' Built once, in definition order. With the parameterless constructor SettingList
                ' is unset, so Properties must be assigned before it is first read.
                If _Properties Is Nothing Then
                    Dim PropList As List(Of SmmePropertyDescriptor) = New List(Of SmmePropertyDescriptor)
                    For Each Def As Setting In SettingList
                        PropList.Add(SmmePropertyDescriptor.FromSettingDef(Def))
                    Next
                    _Properties = New PropertyDescriptorCollection(PropList.ToArray)
                End If
                Return _Properties
            End Get
            Set(ByVal value As PropertyDescriptorCollection)
                _Properties = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal Category As String)
            ' Copies the definitions into a list owned by this object.
            SettingList = New List(Of Setting)
            For Each Def As Setting In Config.Definitions(Category)
                SettingList.Add(Def)
            Next
        End Sub

        Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
            ' The True argument skips custom type description, which would otherwise call back
            ' into this class and recurse; the delegating members below pass it for the same
            ' reason.
            Return TypeDescriptor.GetAttributes(Me, True)
        End Function

        Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
            Return TypeDescriptor.GetClassName(Me, True)
        End Function

        Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
            Return TypeDescriptor.GetComponentName(Me, True)
        End Function

        Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
            Return TypeDescriptor.GetConverter(Me, True)
        End Function

        Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
            Return TypeDescriptor.GetDefaultEvent(Me, True)
        End Function

        Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
            Return TypeDescriptor.GetDefaultProperty(Me, True)
        End Function

        Function GetEditor(editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
            Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
        End Function

        Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, True)
        End Function

        Function GetEvents(attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, attributes, True)
        End Function

        Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            Return Properties
        End Function

        Function GetProperties(attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            ' The attribute filter is ignored; both overloads return the same full collection.
            Return Properties
        End Function

        Function GetPropertyOwner(pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
            ' The grid hands this object to the descriptors, whose value members read the options
            ' form's temporary configuration and ignore it.
            Return Me
        End Function
    End Class
End Namespace
