' Finds out which project object type a Windows Forms IDataObject carries, as either the object
' itself or a DragDropFormats value. Both functions test the types in one fixed order: Project,
' Collection, SoundFile, Instrument, Song, Sheet, then Pattern. Each stops at the first match, so
' data holding more than one of these types reports the earliest in that order. A Nothing data
' object, or one holding none of these types, gives Nothing or None. GetDragDropFormat never
' returns MultiObject or any Multi value.
Imports System.Windows.Forms

Namespace Common
Public Module DragDropModule
    ''' <summary>
    ''' Returns the stored object as its own type, boxed as Object; callers cast it using the result
    ''' of GetDragDropFormat.
    ''' </summary>
    Public Function GetDragDropObject(ByVal Data As IDataObject) As Object
        If Data Is Nothing Then Return Nothing
        If Data.GetDataPresent(GetType(Project.Project)) Then Return Data.GetData(GetType(Project.Project))
        If Data.GetDataPresent(GetType(Project.Collection)) Then Return Data.GetData(GetType(Project.Collection))
        If Data.GetDataPresent(GetType(Project.SoundFile)) Then Return Data.GetData(GetType(Project.SoundFile))
        If Data.GetDataPresent(GetType(Project.Instrument)) Then Return Data.GetData(GetType(Project.Instrument))
        If Data.GetDataPresent(GetType(Project.Song)) Then Return Data.GetData(GetType(Project.Song))
        If Data.GetDataPresent(GetType(Project.Sheet)) Then Return Data.GetData(GetType(Project.Sheet))
        If Data.GetDataPresent(GetType(Project.Pattern)) Then Return Data.GetData(GetType(Project.Pattern))
        Return Nothing
    End Function

    ''' <summary>
    ''' Values 1 to 7 match the single types that GetDragDropFormat tests, and 8 to 15 name
    ''' multi-object forms.
    ''' </summary>
    Public Enum DragDropFormats
        None = 0

        Project = 1
        Collection = 2
        SoundFile = 3
        Instrument = 4
        Song = 5
        Sheet = 6
        Pattern = 7

        MultiObject = 8
        MultiProject = 9
        MultiCollection = 10
        MultiSoundFile = 11
        MultiInstrument = 12
        MultiSong = 13
        MultiSheet = 14
        MultiPattern = 15
    End Enum

    ''' <summary>
    ''' The test order must stay the same as in GetDragDropObject, so the format and the object
    ''' agree for the same data.
    ''' </summary>
    Public Function GetDragDropFormat(ByVal Data As IDataObject) As DragDropFormats
        If Data Is Nothing Then Return DragDropFormats.None
        If Data.GetDataPresent(GetType(Project.Project)) Then Return DragDropFormats.Project
        If Data.GetDataPresent(GetType(Project.Collection)) Then Return DragDropFormats.Collection
        If Data.GetDataPresent(GetType(Project.SoundFile)) Then Return DragDropFormats.SoundFile
        If Data.GetDataPresent(GetType(Project.Instrument)) Then Return DragDropFormats.Instrument
        If Data.GetDataPresent(GetType(Project.Song)) Then Return DragDropFormats.Song
        If Data.GetDataPresent(GetType(Project.Sheet)) Then Return DragDropFormats.Sheet
        If Data.GetDataPresent(GetType(Project.Pattern)) Then Return DragDropFormats.Pattern
        Return DragDropFormats.None
    End Function
End Module
End Namespace
