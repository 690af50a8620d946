' Holds a 64 KiB SPC RAM image for disassembly, with a matching per-byte data type map, and issues
' sequential item IDs. Nested Item objects record a two-way dependency graph among the things
' found. Line objects are kept in a LineList that sorts by SPC address, then by line type. The
' constructor is private, so instances come from FromSpcFile or FromSpcData, which load the RAM
' and allocate the byte map.
Namespace NSPC
    Public Class NspcDisassembly

#Region "Methods"

        ''' <summary>
        ''' IDs start at 1, so 0 is never handed out by GetNewItemId.
        ''' </summary>
        Private Sub New()
            NextItemId = 1
        End Sub

        Public Enum Scopes
            All
            Collection
            Instruments
            SampleTable
            SampleData
            AllSongData
            AllSongDataAndDependents
            NonCommonSongData
            NonCommonSongDataAndDependents
            SingleSong
        End Enum

        Public Enum Options
            None = 0
            IncludeUndefined = 1
            IncludeCommon = 2
            ExcludeUnusedItems = 4
        End Enum

        Public Sub Disassemble(Scope As Scopes, Options As Options)

        End Sub

        Public Enum Styles
            PJBoy
        End Enum

#End Region

#Region "Properties"

        Public Enum DisassemblyTypes
            Spc
            Rom
        End Enum
        Public Property DisassemblyType As DisassemblyTypes
        Public Property SpcRam As Byte()
        Public Enum DataTypes As Byte
            Undefined
        End Enum
        ''' <summary>
        ''' Has one entry per SPC RAM byte. Every entry starts as Undefined, the zero value, because
        ''' FromSpcData allocates the array fresh.
        ''' </summary>
        Public Property SpcByteMap As DataTypes()
        Public Property RomData As Byte()
        Public Property RomAddress As UInt32


#End Region

#Region "ID generation"

        Private Property NextItemId As Integer

        ''' <summary>
        ''' Returns the current value and then advances it, so the first call gives 1 and the second
        ''' gives 2. Every Item constructor calls this, so IDs are distinct within one disassembly.
        ''' </summary>
        Public Function GetNewItemId() As Integer
            Dim Result As Integer = NextItemId
            NextItemId += 1
            Return Result
        End Function

#End Region

#Region "Disassembly"

        Public Enum LineTypes
            Header
            Undefined
        End Enum
        Public Class Line
            Public Property SpcAddress As UInt16
            Public Property Bytes As Byte()
            Public Property LineType As LineTypes
            Public Property SectionType As SectionTypes
            Public Property SubSectionType As SubSectionTypes
        End Class
        Public Class LineList
            Inherits List(Of Line)

            Private Class LineComparer
                Implements IComparer(Of Line)
                ''' <summary>
                ''' Lines at the same address are ordered by the numeric value of their LineType, so
                ''' a Header (0) comes before an Undefined line (1).
                ''' </summary>
                Public Function Compare(x As Line, y As Line) As Integer Implements IComparer(Of NspcDisassembly.Line).Compare
                    Dim Result As Integer = Comparer(Of UInt16).Default.Compare(x.SpcAddress, y.SpcAddress)
                    If Result = 0 Then
                        Return Comparer(Of Integer).Default.Compare(x.LineType, y.LineType)
                    Else
                        Return Result
                    End If
                End Function
            End Class
            Private Shared _MyComparer As LineComparer
            Private Shared ReadOnly Property MyComparer As LineComparer
                Get
                    ' Created on first use and then shared by every LineList. The comparer has no
                    ' state, so one instance is enough.
                    If _MyComparer Is Nothing Then _MyComparer = New LineComparer
                    Return _MyComparer
                End Get
            End Property
            ''' <summary>
            ''' Overloads hides the base parameterless Sort, so calling Sort on a LineList uses the
            ''' address-then-type order. List.Sort is not stable, so lines equal in both keys may
            ''' swap places.
            ''' </summary>
            Public Overloads Sub Sort()
                MyBase.Sort(MyComparer)
            End Sub
        End Class
        Public Enum SectionTypes
            SpcEngine
            SampleTable
            SampleData
            InstrumentTable
            NoteLengthTable
            SongData
        End Enum
        Public Enum SubSectionTypes
            None

            SampleTableEntry

            SampleDataEntry
            SampleDataEntryPreLoop
            SampleDataEntryPostLoop

            InstrumentTableEntry

            NoteLengthTableRingMult
            NoteLengthTableVolMult

            SongDataSongPointers
            SongDataSequencePointers

            SongDataSongSequence
            SongDataSequenceEntry
            SongDataSongSheets
            SongDataSheetEntry
            SongDataSongPatterns
            SongDataSheetPatterns
            SongDataPattern
            SongDataSubroutines
            SongDataSubroutine
        End Enum


#End Region

#Region "Subs"

        Public Class Item

#Region "Constructor"
            ''' <summary>
            ''' Each item draws its ID from the owning disassembly, so IDs are unique only among
            ''' items created by the same NspcDisassembly.
            ''' </summary>
            Public Sub New(Disasm As NspcDisassembly, ItemType As ItemTypes, SpcAddress As UInt16)
                Me.Disasm = Disasm
                Me.ItemId = Disasm.GetNewItemId
                Me.ItemType = ItemType
                Me.SpcAddress = SpcAddress
            End Sub
#End Region

#Region "Dependencies"

            Private _DependsOn As New List(Of Item)
            Private _DependedOnBy As New List(Of Item)
            Public ReadOnly Property DependsOn As Item()
                Get
                    Return _DependsOn.ToArray
                End Get
            End Property
            Public ReadOnly Property DependedOnBy As Item()
                Get
                    Return _DependedOnBy.ToArray
                End Get
            End Property

            ''' <summary>
            ''' Recursively lists direct dependencies followed by their own, without removing
            ''' duplicates. For example, with A→B, A→C and B→C, A returns B, C, C. The graph must
            ''' have no cycle, or the recursion does not end.
            ''' </summary>
            Public Function EnumAllDependsOn() As List(Of Item)
                Dim L As New List(Of Item)
                L.AddRange(_DependsOn)
                For Each Dependency As Item In _DependsOn
                    L.AddRange(Dependency.EnumAllDependsOn)
                Next
                Return L
            End Function

            ''' <summary>
            ''' Mirrors EnumAllDependsOn in the reverse direction, with the same duplicate behaviour
            ''' and the same need for an acyclic graph.
            ''' </summary>
            Public Function EnumAllDependedOnBy() As List(Of Item)
                Dim L As New List(Of Item)
                L.AddRange(_DependedOnBy)
                For Each Dependent As Item In _DependedOnBy
                    L.AddRange(Dependent.EnumAllDependedOnBy)
                Next
                Return L
            End Function

            ''' <summary>
            ''' Updates both sides of the link, and the Contains checks prevent duplicates. So
            ''' A.AddDependsOn(B) and B.AddDependedOnBy(A) leave the same state, and repeating
            ''' either call changes nothing.
            ''' </summary>
            Public Sub AddDependsOn(Item As Item)
                If Not _DependsOn.Contains(Item) Then _DependsOn.Add(Item)
                If Not Item._DependedOnBy.Contains(Me) Then Item._DependedOnBy.Add(Me)
            End Sub

            Public Sub AddDependedOnBy(Item As Item)
                If Not _DependedOnBy.Contains(Item) Then _DependedOnBy.Add(Item)
                If Not Item._DependsOn.Contains(Me) Then Item._DependsOn.Add(Me)
            End Sub

#End Region

#Region "other items"
            Public Property Disasm As NspcDisassembly
            Public Property ItemId As Integer
            Public Property ItemType As ItemTypes
            Public Property SpcAddress As UInt16
#End Region

        End Class

        Public Enum ItemTypes
            Collection
            SampleData
            Sample
            Instrument
            NoteLengthTable
            Song
            Sequence
            Sheet
            Pattern
            Subroutine
        End Enum

#End Region

#Region "Sub Subs"

        Public Shared Function FromSpcFile(Path As String) As NspcDisassembly
            Return FromSpcData(System.IO.File.ReadAllBytes(Path))
        End Function

        Public Shared Function FromSpcData(Data As Byte()) As NspcDisassembly
            Dim Result As New NspcDisassembly
            ' Data of exactly 0x10000 bytes is used as raw RAM. Data of 0x10100 bytes or more is
            ' treated as having a 0x100-byte header, and 64 KiB are copied from offset 0x100. Any
            ' other length, such as 0x10080 bytes, throws.
            If Data.Length = &H10000 Then
                Result.SpcRam = Data
            ElseIf Data.Length >= &H10100 Then
                Result.SpcRam = SubArray(Data, &H100, &H10000)
            Else
                Throw New Exception("Unexpected SPC data length")
            End If
            Result.DisassemblyType = DisassemblyTypes.Spc
            ' A VB array bound is the upper index, so &HFFFF gives 0x10000 entries, one per RAM
            ' byte.
            Result.SpcByteMap = New DataTypes(&HFFFF) {}
            Return Result
        End Function

#End Region

    End Class
End Namespace
