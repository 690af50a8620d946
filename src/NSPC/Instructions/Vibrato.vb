' Holds three vibrato commands that each round-trip between a stream and bytes. Each Read discards
' the leading opcode byte and fills the parameters in stream order. Each ToByteArray emits the
' opcode followed by those parameters, so the output length is one plus the parameter count. The
' reader is never disposed, which leaves the stream open for the next command.
Namespace NSPC.Instructions
Public Class VibratoOn
    Inherits Instruction

    Public Property Delay As Byte
    Public Property Rate As Byte
    Public Property Depth As Byte

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.VibratoOn
        End Get
    End Property

    Public Shared Function Read(ByVal s As IO.Stream) As VibratoOn
        Dim r As New IO.BinaryReader(s)
        ' The opcode is consumed unchecked, so Read relies on the caller having already identified
        ' the command.
        Call r.ReadByte()
        Dim i As New VibratoOn
        With i
            .Delay = r.ReadByte
            .Rate = r.ReadByte
            .Depth = r.ReadByte
        End With
        Return i
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim b(0 To 3) As Byte
        b(0) = &HE3
        b(1) = Me.Delay
        b(2) = Me.Rate
        b(3) = Me.Depth
        Return b
    End Function
End Class

Public Class VibratoSlide
    Inherits Instruction

    Public Property Time As Byte

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.VibratoSlide
        End Get
    End Property

    Public Shared Function Read(ByVal s As IO.Stream) As VibratoSlide
        Dim r As New IO.BinaryReader(s)
        Call r.ReadByte()
        Dim i As New VibratoSlide
        With i
            .Time = r.ReadByte
        End With
        Return i
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim b(0 To 1) As Byte
        ' Two bytes: the opcode, then the slide time.
        b(0) = &HF0

        b(1) = Me.Time

        Return b
    End Function
End Class

Public Class VibratoOff
    Inherits Instruction

    Public Overrides ReadOnly Property Command As Commands
        Get
            Return Commands.VibratoOff
        End Get
    End Property

    Public Shared Function Read(ByVal s As IO.Stream) As VibratoOff
        Dim r As New IO.BinaryReader(s)
        ' VibratoOff has no parameters, so only the opcode byte is consumed.
        Call r.ReadByte()
        Dim i As New VibratoOff
        Return i
    End Function

    Public Overrides Function ToByteArray() As Byte()
        Dim b(0 To 0) As Byte
        b(0) = &HE4
        Return b
    End Function
End Class
End Namespace
