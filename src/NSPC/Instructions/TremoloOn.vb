' Decodes and encodes a tremolo-on command. Read turns opcode-prefixed stream bytes into delay,
' rate and depth, and ToByteArray writes them back in the same four-byte layout.
Namespace NSPC.Instructions
Public Class TremoloOn
    Inherits Instruction

    Public Property Delay As Byte
    Public Property Rate As Byte
    Public Property Depth As Byte

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.TremoloOn
        End Get
    End Property

    Public Shared Function Read(ByVal s As IO.Stream) As TremoloOn
        Dim r As New IO.BinaryReader(s)
        ' Skips the opcode byte without checking it, so the caller must have positioned the stream
        ' at this command.
        Call r.ReadByte()
        Dim i As New TremoloOn
        With i
            .Delay = r.ReadByte
            .Rate = r.ReadByte
            .Depth = r.ReadByte
        End With
        Return i
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim b(0 To 3) As Byte
        b(0) = &HEB

        b(1) = Me.Delay
        b(2) = Me.Rate
        b(3) = Me.Depth

        Return b
    End Function
End Class
End Namespace
