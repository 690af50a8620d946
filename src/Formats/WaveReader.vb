' Loads the samples and sample rate of a 16-bit mono PCM WAV file. The shared ReadAllSamples and
' GetSampleRate each construct a reader, and the constructor opens the file and calls ReadFile.
' ReadFile checks the RIFF, WAVE and fmt headers and requires PCM, one channel and 16 bits. It
' then skips any extra format bytes, reads the data chunk and releases the file.
Imports System.IO

Namespace Formats
''' <summary>Provides a class to read raw data from 16bit mono PCM .WAV files into memory.</summary>
<DebuggerDisplay("Path:{Path} Size:{FileSize} Rate:{SampleRate}")>
Public Class WaveReader
    Public Property Path As String
    ''' <summary>
    ''' Holds the RIFF size field as stored in the header, not the measured length of the file.
    ''' </summary>
    Public Property FileSize As UInteger
    Public Property SampleRate As Integer
    Public Property Samples As Int16()

    ''' <summary>While reading, contains a reference to the <see>FileStream</see>, else returns null.</summary>
    Private Property FileStream As FileStream
    ''' <summary>While reading, contains a reference to the <see>BinaryReader</see>, else returns null.</summary>
    Private Property Reader As BinaryReader

    Private Sub New(Path As String)
        Me.Path = Path
        Me.FileStream = New FileStream(Path, FileMode.Open, FileAccess.Read)
        Me.Reader = New BinaryReader(Me.FileStream)
        ' ReadFile releases the file when it succeeds; a file it refuses is released here.
        Try
            ReadFile()
        Catch
            Me.FileStream.Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads strictly in sequence and throws FormatException at the first mismatch. The data chunk
    ''' must directly follow the format chunk, so any other chunk between them is rejected.
    ''' </summary>
    Private Sub ReadFile()
        Dim HeaderChunkSig As Byte() = Me.Reader.ReadBytes(4)
        If CheckSig(HeaderChunkSig, "RIFF") = False Then Throw New FormatException

        Me.FileSize = Me.Reader.ReadUInt32()

        Dim WaveFormatSig As Byte() = Me.Reader.ReadBytes(4)
        If CheckSig(WaveFormatSig, "WAVE") = False Then Throw New FormatException


        Dim FormatChunkSig = Me.Reader.ReadBytes(4)
        If CheckSig(FormatChunkSig, "fmt ") = False Then Throw New FormatException

        Dim FormatChunkLength As UInt32 = Me.Reader.ReadUInt32()

        Dim FormatTag As UInt16 = Me.Reader.ReadUInt16 'Must be 1 (PCM)
        If FormatTag <> 1US Then Throw New FormatException

        Dim Channels As UInt16 = Me.Reader.ReadUInt16 'Must be 1 (mono)
        If Channels <> 1US Then Throw New FormatException
        Me.SampleRate = CInt(Me.Reader.ReadUInt32()) 'Sample rate in Hz
        Dim ByteRate As UInt32 = Me.Reader.ReadUInt32() '= SampleRate * Channels * BitsPerSample / 8
        Dim Align As UInt16 = Me.Reader.ReadUInt16() '= Channels * BitsPerSample / 8
        Dim BitsPerSample As UInt16 = Me.Reader.ReadUInt16()
        If BitsPerSample <> 16 Then Throw New FormatException

        ' The fixed format fields take 16 bytes; a chunk length of 18 skips 2 more bytes, while a
        ' length of 16 or less skips none.
        Dim ExtraFmtDataLength As Integer = CInt(CLng(FormatChunkLength) - 16)
        If ExtraFmtDataLength > 0 Then
            Reader.ReadBytes(ExtraFmtDataLength)
        End If

        Dim DataChunkSig = Me.Reader.ReadBytes(4)
        If CheckSig(DataChunkSig, "data") = False Then Throw New FormatException

        Dim DataChunkLength As UInt32 = Me.Reader.ReadUInt32() '= NumSamples * NumChannels * BitsPerSample / 8
        ' Each sample takes two bytes, so 88200 data bytes give 44100 samples, which are read as
        ' little-endian Int16 values.
        Dim NumSamples As UInt32 = CUInt(DataChunkLength / 2)

        ' A zero-length data chunk gives an empty array, and the loop below does not run.
        ReDim _Samples(CInt(CLng(NumSamples) - 1))
        For i As Integer = 0 To CInt(CLng(NumSamples) - 1)
            Me.Samples(i) = Me.Reader.ReadInt16
        Next

        Me.Reader.Close()
        Me.Reader.Dispose()
        Me.Reader = Nothing
        Me.FileStream.Dispose()
        Me.FileStream = Nothing
    End Sub

    ''' <summary>
    ''' Compares each signature character with the byte at the same index. A buffer shorter than the
    ''' signature, as read from a truncated file, throws IndexOutOfRangeException, which the
    ''' constructor's Catch also handles.
    ''' </summary>
    Private Function CheckSig(Buffer As Byte(), Signature As String) As Boolean
        Dim SignatureArray As Char() = Signature.ToCharArray
        For i = 0 To SignatureArray.Length - 1
            If Chr(Buffer(i)) <> SignatureArray(i) Then Return False
        Next

        Return True
    End Function
    ''' <summary>
    ''' Performs the same comparison, starting at Offset within Buffer.
    ''' </summary>
    Private Function CheckSig(Buffer As Byte(), Offset As Integer, Signature As String) As Boolean
        Dim SignatureArray As Char() = Signature.ToCharArray
        For i = 0 To SignatureArray.Length - 1
            If Chr(Buffer(i + Offset)) <> SignatureArray(i) Then Return False
        Next

        Return True
    End Function

    Private Sub Close()
    End Sub

    ''' <summary>
    ''' Each call opens and parses the whole file, so asking for both the samples and the rate reads
    ''' the file twice.
    ''' </summary>
    Public Shared Function ReadAllSamples(Path As String) As Short()
        Dim Reader As New WaveReader(Path)
        Return Reader.Samples
    End Function
    Public Shared Function GetSampleRate(Path As String) As Integer
        Dim Reader As New WaveReader(Path)
        Return Reader.SampleRate
    End Function
End Class
End Namespace
