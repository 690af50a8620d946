' Wraps a byte array and also acts as a comparer that treats two byte arrays as equal when their
' contents match. The conversions let a Byte() stand where a BufferKey is expected and back again.
' The comparer methods compare only their two arguments and never look at this instance's Buffer.
Namespace Common
Public Class BufferKey : Implements IEqualityComparer(Of Byte())
    ''' <summary>
    ''' No copy is made; the key and the caller share one array.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal obj As Byte()) As BufferKey
        Dim newobj As New BufferKey
        newobj.Buffer = obj
        Return newobj
    End Operator
    Public Shared Narrowing Operator CType(ByVal obj As BufferKey) As Byte()
        Return obj.Buffer
    End Operator

    ''' <summary>
    ''' Reads and writes go straight into Buffer, so changes show in the shared array. An
    ''' out-of-range index throws, as does a Buffer of Nothing.
    ''' </summary>
    Default Public Property Data(ByVal index As Integer) As Byte
        Get
            Return Buffer(index)
        End Get
        Set(ByVal value As Byte)
            Buffer(index) = value
        End Set
    End Property

    Public Property Buffer As Byte()

    Public Overloads Function Equals(ByVal x As Byte(), ByVal y As Byte()) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of Byte()).Equals
        Return StructuralComparisons.StructuralEqualityComparer.Equals(x, y)
    End Function

    Public Overloads Function GetHashCode(ByVal obj As Byte()) As Integer Implements System.Collections.Generic.IEqualityComparer(Of Byte()).GetHashCode
        Return StructuralComparisons.StructuralEqualityComparer.GetHashCode(obj)
    End Function
End Class
End Namespace
