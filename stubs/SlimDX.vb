' Stand-in for the few SlimDX (DirectX for .NET) members that Sound.Renderer and its callers use.
' SlimDX and DirectSound are not available here. This buffer is not backed by a sound device, so
' whatever is written to it is dropped.
Namespace Global.SlimDX.Multimedia
    Public Class WaveFormat
    End Class
End Namespace

Namespace Global.SlimDX.DirectSound
    Public Enum LockFlags
        None
    End Enum

    Public Class SecondarySoundBuffer
        Public Sub Write(ByVal Data As Short(), ByVal BufferOffset As Integer, ByVal Flags As LockFlags)
        End Sub
    End Class
End Namespace
