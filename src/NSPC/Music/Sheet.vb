Namespace NSPC.Music
    ''' <summary>
    ''' Composes the sfx and music components of the sequence playback graph that
    ''' specify the sequence of notes a single instrument will play.
    ''' </summary>
    <DebuggerDisplay("Addr:{SpcAddress} Len:{TotalLength}")> _
    Public Class Sheet
        Inherits MusicObject

        Public Sub New()
        End Sub

        Public Property TotalLength() As Integer

        Public Property Tracks() As UInt16()

        Public Property NspcIndex() As Integer

        Public Overrides Function ToBytes(ParamArray Params() As Object) As Byte()
            Dim s As New IO.MemoryStream()
            Dim w As New System.IO.BinaryWriter(s)
            Dim data As Byte()

            data = s.ToArray
            w.Close()

            Return data
        End Function

        ''' <summary>
        ''' Copies TotalLength and copies Tracks into a new array, so the copy shares no track array
        ''' with this sheet. NspcIndex is not copied.
        ''' </summary>
        Public Function MakeCopy() As Sheet

            Dim out As New Sheet()
            With out
                .TotalLength = Me.TotalLength
                ' A sheet without tracks gives a copy whose Tracks is also Nothing.
                If Me.Tracks IsNot Nothing Then
                    ReDim .Tracks(Me.Tracks.Length - 1)
                    Me.Tracks.CopyTo(.Tracks, 0)
                End If
            End With

            Return out
        End Function
    End Class
End Namespace
