' Holds one sample as compressed BRR bytes, as 16-bit PCM samples, or both, and fills a missing
' form from the other on demand through the Ensure methods, which call the encoder or decoder.
' ToBytes emits the BRR form, ToWaveFile exports the PCM form as a mono WAV file with an optional
' loop, and MakeCopy duplicates both arrays.
Imports SMME.Formats

Namespace NSPC.Music
    <DebuggerDisplay("Addr:{SpcAddress} Loop:{IsLooped} BrrLen:{BrrData.Length} WaveSmps:{Waveform.Length}")> _
    Public Class SampleData
        Inherits MusicObject

        Public Property IsLooped As Boolean

        Public Property BrrData As Byte()

        Public Property Waveform As Short()

        Public Property NspcIndex() As Integer

        Public Overrides Function ToBytes(ParamArray Params() As Object) As Byte()
            Dim s As New IO.MemoryStream()
            Dim w As New System.IO.BinaryWriter(s)
            Dim data As Byte()

            ' A missing BRR form is encoded from Waveform first; the output is the bare BRR bytes
            ' with no header.
            If BrrData Is Nothing Then
                MsgBox("BrrData is empty")
                EnsureBrrDataExists()
            End If

            w.Write(BrrData)

            data = s.ToArray
            w.Close()

            Return data
        End Function

        Public Sub ToWaveFile(path As String, Optional LoopPoint As Integer = -1)
            Dim WAVE_FORMAT_PCM As UInt16 = 1
            Dim wNumChannels As UInt16 = 1
            Dim wBitsPerSample As UInt16 = 16
            Dim wSampleRate As UInt32 = 32000

            Dim fs As New System.IO.FileStream(path, IO.FileMode.Create)

            Using s As New System.IO.BinaryWriter(fs)
                WriteAscii(s, "RIFF")
                Dim waveformdatasize As UInt32 = CUInt(Me.Waveform.Length * 2)
                Dim chunksize As UInt32
                Dim smplsize As UInt32 = 0
                ' A smpl chunk is added only when a loop point is given and the sample is looped;
                ' it takes 8 header bytes plus a 60-byte body.
                If LoopPoint <> -1 And Me.IsLooped Then
                    smplsize = 8 + 60
                End If
                ' The RIFF size excludes its own 8-byte header; 36 covers WAVE, the fmt chunk and
                ' the data header. For 1000 samples with a loop this is 36 + 2000 + 68 = 2104.
                chunksize = 36 + waveformdatasize + smplsize
                s.Write(chunksize) '8
                WriteAscii(s, "WAVE")
                WriteAscii(s, "fmt ")
                WriteUInt32(s, 16)
                s.Write(WAVE_FORMAT_PCM)
                s.Write(wNumChannels)
                s.Write(wSampleRate)
                ' At 32000 Hz mono 16-bit this gives 64000 bytes per second and a block align of
                ' 2.
                WriteUInt32(s, wSampleRate * wBitsPerSample * wNumChannels / 8) 'dwAvgBytesPerSec
                WriteUInt16(s, wBitsPerSample * wNumChannels / 8) 'block align
                s.Write(wBitsPerSample)
                WriteAscii(s, "data")
                s.Write(waveformdatasize)
                For Each samp In Me.Waveform
                    s.Write(samp)
                Next
                ' Fifteen 32-bit fields: MIDI unity note 60, a loop count of 1, and one loop
                ' running from LoopPoint to the last sample index, with zeros elsewhere.
                If LoopPoint <> -1 And Me.IsLooped Then
                    WriteAscii(s, "smpl")
                    WriteUInt32(s, 60)
                    WriteUInt32Multi(s, 0, 3)
                    WriteUInt32(s, 60)
                    WriteUInt32Multi(s, 0, 3)
                    WriteUInt32(s, 1)
                    WriteUInt32Multi(s, 0, 3)
                    WriteUInt32(s, LoopPoint)
                    WriteUInt32(s, Me.Waveform.Length - 1)
                    WriteUInt32Multi(s, 0, 2)
                End If
            End Using
        End Sub

        Public Sub EnsureBrrDataExists()
            If Me.BrrData Is Nothing Then
                CompressWaveData()
            End If
        End Sub

        Public Sub EnsureWaveDataExists()
            If Me.Waveform Is Nothing Then
                DecompressBrrData()
            End If
        End Sub

        ''' <summary>
        ''' Does nothing without a waveform, so BrrData stays Nothing when neither form is set;
        ''' IsLooped is passed to the encoder.
        ''' </summary>
        Public Sub CompressWaveData()
            If Waveform Is Nothing Then Exit Sub

            Dim enc As New BrrEncoder(Me.Waveform)
            BrrData = enc.Convert(False, IsLooped)
        End Sub

        Public Sub DecompressBrrData()
            If BrrData Is Nothing Then Exit Sub

            Dim dec As New BrrFile(Me.BrrData)
            Waveform = dec.Waveform
        End Sub

        Public Function MakeCopy() As SampleData

            Dim out As New SampleData

            With out
                .IsLooped = Me.IsLooped
                ' Arrays are copied element by element, so edits to the copy leave this object
                ' untouched; NspcIndex is not copied.
                If Me.BrrData IsNot Nothing Then
                    ReDim .BrrData(Me.BrrData.Length - 1)
                    Me.BrrData.CopyTo(.BrrData, 0)
                End If
                If Me.Waveform IsNot Nothing Then
                    ReDim .Waveform(Me.Waveform.Length - 1)
                    Me.Waveform.CopyTo(.Waveform, 0)
                End If
            End With

            Return out
        End Function
    End Class
End Namespace
