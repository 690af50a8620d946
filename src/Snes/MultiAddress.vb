' Holds one location in up to three optional forms (ROM file offset, LoROM address and SPC
' address) and renders each as hex text; an unset value renders as Nothing.
Namespace Snes

Public Class MultiAddress


    Public Property RomOffset As Nullable(Of UInteger)

    Public Property RomAddress As Nullable(Of UInteger)

    Public Property SpcAddress As Nullable(Of UInt16)

    Public ReadOnly Property RomOffsetString As String

        Get
            If RomOffset.HasValue Then
                Return RomOffset.Value.ToString("X6")
            End If
        End Get

    End Property

    Public ReadOnly Property RomAddressString As String
        Get
            If RomAddress.HasValue Then
                ' The top byte is the bank and the low 16 bits the address within it, so &H8F8000
                ' gives "$8F:8000".
                Dim bank As Byte = CByte((RomAddress.Value And &HFF0000&) >> 16)
                Dim address As UInt16 = CUShort(RomAddress.Value And &HFFFF&)
                Return "$" & bank.ToString("X2") & ":" & address.ToString("X4")
            End If
        End Get
    End Property

    Public ReadOnly Property SpcAddressString As String
        Get
            If SpcAddress.HasValue Then
                Return "$" & SpcAddress.Value.ToString("X4")
            End If
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Falls through to Object.ToString, which gives the type name.
        Return MyBase.ToString
    End Function

End Class

End Namespace
