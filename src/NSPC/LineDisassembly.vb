' Describes one line of a disassembly listing: the BlockDisassembly it belongs to, its LineTypes
' kind, its Snes.MultiAddress and its length in bytes. The constructors set Parent and Address in
' every combination and leave the rest at defaults.
Namespace NSPC
Public Class LineDisassembly
    Inherits DisassemblyComponent

    Public Property Parent As BlockDisassembly

    Public Property LineType As LineTypes
    Public Property Address As Snes.MultiAddress
    Public Property ByteLength As Integer

    Public Sub New()

    End Sub

    Public Sub New(Parent As BlockDisassembly)
        Me.Parent = Parent
    End Sub

    Public Sub New(Address As Snes.MultiAddress)
        Me.Address = Address
    End Sub

    Public Sub New(Parent As BlockDisassembly, Address As Snes.MultiAddress)
        Me.Parent = Parent
        Me.Address = Address
    End Sub

    ''' <summary>
    ''' Parse stores the given LineType and leaves ByteLength, Address and Parent as they were.
    ''' </summary>
    Public Sub Parse(Data() As Byte, DataOffset As Integer, LineType As LineTypes)
        Me.LineType = LineType
    End Sub

    Public Overrides Function ToString() As String
        Return ""
    End Function

    Public Enum LineTypes
        ByteArray
        WordArray
        PayloadInfo
        SampleEntry
        SampleEntryX8
        InstrumentEntry
        InstrumentEntryX4
        NltRingBytes
        NltVolumeBytes
        SpcCode
        SongPointerArray
        SequenceEntry
        SheetEntry
        SongInstruction
    End Enum
End Class
End Namespace
