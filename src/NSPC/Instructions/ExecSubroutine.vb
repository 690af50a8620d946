' Reads and writes the four-byte EFh instruction: the opcode, a 16-bit Address, then the Times
' repeat count. BinaryReader.ReadUInt16 reads little-endian, and ToByteArray writes the low byte
' before the high byte, so the address round-trips.
Imports System.IO

Namespace NSPC.Instructions
Public Class ExecSubroutine
    Inherits Instruction

    Public Property Address As UShort
    Public Property Times As Byte

    ''' <summary>
    ''' Neither Read nor ToByteArray touches Index or Identifier.
    ''' </summary>
    Public Property Index As Integer
    Public Property Identifier As String

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.ExecSubroutine
        End Get
    End Property

    Public Shared Function Read(s As Stream) As ExecSubroutine
        Dim sr As New BinaryReader(s)

        sr.ReadByte()

        Dim es As New ExecSubroutine
        es.Address = sr.ReadUInt16()
        es.Times = sr.ReadByte()

        Return es
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim bytes(3) As Byte
        bytes(0) = &HEF
        bytes(1) = GetLoByte(Address)
        bytes(2) = GetHiByte(Address)
        bytes(3) = Times

        Return bytes
    End Function
End Class
End Namespace
