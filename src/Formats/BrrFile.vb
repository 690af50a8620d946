' Decodes BRR audio, a sequence of 9-byte blocks each made of a header byte and sixteen 4-bit
' samples, into 16-bit PCM, and can save the result as a mono 32 kHz WAV file. Both decoding
' constructors pass DecompressBlock one block at a time. They carry the last two decoded samples
' forward as prediction history, and they stop at the block whose header has bit 0 set. The looped
' state comes from bit 1 of that final block's header, and RawLength records the bytes of the
' blocks decoded.
Imports System.IO

Namespace Formats
<DebuggerDisplay("BRR Data ({Waveform.Length} samples)")>
Public Class BrrFile

#Region "Interface"

    ''' <summary>
    ''' Rows are indexed by the header's 2-bit filter number; column 0 multiplies the previous
    ''' sample and column 1 the one before it, so filter 0 adds no prediction.
    ''' </summary>
    Private FilterCoeffs(,) As Single = {{0.0F, 0.0F}, {0.9375F, 0.0F}, {1.90625F, -0.9375F}, {1.796875F, -0.8125F}}

#End Region

#Region "Properties"

    Private _Waveform() As Short
    Public Property Waveform As Short()
        Get
            Return _Waveform
        End Get
        Set(value() As Short)
            _Waveform = value
        End Set
    End Property
    Private _IsLooped As Boolean
    Public Property IsLooped As Boolean
        Get
            Return _IsLooped
        End Get
        Set(value As Boolean)
            _IsLooped = value
        End Set
    End Property
    ''' <summary>
    ''' Length of the raw data in bytes.
    ''' </summary>
    Private _RawLength As Integer
    Public Property RawLength As Integer
        Get
            Return _RawLength
        End Get
        Set(value As Integer)
            _RawLength = value
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Decoding stops on a short read of fewer than 9 bytes, on any exception, or on a last-block
    ''' flag; a partial trailing block is not counted in RawLength.
    ''' </summary>
    Public Sub New(Data As Stream)
        Dim ReadData(8) As Byte
        Dim BytesRead As Integer = 0
        Dim ReadLength As Integer
        Dim TempArr(1) As Short
        Dim DecArr() As Short
        Dim WaveList As New List(Of Short)
        Dim IsLooped As Boolean = False

        Do
            Try
                ReadLength = Data.Read(ReadData, 0, 9)

                If ReadLength < 9 Then
                    Exit Do
                End If

                DecArr = DecompressBlock(ReadData, TempArr, IsLooped)
            Catch ex As Exception
                Exit Do
            End Try

            WaveList.AddRange(DecArr)
            BytesRead += ReadLength
            ' DecArr(15) is the newest sample, so it goes into TempArr(1), which DecompressBlock
            ' reads as p1.
            TempArr(0) = DecArr(14)
            TempArr(1) = DecArr(15)
        Loop Until IsLastBlock(ReadData)

        Me.RawLength = BytesRead
        Me.IsLooped = IsLooped

        Waveform = WaveList.ToArray
    End Sub

    Public Sub New(Data() As Byte)
        Dim ReadData() As Byte = Nothing
        Dim BytesRead As Integer = 0
        Dim TempArr(1) As Short
        Dim DecArr() As Short
        Dim WaveList As New List(Of Short)
        Dim IsLooped As Boolean = False

        Do
            Try
                ' Any exception here, whether from slicing past the data or from decoding, ends
                ' the loop and keeps the blocks decoded so far.
                ReadData = SubArray(Data, BytesRead, 9)
                DecArr = DecompressBlock(ReadData, TempArr, IsLooped)
            Catch ex As Exception
                Exit Do
            End Try

            WaveList.AddRange(DecArr)
            BytesRead += 9
            ' Exits before updating the history, because no later block would use it.
            If IsLastBlock(ReadData) Then Exit Do
            TempArr(0) = DecArr(14)
            TempArr(1) = DecArr(15)
        Loop Until IsLastBlock(ReadData)

        Me.RawLength = BytesRead
        Me.IsLooped = IsLooped

        Waveform = WaveList.ToArray
    End Sub

    Public Sub New(Path As String)
        Me.New(File.ReadAllBytes(Path))
    End Sub

#End Region

#Region "Methods"

#Region "Embedded"

    Private Function DecompressBlock(CompData() As Byte, LastTwo() As Short, Optional ByRef IsLooped? As Boolean = Nothing) As Short()
        If CompData.Length <> 9 Then Throw New ArgumentException("BRR blocks should be 9 bytes")

        Dim p1 As Short = LastTwo(1)
        Dim p2 As Short = LastTwo(0)

        Dim RetVal(15) As Short

        ' Header byte layout: bit 0 marks the last block, bit 1 the loop, bits 2-3 the filter and
        ' bits 4-7 the shift; shifts above 12 are treated as 12.
        Dim LastBlock As Boolean = CompData(0) And &H1
        Dim EndBlock As Boolean = CompData(0) And &H2
        Dim Filter As Byte = (CompData(0) And &HC) >> 2
        Dim Shift As Byte = (CompData(0) And &HF0) >> 4
        Dim RightShift As Byte = Math.Min(Shift, 12)

        ' The caller's flag changes only on a block marked last, where it takes that block's loop
        ' bit.
        If LastBlock AndAlso IsLooped IsNot Nothing Then
            IsLooped = EndBlock
        End If

        For x As Integer = 0 To 15
            Dim val As Short
            Dim IsUpperNibble As Boolean = x Mod 2 = 0
            Dim index As Byte = CompData(1 + x \ 2)
            Dim sample As Double

            If IsUpperNibble Then
                val = (index And &HF0) >> 4
            Else
                val = index And &HF
            End If

            ' Sign-extends the 4-bit nibble: 9 gives (9 Or 65520) Xor 65535 = 6, and -1 - 6 = -7.
            If val >= 8 Then val = (-1 - ((val Or (65520)) Xor 65535))

            val <<= (RightShift And 15)

            ' Example: filter 1, p1 = 1000, nibble 1, shift 4 gives 16 + 1000 × 0.9375 = 953.5,
            ' which the conversion back to Short below rounds to 954.
            sample = val
            sample += p1 * FilterCoeffs(Filter, 0)
            sample += p2 * FilterCoeffs(Filter, 1)

            ' The clamped value, not the raw sum, becomes the history for the next sample.
            If sample > 32767 Then
                sample = 32767
            ElseIf sample < -32768 Then
                sample = -32768
            End If

            val = sample

            p2 = p1
            p1 = val
            RetVal(x) = val
        Next

        Return RetVal
    End Function

    Private Function IsLastBlock(CompData() As Byte) As Boolean
        Return CompData(0) And &H1
    End Function

    Private Function IsLoopBlock(CompData() As Byte) As Boolean
        Return CompData(0) And &H2
    End Function

#End Region

    Public Sub ToWaveFile(path As String, Optional LoopPoint As Integer = -1)
        Dim NumChans As UShort = 1
        Dim BlockAlign As UShort = 1
        Dim SampleRate As UInt32 = 32000
        Dim BitsPerSample As UShort = 16

        Using fs As New FileStream(path, FileMode.Create)
            Using br As New BinaryWriter(fs)
                WriteAscii(br, "RIFF")

                Dim DataSize As UInt32 = Waveform.Length * 2
                Dim ChunkSize As UInt32
                Dim SmplSize As UInt32 = 0

                If LoopPoint <> -1 Then SmplSize = 60 + 8

                ' The 36 covers the "WAVE" tag, the 8-byte fmt header with its 16-byte body, and
                ' the 8-byte data header; the optional smpl chunk adds 8 + 60. For 1000 samples
                ' this gives 2000 data bytes and a ChunkSize of 2036, or 2104 with a loop.
                ChunkSize = 36 + DataSize + SmplSize
                br.Write(ChunkSize)

                WriteAscii(br, "WAVE")
                WriteAscii(br, "fmt ")
                WriteUInt32(br, 16)
                br.Write(BlockAlign)
                br.Write(NumChans)
                br.Write(SampleRate)
                ' For 16-bit mono at 32000 Hz this gives 64000 bytes per second and 2 bytes per
                ' frame.
                WriteUInt32(br, SampleRate * BitsPerSample * NumChans / 8)
                WriteUInt16(br, BitsPerSample * NumChans / 8)
                br.Write(BitsPerSample)

                WriteAscii(br, "data")
                br.Write(DataSize)

                For Each s In Waveform
                    br.Write(s)
                Next

                If LoopPoint <> -1 Then
                    ' Fifteen 32-bit fields make the 60-byte body. Manufacturer, product and
                    ' period are zero, the unity note is 60, and the pitch fraction and SMPTE
                    ' fields are zero. Then come one loop and no sampler data, followed by a loop
                    ' with cue ID and type 0, a start at LoopPoint, an end at the last sample
                    ' index, and a zero fraction and play count.
                    WriteAscii(br, "smpl")
                    WriteUInt32(br, 60)
                    WriteUInt32Multi(br, 0, 3)
                    WriteUInt32(br, 60)
                    WriteUInt32Multi(br, 0, 3)
                    WriteUInt32(br, 1)
                    WriteUInt32Multi(br, 0, 3)
                    WriteUInt32(br, LoopPoint)
                    WriteUInt32(br, Waveform.Length - 1)
                    WriteUInt32Multi(br, 0, 2)
                End If

            End Using
        End Using
    End Sub

#End Region

End Class
End Namespace
