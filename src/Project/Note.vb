' Holds a note event within a pattern: a note value plus volume and ring-length indexes, raising a
' change only when a value really changes. Serialization writes the base item's data first. Copies
' either use the pattern constructor with fields set directly, or deep-copy the base properties
' into a new pattern.
Imports SMME.Project

Namespace Project
<System.Diagnostics.DebuggerDisplay("{NoteName} Tick={Tick} Length={Length}")> _
Public Class Note
    Inherits PatternItem

#Region "Properties"
    Public Overrides ReadOnly Property Type() As PatternItemTypes
        Get
            Return PatternItemTypes.Note
        End Get
    End Property
    Private _NoteValue As Short
    Public Property NoteValue() As Short
        Get
            Return _NoteValue
        End Get
        Set(ByVal value As Short)
            ' RaiseChanged runs only when SetWithDiff reports a change, so assigning the same
            ' value raises nothing.
            If SetWithDiff(_NoteValue, value) Then RaiseChanged()
        End Set
    End Property
    Private _VolMultIndex As Byte
    Public Property VolMultIndex() As Byte
        Get
            Return _VolMultIndex
        End Get
        Set(ByVal value As Byte)
            If SetWithDiff(_VolMultIndex, value) Then RaiseChanged()
        End Set
    End Property
    Private _RingLengthIndex As Byte
    Public Property RingLengthIndex() As Byte
        Get
            Return _RingLengthIndex
        End Get
        Set(ByVal value As Byte)
            If SetWithDiff(_RingLengthIndex, value) Then RaiseChanged()
        End Set
    End Property
    ''' <summary>
    ''' Ring-length index in the high nibble and volume index in the low: 3 and 0xA give 0x3A.
    ''' Neither is masked.
    ''' </summary>
    Public ReadOnly Property VolRingByte() As Byte
        Get
            Return _RingLengthIndex << 4 Or _VolMultIndex
        End Get
    End Property

    Private ReadOnly Property NoteName() As String
        Get
            Return Controls.GetNoteName(NoteValue)
        End Get
    End Property
    Public Overrides ReadOnly Property NspcOpcode() As Byte
        Get
            Return &H80
        End Get
    End Property
#End Region

#Region "Constructors"
    Protected Sub New()
        ' used by DeepCopy
    End Sub
    Sub New(ByVal Pattern As Pattern)
        MyBase.New(Pattern)
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' After the base data come the 2-byte note value and the two index bytes; Deserialize reads
    ''' them in this same order.
    ''' </summary>
    Public Overrides Sub Serialize(ByVal bw As System.IO.BinaryWriter)
        MyBase.Serialize(bw)
        bw.Write(_NoteValue)
        bw.Write(_VolMultIndex)
        bw.Write(_RingLengthIndex)
    End Sub
    ''' <summary>
    ''' Sets the fields directly, so loading raises no change events.
    ''' </summary>
    Public Overrides Sub Deserialize(ByVal br As System.IO.BinaryReader)
        MyBase.Deserialize(br)
        _NoteValue = br.ReadInt16
        _VolMultIndex = br.ReadByte
        _RingLengthIndex = br.ReadByte
    End Sub
    Public Overrides Function ToNspcBytes() As Byte()
        Return MyBase.ToNspcBytes
    End Function


    ''' <summary>
    ''' Copies tick, length and the note fields into a note built with the pattern constructor; this
    ''' overload keeps the current pattern.
    ''' </summary>
    Public Function MakeCopy() As Note
        Return MakeCopy(Pattern)
    End Function
    Public Function MakeCopy(ByVal Pattern As Pattern) As Note
        Dim c As New Note(Pattern)
        With c
            ._Tick = _Tick
            ._Length = _Length
            ._NoteValue = _NoteValue
            ._VolMultIndex = _VolMultIndex
            ._RingLengthIndex = _RingLengthIndex
        End With
        Return c
    End Function


    ''' <summary>
    ''' DeepCopyBasePropsTo2 attaches the base properties and NewPattern; the note fields follow.
    ''' </summary>
    Public Function MakeDeepCopy2(ByVal NewPattern As Pattern) As Note
        Dim c As New Note()
        DeepCopyBasePropsTo2(c, NewPattern)

        With c
            ._NoteValue = _NoteValue
            ._RingLengthIndex = _RingLengthIndex
            ._VolMultIndex = _VolMultIndex
        End With
        Return c
    End Function
    Public Function MakeDeepCopyForItemExport(ByVal NewPattern As Pattern) As Note
        Dim c As Note = MakeDeepCopy2(NewPattern)
        Return c
    End Function
#End Region

End Class
End Namespace
