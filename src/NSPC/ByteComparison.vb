Namespace NSPC
    ''' <summary>
    ''' The offsets at which two byte arrays differ, up to the shorter one's length.
    ''' </summary>
    Public Class ByteComparison
        Public Property Data1 As Byte()
        Public Property Data2 As Byte()
        Public Property Differences As New List(Of Integer)

        Public Shared Function Compare(ByVal Data1 As Byte(), ByVal Data2 As Byte()) As ByteComparison
            Dim Result As New ByteComparison With {.Data1 = Data1, .Data2 = Data2}
            For i As Integer = 0 To Math.Min(Data1.Length, Data2.Length) - 1
                If Data1(i) <> Data2(i) Then Result.Differences.Add(i)
            Next
            Return Result
        End Function

        ''' <summary>
        ''' One line per differing byte, at BaseAddress plus its offset. With ShowLengths, the
        ''' lengths are listed first.
        ''' </summary>
        Public Function DifferenceReport(ByVal BaseAddress As Integer, ByVal ShowLengths As Boolean) As String
            Dim SB As New System.Text.StringBuilder
            If ShowLengths OrElse Data1.Length <> Data2.Length Then SB.AppendLine(String.Format("Lengths: {0:X4} {1:X4}", Data1.Length, Data2.Length))
            For Each i In Differences
                SB.AppendLine(String.Format("{0:X4}: {1:X2} {2:X2}", BaseAddress + i, Data1(i), Data2(i)))
            Next
            Return SB.ToString
        End Function
    End Class
End Namespace
