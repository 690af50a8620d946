' Parses a PCM WAV file into one channel of samples, and writes 16-bit mono PCM WAV files.
' WaveReader2 opens the file in its constructor and checks the RIFF, WAVE, fmt and data markers in
' a fixed order. It then averages the channels of each frame into one sample and closes the stream
' before the constructor returns. Samples are kept in an array whose type matches the bit depth,
' and Get16BitSamples scales any of them to 16 bits. WaveWriter is used only through
' WriteAllSamples, which writes a 44-byte header followed by the raw samples and then closes the
' file.
Imports System.IO

Namespace Formats

    <Diagnostics.DebuggerDisplay("Path:{Path} Size:{FileSize} Rate:{SampleRate}")>
    Public Class WaveReader2

        Public Property Path As String
        Public Property FileSize As UInteger
        Public Property Format As UShort
        Public Property Channels As UShort
        Public Property SampleRate As UInteger
        Public Property BytesPerSecond As UInteger
        Public Property BlockAlign As UShort
        Public Property BitDepth As UShort
        ''' <summary>
        ''' Holds whatever follows the 16 standard fields of the fmt chunk, and is empty when the
        ''' chunk size is 16 or less.
        ''' </summary>
        Public Property ExtraHeaderBytes As Byte()

        ''' <summary>
        ''' Routes to the private array that matches BitDepth, so BitDepth must be set first. For
        ''' any other depth the getter returns Nothing and the setter stores nothing. 24-bit and
        ''' 32-bit samples both use Integer arrays but are kept apart.
        ''' </summary>
        Public Property Samples As Object
            Get
                Select Case BitDepth
                    Case 8
                        Return Samples8bit
                    Case 16
                        Return Samples16bit
                    Case 24
                        Return Samples24bit
                    Case 32
                        Return Samples32bit
                End Select
                Return Nothing
            End Get
            Set(value As Object)
                Select Case BitDepth
                    Case 8
                        Samples8bit = value
                    Case 16
                        Samples16bit = value
                    Case 24
                        Samples24bit = value
                    Case 32
                        Samples32bit = value
                End Select
            End Set
        End Property

        Private Property Samples8bit As SByte()
        Private Property Samples16bit As Short()
        Private Property Samples24bit As Integer()
        Private Property Samples32bit As Integer()

        ''' <summary>
        ''' These are open only while the constructor runs; ReadFile disposes both and sets them to
        ''' Nothing once the data is read.
        ''' </summary>
        Private Property FileStream As FileStream
        Private Property Reader As BinaryReader

        Public Sub New(ByVal Path As String)
            Me.Path = Path
            FileStream = New FileStream(Path, FileMode.Open, FileAccess.Read)
            Reader = New BinaryReader(FileStream)
            ' If parsing throws, the stream is disposed here before the error is passed on; on
            ' success ReadFile has already closed it.
            Try
                ReadFile()
            Catch
                FileStream.Dispose()
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' For 16-bit files this returns the stored array itself, so changes to it show through
        ''' Samples; other depths get a new array.
        ''' </summary>
        Public Function Get16BitSamples() As Short()
            If (BitDepth = 16) Then
                Return Samples16bit
            End If
            ' Drops the low bits so that only the top 16 remain. For example, a 32-bit 0x7FFF0000
            ' shifted by 16 gives 0x7FFF (32767). 8-bit samples move up instead: -128 gives -32768.
            Dim Shift As Integer = BitDepth - 16
            ' Samples is typed Object, so the indexing and shifts below are late-bound on the
            ' underlying array.
            Dim Res(Samples.Length - 1) As Short
            For I As Integer = 0 To Samples.Length - 1
                Res(I) = If(Shift < 0, CShort(Samples(I)) << -Shift, Samples(I) >> Shift)
            Next
            Return Res
        End Function

        Private Sub ReadFile()
            Dim Sig = Reader.ReadBytes(4)
            If (Not CheckSig(Sig, "RIFF")) Then
                Throw New FormatException()
            End If
            FileSize = Reader.ReadUInt32()

            Dim Sig2 = Reader.ReadBytes(4)
            If (Not CheckSig(Sig2, "WAVE")) Then
                Throw New FormatException()
            End If

            Dim Sig3 = Reader.ReadBytes(4)
            If (Not CheckSig(Sig3, "fmt ")) Then
                Throw New FormatException()
            End If

            ' This is the size of the fmt chunk body: 16 for plain PCM, and anything beyond that
            ' is kept in ExtraHeaderBytes.
            Dim Sig4 = Reader.ReadUInt32()
            Format = Reader.ReadUInt16()
            If (Format <> 1) Then
                Throw New FormatException("Invalid WAV format. Must be PCM.")
            End If

            Channels = Reader.ReadUInt16()
            SampleRate = Reader.ReadUInt32()
            BytesPerSecond = Reader.ReadUInt32()
            BlockAlign = Reader.ReadUInt16()
            BitDepth = Reader.ReadUInt16()
            If Not ({8, 16, 24, 32}.Contains(BitDepth)) Then
                Throw New FormatException("WAV bit depth must be 8, 16, 24, or 32")
            End If

            ' For example, a size of 18 leaves 2 extra bytes to read before the data chunk.
            Dim SubChunk1Size As Integer = Sig4 - 16
            If (SubChunk1Size > 0) Then
                ExtraHeaderBytes = Reader.ReadBytes(SubChunk1Size)
            Else
                ExtraHeaderBytes = New Byte() {}
            End If

            ' The data chunk must come right after the fmt chunk, and any other chunk in between
            ' is rejected.
            Dim Sig5 = Reader.ReadBytes(4)
            If (Not CheckSig(Sig5, "data")) Then
                Throw New FormatException()
            End If

            Dim DataSize As UInteger = Reader.ReadUInt32()
            ' This counts frames, not single samples. For example, 8000 data bytes at a BlockAlign
            ' of 4 (stereo, 16-bit) give 2000 frames, and each frame becomes one output sample.
            Dim NumSamples As UInteger = DataSize / BlockAlign

            Dim Total As Long = 0
            Select Case BitDepth
                Case 8
                    ReDim Samples8bit(0 To NumSamples - 1)
                    For I As Integer = 0 To NumSamples - 1
                        ' Total is reset for each frame, and it is a Long so that the sum of
                        ' several 32-bit channels cannot overflow before the division.
                        Total = 0
                        For J As Integer = 0 To Channels - 1
                            ' 8-bit WAV samples are unsigned, with 128 as silence.
                            Total += Reader.ReadByte - 128
                        Next
                        ' Averages the channels, rounds, and clamps to the signed 8-bit range. For
                        ' example, stereo bytes 255 and 0 become 127 and -128, which sum to -1 and
                        ' average -0.5; Math.Round takes that to even, giving 0.
                        Samples8bit(I) = Math.Min(127, Math.Max(-128, Math.Round(CSng(Total) / Channels)))
                    Next
                Case 16
                    ReDim Samples16bit(0 To NumSamples - 1)
                    For I As Integer = 0 To NumSamples - 1
                        Total = 0
                        For J As Integer = 0 To Channels - 1
                            Total += Reader.ReadInt16
                        Next
                        ' For example, channels of 1000 and -3 sum to 997, and the average of
                        ' 498.5 rounds to even, giving 498.
                        Samples16bit(I) = Math.Min(32767, Math.Max(-32768, Math.Round(CSng(Total) / Channels)))
                    Next
                Case 24
                    ReDim Samples24bit(0 To NumSamples - 1)
                    For I As Integer = 0 To NumSamples - 1
                        Total = 0
                        For J As Integer = 0 To Channels - 1
                            Total += ReadInt24(Reader)
                        Next
                        ' Clamped only to the Integer range, so 24-bit values keep their own
                        ' scale, and Get16BitSamples later shifts them down by 8.
                        Samples24bit(I) = Math.Min(2147483647, Math.Max(CInt(-2147483648), Math.Round(CSng(Total) / Channels)))
                    Next
                Case 32
                    ReDim Samples32bit(0 To NumSamples - 1)
                    For I As Integer = 0 To NumSamples - 1
                        Total = 0
                        For J As Integer = 0 To Channels - 1
                            Total += Reader.ReadInt32
                        Next
                        Samples32bit(I) = Math.Min(2147483647, Math.Max(CInt(-2147483648), Math.Round(CSng(Total) / Channels)))
                    Next
            End Select

            ' Releases the file once all data is read; after this the object holds only the parsed
            ' values.
            Reader.Close()
            Reader.Dispose()
            Reader = Nothing
            FileStream.Dispose()
            FileStream = Nothing
        End Sub

        ''' <summary>
        ''' Compares the first Signature.Length bytes of Buffer as characters, so Buffer must hold
        ''' at least that many bytes.
        ''' </summary>
        Private Function CheckSig(ByVal Buffer As Byte(), ByVal Signature As String) As Boolean
            Dim Sig = Signature.ToCharArray
            For I As Integer = 0 To Sig.Length - 1
                If (Chr(Buffer(I)) <> Sig(I)) Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Does the same comparison, but starts at Offset in Buffer.
        ''' </summary>
        Private Function CheckSig(ByVal Buffer As Byte(), ByVal Offset As Integer, ByVal Signature As String) As Boolean
            Dim Sig = Signature.ToCharArray
            For I As Integer = 0 To Sig.Length - 1
                If (Chr(Buffer(I + Offset)) <> Sig(I)) Then
                    Return False
                End If
            Next
            Return True
        End Function

        Private Sub Close()
        End Sub

        ''' <summary>
        ''' Builds a full reader, so the whole file, including all sample data, is parsed just to
        ''' return the rate.
        ''' </summary>
        Public Shared Function GetSampleRate(ByVal Path As String) As Integer
            Dim Reader As New WaveReader2(Path)
            Return Reader.SampleRate
        End Function

    End Class

    <Diagnostics.DebuggerDisplay("Path:{Path} Rate:{SampleRate}")>
    Public Class WaveWriter

        Public Property Path As String

        Private Property FileStream As FileStream
        Private Property Writer As BinaryWriter

        Private Property Samples As Short()
        Private Property SampleRate As Integer

        ''' <summary>
        ''' The constructor is private, so instances come only from WriteAllSamples. FileMode.Create
        ''' replaces any existing file at Path.
        ''' </summary>
        Private Sub New(ByVal Path As String, ByVal Samples As Short(), ByVal SampleRate As Integer)
            FileStream = New FileStream(Path, FileMode.Create)
            Writer = New BinaryWriter(FileStream)
            Me.Samples = Samples
            Me.SampleRate = SampleRate
        End Sub

        Private Sub WriteHeader()
            ' Each 16-bit mono sample takes two bytes.
            Dim SubChunk2Size As UInteger = Samples.Length * 2
            WriteSig("RIFF")
            ' The 36 counts the WAVE marker, the fmt chunk with its 8-byte header and 16-byte
            ' body, and the data chunk header. For example, 1000 samples give 2000 data bytes and
            ' a chunk size of 2036.
            Dim ChunkSize As UInteger = 36 + SubChunk2Size
            Writer.Write(ChunkSize)
            WriteSig("WAVE")

            'Sub-chunk 1
            WriteSig("fmt ")
            Dim SubChunk1Size As UInteger = 16
            Writer.Write(SubChunk1Size)
            Dim Words As UShort
            Words = &H1
            Writer.Write(Words) 'PCM
            Words = 1
            Writer.Write(Words) 'Mono
            Dim Parts As UInteger
            Parts = SampleRate
            Writer.Write(Parts) 'Sample rate
            ' This is the rate times 2 bytes per mono frame; for the default of 32000 it is 64000.
            Parts = SampleRate * 2 'Bytes per second
            Writer.Write(Parts)
            Words = 2 'Bytes per full sample
            Writer.Write(Words)
            Words = 16 'Bits per sample
            Writer.Write(Words)

            'Sub-chunk 2
            WriteSig("data")
            Parts = SubChunk2Size
            Writer.Write(Parts)
        End Sub

        ''' <summary>
        ''' Must run after WriteHeader, because the data chunk size written there covers exactly
        ''' these bytes.
        ''' </summary>
        Private Sub WriteSamples()
            For I As Integer = 0 To Samples.Length - 1
                Writer.Write(Samples(I))
            Next
        End Sub

        ''' <summary>
        ''' Writes the code of each character as one byte with no length prefix, so each
        ''' four-character marker takes four bytes.
        ''' </summary>
        Private Sub WriteSig(ByVal Sig As String)
            Dim S = Sig.ToCharArray
            For I As Integer = 0 To S.Length - 1
                Writer.Write(CByte(Asc(S(I))))
            Next
        End Sub

        Private Sub Close()
            Writer.Close()
            Writer.Dispose()
            Writer = Nothing
            FileStream.Dispose()
            FileStream = Nothing
        End Sub

        ''' <summary>
        ''' The header, the samples and the close must run in this order; the file is complete only
        ''' after Close flushes and releases it.
        ''' </summary>
        Public Shared Sub WriteAllSamples(ByVal Filename As String, ByVal Samples As Short(), ByVal SampleRate As Integer)
            Dim Writer = New WaveWriter(Filename, Samples, SampleRate)
            Writer.WriteHeader()
            Writer.WriteSamples()
            Writer.Close()
            Writer = Nothing
        End Sub

        ''' <summary>
        ''' Uses a sample rate of 32000 when none is given.
        ''' </summary>
        Public Shared Sub WriteAllSamples(ByVal Filename As String, ByVal Samples As Short())
            WriteAllSamples(Filename, Samples, 32000)
        End Sub

    End Class

End Namespace
