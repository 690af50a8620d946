' Supplies a fixed list of choices for a string property in a property grid. The list is built
' from a pipe-separated string whose items alternate between an entry that is shown and a second
' field that is ignored here.
Imports System.ComponentModel

Namespace Configuration
    Public Class DropDownConverter
        Inherits StringConverter

        Private _StandardValues As String()
        Protected ReadOnly Property StandardValues As String()
            Get
                Return _StandardValues
            End Get
        End Property

        ''' <summary>
        ''' Only even positions are kept, so "Low|1|High|2" gives {"Low", "High"}. An odd item count
        ''' is rejected, including an empty string, which splits into one item.
        ''' </summary>
        Public Sub New(ValuesString As String)
            Dim arr = ValuesString.Split("|".ToCharArray)
            If arr.Length Mod 2 > 0 Then
                Throw New ArgumentException("Bad dropdown setting format")
            End If

            Dim sv = New List(Of String)
            For x = 0 To arr.Length - 1 Step 2
                sv.Add(arr(x))
            Next

            _StandardValues = sv.ToArray
        End Sub

        Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Exclusive means the grid accepts only the listed entries, not free text.
        ''' </summary>
        Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
            Return New StandardValuesCollection(StandardValues)
        End Function
    End Class
End Namespace
