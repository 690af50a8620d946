' Gives byte arrays equality by content rather than by reference, so they can key a Dictionary or
' HashSet.
Namespace Common
''' <summary>Compares two byte arrays in a bitwise manner</summary>
Public Class ByteArrayComparer : Implements IEqualityComparer(Of Byte())
    Private Shared _Default As ByteArrayComparer
    ''' <summary>
    ''' Built on first read and reused after, so callers share one comparer.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As ByteArrayComparer
        Get
            If _Default Is Nothing Then _Default = New ByteArrayComparer
            Return _Default
        End Get
    End Property

    ''' <summary>
    ''' Two arrays are equal only when they have the same length and the same bytes in the same
    ''' order; GetHashCode gives equal arrays equal hashes.
    ''' </summary>
    Public Overloads Function Equals(ByVal x As Byte(), ByVal y As Byte()) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of Byte()).Equals
        Return StructuralComparisons.StructuralEqualityComparer.Equals(x, y)
    End Function

    Public Overloads Function GetHashCode(ByVal obj As Byte()) As Integer Implements System.Collections.Generic.IEqualityComparer(Of Byte()).GetHashCode
        Return StructuralComparisons.StructuralEqualityComparer.GetHashCode(obj)
    End Function

    ''' <summary>
    ''' Gives the same answer as Equals without needing an instance.
    ''' </summary>
    Public Shared Function Compare(ByVal x() As Byte, ByVal y() As Byte) As Boolean
        Return StructuralComparisons.StructuralEqualityComparer.Equals(x, y)
    End Function
End Class
End Namespace
