' Exposes a shared byte-array factory that returns Nothing for every input.
Namespace Sound
    'to read ADSR info
    Public Class EnvelopeInfo
        Public Shared Function FromNspcBytes(ByVal Data() As Byte) As EnvelopeInfo
            Return Nothing
        End Function
    End Class
End Namespace
