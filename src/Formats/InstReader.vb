' Parses a binary instrument record into a Sound.Instrument. The record holds a version byte that
' must be 1, a bit mask of the fields present, a base note, a fine tune, a 16-bit count and five
' envelope bytes, then sample bytes that BrrFile decodes into a waveform. ReadFile and the
' byte-array overload only wrap their input in a stream and hand it to ReadData(Stream), which
' does all the parsing.
Imports System.IO

Namespace Formats
Public Class InstReader
    Private Sub New()
    End Sub

    Private Enum FieldsBits
        BaseNote = 0
        FineTune = 1
        LoopPointer = 2
        Envelope = 3
    End Enum

    ''' <summary>
    ''' The Finally closes the file even when ReadData throws on an unrecognized version.
    ''' </summary>
    Public Shared Function ReadFile(Path As String) As Sound.Instrument
        Dim S As New FileStream(Path, FileMode.Open)

        Dim Inst As Sound.Instrument
        Try
            Inst = ReadData(S)
        Finally
            S.Close()
        End Try

        Return Inst
    End Function
    Public Shared Function ReadData(Data As Byte()) As Sound.Instrument
        Dim S As New MemoryStream(Data)

        Dim Inst = ReadData(S)

        S.Close()

        Return Inst
    End Function
    Public Shared Function ReadData(Stream As IO.Stream) As Sound.Instrument
        Dim Reader As New BinaryReader(Stream)

        Dim Version = Reader.ReadByte()
        If Version <> 1 Then Throw New FormatException("unrecognized file format version")

        Dim Fields As Byte = Reader.ReadByte()
        Dim BaseNote As Byte = Reader.ReadByte()
        Dim FineTune As Byte = Reader.ReadByte()
        ' The count is stored as an unsigned 16-bit value.
        Dim CmileSamplesCount As UInt16 = Reader.ReadUInt16()
        Dim EnvelopeBytes As Byte() = Reader.ReadBytes(5)
        ' Every byte after the fixed fields counts as sample data, so the stream must report its
        ' Length and Position.
        Dim SampleBytes As Byte() = Reader.ReadBytes(CInt(Stream.Length - Stream.Position))

        ' A loop point is kept only when the stored count equals the number of sample bytes read
        ' and, further down, the LoopPointer bit is also set.
        Dim HasLoopPoint As Boolean = (CmileSamplesCount = SampleBytes.Length)

        Dim HasEnvelope As Boolean = TestBit(Fields, FieldsBits.Envelope)
        Dim Brr As New BrrFile(SampleBytes)
        Dim Waveform As Int16() = Brr.Waveform

        If Not TestBit(Fields, FieldsBits.LoopPointer) Then HasLoopPoint = False
        If Not TestBit(Fields, FieldsBits.FineTune) Then FineTune = 0
        ' Missing fields fall back to defaults: fine tune becomes 0 and base note becomes &H28.
        If Not TestBit(Fields, FieldsBits.BaseNote) Then BaseNote = &H28

        Dim Env As Sound.EnvelopeInfo
        If HasEnvelope Then Env = Sound.EnvelopeInfo.FromNspcBytes(EnvelopeBytes)

        If HasLoopPoint Then
            If HasEnvelope Then
                Return Nothing
            Else
                ' The count is scaled by 16/9 to get a sample position; for example, a count of 90
                ' gives 160.
                Return New Sound.Instrument(Waveform, BaseNote, CInt(CmileSamplesCount * 16 / 9))
            End If
        Else
            If HasEnvelope Then
                Return Nothing
            Else
                Return New Sound.Instrument(Waveform, BaseNote)
            End If
        End If

    End Function

    ''' <summary>
    ''' Bit n of Fields flags field n of FieldsBits; for example, &amp;H0A sets both FineTune and
    ''' Envelope.
    ''' </summary>
    Private Shared Function TestBit(Fields As Byte, Bits As FieldsBits) As Boolean
        Return (Fields And (1 << Bits)) > 0
    End Function
End Class
End Namespace
