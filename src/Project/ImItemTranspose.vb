' Represents a transpose as an intermediate item that outputs two bytes: first the opcode &HEA,
' the same one Event reports for ChannelTranspose, then the transpose value.
Namespace Project
Public Class ImItemTranspose
    Inherits IntermediateItem

#Region "Props"
    Private _TransposeValue As SByte
#End Region


#Region "Interface"

#Region "Custom Props Updated for this PatternItem"
    Public Overrides ReadOnly Property Type() As PatternItemTypes
        Get
            Return PatternItemTypes.ImItemTranspose
        End Get
    End Property
#End Region

    Public Property TransposeValue() As SByte
        Get
            Return Me._TransposeValue
        End Get
        Set(ByVal value As SByte)
            Me._TransposeValue = value
        End Set
    End Property

    Public Overrides ReadOnly Property NspcOpcode() As Byte
        Get
            Return &HEA
        End Get
    End Property

#End Region


#Region "Constructor / Init"
    Public Sub New(ByVal Pattern As Pattern)
        MyBase.New(Pattern)
    End Sub
#End Region


    Public Overrides Function ToNspcBytes() As Byte()
        Dim arr(1) As Byte
        arr(0) = Me.NspcOpcode
        ' TransposeValue is signed, so it passes through ToByte to become the second byte of the
        ' unsigned array.
        arr(1) = ToByte(TransposeValue)
        Return arr
    End Function

End Class
End Namespace
