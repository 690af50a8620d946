' Represents a note-length setting as an intermediate item, output as the length byte, optionally
' followed by a packed volume and ring byte. NoteTickLength is clamped on assignment, and
' VolumeIndex and RingIndex read and write separate bit fields of VolumeRingByte.
Namespace Project
Public Class ImItemNoteLength
    Inherits IntermediateItem

#Region "Props"
    Private _NoteTickLength As Byte

    Private _HasVolRing As Boolean

    Private _VolumeRingByte As Byte
#End Region


#Region "Interface"

#Region "Custom Props Updated for this PatternItem"
    Public Overrides ReadOnly Property Type() As PatternItemTypes
        Get
            Return PatternItemTypes.ImItemNoteLength
        End Get
    End Property
#End Region

    Public Property NoteTickLength() As Byte
        Get
            Return Me._NoteTickLength
        End Get
        Set(ByVal value As Byte)
            ' Clamps the length to 1 to &H7F, so 0 becomes 1 and 200 becomes &H7F.
            If (value < 1) Then
                Me._NoteTickLength = 1
            ElseIf (value > &H7F) Then
                Me._NoteTickLength = &H7F
            Else
                Me._NoteTickLength = value
            End If
        End Set
    End Property


    Public Property HasVolRing() As Boolean
        Get
            Return Me._HasVolRing
        End Get
        Set(ByVal value As Boolean)
            Me._HasVolRing = value
        End Set
    End Property

    Public Property VolumeRingByte() As Byte
        Get
            Return Me._VolumeRingByte
        End Get
        Set(ByVal value As Byte)
            Me._VolumeRingByte = value
        End Set
    End Property

    Public Property VolumeIndex() As Byte
        Get
            ' VolumeIndex is the low four bits and RingIndex is bits 4 to 6, so &H35 reads as
            ' volume 5 and ring 3. Each setter masks its input, keeps the other field and clears
            ' bit 7.
            Return CByte(VolumeRingByte And &HF)
        End Get
        Set(ByVal value As Byte)
            VolumeRingByte = CByte((VolumeRingByte And &H70) Or (value And &HF))
        End Set
    End Property

    Public Property RingIndex() As Byte
        Get
            Return CByte((VolumeRingByte And &H70) >> 4)
        End Get
        Set(ByVal value As Byte)
            VolumeRingByte = CByte((VolumeRingByte And &HF) Or ((value And &H7) << 4))
        End Set
    End Property


    ''' <summary>
    ''' ToNspcBytes does not emit this value; the length byte itself leads the output.
    ''' </summary>
    Public Overrides ReadOnly Property NspcOpcode() As Byte
        Get
            Return &H1
        End Get
    End Property

#End Region


#Region "Constructor / Init"
    Public Sub New(ByVal Pattern As Pattern)
        MyBase.New(Pattern)
        Me.HasVolRing = False
    End Sub
#End Region


    ''' <summary>
    ''' Emits one byte without a volume ring and two with one; for example, length 24 with ring byte
    ''' &amp;H35 gives 24 then &amp;H35.
    ''' </summary>
    Public Overrides Function ToNspcBytes() As Byte()
        If Me.HasVolRing Then
            Dim arr(1) As Byte
            arr(0) = Me.NoteTickLength
            arr(1) = Me.VolumeRingByte
            Return arr
        Else
            Dim arr(0) As Byte
            arr(0) = Me.NoteTickLength
            Return arr
        End If
    End Function

End Class
End Namespace
