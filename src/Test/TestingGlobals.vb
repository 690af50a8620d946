' Debug helpers that compare eight ways of checking an object's runtime type against a generic
' type parameter. TypeTest checks one TestType instance against its own type, its base and a
' derived type, prints each result as a row of marks under numbered columns, copies the table to
' the clipboard and plays a system sound. FormatTest only builds a sample object.
Namespace Test
Public Module TestingGlobals
    ''' <summary>
    ''' ToString yields "a = 127" unless the field is changed.
    ''' </summary>
    Class TestFormatClass
        Public a As Integer = 127
        Public Overrides Function ToString() As String
            Return String.Format("a = {0}", a)
        End Function
    End Class
    ''' <summary>
    ''' One flag per printed column; Test1 to Test8 line up under header digits 1 to 8.
    ''' </summary>
    Private Class TypeTestResult
        Public Test1 As Boolean
        Public Test2 As Boolean
        Public Test3 As Boolean
        Public Test4 As Boolean
        Public Test5 As Boolean
        Public Test6 As Boolean
        Public Test7 As Boolean
        Public Test8 As Boolean
    End Class
    ''' <summary>
    ''' Three-level chain TestTypeBase, TestType, TestTypeDerived, so a TestType instance has both a
    ''' strict base and a strict derived type to test against.
    ''' </summary>
    Private Class TestTypeBase
        Public a As Integer = 1
    End Class
    Private Class TestType
        Inherits TestTypeBase
        Public b As Integer = 2
    End Class
    Private Class TestTypeDerived
        Inherits TestType
        Public c As Integer = 3
    End Class

    Private Function TypeTest(Of T)(obj As Object) As TypeTestResult
        Dim r As New TypeTestResult()

        ' Tests 1 to 3 compare the exact runtime type, so they can be true only in the Same row.
        r.Test1 = (obj.GetType = GetType(T))
        r.Test2 = (obj.GetType Is GetType(T))

        r.Test3 = (obj.GetType.Equals(GetType(T)))
        ' Tests 4 and 5 also accept subclasses: a TestType passes for TestTypeBase but not for
        ' TestTypeDerived.
        r.Test4 = (TypeOf obj Is T)
        r.Test5 = (GetType(T).IsInstanceOfType(obj))

        ' Direction is reversed here: it asks whether T derives from the object's type, so only
        ' the Derived row is true.
        r.Test6 = (GetType(T).IsSubclassOf(obj.GetType))

        r.Test7 = IsObjectExactType(Of T)(obj)

        r.Test8 = IsObjectExactTypeOrInheritedFromType(Of T)(obj)


        Return r

    End Function

    ''' <summary>
    ''' A true result shows as "*" and a false one as a space, so the marks stay aligned under the
    ''' header digits.
    ''' </summary>
    Private Function TorF(value As Boolean) As String
        If value Then
            Return "*"
        Else
            Return " "
        End If
    End Function

    Private Function TestLine(name As String, Test As TypeTestResult) As String
        Dim sb As New System.Text.StringBuilder()
        sb.Append(name)
        ' Pads the name to 10 characters to match the header's 10 leading spaces; "Same" gets 6
        ' spaces, and names of 10 or more characters get none.
        For i = 0 To 9 - name.Length
            sb.Append(" ")
        Next

        With Test
            sb.Append(TorF(Test.Test1))
            sb.Append(" ")
            sb.Append(TorF(Test.Test2))
            sb.Append(" ")
            sb.Append(TorF(Test.Test3))
            sb.Append(" ")
            sb.Append(TorF(Test.Test4))
            sb.Append(" ")
            sb.Append(TorF(Test.Test5))
            sb.Append(" ")
            sb.Append(TorF(Test.Test6))
            sb.Append(" ")
            sb.Append(TorF(Test.Test7))
            sb.Append(" ")
            sb.Append(TorF(Test.Test8))


        End With

        Return sb.ToString
    End Function

    Public Sub TypeTest()
        Dim t1 As New TestType
        Dim sb As New System.Text.StringBuilder()

        Dim t2 As TestTypeBase = t1
        Dim t3 As Object = t1
        Dim rSame As TypeTestResult = TypeTest(Of TestType)(t1)
        Dim rBase As TypeTestResult = TypeTest(Of TestTypeBase)(t1)
        Dim rDerived As TypeTestResult = TypeTest(Of TestTypeDerived)(t1)

        sb.AppendLine("          1 2 3 4 5 6 7 8")
        sb.AppendLine(TestLine("Same", rSame))
        sb.AppendLine(TestLine("Base", rBase))
        sb.AppendLine(TestLine("Derived", rDerived))
        sb.AppendLine()

        ' The table goes to the clipboard rather than being returned, and the asterisk sound
        ' signals that it is ready.
        Clipboard.SetText(sb.ToString)
        System.Media.SystemSounds.Asterisk.Play()
    End Sub

    Public Sub FormatTest()
        Dim test As New TestFormatClass

        Dim i As Integer = 2

    End Sub
End Module
End Namespace
