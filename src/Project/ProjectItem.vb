' Models one node of a project tree. Each item has a name, an optional parent, a name-keyed
' dictionary of children, a creation state such as unmodified, modified, from scratch or deleted,
' and origin data from the base ROM. Paths are built by joining names upward with backslashes, and
' the equality operators compare those paths rather than references. Subclasses supply the item
' type, the allowed creation states and the copy routines, while file I/O, renaming and reordering
' shared by all items live here. Reverting rebuilds an item and its subtree from the matching item
' in the project's base project, found by walking the original path.
Imports System.IO
Imports SMME.Controls
Imports SMME.Exceptions
Imports SMME.Interfaces

Namespace Project
Public MustInherit Class ProjectItem
    Protected _Name As String
    ''' <summary>
    ''' Empty until set. On first read, the OriginalName getter fills it from the current name, so
    ''' an item made from scratch takes its name at that moment as its original one.
    ''' </summary>
    Private _OriginalName As String
    Private _Project As Project
    Private _ParentItem As ProjectItem
    ''' <summary>
    ''' Keyed by each child's Name. Rename and RevertToBaseRom re-key the parent's entry so that key
    ''' and name stay equal. The enumeration order of this dictionary is the child order seen by
    ''' Children, GetChildDictIndex and SwapChildOrder.
    ''' </summary>
    Private _ChildDict As Dictionary(Of String, ProjectItem)
    Protected _Creation As ProjectItemCreationTypes
    ''' <summary>
    ''' The four Original ROM/SPC fields use -1 for "not from the ROM", the value the constructor
    ''' sets. OriginalRomOffset checks for it.
    ''' </summary>
    Private _OriginalRomAddress As Int32
    Private _OriginalRomLength As Int32
    Private _OriginalSpcAddress As Int32
    Private _OriginalSpcLength As Int32
    ''' <summary>
    ''' FileIndex, ParentFileIndex and ChildFileIndices link items in the project file by index
    ''' rather than by reference. They start at -1 or as an empty list.
    ''' </summary>
    Private _FileIndex As Int32
    Private _ParentFileIndex As Int32
    Private _ChildFileIndices As List(Of Int32)
    Private _TreeViewItem As TreeNode
    Private _UniqueId As Int32

    ''' <summary>
    ''' Shared by every subclass. Each constructor takes the current value and increments it, so ids
    ''' start at 1 and grow by one per instance created in the process.
    ''' </summary>
    Private Shared UniqueIdCounter As Int32 = 1

    Private _IsReadOnly As Boolean

    Private _WrittenFromCommon As Boolean

    Private _ShouldPreserve As Boolean

    Private _ItemNotes As String

    ''' <summary>
    ''' Checked by the Creation setter, which throws for anything not listed. RaiseContentChanged
    ''' also checks it and promotes an item to Modified only when that state is listed.
    ''' </summary>
    Protected MustOverride ReadOnly Property ValidCreationTypes() As ProjectItemCreationTypes()

    Public MustOverride ReadOnly Property ItemType() As ProjectItemTypes

    Public MustOverride ReadOnly Property ItemIndex() As Int32

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            If SetWithDiff(_Name, value) Then
                With Project
                End With
            End If
        End Set
    End Property

    Public Property OriginalName() As String
        Get
            If String.IsNullOrEmpty(_OriginalName) Then
                ' to allow things created from scratch to have we/the user come up with the original name
                _OriginalName = _Name
            End If
            Return _OriginalName
        End Get
        Set(ByVal value As String)
            _OriginalName = value
        End Set
    End Property

    ''' <summary>
    ''' The project's name replaces the first path segment, or the segment after a leading backslash
    ''' if there is one. Example: with a project named "Mine", "\Base\Music\Song1" splits into "",
    ''' "Base", "Music", "Song1", StartIndex is 1, and the result is "\Mine\Music\Song1". Without
    ''' the leading backslash, "Base\Music" becomes "Mine\Music". As the default property, this is
    ''' what Project(Path) in ItemByPath invokes on the project object.
    ''' </summary>
    Default Public ReadOnly Property AdjustPath(ByVal Path As String) As String
        Get
            ' given a path relative to the project's BaseProject, adjust it to be relative to that of
            ' the parent project
            If Project Is Nothing Then Return Path
            Dim Pts() As String = Path.Split("\".ToCharArray)
            Dim StartIndex As Int32
            If Path.StartsWith("\") Then StartIndex = 1 Else StartIndex = 0
            If Pts.Length > StartIndex Then Pts(StartIndex) = Project.Name
            Dim S As String = String.Join("\", Pts)
            Return S
        End Get
    End Property

    Public ReadOnly Property Escaped(ByVal Path As String) As String
        Get
            Return EscapeFullItemPath(Path, Project)
        End Get
    End Property

    Public ReadOnly Property Unescaped(ByVal Path As String) As String
        Get
            Return UnescapeFullItemPath(Path, Project)
        End Get
    End Property

    Public ReadOnly Property ParentProjectItemPath() As String
        Get
            If ParentItem Is Nothing Then Return ""
            Return ParentItem.FullItemPath
        End Get
    End Property

    Public ReadOnly Property ParentOriginalProjectItemPath() As String
        Get
            If ParentItem Is Nothing Then Return ""
            Return ParentItem.FullOriginalItemPath
        End Get
    End Property

    ''' <summary>
    ''' Built recursively from the root. A root item "P" has no parent, so its path is "" + "\" +
    ''' "P" = "\P", and its child "Music" gets "\P\Music". The = and &lt;&gt; operators compare
    ''' items by this string.
    ''' </summary>
    Public ReadOnly Property FullItemPath() As String
        Get
            Return ParentProjectItemPath + "\" + _Name
        End Get
    End Property

    ''' <summary>
    ''' Same recursion over OriginalName, which falls back to the current name when none was stored.
    ''' FindBaseItem uses this path to locate the item in the base project.
    ''' </summary>
    Public ReadOnly Property FullOriginalItemPath() As String
        Get
            Return ParentOriginalProjectItemPath + "\" + OriginalName
        End Get
    End Property

    Public ReadOnly Property FullTreePath() As String
        Get
            ' Instruments, sound files and the song family get a category folder inserted after
            ' the second segment. Example: "\P\Music\Theme" splits into P, Music, Theme, and
            ' NewPts has one extra slot, giving P, Music, Songs, Theme, so the result is
            ' "\P\Music\Songs\Theme". The path needs at least two segments, because Pts(1) is read
            ' unconditionally. Other item types return FullItemPath unchanged.
            Select Case ItemType
                Case ProjectItemTypes.Instrument, ProjectItemTypes.Pattern, ProjectItemTypes.Sheet, _
                     ProjectItemTypes.Song, ProjectItemTypes.SoundFile
                    Dim ItemName As String
                    Dim Pts() As String = FullItemPath.Split("\".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    Dim NewPts(Pts.Count) As String
                    Select Case ItemType
                        Case ProjectItemTypes.Instrument
                            ItemName = "Instruments"
                        Case ProjectItemTypes.SoundFile
                            ItemName = "Sound Files"
                        Case ProjectItemTypes.Pattern, ProjectItemTypes.Song, ProjectItemTypes.Sheet
                            ItemName = "Songs"
                        Case Else
                            Throw New NotSupportedException("???")
                    End Select
                    NewPts(0) = Pts(0)
                    NewPts(1) = Pts(1)
                    NewPts(2) = ItemName
                    For Index As Int32 = 2 To Pts.Length - 1
                        NewPts(Index + 1) = Pts(Index)
                    Next
                    Return "\" + String.Join("\", NewPts)

                Case Else
                    Return FullItemPath
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Same category-folder mapping as FullTreePath, applied to FullOriginalItemPath instead.
    ''' </summary>
    Public ReadOnly Property FullOriginalTreePath() As String
        Get
            Select Case ItemType
                Case ProjectItemTypes.Instrument, ProjectItemTypes.Pattern, ProjectItemTypes.Sheet, _
                     ProjectItemTypes.Song, ProjectItemTypes.SoundFile
                    Dim ItemName As String
                    Dim Pts() As String = FullOriginalItemPath.Split("\".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    Dim NewPts(Pts.Count) As String
                    Select Case ItemType
                        Case ProjectItemTypes.Instrument
                            ItemName = "Instruments"
                        Case ProjectItemTypes.SoundFile
                            ItemName = "Sound Files"
                        Case ProjectItemTypes.Pattern, ProjectItemTypes.Song, ProjectItemTypes.Sheet
                            ItemName = "Songs"
                        Case Else
                            Throw New NotSupportedException("???")
                    End Select
                    NewPts(0) = Pts(0)
                    NewPts(1) = Pts(1)
                    NewPts(2) = ItemName
                    For Index As Int32 = 2 To Pts.Length - 1
                        NewPts(Index + 1) = Pts(Index)
                    Next
                    Return "\" + String.Join("\", NewPts)

                Case Else
                    Return FullOriginalItemPath
            End Select
        End Get
    End Property

    Public Overridable Property Project() As Project
        Get
            Return _Project
        End Get
        Set(ByVal value As Project)
            _Project = value
        End Set
    End Property

    Public Property ParentItem() As ProjectItem
        Get
            Return _ParentItem
        End Get
        Set(ByVal value As ProjectItem)
            _ParentItem = value
        End Set
    End Property

    Public Property ChildDict() As Dictionary(Of String, ProjectItem)
        Get
            Return _ChildDict
        End Get
        Set(ByVal value As Dictionary(Of String, ProjectItem))
            _ChildDict = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new array, so callers such as SwapChildOrder can clear and refill ChildDict while
    ''' still holding the old child list.
    ''' </summary>
    Public ReadOnly Property Children() As ProjectItem()
        Get
            Return ChildDict.Values.ToArray()
        End Get
    End Property

    Public ReadOnly Property ChildByName(ByVal Name As String) As ProjectItem
        Get
            ' Exact key lookup in ChildDict. A missing name yields Nothing rather than an
            ' exception.
            If ChildDict.ContainsKey(Name) Then Return ChildDict(Name) Else Return Nothing
        End Get
    End Property

    Public ReadOnly Property ChildByPath(ByVal Path As String) As ProjectItem
        Get
            ' this currently grabs only the first matching item, right?
            Path = AdjustPath(Path)
            ' After AdjustPath, each segment is looked up in turn starting from Me. The walk
            ' returns Nothing as soon as a segment has no matching child. Unlike ItemByPath, this
            ' follows names one level at a time instead of comparing full paths.
            Dim Pts() As String = Path.Split("\".ToCharArray)
            Dim Curr As ProjectItem = Me
            For Index As Int32 = 0 To Pts.Length - 1
                If Curr Is Nothing Then Return Nothing
                Curr = Curr.ChildByName(Pts(Index))
            Next
            Return Curr
        End Get
    End Property

    Public Property Creation() As ProjectItemCreationTypes
        Get
            Return _Creation
        End Get
        Set(ByVal value As ProjectItemCreationTypes)
            ' The value is first checked against the subclass's ValidCreationTypes.
            ' ctlProjectTreeView.ApplyCreationFlag runs only when SetWithDiff reports a change and
            ' the item has a tree node. CommonReadFromProjectFile sets Creation through here, so
            ' reading throws if the stored value is not allowed for the subclass.
            If IsValidCreationType(value) Then
                If SetWithDiff(_Creation, value) Then
                    If TreeViewItem IsNot Nothing Then
                        ctlProjectTreeView.ApplyCreationFlag(TreeViewItem, value)
                    End If
                End If
            Else
                Throw New Exception("Invalid creation type")
            End If
        End Set
    End Property

    Public Property OriginalRomAddress() As Int32
        Get
            Return _OriginalRomAddress
        End Get
        Set(ByVal value As Int32)
            _OriginalRomAddress = value
        End Set
    End Property

    Public ReadOnly Property OriginalRomOffset As Int32
        Get
            If _OriginalRomAddress = -1 Then Return -1
            ' -1 means the item has no ROM origin and is passed through unchanged. Any other value
            ' is treated as a SNES LoROM address and converted to a file offset.
            Return CInt(Snes.SnesRom.LoROMToOffset(CUInt(_OriginalRomAddress)))
        End Get
    End Property

    Public Property OriginalRomLength() As Int32
        Get
            Return _OriginalRomLength
        End Get
        Set(ByVal value As Int32)
            _OriginalRomLength = value
        End Set
    End Property

    Public Property OriginalSpcAddress() As Int32
        Get
            Return _OriginalSpcAddress
        End Get
        Set(ByVal value As Int32)
            _OriginalSpcAddress = value
        End Set
    End Property

    Public Property OriginalSpcLength() As Int32
        Get
            Return _OriginalSpcLength
        End Get
        Set(ByVal value As Int32)
            _OriginalSpcLength = value
        End Set
    End Property

    Public Property FileIndex() As Int32
        Get
            Return _FileIndex
        End Get
        Set(ByVal value As Int32)
            _FileIndex = value
        End Set
    End Property

    Public Property ParentFileIndex() As Int32
        Get
            Return _ParentFileIndex
        End Get
        Set(ByVal value As Int32)
            _ParentFileIndex = value
        End Set
    End Property

    Public Property ChildFileIndices() As List(Of Int32)
        Get
            Return _ChildFileIndices
        End Get
        Set(ByVal value As List(Of Int32))
            _ChildFileIndices = value
        End Set
    End Property

    Public Property TreeViewItem() As TreeNode
        Get
            Return _TreeViewItem
        End Get
        Set(ByVal value As TreeNode)
            _TreeViewItem = value
        End Set
    End Property

    Public ReadOnly Property Collection() As Collection
        Get
            ' this is used to find the collection of any arbitrary item by finding the closest ancestor that's a collection
            Dim I As ProjectItem = Me
            ' Me itself counts as a candidate. The walk yields Nothing once it passes the root, or
            ' when an item's full path equals its parent's.
            Do
                If I Is Nothing Then Return Nothing
                If I.ParentItem IsNot Nothing AndAlso I.FullItemPath = I.ParentItem.FullItemPath Then Return Nothing
                If I.ItemType = ProjectItemTypes.Collection Then Return DirectCast(I, Collection)
                I = I.ParentItem
            Loop
        End Get
    End Property

    Public Property UniqueId() As Int32
        Get
            Return _UniqueId
        End Get
        Set(ByVal value As Int32)
            _UniqueId = value
        End Set
    End Property

    Public ReadOnly Property ItemByPath(ByVal Path As String) As ProjectItem
        Get
            Dim NewPath As String
            ' The path is first passed through the project's default AdjustPath. It is then
            ' matched against full item paths anywhere in this subtree.
            If Project IsNot Nothing Then NewPath = Project(Path) Else NewPath = Path
            Return GetChildByPath(Me, NewPath)
        End Get
    End Property

    ''' <summary>
    ''' Depth-first and pre-order, following the dictionary order at each level: the item itself is
    ''' compared before its children, and the first match wins. In the worst case every item of the
    ''' subtree is visited.
    ''' </summary>
    Private Function GetChildByPath(ByVal Item As ProjectItem, ByVal Path As String) As ProjectItem
        DOCL(String.Format("{0} - {1}", Path, Item.FullItemPath), TraceCategories.Project)
        ' recursively iterate through our items and find an item with the given path
        If Item.FullItemPath = Path Then Return Item

        For Each Child As ProjectItem In Item.Children
            Dim CheckItem As ProjectItem = GetChildByPath(Child, Path)
            If CheckItem IsNot Nothing Then Return CheckItem
        Next

        Return Nothing
    End Function

    Public Property IsReadOnly() As Boolean
        Get
            Return _IsReadOnly
        End Get
        Set(ByVal value As Boolean)
            _IsReadOnly = value
        End Set
    End Property

    ' better name?? something to indicate that it wasn't modified at all...
    Public ReadOnly Property IsCompletelyUnmodified() As Boolean
        Get
            ' True only if this item and every descendant are Unmodified. The recursion stops at
            ' the first item that is not.
            If Creation <> ProjectItemCreationTypes.Unmodified Then Return False
            For Each I As ProjectItem In Children
                If Not I.IsCompletelyUnmodified Then Return False
            Next
            Return True
        End Get
    End Property

    Public ReadOnly Property IsRevertable() As Boolean
        Get
            ' True if this item or any descendant is Deleted or Modified. FromScratch items alone
            ' do not make an item revertable.
            If Creation = ProjectItemCreationTypes.Deleted OrElse _
               Creation = ProjectItemCreationTypes.Modified Then Return True

            For Each I As ProjectItem In Children
                If I.IsRevertable Then Return True
            Next

            Return False
        End Get
    End Property

    Public ReadOnly Property IsCommonItem() As Boolean
        Get
            ' False for items that have no Collection ancestor.
            Return Collection IsNot Nothing AndAlso Collection.IsCommon
        End Get
    End Property

    Public Property WrittenFromCommon() As Boolean
        Get
            Return _WrittenFromCommon
        End Get
        Set(ByVal value As Boolean)
            _WrittenFromCommon = value
        End Set
    End Property

    Public Property ShouldPreserve() As Boolean
        Get
            Return _ShouldPreserve
        End Get
        Set(ByVal value As Boolean)
            _ShouldPreserve = value
        End Set
    End Property

    Public Property ItemNotes() As String
        Get
            Return _ItemNotes
        End Get
        Set(ByVal value As String)
            _ItemNotes = value
        End Set
    End Property

    Public ReadOnly Property AllDescendants() As List(Of ProjectItem)
        Get
            ' Builds a pre-order list recursively. For children A (which has child A1) and B, the
            ' result is A, A1, B. Me is not included.
            Dim Items As New List(Of ProjectItem)
            For Each I As ProjectItem In Children
                Items.Add(I)
                Items.AddRange(I.AllDescendants)
            Next
            Return Items
        End Get
    End Property

    Public Sub New()
        UniqueId = UniqueIdCounter
        UniqueIdCounter += 1

        ' -1 marks the file indices and the ROM/SPC origin values as not set.
        FileIndex = -1
        ParentFileIndex = -1
        ChildFileIndices = New List(Of Int32)
        ChildDict = New Dictionary(Of String, ProjectItem)
        OriginalRomAddress = -1
        OriginalRomLength = -1
        OriginalSpcAddress = -1
        OriginalSpcLength = -1

        Name = Nothing
        _Project = Nothing
        ParentItem = Nothing
        ShouldPreserve = False
        ItemNotes = ""
        ' ItemType is the subclass's override, called here from the base constructor before the
        ' subclass constructor body runs, so overrides must not depend on subclass state. A
        ' project starts as FromScratch and every other item as Unmodified. _Creation is assigned
        ' directly, which skips the validity check and tree update of the Creation setter.
        If ItemType = ProjectItemTypes.Project Then
            _Creation = ProjectItemCreationTypes.FromScratch
        Else
            _Creation = ProjectItemCreationTypes.Unmodified
        End If
    End Sub

    ''' <summary>
    ''' This should be called by subclasses to write the rest of the contents of the item
    ''' </summary>
    ''' <param name="bw">The output stream to write to</param>
    ''' <remarks></remarks>
    Public Sub CommonWriteToProjectFile(ByVal bw As BinaryWriter)
        ' Layout for non-project items: a type byte, then FileIndex, OriginalRomAddress,
        ' OriginalRomLength and ParentFileIndex, each as an Int32. A project writes none of these,
        ' so the reader must already know whether it is reading a project. The SPC address and
        ' length are not written.
        If ItemType <> ProjectItemTypes.Project Then
            bw.Write(CByte(ItemType))
            bw.Write(FileIndex)
            bw.Write(OriginalRomAddress)
            bw.Write(OriginalRomLength)
            bw.Write(ParentFileIndex)
        End If
        ' Count-prefixed list of child file indices, each an Int32.
        bw.Write(ChildFileIndices.Count)
        For Index As Int32 = 0 To ChildFileIndices.Count - 1
            bw.Write(ChildFileIndices(Index))
        Next
        ' Creation as one byte, ShouldPreserve as a Boolean, then three length-prefixed strings.
        ' BinaryWriter.Write(String) throws on Nothing, so ItemNotes and Name must be set.
        ' OriginalName falls back to Name.
        bw.Write(CByte(Creation))
        bw.Write(ShouldPreserve)
        bw.Write(ItemNotes)
        bw.Write(Name)
        bw.Write(OriginalName)
    End Sub

    ''' <summary>
    ''' This should be called by subclasses to read the rest of the contents of the item
    ''' </summary>
    ''' <param name="br">The input stream to read from</param>
    ''' <remarks></remarks>
    Public Sub CommonReadFromProjectFile(ByVal br As BinaryReader)
        ' Mirrors CommonWriteToProjectFile except for the type byte. The caller must already have
        ' consumed that byte to pick the subclass, as ReadObjectFromProjectFile does. The field
        ' order must stay in step with the writer.
        If ItemType <> ProjectItemTypes.Project Then
            FileIndex = br.ReadInt32()
            OriginalRomAddress = br.ReadInt32()
            OriginalRomLength = br.ReadInt32()
            ParentFileIndex = br.ReadInt32()
        End If
        Dim NumChildFiles As Int32 = br.ReadInt32()
        ' Replaces the list rather than appending to the one the constructor created.
        ChildFileIndices = New List(Of Int32)
        For Index As Int32 = 0 To NumChildFiles - 1
            ChildFileIndices.Add(br.ReadInt32())
        Next
        ' The byte is widened to ProjectItemCreationTypes and goes through the validating Creation
        ' setter.
        Creation = br.ReadByte()
        ShouldPreserve = br.ReadBoolean()
        ItemNotes = br.ReadString()
        Name = br.ReadString()
        ' NOTE: see note in ProjectReader.ReadProject()
        OriginalName = br.ReadString()
    End Sub

    Private Function IsValidCreationType(ByVal ct As ProjectItemCreationTypes) As Boolean
        Return ValidCreationTypes.Contains(ct)
    End Function

    Public Sub RaiseContentChanged()
        ' Does nothing until the item belongs to a loaded project, so changes made during loading
        ' leave Creation alone. Only Unmodified is promoted to Modified, and only if the subclass
        ' allows Modified. FromScratch and Deleted stay as they are. The project is then notified
        ' with this item.
        If Project Is Nothing Then Exit Sub
        If Not Project.IsLoaded Then Exit Sub
        If Creation = ProjectItemCreationTypes.Unmodified AndAlso _
           (ValidCreationTypes.Contains(ProjectItemCreationTypes.Modified)) Then
            Creation = ProjectItemCreationTypes.Modified
        End If
        Project.RaiseContentChanged(Me, True)
    End Sub

    ' automate the casting of each member using reflection?
    Public MustOverride Sub WriteToProjectFile(ByVal bw As BinaryWriter)

    ' then just write code to copy objects back precisely
    ' the second param being the new parent object
    ' and return the object, which should ideally have nothing to do with the original object at all
    ' (except in content)
    ' should clone ALL properties -- certainly Name, FileIndex, ParentFileIndex, etc...
    Protected Friend MustOverride Function MakeDeepCopy() As ProjectItem

    Protected Friend MustOverride Sub ShallowCopyFrom(ByVal Item As ProjectItem)

    Public Function GetChildrenOfType(Of T As ProjectItem)() As T()
        ' Keeps the children for which IsObjectExactType(Of T) holds, in ChildDict order. An item
        ' with no such children yields an empty array.
        Dim L As New List(Of T)
        For Each I As ProjectItem In ChildDict.Values
            If IsObjectExactType(Of T)(I) Then L.Add(I)
        Next
        Return L.ToArray()
    End Function

    Public Sub Rename(ByVal Name As String)
        Rename(Name, False)
    End Sub

    Public Sub Rename(ByVal Name As String, ByVal UpdateTreeView As Boolean)
        Dim me2 = Me
        ' Backslash is rejected because it separates segments in every path. The sibling check
        ' runs first. The parent's dictionary is then re-keyed while Me.Name still holds the old
        ' key; setting Name before ChangeKey would look up the wrong key. Renaming a project also
        ' sets its NameSet flag. The tree node text changes only when requested and the project is
        ' loaded. Finally the item is marked as changed.
        If Name.Contains("\") Then Throw New InvalidNameException()
        If Not IsNameAvailable(Name) Then Throw New NamingConflictException()
        If ParentItem IsNot Nothing Then
            With ParentItem
                ChangeKey(.ChildDict, Me.Name, Name)
            End With
        End If
        Me.Name = Name
        If ItemType = ProjectItemTypes.Project Then
            DirectCast(me2, Project).NameSet = True
        End If
        If UpdateTreeView AndAlso
           Project IsNot Nothing AndAlso Project.IsLoaded AndAlso
           TreeViewItem IsNot Nothing Then
            TreeViewItem.Text = Me.Name
        End If
        RaiseContentChanged()
    End Sub

    Public Function IsItemADescendant(ByVal Item As ProjectItem) As Boolean
        ' Builds the full descendant list on every call and searches it. Nothing yields False.
        If Item Is Nothing Then Return False
        If Not IsObjectExactTypeOrInheritedFromType(Of ProjectItem)(Item) Then Return False

        Return AllDescendants.Contains(Item)
    End Function

    Public Overridable Sub SetDefaults()
    End Sub

    Public Function IsNameAvailable(ByVal Name As String) As Boolean
        ' A root item accepts any name, and keeping the current name is allowed. Otherwise the
        ' name must not already be a key among the parent's children. Keys are compared with
        ' ChildDict's comparer, which the constructor leaves as the default case-sensitive one.
        If ParentItem Is Nothing Then Return True
        If Me.Name = Name Then Return True
        Return Not ParentItem.ChildDict.ContainsKey(Name)
    End Function

    Public Sub SwapChildOrder(ByVal Item1 As ProjectItem, ByVal Item2 As ProjectItem)
        ' Swaps the positions of two children by clearing ChildDict and re-adding every child in
        ' the new order. This relies on ChildDict enumerating in insertion order after Clear.
        ' Example: with children A, B, C, D, Item1 = B and Item2 = D, Index1 is 1 and Index2 is 3,
        ' so the rebuilt order is A, D, C, B. Matches use the path-comparing = operator. If either
        ' item is not a child, nothing changes and no event is raised.
        Dim Index1 As Int32 = -1, Index2 As Int32 = -1, FoundCount As Int32 = 0
        Dim Children() As ProjectItem = Me.Children

        For Index As Int32 = 0 To Children.Length - 1
            If (Children(Index) = Item1) OrElse (Children(Index) = Item2) Then
                If Children(Index) = Item1 Then
                    Index1 = Index
                Else
                    Index2 = Index
                End If
                FoundCount += 1
                If FoundCount = 2 Then
                    Exit For
                End If
            End If
        Next

        If FoundCount <> 2 Then Exit Sub
        ChildDict.Clear()
        For Index As Int32 = 0 To Children.Length - 1
            If Index = Index1 Then
                ChildDict.Add(Item2.Name, Item2)
            ElseIf Index = Index2 Then
                ChildDict.Add(Item1.Name, Item1)
            Else
                ChildDict.Add(Children(Index).Name, Children(Index))
            End If
        Next

        RaiseContentChanged()
    End Sub

    Public Function GetChildDictIndex(ByVal Item As ProjectItem) As Int32
        ' Position of Item among Children, found by path equality, or -1 if absent. This is the
        ' same ordering that SwapChildOrder rearranges.
        Dim Children() As ProjectItem = Me.Children
        For Index As Int32 = 0 To Children.Length - 1
            If Children(Index) = Item Then
                Return Index
            End If
        Next
        Return -1
    End Function

    Public Function FindBaseItem() As ProjectItem
        ' starting at the root, iterate through the path (starting at the first child)
        ' and return the item of which the full path of the last part is equal to OUR full original path
        ' (since we're reverting, we want to look at the original path...
        ' we could change this i guess, but it depends on WHERE this function is needed)
        Dim Pts() As String = FullOriginalItemPath.Split("\".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        ' Segment 0 is this project's name, so the walk starts at index 1 from
        ' Project.BaseProject. Example: an original path "\Mine\Music\Theme" looks up "Music" and
        ' then "Theme" under the base project. Returns Nothing if any segment is missing. Project
        ' must be set.
        Dim CurrItem As ProjectItem = Project.BaseProject
        For Index As Int32 = 1 To Pts.Length - 1
            If CurrItem Is Nothing Then Return Nothing
            CurrItem = CurrItem.ChildByName(Pts(Index))
        Next
        Return CurrItem
    End Function

    <Obsolete("Old, but keep for now in case there are problems with new one")> _
    Public Overridable Sub RevertToBaseRom_Old()
        Dim BaseItem As ProjectItem = FindBaseItem()
        If BaseItem Is Nothing Then
            DOCL("RevertToBaseRom(): couldn't find base item", TraceCategories.Project)
            Exit Sub
        End If

        ' Copies only this item's own fields from the base item and leaves its children as they
        ' are.
        ShallowCopyFrom(BaseItem)

        Creation = ProjectItemCreationTypes.Unmodified

        If MainSmmeForm IsNot Nothing AndAlso _
           MainSmmeForm.ActiveView IsNot Nothing Then
            Dim piv As IProjectItemView = DirectCast(MainSmmeForm.ActiveView, IProjectItemView)
            If piv.ActiveItem = Me Then
                piv.RefreshItemData()
            End If
        End If
    End Sub

    Public Overridable Sub RevertToBaseRom()
        ' Selection is captured before the subtree is rebuilt, because DeepCopyFromBaseItem
        ' replaces every child object. The tree node is saved up front so it can be reselected
        ' afterwards.
        Dim SelectionIsDescendant As Boolean = False
        Dim SelectionIsThis As Boolean = False
        Dim TreeNode As TreeNode = Me.TreeViewItem
        If MainSmmeForm IsNot Nothing AndAlso MainSmmeForm.ActiveItem IsNot Nothing Then
            Dim ActiveItem As ProjectItem = MainSmmeForm.ActiveItem
            If ActiveItem = Me Then
                SelectionIsThis = True
            End If
            SelectionIsDescendant = IsItemADescendant(ActiveItem)
        End If

        Dim OldName As String = Name
        DeepCopyFromBaseItem()
        ' The parent keeps this item under its name, as Rename does.
        If ParentItem IsNot Nothing Then ChangeKeyPreserveOrder(ParentItem.ChildDict, OldName, Name)

        ' Project must be set here. The hierarchy event fires after the re-keying, so listeners
        ' see the parent's dictionary under the new name.
        Project.RaiseHierarchyChanged(Me)

        ' if the selected item is this item or is a descendent of this item,
        ' get the new version of this item and select it
        If SelectionIsThis Then
            DirectCast(MainSmmeForm.ActiveView, IProjectItemView).RefreshItemData()
        ElseIf SelectionIsDescendant AndAlso TreeNode IsNot Nothing Then
            ' A selected descendant no longer exists as an object, so selection moves to this
            ' item's node instead.
            TreeNode.TreeView.SelectedNode = TreeNode
        End If
    End Sub

    Protected Overridable Function GetPropBag() As Object()
        ' Ordered snapshot of the base fields, including the computed paths. Overrides can append
        ' their own entries.
        Dim Props As New List(Of Object)
        Props.Add(Name)
        Props.Add(OriginalName)
        Props.Add(ParentProjectItemPath)
        Props.Add(FullItemPath)
        Props.Add(FullTreePath)
        Props.Add(Creation)
        Props.Add(OriginalRomAddress)
        Props.Add(OriginalRomLength)
        Props.Add(OriginalSpcAddress)
        Props.Add(OriginalSpcLength)
        Props.Add(ItemType)
        Props.Add(FileIndex)
        Props.Add(ParentFileIndex)
        Props.Add(UniqueId)
        Return Props.ToArray()
    End Function

    Protected Sub DeepCopyBasePropsTo(ByRef obj As ProjectItem)
        ' Shares TreeViewItem with obj. It writes _Name and _Creation directly, skipping the
        ' setters, so obj's parent dictionary is not re-keyed and its tree node is not updated.
        ' File indices, IsReadOnly and UniqueId are not copied. OriginalName is read through its
        ' getter, so obj receives a concrete name even when none is stored here.
        obj._Name = _Name
        obj.OriginalName = OriginalName
        obj._Creation = _Creation
        obj.OriginalRomAddress = OriginalRomAddress
        obj.OriginalRomLength = OriginalRomLength
        obj.OriginalSpcAddress = OriginalSpcAddress
        obj.OriginalSpcLength = OriginalSpcLength
        obj._ShouldPreserve = _ShouldPreserve
        obj.TreeViewItem = TreeViewItem
        obj._ItemNotes = _ItemNotes
    End Sub

    Public Sub DeepCopyBasePropsTo2(ByRef obj As ProjectItem)
        ' Copies raw fields, including the file indices and IsReadOnly. TreeViewItem, UniqueId,
        ' ChildFileIndices, parent, project and children are not copied, so the copy is not bound
        ' to this item's tree node.
        obj._Creation = _Creation
        obj._FileIndex = _FileIndex
        obj._IsReadOnly = _IsReadOnly
        obj._Name = _Name
        ' Raw copy: an empty original name stays empty and later falls back to obj's own name.
        obj._OriginalName = _OriginalName
        obj._OriginalRomAddress = _OriginalRomAddress
        obj._OriginalRomLength = _OriginalRomLength
        obj._OriginalSpcAddress = _OriginalSpcAddress
        obj._OriginalSpcLength = _OriginalSpcLength
        obj._ParentFileIndex = _ParentFileIndex
        obj._ShouldPreserve = _ShouldPreserve
        obj._ItemNotes = _ItemNotes
    End Sub

    Public Sub CopyForOtherCollectionTo(ByRef obj As ProjectItem)
        ' Same fields as DeepCopyBasePropsTo2.
        obj._Creation = _Creation
        obj._FileIndex = _FileIndex
        obj._IsReadOnly = _IsReadOnly
        obj._Name = _Name
        obj._OriginalName = _OriginalName
        obj._OriginalRomAddress = _OriginalRomAddress
        obj._OriginalRomLength = _OriginalRomLength
        obj._OriginalSpcAddress = _OriginalSpcAddress
        obj._OriginalSpcLength = _OriginalSpcLength
        obj._ParentFileIndex = _ParentFileIndex
        obj._ShouldPreserve = _ShouldPreserve
        obj._ItemNotes = _ItemNotes
    End Sub

    Protected Sub ShallowCopyBasePropsFrom(ByVal obj As ProjectItem)
        ' _Name is written directly, so the parent's dictionary keeps the old key; RevertToBaseRom
        ' re-keys it afterwards. Creation, OriginalName, notes and file indices are left
        ' untouched.
        _Name = obj._Name
        ShouldPreserve = obj.ShouldPreserve
        OriginalRomAddress = obj.OriginalRomAddress
        OriginalRomLength = obj.OriginalRomLength
        OriginalSpcAddress = obj.OriginalSpcAddress
        OriginalSpcLength = obj.OriginalSpcLength
    End Sub

    ''' <summary>
    ''' Children are rebuilt as fresh deep copies of the base item's children, so the reverted item
    ''' shares no child objects with the base project. ShallowCopyFrom then covers this item's own
    ''' fields; it runs once the children are in place, since a song maps its sequence onto its
    ''' own sheets.
    ''' </summary>
    Private Sub DeepCopyFromBaseItem()
        Dim BaseItem As ProjectItem = FindBaseItem()
        ' If the base project has no item at the original path, this item is left unchanged.
        If BaseItem Is Nothing Then
            DOCL("RevertToBaseRom(): couldn't find base item", TraceCategories.Project)
            Exit Sub
        End If

        ' The current children are dropped before copies of the base children are added under
        ' their own names.
        ChildDict.Clear()

        For Each BaseItm As ProjectItem In BaseItem.Children
            Dim NewChild As ProjectItem = GetDeepCopyOfBaseItem(BaseItm, Me)
            ChildDict.Add(NewChild.Name, NewChild)
        Next

        ShallowCopyFrom(BaseItem)

        ' Set through the setter, so Unmodified must be a valid creation type for the subclass,
        ' and the tree marking is refreshed.
        Creation = ProjectItemCreationTypes.Unmodified
    End Sub

    Private Function GetDeepCopyOfBaseItem(ByVal BaseItem As ProjectItem, ByVal Parent As ProjectItem) As ProjectItem
        ' Recursive. Each copy gets its parent and project before its own children are copied, so
        ' descendants can reach the project through their parent. Children of the copy are added
        ' under their base names.
        Dim NewItem As ProjectItem = BaseItem.MakeDeepCopy()
        NewItem.ParentItem = Parent
        NewItem.Project = Parent.Project

        ' shouldn't have any children at this point, right???
        If NewItem.Children.Length > 0 Then Throw New Exception("children!")
        For Each BaseChild In BaseItem.Children
            Dim NewChild As ProjectItem = GetDeepCopyOfBaseItem(BaseChild, NewItem)
            NewItem.ChildDict.Add(NewChild.Name, NewChild)
        Next
        ' MakeDeepCopy leaves a song's sequence empty: it is mapped onto the copied sheets here.
        NewItem.ShallowCopyFrom(BaseItem)

        ' Every copy in the rebuilt subtree ends up Unmodified, set through the validating setter.
        NewItem.Creation = ProjectItemCreationTypes.Unmodified

        Return NewItem
    End Function

    <Obsolete("not necessarily obsolete, just marking to see if we really need it")> _
    Private Shared Function ReadObjectFromProjectFile(ByVal br As BinaryReader) As ProjectItem
        ' The first byte is the item type that CommonWriteToProjectFile writes ahead of
        ' non-project items, and the matching subclass reads the rest. A Project type byte throws,
        ' since a project writes no type byte. Unknown types throw as well.
        Select Case br.ReadByte()
            Case ProjectItemTypes.Collection
                Return SMME.Project.Collection.ReadFromProjectFile(br)
            Case ProjectItemTypes.Instrument
                Return Instrument.ReadFromProjectFile(br)
            Case ProjectItemTypes.Pattern
                Return Pattern.ReadFromProjectFile(br)
            Case ProjectItemTypes.Project
                Throw New Exception("we shouldn't reach here")
            Case ProjectItemTypes.Sheet
                Return Sheet.ReadFromProjectFile(br)
            Case ProjectItemTypes.Song
                Return Song.ReadFromProjectFile(br)
            Case ProjectItemTypes.SoundFile
                Return SoundFile.ReadFromProjectFile(br)
            Case Else
                Throw New Exception("Unrecognized project item type")
        End Select
    End Function

    Public Shared Function CreationToString(ByVal Creation As ProjectItemCreationTypes) As String
        ' Values not listed map to "???".
        Select Case Creation
            Case ProjectItemCreationTypes.Deleted : Return "Deleted"
            Case ProjectItemCreationTypes.FromScratch : Return "FromScratch"
            Case ProjectItemCreationTypes.Modified : Return "Modified"
            Case ProjectItemCreationTypes.None : Return "None"
            Case ProjectItemCreationTypes.Unmodified : Return "Unmodified"
            Case Else : Return "???"
        End Select
    End Function

    Public Shared Operator =(ByVal obj1 As SMME.Project.ProjectItem, ByVal obj2 As SMME.Project.ProjectItem) As Boolean
        ' Items are equal when both are Nothing or when their FullItemPath strings match, so two
        ' distinct objects at "\P\Music" compare equal even if their contents differ. The null
        ' checks use Is Nothing, because = here would call this operator again.
        If (obj1 Is Nothing) Xor (obj2 Is Nothing) Then
            Return False
        End If
        If (obj1 Is Nothing) AndAlso (obj2 Is Nothing) Then
            Return True
        End If
        Return obj1.FullItemPath = obj2.FullItemPath
    End Operator

    Public Shared Operator <>(ByVal obj1 As SMME.Project.ProjectItem, ByVal obj2 As SMME.Project.ProjectItem) As Boolean
        Return (obj1 = obj2) = False
    End Operator

End Class
End Namespace
