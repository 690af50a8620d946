' Holds the N-SPC blocks loaded from one LoROM location and looks each one up by the SPC RAM
' address in its map entry. The named block properties resolve fixed addresses from NspcBlockMap
' through the default BlockByAddress property. ToRomBytes writes five of those blocks in a fixed
' order, then a four-byte terminator, and checks the result against CalcedRomLength. RomOffset and
' RomAddress share one stored value. The dump and difference methods walk Blocks in list order.
Imports System.IO
Imports SMME.Common
Imports SMME.Snes

Namespace NSPC
    <DebuggerDisplay("Blocks:{Blocks.Count} IsCommon:{IsCommon}")> _
    Public Class NspcData

#Region "Properties"

        Public Property Blocks() As New List(Of NspcBlock)
        ''' <summary>
        ''' Linear search that returns the first block whose map entry has this SPC address, or
        ''' Nothing if none matches, so every named block property below can return Nothing.
        ''' </summary>
        Default Public ReadOnly Property BlockByAddress(Address As UInt16) As NspcBlock
            Get
                For Each Block In _Blocks
                    If Block.MapEntry.SpcAddress = Address Then
                        Return Block
                    End If
                Next
                Return Nothing
            End Get
        End Property
        Public Property IsCommon As Boolean
        ''' <summary>
        ''' Has no backing field of its own: it converts to and from RomAddress, so setting either
        ''' property changes both.
        ''' </summary>
        Public Property RomOffset As UInt32
            Get
                Return SnesRom.LoROMToOffset(RomAddress)
            End Get
            Set(value As UInt32)
                RomAddress = SnesRom.OffsetToLoROM(value)
            End Set
        End Property
        Public Property RomAddress As UInt32
        Public Property RomLength As UInt32 ' as reported by songdata block, contains full length including terminator
        ''' <summary>
        ''' Adds every block's BlockLength plus 4 for the terminator. For example, blocks of 0x100
        ''' and 0x200 bytes give 0x304.
        ''' </summary>
        Public ReadOnly Property CalcedRomLength As UInt32
            Get
                Dim L As UInt32 = 0
                For Each Block In Blocks
                    L += Block.MapEntry.BlockLength
                Next
                L += 4 'byte terminator
                Return L
            End Get
        End Property
        Public ReadOnly Property CommonEngineBlock As NspcBlock
            Get
                Return BlockByAddress(NspcBlockMap.CommonEngineAddress)
            End Get
        End Property
        Public ReadOnly Property CommonInstrumentBlock As NspcBlock
            Get
                Return BlockByAddress(NspcBlockMap.CommonInstrumentAddress)
            End Get
        End Property
        Public ReadOnly Property CommonSampleDataBlock As NspcBlock
            Get
                Return BlockByAddress(NspcBlockMap.CommonSampleDataAddress)
            End Get
        End Property
        Public ReadOnly Property CommonSampleTableBlock As NspcBlock
            Get
                Return BlockByAddress(NspcBlockMap.CommonSampleTableAddress)
            End Get
        End Property
        Public ReadOnly Property CommonSongDataBlock As NspcBlock
            Get
                Return BlockByAddress(NspcBlockMap.CommonSongDataAddress)
            End Get
        End Property
        Public ReadOnly Property InstrumentBlock As NspcBlock
            Get
                Return BlockByAddress(NspcBlockMap.InstrumentAddress)
            End Get
        End Property
        Public ReadOnly Property NoteLengthTableBlock As NspcBlock
            Get
                Return BlockByAddress(NspcBlockMap.NoteLengthTableAddress)
            End Get
        End Property
        Public ReadOnly Property SampleDataBlock As NspcBlock
            Get
                ' If no block sits at the first sample data address, the second address is tried.
                Dim B As NspcBlock = BlockByAddress(NspcBlockMap.SampleDataAddress1)
                If B Is Nothing Then B = BlockByAddress(NspcBlockMap.SampleDataAddress2)
                Return B
            End Get
        End Property
        Public ReadOnly Property SampleTableBlock As NspcBlock
            Get
                Return BlockByAddress(NspcBlockMap.SampleTableAddress)
            End Get
        End Property
        Public ReadOnly Property SongDataBlock As NspcBlock
            Get
                Return BlockByAddress(NspcBlockMap.SongDataAddress)
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' The five blocks are written in this fixed order, and each must be present. The length
        ''' check then compares the written bytes with CalcedRomLength, which sums the BlockLength
        ''' of every block in Blocks.
        ''' </summary>
        Public Function ToRomBytes() As Byte()
            If IsCommon Then Throw New NotImplementedException

            Dim Byw As BinaryWriter
            Dim MS As New System.IO.MemoryStream
            Byw = New BinaryWriter(MS)
            Try
                Byw.Write(SampleTableBlock.ToRomBytes)
                Byw.Write(SampleDataBlock.ToRomBytes)
                Byw.Write(InstrumentBlock.ToRomBytes)
                Byw.Write(NoteLengthTableBlock.ToRomBytes)
                Byw.Write(SongDataBlock.ToRomBytes)

                ' These two 16-bit values are the four terminator bytes counted in
                ' CalcedRomLength.
                WriteUInt16(Byw, 0) 'Terminator
                WriteUInt16(Byw, &H1500)

                If CalcedRomLength <> MS.Length Then Throw New Exception("unexpected length")

                Return MS.ToArray
            Finally
                ' Closing the writer also closes the MemoryStream, but the return value has
                ' already been taken with ToArray.
                Byw.Close()
            End Try

        End Function

        ''' <summary>
        ''' Compares only blocks found in both sets at the same SPC address, and adds one report
        ''' line per matched block. Blocks that exist only in OtherData are not visited.
        ''' </summary>
        Public Function DifferenceReport(OtherData As NspcData) As String
            Dim SB As New System.Text.StringBuilder

            For Each Block In _Blocks
                Dim OtherBlock As NspcBlock = OtherData.BlockByAddress(Block.MapEntry.SpcAddress)
                If OtherBlock IsNot Nothing Then
                    Dim Result As ByteComparison = ByteComparison.Compare(Block.Data, OtherBlock.Data)
                    SB.AppendLine(Result.DifferenceReport(Block.MapEntry.SpcAddress, False))
                End If
            Next

            Return SB.ToString
        End Function

        Public Function DumpToText() As String
            Dim SB As New Text.StringBuilder
            For Each Block In Blocks
                ' The header shows the block's SPC address and payload length, each as four hex
                ' digits.
                SB.AppendLine("BLOCK $" & Block.MapEntry.SpcAddress.ToString("X4") & " (" & Block.MapEntry.PayloadLength.ToString("X4") & " bytes)")
                SB.AppendLine(Block.DumpToText)
            Next
            Return SB.ToString
        End Function

        Public Function DumpToPjText(Optional BytesPerRow As Integer = 16) As String
            Dim SB As New Text.StringBuilder
            SB.AppendLine(";;; " & SnesRom.LoROMToPJString(RomAddress) & ": ;;;")
            SB.AppendLine("{")
            For Each Block In Blocks
                SB.AppendLine(Block.DumpToPjText(BytesPerRow, Me))
            Next
            SB.AppendLine("; EOF")
            ' The terminator address comes from the reported RomLength, not CalcedRomLength. For
            ' example, offset 0x10000 with length 0x304 places it at offset 0x10300.
            SB.Append(SnesRom.LoROMToPJString(SnesRom.OffsetToLoROM(RomOffset + RomLength - 4)) & "          dw 0000, 1500")
            SB.AppendLine("")
            SB.Append("}")
            Return SB.ToString
        End Function

        Public Sub DumpToTextFile(Path As String)
            System.IO.File.WriteAllText(Path, DumpToText)
        End Sub

        Public Sub DumpToPjTextFile(Path As String)
            System.IO.File.WriteAllText(Path, DumpToPjText)
        End Sub

#End Region

    End Class
End Namespace
