' A modal dialog that edits a copy of an EventProperties object handed in by the caller. The
' public ShowDialog overload stores that copy in Properties, shows the form modally, and merges
' the copy back into the caller's object only when the dialog returns OK. The inherited Show and
' ShowDialog overloads are shadowed as private, so callers holding a frmEventProperties reference
' must use that overload.
Namespace Forms
Public Class frmEventProperties
    Inherits System.Windows.Forms.Form

#Region "Properties"
    Private _Properties As EventProperties
    ''' <summary>
    ''' Hidden from the designer and property grid, so this runtime-only value is never serialized
    ''' into designer code; the form works on this copy, not on the caller's object.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> Public Property Properties() As EventProperties
        Get
            Return _Properties
        End Get
        Set(ByVal value As EventProperties)
            _Properties = value
        End Set
    End Property
#End Region

#Region "New Showing Methods"
    ''' <summary>
    ''' Shadowing only applies through a frmEventProperties reference; code holding the form as a
    ''' plain Form still reaches the base Show and ShowDialog methods.
    ''' </summary>
    Private Shadows Sub Show()
        MyBase.Show()
    End Sub
    Private Shadows Sub Show(ByVal owner As System.Windows.Forms.IWin32Window)
        MyBase.Show(owner)
    End Sub
    Private Shadows Function ShowDialog() As System.Windows.Forms.DialogResult
        Return MyBase.ShowDialog()
    End Function
    Private Shadows Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        Return MyBase.ShowDialog(owner)
    End Function
    ''' <summary>
    ''' Props must not be Nothing, because MakeCopy is called on it at once; for any result other
    ''' than OK, such as Cancel, this method leaves Props as it was and still returns the result.
    ''' </summary>
    Public Shadows Function ShowDialog(ByRef Props As EventProperties) As System.Windows.Forms.DialogResult
        Properties = Props.MakeCopy
        Dim result As DialogResult = MyBase.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then Props.MergeFrom(Properties)
        Return result
    End Function
#End Region

    ''' <summary>
    ''' Protected, so only this form and classes derived from it can use it.
    ''' </summary>
    Protected Class EventParameter
        Public Property Name As String
        Public Property ValueType As EventParameterValueTypes
    End Class
    ''' <summary>
    ''' Members take the default values 0 through 12 in declared order.
    ''' </summary>
    Protected Enum EventParameterValueTypes
        S8
        U8
        S16
        U16
        S24
        U24
        S32
        U32
        FltSingle
        FltDouble
        InstRef
        SubroutineRef
        Bool
    End Enum
End Class

Public Class EventProperties
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public Property Pattern As Project.Pattern
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public Property Start As Integer
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> Public Property Length As Integer

    Public Sub MergeFrom(ByVal Props As EventProperties)
        Throw New NotImplementedException
    End Sub
    Public Function MakeCopy() As EventProperties
        Dim result As New EventProperties
        Throw New NotImplementedException
    End Function
End Class
End Namespace
