' Holds an IPS patch as an ordered list of blocks, and reads or writes it in the IPS layout. The
' layout is the ASCII header "PATCH", then for each block a 3-byte offset and a 2-byte length,
' then "EOF" with an optional 3-byte truncate size. A length of zero marks a run-length block made
' of a 2-byte count and one fill byte. ReadIpsFile and Save call ReadBlock and WriteBlock over
' Blocks in list order, and the end marker is kept in TruncateSize rather than in the list.
' AddData and AddRLE split long input so that each block fits its 16-bit length.
Imports System.IO

Namespace Formats
Public Class IpsFile
    Public Enum BlockTypes
        Unknown = 0
        Regular = 1
        RLE = 2
        Signature = 3
        EOF = 4
    End Enum

    ''' <summary>
    ''' Offset is where the block's bytes land in the patched file; the RegularBlock and RLEBlock
    ''' constructors keep the block's last byte within 24 bits.
    ''' </summary>
    Public MustInherit Class Block
        Public Offset As UInteger

        Public MustOverride ReadOnly Property BlockType As BlockTypes

        Public MustOverride Function Dump() As String
    End Class
    Public Class RegularBlock
        Inherits Block

        Public Overrides ReadOnly Property BlockType As BlockTypes
            Get
                Return BlockTypes.Regular
            End Get
        End Property
        Public Property Data As Byte()

        Public ReadOnly Property Length As UInt16
            Get
                Return CUShort(Data.Length)
            End Get
        End Property

        ''' <summary>
        ''' Data must fit the 16-bit length field, and its last byte must stay within 24 bits. At
        ''' Offset &amp;HFFFFF0, 16 bytes end at &amp;HFFFFFF and pass, while 17 bytes throw.
        ''' </summary>
        Public Sub New(Offset As UInteger, Data As Byte())
            If (Data.Length > &HFFFFUI) Then Throw New ArgumentOutOfRangeException()
            If (Offset + (Data.Length - 1)) > &HFFFFFFUI Then Throw New ArgumentOutOfRangeException()

            Me.Offset = Offset
            Me.Data = Data
        End Sub
        Public Overrides Function Dump() As String
            Return String.Format("REG   {0}   {1}", Offset.ToString("X6"), Length.ToString)
        End Function
    End Class
    Public Class RLEBlock
        Inherits Block

        Public Overrides ReadOnly Property BlockType As BlockTypes
            Get
                Return BlockTypes.RLE
            End Get
        End Property
        Public Property Data As Byte
        Public Property Length As UInt16

        ''' <summary>
        ''' Applies the same 24-bit end check as RegularBlock, using the run length; Length is
        ''' already a UInt16, so it needs no size check.
        ''' </summary>
        Public Sub New(Offset As UInteger, Data As Byte, Length As UInt16)
            If (Offset + (Length - 1)) > &HFFFFFFUI Then Throw New ArgumentOutOfRangeException()

            Me.Offset = Offset
            Me.Data = Data
            Me.Length = Length
        End Sub
        Public Overrides Function Dump() As String
            Return String.Format("RLE   {0}   {1}", Offset.ToString("X6"), Length.ToString)
        End Function
    End Class
    Public Class SignatureBlock
        Inherits Block

        Public Overrides ReadOnly Property BlockType As BlockTypes
            Get
                Return BlockTypes.Signature
            End Get
        End Property
        Public Overrides Function Dump() As String
            Return String.Format("SIG   {0}   5", Offset.ToString("X6"))
        End Function
    End Class
    ''' <summary>
    ''' A TruncateSize of Nothing stands for a bare 3-byte EOF marker; with a value, Dump counts 6
    ''' bytes for the marker plus its size.
    ''' </summary>
    Public Class EOFBlock
        Inherits Block

        Public Property TruncateSize As UInteger?

        Public Overrides ReadOnly Property BlockType As BlockTypes
            Get
                Return BlockTypes.EOF
            End Get
        End Property
        Public Sub New()
        End Sub
        Public Sub New(TruncateSize As UInteger)
            Me.TruncateSize = TruncateSize
        End Sub
        Public Overrides Function Dump() As String
            Dim Size As Integer
            If Me.TruncateSize Is Nothing Then Size = 3 Else Size = 6
            Return String.Format("EOF   {0}   {1}", Me.Offset.ToString("X6"), Size)
        End Function
    End Class

    ''' <summary>
    ''' Save writes blocks in list order, and reading appends them in file order, so a loaded patch
    ''' is saved in the same sequence.
    ''' </summary>
    Public Property Blocks As New List(Of Block)
    Public Property TruncateSize As UInteger?

    Public Sub New()
    End Sub
    Public Sub New(Path As String)
        Me.New()
        ReadIpsFile(Path)
    End Sub

    ''' <summary>
    ''' Writes the header, every block, the end marker and, only when TruncateSize has a value, its
    ''' 3 bytes. FileMode.Create replaces any existing file, and closing the writer in Finally also
    ''' closes the stream.
    ''' </summary>
    Public Sub Save(Path As String)
        Dim fs As New FileStream(Path, FileMode.Create)
        Dim bw As New BinaryWriter(fs)

        Try
            WriteAscii(bw, "PATCH")

            For Each CurrentBlock In Blocks
                WriteBlock(bw, CurrentBlock)
            Next

            WriteAscii(bw, "EOF")

            If TruncateSize IsNot Nothing Then WriteUInt24_BE(bw, TruncateSize.Value)
        Finally
            bw.Close()
        End Try
    End Sub

    Private Sub ReadIpsFile(Path As String)
        Dim fs As New FileStream(Path, FileMode.Open)
        Dim br As New BinaryReader(fs)

        Try
            ' Eight bytes is the smallest valid patch: the 5-byte header plus the 3-byte end
            ' marker.
            If fs.Length < 8 Then Throw New Exceptions.FileFormatException

            Dim Header = ReadAscii(br, 5)
            If Header <> "PATCH" Then Throw New Exceptions.FileFormatException

            ' The loop ends only at an EOF block; a file without one runs out of bytes, and
            ' ReadBlock then throws FileFormatException.
            While True
                Dim b = ReadBlock(br)
                If b.BlockType = BlockTypes.EOF Then
                    Dim b_ = DirectCast(b, EOFBlock)
                    TruncateSize = b_.TruncateSize
                    Exit While
                Else
                    Blocks.Add(b)
                End If
            End While
        Finally
            br.Close()
        End Try
    End Sub
    Private Function ReadBlock(br As BinaryReader) As Block
        Dim br_s = br.BaseStream
        Dim Available As Integer = CInt(br_s.Length - br_s.Position)

        If Available < 3 Then Throw New Exceptions.FileFormatException

        Dim offsetArr As Byte() = br.ReadBytes(3)

        ' The first three bytes are tested as the end marker before being taken as an offset, so
        ' an offset whose bytes spell "EOF" is read as the end.
        If AsAscii(offsetArr) = "EOF" Then
            Available = CInt(br_s.Length - br_s.Position)
            ' A truncate size is read only when at least three bytes follow the marker; otherwise
            ' the block carries none.
            If Available >= 3 Then
                Return New EOFBlock(ReadUInt24_BE(br))
            Else
                Return New EOFBlock
            End If
        End If

        Dim Offset = AsUInt24_BE(offsetArr)

        Available = CInt(br_s.Length - br_s.Position)
        If Available < 2 Then Throw New Exceptions.FileFormatException
        Dim Length As UInt16 = ReadUInt16_BE(br)

        ' A zero length marks an RLE block, and its run length and fill byte follow.
        If Length = 0 Then
            Dim rleLength As UInt16 = ReadUInt16_BE(br)
            Dim rleByte As Byte = br.ReadByte
            Return New RLEBlock(Offset, rleByte, rleLength)
        Else
            Dim data As Byte() = br.ReadBytes(Length)
            Return New RegularBlock(Offset, data)
        End If

    End Function
    ''' <summary>
    ''' Mirrors ReadBlock: an RLE block is written with a zero length field ahead of its real run
    ''' length and fill byte.
    ''' </summary>
    Private Sub WriteBlock(bw As BinaryWriter, b As Block)
        WriteUInt24_BE(bw, b.Offset)
        Select Case b.BlockType
            Case BlockTypes.Regular
                Dim b_ = DirectCast(b, RegularBlock)
                WriteUInt16_BE(bw, b_.Length)
                bw.Write(b_.Data)
            Case BlockTypes.RLE
                Dim b_ = DirectCast(b, RLEBlock)
                WriteUInt16_BE(bw, CUShort(0))
                WriteUInt16_BE(bw, b_.Length)
                WriteByte(bw, b_.Data)
        End Select
    End Sub

    Public Sub AddData(Offset As UInteger, Data As Byte())
        If Data Is Nothing Then Return
        If Data.Length = 0 Then Return

        ' Chunks of at most UInt16.MaxValue bytes keep each RegularBlock within its length check.
        ' For 150000 bytes, Ceiling(150000 / 65535) = 3, which gives blocks at Offset, Offset +
        ' 65535 and Offset + 131070, with lengths 65535, 65535 and 18930.
        Dim SplitsCount As Integer = CInt(Math.Ceiling(Data.Length / UInt16.MaxValue))
        If SplitsCount = 1 Then
            Blocks.Add(New RegularBlock(Offset, Data))
        Else
            For SplitIndex = 0 To SplitsCount - 1
                Dim CurrentIndex As UInteger = CUInt(SplitIndex * CLng(UInt16.MaxValue))
                Dim CurrentLength As UInteger = CUInt(Math.Min(CLng(UInt16.MaxValue), Data.Length - CLng(CurrentIndex)))

                Dim CurrentData As Byte() = New Byte(CInt(CurrentLength - 1UI)) {}
                Buffer.BlockCopy(Data, CInt(CurrentIndex), CurrentData, 0, CInt(CurrentLength))
                Blocks.Add(New RegularBlock(Offset + CurrentIndex, CurrentData))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Splits a run the same way as AddData: a Length of 70000 becomes runs of 65535 and 4465
    ''' bytes, the second starting at Offset + 65535. A zero Length adds nothing.
    ''' </summary>
    Public Sub AddRLE(Offset As UInteger, Data As Byte, Length As UInteger)
        If Length = 0UI Then Return

        Dim SplitsCount As Integer = CInt(Math.Ceiling(Length / UInt16.MaxValue))
        If SplitsCount = 1 Then
            Blocks.Add(New RLEBlock(Offset, Data, CUShort(Length)))
        Else
            For SplitIndex = 0 To SplitsCount - 1
                Dim CurrentIndex As UInteger = CUInt(SplitIndex * CLng(UInt16.MaxValue))
                Dim CurrentLength As UInteger = Math.Min(CUInt(UInt16.MaxValue), Length - CurrentIndex)

                Dim CurrentData As Byte() = New Byte(CInt(CurrentLength - 1UI)) {}
                Blocks.Add(New RLEBlock(Offset + CurrentIndex, Data, CUShort(CurrentLength)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a text listing: an optional truncate line, then the block count, then one line per
    ''' block such as "0: REG   000100   16", with the offset in six hex digits and the size in
    ''' bytes.
    ''' </summary>
    Public Function Dump() As String
        Dim str As New Text.StringBuilder

        If TruncateSize IsNot Nothing Then
            str.Append("TRUNCATE SIZE: " & TruncateSize.Value.ToString & " bytes")
            str.Append(vbLf)
        End If

        str.Append(CStr(Blocks.Count) & " blocks")

        For BlockIndex = 0 To Blocks.Count - 1
            Dim b = Blocks(BlockIndex)
            str.Append(vbLf)
            str.Append(String.Format("{0}: {1}", BlockIndex.ToString, b.Dump))
        Next

        Return str.ToString
    End Function
End Class
End Namespace
