' Groups project items by type, with a fixed array of collections and one list for each other
' type, and resolves a TypeAndIndex to the item it names. The Num counts are separate fields that
' nothing here keeps in step with the lists.
Namespace Project
<Obsolete()> _
Public Class ProjectItemBundle
    Public NumSoundFiles As UInt16

    Public NumInstruments As UInt16

    Public NumPatterns As UInt16

    Public NumSheets As UInt16

    Public NumSongs As UInt16

    ''' <summary>
    ''' Declares 25 slots, indices 0 through 24.
    ''' </summary>
    Public Collections(24) As Collection

    Public SoundFiles As New List(Of SoundFile)

    Public Instruments As New List(Of Instrument)

    Public Patterns As New List(Of Pattern)

    Public Sheets As New List(Of Sheet)

    Public Songs As New List(Of Song)

    Public Function GetItemFromTAI(ByVal TAI As TypeAndIndex) As ProjectItem
        Select Case TAI.Type
            Case ProjectItemTypes.Collection : Return Collections(TAI.Index)
            Case ProjectItemTypes.Instrument : Return Instruments(TAI.Index)
            Case ProjectItemTypes.Pattern : Return Patterns(TAI.Index)
            Case ProjectItemTypes.Sheet : Return Sheets(TAI.Index)
            Case ProjectItemTypes.Song : Return Songs(TAI.Index)
            Case ProjectItemTypes.SoundFile : Return SoundFiles(TAI.Index)
            Case Else : Throw New Exception("Invalid item type")
        End Select
    End Function

End Class
End Namespace
