Imports System.IO

Namespace NSPC.Instructions
    Public Class SetInstrument
        Inherits Instruction

        ''' <summary>
        ''' Instrument index, relative to the index of the base instrument set in the NCSF
        ''' </summary>
        Public Property Index As Byte

        ''' <summary>
        ''' Links to the instrument slot (of dual instrument)
        ''' </summary>
        Public Property InstrumentDualLink As Integer
        Public Overrides ReadOnly Property Command As Commands
            Get
                Return Commands.SetInstrument
            End Get
        End Property
        Public Shared Function Read(s As Stream) As SetInstrument
            Dim r As New BinaryReader(s)
            r.ReadByte() 'skip the current byte
            Dim n As New SetInstrument
            n.Index = r.ReadByte
            Return n
        End Function

        ''' <summary>
        ''' Writes only the 0xE0 opcode and Index. InstrumentDualLink is neither read nor written,
        ''' so it is lost on MakeCopy and absent from the saved bytes.
        ''' </summary>
        Public Overrides Function ToByteArray() As Byte()
            Dim out(1) As Byte
            out(0) = &HE0
            out(1) = Me.Index
            Return out
        End Function
    End Class
End Namespace
