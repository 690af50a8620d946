' Pairs an item type with an index and stores them as two 16-bit values, type first, as Read
' expects.
Namespace Project
<Obsolete()> _
Public Class TypeAndIndex
    Public Type As ProjectItemTypes

    Public Index As UInt16

    Sub New()
    End Sub

    Sub New(ByVal Type As ProjectItemTypes, ByVal Index As Int16)
        Me.Type = Type
        Me.Index = Index
    End Sub

    Public Sub Write(ByVal bw As System.IO.BinaryWriter)
        Globals.WriteUInt16(bw, Type)
        Globals.WriteInt16(bw, Index)
    End Sub

    Public Shared Function Read(ByVal br As System.IO.BinaryReader) As TypeAndIndex
        Dim TAI As New TypeAndIndex
        ' CByte throws for a stored type above 255, and a negative index throws when assigned to
        ' the UInt16 field.
        TAI.Type = CByte(br.ReadUInt16)
        TAI.Index = CShort(br.ReadInt16)
        Return TAI
    End Function

End Class
End Namespace
