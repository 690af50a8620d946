' Hands out sequential values of Char, Decimal or an integer type, starting from StartingValue.
' GetNextValue returns the current value and then advances, while PeekNextValue only reads it.
' Converting a Counter to T also draws a value.
Namespace Common
Public Class Counter(Of T)
    Private _StartingValue As T
    ''' <summary>
    ''' Setting a new start also resets, so the next value handed out is the new start.
    ''' </summary>
    Public Property StartingValue As T
        Get
            Return _StartingValue
        End Get
        Set(ByVal value As T)
            Me._StartingValue = value
            Reset()
        End Set
    End Property
    Private Property NextValue As T

    Public Sub New()
        Me.New(CTypeDynamic(Of T)(0))
    End Sub
    Public Sub New(ByVal StartingValue As T)
        ' Any other T, such as Single or String, is rejected here with an exception.
        Select Case GetType(T)
            Case GetType(Char), GetType(Byte), GetType(Int16), GetType(Int32), GetType(Int64), GetType(Decimal), GetType(UInt16), GetType(UInt32), GetType(UInt64), GetType(SByte)
            Case Else
                Throw New Exception("Invalid generic type")
        End Select
        Me._StartingValue = StartingValue
        Reset()
    End Sub

    Public Sub Reset()
        NextValue = CTypeDynamic(Of T)(_StartingValue)
    End Sub

    Private Sub Increment()
        ' Steps through Decimal, or the code point for Char. For example, a Counter(Of Byte) starting at 5 yields 5, 6, 7.
        If GetType(T) Is GetType(Char) Then
            NextValue = CTypeDynamic(Of T)(ChrW(AscW(CTypeDynamic(Of Char)(NextValue)) + 1))
        Else
            NextValue = CTypeDynamic(Of T)(CTypeDynamic(Of Decimal)(NextValue) + 1D)
        End If
    End Sub

    Public Function GetNextValue() As T
        ' The return value is captured before Increment runs. For example, from a start of 5, Peek
        ' gives 5, GetNextValue gives 5, and Peek then gives 6.
        GetNextValue = NextValue
        Increment()
    End Function

    Public Function PeekNextValue() As T
        Return NextValue
    End Function

    ''' <summary>
    ''' Each conversion advances the counter, so converting the same Counter twice yields two
    ''' different values.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal obj As Counter(Of T)) As T
        Return obj.GetNextValue
    End Operator
    ''' <summary>
    ''' Each conversion builds a fresh counter starting at the given value, not one that continues
    ''' an existing sequence.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal obj As T) As Counter(Of T)
        Return New Counter(Of T)(obj)
    End Operator
End Class
End Namespace
