Namespace Test
    ''' <summary>
    ''' Exercises ObservableList: DoTest removes one copy of each distinct item and traces every
    ''' change the list reports.
    ''' </summary>
    Public Class OlTest
        Public WithEvents OL As New Common.ObservableList(Of String)

        Public Sub DoTest()
            For Each Item In OL.Distinct.ToArray
                OL.Remove(Item)
            Next
            Trace.WriteLine(String.Join(",", OL))
        End Sub

        Private Sub OnListChanged(sender As Object, e As Common.ObservableListChangedEventArgs) Handles OL.CollectionChanged
            Trace.WriteLine(e.Action.ToString)
        End Sub
    End Class
End Namespace
