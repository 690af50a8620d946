' Represents a stop as an intermediate item with no data of its own; its output is exactly one
' byte, &H0, unlike the &HFF that an Event of type Stop reports as its opcode.
Namespace Project
Public Class ImItemStop
    Inherits IntermediateItem

#Region "Props"
#End Region


#Region "Interface"

#Region "Custom Props Updated for this PatternItem"
    Public Overrides ReadOnly Property Type() As PatternItemTypes
        Get
            Return PatternItemTypes.ImItemStop
        End Get
    End Property
#End Region

    Public Overrides ReadOnly Property NspcOpcode() As Byte
        Get
            Return &H0
        End Get
    End Property

#End Region


#Region "Constructor / Init"
    Public Sub New(ByVal Pattern As Pattern)
        MyBase.New(Pattern)
    End Sub
#End Region


    Public Overrides Function ToNspcBytes() As Byte()
        Dim arr(0) As Byte
        arr(0) = Me.NspcOpcode
        Return arr
    End Function

End Class
End Namespace
