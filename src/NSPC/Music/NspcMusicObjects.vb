' Models objects of an SPC music image: routines holding decoded instructions for one channel, and
' sample entries holding sample data and loop addresses. Both derive from MusicObject and provide
' MakeCopy for independent duplicates, and Sample serializes its two addresses through ToBytes.
Imports SMME.NSPC.Instructions

Namespace NSPC.Music

    <DebuggerDisplay("Addr:{SpcAddress} Ch:{Channel} Insts:{Instructions.Length} TickLength:{TickLength}")> _
    Public Class Routine
        Inherits MusicObject

        Public Property Channel As Byte
        Public Property TickLength As Integer
        Public Property HadSubroutines As Boolean

        Public Property Instructions As Instruction()

        Public Sub New()
        End Sub

        <Obsolete("not done yet")>
        Public Overrides Function ToBytes(ParamArray Params() As Object) As Byte()

            Dim ms As New IO.MemoryStream
            Dim bw As New IO.BinaryWriter(ms)


            Dim output As Byte() = ms.ToArray
            bw.Close()

            Return output
        End Function

        ''' <summary>
        ''' Deep copy: each instruction is duplicated through its own MakeCopy, so editing the copy
        ''' leaves this routine's instructions untouched; a Nothing instruction array stays Nothing
        ''' in the copy.
        ''' </summary>
        Public Function MakeCopy() As Routine
            Dim r As New Routine
            With r
                .Channel = Channel
                .TickLength = TickLength
                .HadSubroutines = HadSubroutines

                If Instructions IsNot Nothing Then

                    ReDim .Instructions(Instructions.Length - 1)

                    For i As Integer = 0 To Instructions.Length - 1

                        .Instructions(i) = Instructions(i).MakeCopy

                    Next

                End If
            End With

            Return r
        End Function

    End Class

    Public Class RoutineCollection

        Private _Dict As Dictionary(Of UInt16, Routine)

        Public Sub New()
        End Sub

    End Class

    <DebuggerDisplay("Addr:{SpcAddress} Idx:{Index} Loop:{IsLooped} SdPtr:{SampleDataSpcAddress} LoopPtr:{LoopPointer} LoopSmp:{LoopSample}")> _
    Public Class Sample
        Inherits MusicObject

        Public Property Index As Byte
        Public Property SampleDataSpcAddress As UInt16
        Public Property LoopPointer As UInt16
        Public Property IsLooped As Boolean
        Public ReadOnly Property LoopSample As UInt16
            Get
                ' Byte distance from the start of sample data to the loop point, converted below
                ' to a sample count at 16 samples per 9 bytes, e.g. a 36-byte offset gives 36 / 9
                ' * 16 = 64; "/" is floating division, so CUShort rounds offsets that are not
                ' multiples of 9 to the nearest value.
                Dim a = CUShort(LoopPointer - SampleDataSpcAddress)
                Dim b = CUShort(a / 9 * 16)
                Return b
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Overrides Function ToBytes(ParamArray Params() As Object) As Byte()
            Dim ms As New IO.MemoryStream
            Dim bw As New IO.BinaryWriter(ms)

            ' Emits 4 bytes, each address as a little-endian UInt16 with the data address first;
            ' Index and IsLooped are not written and Params is ignored.
            bw.Write(SampleDataSpcAddress)
            bw.Write(LoopPointer)


            Dim output As Byte() = ms.ToArray
            bw.Close()

            Return output

        End Function

        Public Function MakeCopy() As Sample
            Dim copy As New Sample
            With copy
                .Index = Index
                .SampleDataSpcAddress = SampleDataSpcAddress
                .LoopPointer = LoopPointer
                .IsLooped = IsLooped
            End With

            Return copy
        End Function
    End Class

End Namespace
