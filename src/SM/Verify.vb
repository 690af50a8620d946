Imports System.IO
Imports SMME.SM
Imports SMME.Common.ByteArrayComparer
Imports SMME.Globals


Namespace SM
Public Module Verify

    ''' <summary>
    ''' the offset of the main music collection pointer table
    ''' </summary>
    ''' <remarks></remarks>
    Public Const VERIFY_COLLECTION_POINTER_ADDRESS As UInteger = 0

    ''' <summary>
    ''' address at which the spc engine has it's start 
    ''' </summary>
    ''' <remarks></remarks>
    Public Const VERIFY_SPC_ADDRESS As UInt16 = 0&

    ''' <summary>
    ''' length of the spc engine
    ''' </summary>
    ''' <remarks></remarks>
    Public Const VERIFY_SPC_LENGTH As UInt16 = 0&

    ''' <summary>
    ''' hash of the spc engine
    ''' </summary>
    ''' <remarks></remarks>
    Public Const VERIFY_HASH As UInt16 = 0&


    ''' <summary>
    ''' the idea of this function would be to replicate a 64kb block of spc memory by reading
    ''' the address/length pointer table until a length of zero is encountered; all values
    ''' are written to the array block; EngineBlock is a 64kb representation of the spc memory
    ''' so the relevant data is simple copied directly from the array; finally the hash of
    ''' the data is computed and compared to the known hash value; since a hash collision
    ''' would occur if both the spc engine, and music data were to change, it assumed the spc
    ''' engine hasn't as long as the hash is correct
    ''' </summary>
    ''' <param name="Path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsRomCompatible(ByVal Path As String) As Boolean

        Try
            ' Sized to the engine length; only this slice of sound memory is hashed.
            Dim ByteBlock(0 To CommonEngine_SpcLength - 1) As Byte
            Using fstr As New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using br As New BinaryReader(fstr)
                    ' 0 To UShort.MaxValue gives 65536 bytes, one per sound-chip address, so any
                    ' 16-bit Address is a valid seek target.
                    Dim EngineBlock(0 To UShort.MaxValue) As Byte
                    Using sms As New MemoryStream(EngineBlock)
                        Using bw As New BinaryWriter(sms)
                            ' go to snes address / length table
                            fstr.Seek(MusicAddressesOffset, SeekOrigin.Begin)
                            ' The table pointer is a 3-byte LoROM address and must be converted to
                            ' a file offset before seeking.
                            Dim StartAddressPointer As UInteger = ReadUInt24(br)
                            Dim StartOffset As UInteger = Snes.SnesRom.LoROMToOffset(StartAddressPointer)
                            fstr.Seek(StartOffset, SeekOrigin.Begin)
                            ' iterate through them
                            While (True)
                                ' Each entry is a 16-bit length followed by a 16-bit destination
                                ' address; a zero length ends the table.
                                Dim Count As UInt16 = br.ReadUInt16()
                                Dim Address As UInt16 = br.ReadUInt16()
                                If Count = 0 Then
                                    Exit While
                                Else
                                    Dim CurrentBlock() As Byte = br.ReadBytes(Count)
                                    ' The MemoryStream wraps a fixed array, so a block running
                                    ' past 65536 bytes makes the write throw, which ends as False.
                                    sms.Seek(Address, SeekOrigin.Begin)
                                    bw.Write(CurrentBlock)
                                End If
                            End While
                        End Using


                    End Using
                    ' do a hash
                    Buffer.BlockCopy(EngineBlock, CommonEngine_SpcAddress, ByteBlock, 0, CommonEngine_SpcLength)
                End Using
            End Using
            ' Only the engine slice is hashed with SHA-1, so music data elsewhere in sound memory
            ' does not change the result.
            Using ms As New System.Security.Cryptography.SHA1Managed
                Dim hash() As Byte = ms.ComputeHash(ByteBlock)
                Return Compare(hash, EngineHash)
            End Using
        Catch ex As Exception
            ' Any read, seek or copy failure, such as a truncated file, counts as incompatible
            ' rather than raising an error.
            Return False
        End Try
    End Function

End Module
End Namespace
