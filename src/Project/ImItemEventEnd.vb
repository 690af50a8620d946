' Represents an intermediate item that ends a vibrato, tremolo or slide, output as its single
' command byte.
Namespace Project
Public Class ImItemEventEnd
    Inherits IntermediateItem

#Region "Props"
    Private _ImEventType As ImEventTypes
    Public Enum ImEventTypes As Integer
        VibratoOff
        TremoloOff
        SlideEnd
    End Enum
#End Region


#Region "Interface"

#Region "Custom Props Updated for this PatternItem"
    Public Overrides ReadOnly Property Type() As PatternItemTypes
        Get
            Return PatternItemTypes.ImItemEventEnd
        End Get
    End Property
#End Region

    Public Property ImEventType() As ImEventTypes
        Get
            Return Me._ImEventType
        End Get
        Set(ByVal value As ImEventTypes)
            Me._ImEventType = value
        End Set
    End Property


    Public Overrides ReadOnly Property NspcOpcode() As Byte
        Get
            ' Each end kind has its own byte, and SlideEnd shares &HF3 with the EndSlide event; a
            ' value outside the enum falls through to &HFF.
            Select Case Me.ImEventType
                Case ImEventTypes.SlideEnd : Return &HF3
                Case ImEventTypes.TremoloOff : Return &HEC
                Case ImEventTypes.VibratoOff : Return &HE4
                Case Else
                    Return &HFF
            End Select
        End Get
    End Property

#End Region


#Region "Constructor / Init"
    Public Sub New(ByVal Pattern As Pattern)
        MyBase.New(Pattern)
    End Sub
#End Region


    ''' <summary>
    ''' The output is only the opcode, with no parameters.
    ''' </summary>
    Public Overrides Function ToNspcBytes() As Byte()
        Dim arr(0) As Byte
        arr(0) = Me.NspcOpcode
        Return arr
    End Function

End Class
End Namespace
