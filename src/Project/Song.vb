' Represents a song as an ordered play sequence of entries that reference the song's child sheets,
' plus an optional loop entry in that sequence. Every sequence edit goes through a method that
' keeps SequenceLoopIndex aimed at the same entry and then raises a content change. The project
' file stores each entry's sheet file index, and reading one back records only those indices. The
' export methods turn the parent collection into NSPC data, pick this song by its index in the
' collection, and emit SPC output. The copy methods differ: MakeDeepCopy copies scalar fields
' only, ShallowCopyFrom rebinds entries to this song's sheets, and MakeDeepCopy2 also copies the
' sheets and the sequence.
Imports SMME.SMDocument
Imports System.Text, System.IO, SMME.SM, SMME.NSPC, SMME.Formats, SMME.Snes, SMME.Misc

Namespace Project
    <System.Diagnostics.DebuggerDisplay("{Name}")>
    Public Class Song
        Inherits ProjectItem

        Public Overrides ReadOnly Property ItemType As ProjectItemTypes
            Get
                Return ProjectItemTypes.Song
            End Get
        End Property

        Public Overrides ReadOnly Property ItemIndex As Integer
            Get
                ' The export methods read -1 here as "not placed in a collection" and then do
                ' nothing.
                Return Collection.GetSongItemIndex(Me)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheet()
            Get
                ' Builds a new array on every access, keeping only sheet children in child order,
                ' so loops should read it once as GetSheetIndex does.
                Dim al As New List(Of Sheet)
                For Each itm In Children
                    If itm.ItemType = ProjectItemTypes.Sheet Then _
                        al.Add(itm)
                Next
                Return al.ToArray
            End Get
        End Property

        Protected Overrides ReadOnly Property ValidCreationTypes As ProjectItemCreationTypes()
            Get
                Return {ProjectItemCreationTypes.Deleted, ProjectItemCreationTypes.FromScratch, ProjectItemCreationTypes.Modified, ProjectItemCreationTypes.Unmodified}
            End Get
        End Property


        Public Property Sequence As New List(Of SequenceItem)
        ''' <summary>
        ''' -1 means no loop point. Any other value is a position in Sequence, which the insert and
        ''' delete methods shift to follow the same entry.
        ''' </summary>
        Public Property SequenceLoopIndex As Short = -1
        Public Property SequenceOriginalRomAddress As UInteger
        Public Property SequenceLength As UShort


        Public Overrides Sub WriteToProjectFile(ByVal bw As System.IO.BinaryWriter)
            CommonWriteToProjectFile(bw)

            ' The layout is the common header, a UInt16 entry count and an Int16 loop index, then
            ' per entry a type byte, the sheet's Int32 file index and, for PlaySheetN only, a
            ' play-count byte. ReadFromProjectFile must read in exactly this order.
            bw.Write(CUShort(Sequence.Count))
            bw.Write(SequenceLoopIndex)

            For i As Integer = 0 To Sequence.Count - 1
                Dim SeqItm As SequenceItem = Sequence(i)
                WriteByte(bw, SeqItm.Type)

                Select Case SeqItm.Type
                    Case SequenceItem.SequenceItemTypes.PlaySheet
                        bw.Write(SeqItm.Sheet.FileIndex)
                    Case SequenceItem.SequenceItemTypes.PlaySheetN
                        bw.Write(SeqItm.Sheet.FileIndex)
                        bw.Write(SeqItm.PlayTimes)
                    Case Else
                        ' Other entry types are rejected here, so the file never holds a record
                        ' the reader cannot parse.
                        Throw New NotImplementedException
                End Select
            Next
        End Sub

        Public Function GetSheetFromFileIndex(ByVal Index As Integer) As Sheet
            ' -1 marks a sheet with no file index, which can only be found by its ROM address. An
            ' index with no matching sheet returns Nothing.
            If Index = -1 Then
                Throw New ArgumentException("Sheet is not in project file. Must call GetSheetFromRomAddress.")
            End If

            For Each sht In Sheets
                If sht.FileIndex = Index Then Return sht
            Next
            Return Nothing
        End Function

        Public Function GetSheetFromRomAddress(ByVal Address As UInteger) As Sheet
            For Each sht In Sheets
                If sht.OriginalRomAddress = Address Then Return sht
            Next
            Return Nothing
        End Function

        Public Function GetSheetIndex(ByVal Sheet As Sheet) As Integer
            Dim Sheets = Me.Sheets

            For i = 0 To Sheets.Length - 1
                ' The match is on FullItemPath rather than reference, so a separate object
                ' standing for the same sheet still finds its position in Sheets order.
                If Sheets(i).FullItemPath = Sheet.FullItemPath Then Return i
            Next
            Return -1
        End Function

        Public Sub AddSequenceItem(ByVal Item As SequenceItem)
            Sequence.Add(Item)
            RaiseContentChanged()
        End Sub

        Public Sub AddSequenceRange(ByVal Range As IEnumerable(Of SequenceItem))
            Sequence.AddRange(Range)
            RaiseContentChanged()
        End Sub

        Public Sub InsertSequenceItem(ByVal Index As Integer, ByVal Item As SequenceItem)
            ' Worked example: with the loop at 3, inserting at 3 pushes the looped entry to 4, so
            ' the loop becomes 4, while inserting at 5 leaves it alone. With no loop (-1), no
            ' valid index is <= -1, so nothing changes.
            If Index <= SequenceLoopIndex Then _
                SequenceLoopIndex += 1
            Sequence.Insert(Index, Item)
            RaiseContentChanged()
        End Sub

        Public Sub DeleteSequenceItem(ByVal Index As Integer)
            ' Deleting the looped entry clears the loop. Deleting an earlier one shifts it down,
            ' so a loop at 4 becomes 3 after deleting index 1.
            If Index = SequenceLoopIndex Then
                SequenceLoopIndex = -1
            ElseIf Index < SequenceLoopIndex Then
                SequenceLoopIndex -= 1
            End If

            Sequence.RemoveAt(Index)
            RaiseContentChanged()
        End Sub

        Public Sub DeleteSequenceItems(ByVal Indices As Integer())
            Dim il As New List(Of Integer)(Indices)
            ' The indices are sorted ascending and then deleted from highest to lowest, so each
            ' removal leaves the lower indices still valid: {3,1} deletes 3, then 1. A repeated
            ' index removes two different entries, because the second call hits the entry that
            ' moved down into that slot.
            il.Sort()

            Dim idx As Integer
            For i = 1 To il.Count
                idx = il.Count - i
                DeleteSequenceItem(il(idx))
            Next
            RaiseContentChanged()
        End Sub

        Public Sub ClearSequence()
            ' The loop is cleared first, because it cannot point into an empty sequence.
            SequenceLoopIndex = -1
            Sequence.Clear()
            RaiseContentChanged()
        End Sub

        Public Sub SetSequenceLoopIndex(ByVal Index As Integer)
            SequenceLoopIndex = Index
            RaiseContentChanged()
        End Sub


        Public Function ExportSpcData() As Byte()
            ' PreExport runs before the membership checks, so it runs even when nothing is
            ' exported.
            Project.PreExport()

            If ItemIndex = -1 Then Return Nothing
            Dim c = Collection : If c Is Nothing Then Return Nothing

            Dim SpcNData As NspcData
            ' The collection's LoROM address is converted to a file offset, and the whole
            ' collection is converted with this song selected by ItemIndex.
            Dim sAddr As UInteger = Snes.SnesRom.LoROMToOffset(c.OriginalRomAddress)
            SpcNData = c.ToNspcData(sAddr, ItemIndex, False, Nothing)

            Return Converter.ToSpcMemFile(SpcNData, 0)
        End Function

        Public Sub ExportSpcFile(ByVal SavePath As String)
            ' This follows the same path as ExportSpcData but writes an SPC file instead of
            ' returning the memory image.
            Project.PreExport()

            If ItemIndex = -1 Then Exit Sub
            Dim c = Collection : If c Is Nothing Then Exit Sub
            Dim SpcNData As NspcData
            Dim sAddr As UInteger = Snes.SnesRom.LoROMToOffset(c.OriginalRomAddress)
            SpcNData = c.ToNspcData(sAddr, ItemIndex, False, Nothing)
            Converter.ToSpcFile(SpcNData, SavePath, 0)
        End Sub

        Public Sub ExportSpcFile_AutoEvents(ByVal SavePath As String)
            ' Events are added to a deep copy of the whole project, found through matching item
            ' paths, rather than to this project. The copy's ExportSpcFile then runs PreExport on
            ' the copy.
            Dim Copy = Project.MakeDeepCopy2(True)
            Dim copyColl = DirectCast(Copy.ItemByPath(Collection.FullItemPath), Collection)
            Dim copySong = DirectCast(Copy.ItemByPath(FullItemPath), Song)
            If copyColl Is Nothing Then Throw New Exception("Collection copy not found")
            If copySong Is Nothing Then Throw New Exception("Song copy not found")

            Copy.AutoAddEvents()
            copySong.ExportSpcFile(SavePath)
        End Sub

        Public Sub ExportSpcFile_Common(ByVal SavePath As String)
            If ItemIndex = -1 Then Exit Sub
            Dim c = Collection : If c Is Nothing Then Exit Sub
            ' This works only for common collections. It converts entry 0 from the base ROM file
            ' on disk, not this project's data, and selects the song as ItemIndex + 1.
            If c.IsCommon = False Then Exit Sub

            Dim path = Project.BaseRomPath
            Dim rom As New SmRom(path)
            Dim SpcNData = Converter.ToNspcDataByIndex(rom, 0)
            Converter.ToSpcFile(SpcNData, SavePath, ItemIndex + 1)
        End Sub

        Public Function ExportSpcDataNoPreExport() As Byte()
            ' This matches ExportSpcData without PreExport, so the caller must make sure the data
            ' is already prepared.
            If ItemIndex = -1 Then Return Nothing
            Dim c = Collection : If c Is Nothing Then Return Nothing

            Dim SpcNData As NspcData
            Dim sAddr As UInteger = Snes.SnesRom.LoROMToOffset(c.OriginalRomAddress)
            SpcNData = c.ToNspcData(sAddr, ItemIndex, False, Nothing)

            Return Converter.ToSpcMemFile(SpcNData, 0)
        End Function

        Public Function GetAvailableSheetName() As String
            Dim takenNames As New List(Of String)
            For Each sht In Sheets
                takenNames.Add(sht.Name)
            Next

            ' Returns the first free name from "Sheet 1" to "Sheet 99", compared case-sensitively
            ' against existing sheet names, or Nothing when all 99 are taken.
            For i = 1 To 99
                Dim nm = "Sheet " & i.ToString
                If takenNames.Contains(nm) = False Then Return nm
            Next
            Return Nothing
        End Function

        Public Sub AddNewSheet(ByVal Name As String)
            Dim Sht As New Sheet
            With Sht
                .Name = Name
                .OriginalName = Name
                .Creation = ProjectItemCreationTypes.FromScratch
                .ParentItem = Me
                .Project = Project

                .SetDefaults()
            End With

            ' The sheet is keyed by its name, the same key DeleteSheet later removes.
            ChildDict.Add(Sht.Name, Sht)

            If Project IsNot Nothing Then
                Project.RaiseItemAdded(Me, Sht, True)
            End If
        End Sub


        Public Sub DeleteSheet(ByVal sht As Sheet, Optional IncludeChildren As Boolean = True)
            ' Deleting an already-deleted sheet is a no-op. Otherwise sequence entries that play
            ' the sheet are removed first.
            If sht.Creation = ProjectItemCreationTypes.Deleted Then Exit Sub
            DeleteSheetRefs(sht)
            If sht.Creation = ProjectItemCreationTypes.FromScratch Then
                ' A sheet made from scratch is removed outright. Other sheets stay as children but
                ' are marked Deleted, optionally after their patterns are deleted.
                ChildDict.Remove(sht.Name)
            Else
                If IncludeChildren = True Then
                    For Each pat In sht.Patterns
                        sht.DeletePattern(pat)
                    Next
                End If

                sht.Creation = ProjectItemCreationTypes.Deleted
            End If

            If Project IsNot Nothing Then
                Project.RaiseItemRemoved(Me, sht, True)
            End If
        End Sub

        Public Sub DeleteSheetRefs(ByVal sht As Sheet)
            Dim il As New List(Of Integer)
            For i = 0 To Sequence.Count - 1
                Dim seq = Sequence(i)
                ' Entries are matched by sheet name, not by reference, and the matches are removed
                ' in one batch so the loop index stays consistent.
                If seq.Sheet.Name = sht.Name Then il.Add(i)
            Next
            DeleteSequenceItems(il.ToArray)
        End Sub

        Public Function GetGlobalStartEvents() As [Event]()
            ' Global start events come from the first sheet in play order, and an empty sequence
            ' yields an empty array.
            If Sequence.Count = 0 Then Return {}

            Dim sht As Sheet = Sequence(0).Sheet
            Return sht.GetGlobalStartEvents()
        End Function

        Public Function GetInitialTempo() As Byte
            ' This requires at least one sequence entry. It scans every pattern of the first sheet
            ' for a Tempo event at tick 0 and returns its low byte, or 64 when there is none.
            Dim sht As Sheet = Sequence(0).Sheet
            For Each pat In sht.Patterns
                For Each evt In pat.GetEventsAtTick(0)
                    If evt.EventType = EventTypes.Tempo Then Return evt.Param1 And &HFF
                Next
            Next

            Return 64
        End Function

        Protected Overrides Function GetPropBag() As Object()
            Dim bag As New List(Of Object)(MyBase.GetPropBag)
            bag.Add(SequenceLoopIndex)
            bag.Add(SequenceOriginalRomAddress)
            bag.Add(SequenceLength)
            ' ItemIndex is computed from the collection at call time rather than stored on the
            ' song.
            bag.Add(ItemIndex)
            Return bag.ToArray
        End Function

        Protected Friend Overrides Function MakeDeepCopy() As ProjectItem
            ' Only scalar fields are copied, so the copy starts with an empty Sequence and no
            ' sheet bindings.
            Dim itm As New Song
            DeepCopyBasePropsTo(itm)
            itm.SequenceLoopIndex = SequenceLoopIndex
            itm.SequenceOriginalRomAddress = SequenceOriginalRomAddress
            itm.SequenceLength = SequenceLength
            Return itm
        End Function

        Protected Friend Overrides Sub ShallowCopyFrom(ByVal Item As ProjectItem)
            ShallowCopyBasePropsFrom(Item)
            With DirectCast(Item, Song)
                SequenceLoopIndex = .SequenceLoopIndex
                SequenceOriginalRomAddress = .SequenceOriginalRomAddress
                SequenceLength = .SequenceLength
                If .Sequence IsNot Nothing Then
                    Sequence = New List(Of SequenceItem)
                    ' Each copied entry is rebound to this song's own sheet with the same
                    ' OriginalRomAddress, and entries with no such sheet are dropped. The sheets
                    ' must therefore already be children before this runs.
                    For Each sqi As SequenceItem In .Sequence
                        Dim nsq As SequenceItem = sqi.MakeCopy
                        Dim sht As Sheet = sqi.Sheet
                        Dim newsht As Sheet = Nothing
                        For Each nw In Sheets
                            If nw.OriginalRomAddress = sht.OriginalRomAddress Then
                                nsq.Sheet = nw
                                Sequence.Add(nsq)
                                Exit For
                            End If
                        Next
                    Next
                Else
                    Sequence = Nothing
                End If
            End With
        End Sub


        Public Function MakeDeepCopy2(ByVal Project As Project, ByVal Collection As Collection) As Song
            Dim nsng As New Song
            DeepCopyBasePropsTo2(nsng)

            With nsng
                .Project = Project
                .ParentItem = Collection
                .ParentFileIndex = Collection.ParentFileIndex

                .SequenceLength = _SequenceLength
                .SequenceLoopIndex = _SequenceLoopIndex
                .SequenceOriginalRomAddress = _SequenceOriginalRomAddress

                ' Each sheet is copied into the new song under the given project, and its file
                ' index is recorded alongside it.
                For Each sht In Sheets
                    Dim nsht = sht.MakeDeepCopy2(Project, nsng)
                    .ChildDict.Add(nsht.Name, nsht)
                    .ChildFileIndices.Add(nsht.FileIndex)
                Next

                For Each seq In _Sequence
                    Dim nseq As SequenceItem = seq.MakeDeepCopy2
                    .Sequence.Add(nseq)
                Next
            End With

            Return nsng
        End Function

        Public Shared Function ReadFromProjectFile(ByVal br As System.IO.BinaryReader) As Song
            Dim ns As New Song
            ns.CommonReadFromProjectFile(br)

            Dim SequenceCount As UShort = br.ReadUInt16
            ns.SequenceLoopIndex = br.ReadInt16

            For i As Integer = 0 To SequenceCount - 1
                Dim SeqItm As New SequenceItem
                ' The fields are read in the same order WriteToProjectFile writes them, and each
                ' entry records only its sheet's file index rather than a Sheet object.
                SeqItm.Type = br.ReadByte

                Select Case SeqItm.Type
                    Case SequenceItem.SequenceItemTypes.PlaySheet
                        SeqItm.SheetFileIndex = br.ReadInt32
                    Case SequenceItem.SequenceItemTypes.PlaySheetN
                        SeqItm.SheetFileIndex = br.ReadInt32
                        SeqItm.PlayTimes = br.ReadByte
                    Case Else
                        Throw New NotImplementedException
                End Select

                ns.Sequence.Add(SeqItm)
            Next

            Return ns
        End Function

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace
