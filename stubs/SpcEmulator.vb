' Stand-in for the native SPC700/DSP emulator library (the SNES sound chip) and the sound device it
' plays through, neither of which can be had here. It keeps the SPC file image it is given and, while
' playing, advances a 32 kHz sample clock in real time. It emulates nothing and makes no sound.
Namespace SnesApu
    Friend Class SpcEmulator
        Public Const SampleRate As Integer = 32000

        Private Image As Byte()
        Private ReadOnly Clock As New Stopwatch
        Private Samples As Long

        ''' <summary>
        ''' Takes the image (header, 64 KiB RAM, DSP registers) and sets the clock back to 0.
        ''' </summary>
        Public Sub Load(ByVal Image As Byte())
            Me.Image = Image
            Samples = 0
            Clock.Reset()
        End Sub

        ''' <summary>
        ''' Emulates Count samples and hands them to the device, returning once the device has
        ''' played them.
        ''' </summary>
        Public Sub Play(ByVal Count As Integer)
            Clock.Start()
            Samples += Count
            Dim Wait As Long = Samples * 1000 \ SampleRate - Clock.ElapsedMilliseconds
            If Wait > 0 Then Threading.Thread.Sleep(CInt(Wait))
        End Sub

        ''' <summary>
        ''' Holds the clock until the next Play.
        ''' </summary>
        Public Sub Pause()
            Clock.Stop()
        End Sub
    End Class
End Namespace
