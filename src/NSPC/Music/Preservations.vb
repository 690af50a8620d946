Namespace NSPC.Music
    ''' <summary>
    ''' Module members are shared by the whole program. The three lists exist once and are filled by
    ''' the module's Sub New before any member is first used.
    ''' </summary>
    Public Module Preservations
        ''' <summary>
        ''' Being a Const, its value is copied into each place that reads it when that code is
        ''' compiled. Reading it therefore does not go through the module at run time and does not
        ''' trigger Sub New, so the three lists may still be unbuilt at that moment. A compiled
        ''' caller keeps the value it was built with until it is recompiled, so changing it here
        ''' reaches other assemblies only after they are rebuilt. As a Boolean constant it can also
        ''' be used in compile-time expressions and attribute arguments, which a property cannot.
        ''' </summary>
        Public Const MinimumPreservation As Boolean = True

        ''' <summary>
        ''' This is the full set of instrument entries, one per collection and table index pair.
        ''' Each collection covers one contiguous run of table indices. For example, collection 1
        ''' spans 32 to 37 and collection 19 spans 24 to 35. Collections 2, 20, 21 and 22 have no
        ''' entries.
        ''' </summary>
        Public Property InstrumentPreservations As List(Of Preservation)
        ''' <summary>
        ''' Every pair in this list also appears in InstrumentPreservations. This is the only list
        ''' that IsInstrumentPreserved consults.
        ''' </summary>
        Public Property InstrumentPreservationsMin As List(Of Preservation)
        ''' <summary>
        ''' This list mixes Sample and Instrument entries, and only for collections 1, 3 and 4. Each
        ''' sample range matches that collection's instrument range.
        ''' </summary>
        Public Property Preservations As List(Of Preservation)

        ''' <summary>
        ''' Returns True only when the pair is in InstrumentPreservationsMin. The larger
        ''' InstrumentPreservations list is not searched, so (1, 32) gives False while (1, 37) gives
        ''' True. Collections without entries always give False, and so do negative indices.
        ''' </summary>
        Public Function IsInstrumentPreserved(ByVal iCol As Integer, ByVal NspcIndex As Integer) As Boolean

            ' This is a linear scan, so the order of the list does not change the result, and a
            ' duplicate entry would not either. If the property has been reassigned to Nothing,
            ' the For Each throws.
            For Each pr As Preservation In InstrumentPreservationsMin

                ' PreservationType is not compared. A Sample entry added to the Min list with the
                ' same indices would also report the instrument as preserved.
                If pr.CollectionIndex = iCol AndAlso pr.TableIndex = NspcIndex Then
                    ' The scan stops at the first match, so entries after it are never looked at
                    ' and a later duplicate costs nothing. Because AndAlso short-circuits,
                    ' TableIndex is compared only for entries whose CollectionIndex already
                    ' matches. With the 37 entries built in Sub New, (7, 37) returns here on the
                    ' seventh comparison, after passing (1, 37), (3, 38), (4, 37), (5, 29), (6,
                    ' 37) and (7, 34). By contrast, (7, 36) walks all 37 entries and falls
                    ' through. If the list is changed while this loop runs, the List enumerator
                    ' throws InvalidOperationException on its next step.
                    Return True
                End If

            Next

            ' An empty list, or an unlisted pair, ends up here.
            Return False

        End Function

        ''' <summary>
        ''' In a module this is the shared constructor. It runs once, before first access to any
        ''' member. A later assignment to one of the properties replaces that list for the whole
        ''' program.
        ''' </summary>
        Sub New()
            'Populate preservations list
            InstrumentPreservations = New List(Of Preservation) From {
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 27),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 28),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 5, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 6, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 6, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 6, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 7, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 7, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 7, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 7, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 7, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 7, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 7, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 7, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 8, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 8, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 8, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 8, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 8, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 9, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 9, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 9, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 9, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 9, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 9, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 9, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 28),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 27),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 28),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 12, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 12, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 12, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 12, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 12, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 12, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 12, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 27),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 28),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 26),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 27),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 28),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 16, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 16, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 16, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 16, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 16, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 16, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 16, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 16, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 16, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 16, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 26),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 27),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 28),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 18, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 24),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 25),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 26),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 27),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 28),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 23, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 23, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 23, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 23, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 23, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 23, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 23, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 23, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 27),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 28),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 37)}

            ' Indices are picked one by one and are not always contiguous. For example, collection
            ' 7 keeps 34, 37 and 38, and collection 9 keeps 36 and 38. Every pair here is also in
            ' InstrumentPreservations.
            InstrumentPreservationsMin = New List(Of Preservation) From {
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 5, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 6, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 7, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 7, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 7, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 8, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 8, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 8, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 9, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 9, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 10, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 11, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 12, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 12, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 13, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 14, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 15, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 16, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 17, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 18, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 19, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 23, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 23, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 24, 37)}

            ' Entries are grouped by collection, samples first and then instruments, with
            ' identical ranges. Collection 1 covers 32 to 37, collection 3 covers 32 to 38, and
            ' collection 4 covers 27 to 37, giving 12 + 14 + 22 = 48 entries.
            Preservations = New List(Of Preservation) From {
                New Preservation(Preservation.PreservationTypes.Sample, 1, 32),
                New Preservation(Preservation.PreservationTypes.Sample, 1, 33),
                New Preservation(Preservation.PreservationTypes.Sample, 1, 34),
                New Preservation(Preservation.PreservationTypes.Sample, 1, 35),
                New Preservation(Preservation.PreservationTypes.Sample, 1, 36),
                New Preservation(Preservation.PreservationTypes.Sample, 1, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 1, 37),
                New Preservation(Preservation.PreservationTypes.Sample, 3, 32),
                New Preservation(Preservation.PreservationTypes.Sample, 3, 33),
                New Preservation(Preservation.PreservationTypes.Sample, 3, 34),
                New Preservation(Preservation.PreservationTypes.Sample, 3, 35),
                New Preservation(Preservation.PreservationTypes.Sample, 3, 36),
                New Preservation(Preservation.PreservationTypes.Sample, 3, 37),
                New Preservation(Preservation.PreservationTypes.Sample, 3, 38),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 3, 38),
                New Preservation(Preservation.PreservationTypes.Sample, 4, 27),
                New Preservation(Preservation.PreservationTypes.Sample, 4, 28),
                New Preservation(Preservation.PreservationTypes.Sample, 4, 29),
                New Preservation(Preservation.PreservationTypes.Sample, 4, 30),
                New Preservation(Preservation.PreservationTypes.Sample, 4, 31),
                New Preservation(Preservation.PreservationTypes.Sample, 4, 32),
                New Preservation(Preservation.PreservationTypes.Sample, 4, 33),
                New Preservation(Preservation.PreservationTypes.Sample, 4, 34),
                New Preservation(Preservation.PreservationTypes.Sample, 4, 35),
                New Preservation(Preservation.PreservationTypes.Sample, 4, 36),
                New Preservation(Preservation.PreservationTypes.Sample, 4, 37),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 27),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 28),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 29),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 30),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 31),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 32),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 33),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 34),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 35),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 36),
                New Preservation(Preservation.PreservationTypes.Instrument, 4, 37)}
        End Sub
    End Module

    ''' <summary>
    ''' Each entry holds a type, a collection index and a table index. The class defines no equality
    ''' of its own, so lookups compare the properties one by one, as IsInstrumentPreserved does.
    ''' </summary>
    Public Class Preservation

        ''' <summary>
        ''' The underlying values are Sample = 0 and Instrument = 1, so a default-initialised value
        ''' is Sample.
        ''' </summary>
        Public Enum PreservationTypes
            ''' <summary>
            ''' No explicit values are given, so the numbers follow declaration order. Inserting a
            ''' member above this one, or reordering the two, renumbers them. That changes what any
            ''' stored or cast integer means and what an unassigned PreservationType reads as. In
            ''' the Preservations list, each collection's Sample entries come first and reuse the
            ''' same table indices as its Instrument entries. The type is therefore the only
            ''' property that tells such a pair apart, for example Sample (4, 27) and Instrument (4,
            ''' 27).
            ''' </summary>
            Sample
            ''' <summary>
            ''' Every entry in InstrumentPreservations and InstrumentPreservationsMin uses this
            ''' member, and 24 of the 48 entries in Preservations do: 6 for collection 1, 7 for
            ''' collection 3 and 11 for collection 4. Those 24 repeat the matching entries of
            ''' InstrumentPreservations with the same indices, but as separate objects. Since the
            ''' class inherits reference equality from Object, List.Contains or IndexOf called with
            ''' an entry taken from one list does not find its twin in the other. Matching across
            ''' lists has to compare the three properties.
            ''' </summary>
            Instrument
        End Enum

        ''' <summary>
        ''' An auto-implemented property with a public setter, so any caller holding an entry can
        ''' change it. Nothing checks it against the two declared members, so a value such as
        ''' CType(5, PreservationTypes) is stored as given. The module's lists hand out the same
        ''' entry objects to every reader, so changing the type of one entry changes it everywhere
        ''' that entry is seen, though IsInstrumentPreserved gives the same answer either way. In
        ''' the Preservations list such a change could leave a same-index pair holding one type
        ''' twice, and nothing prevents it.
        ''' </summary>
        Public Property PreservationType As PreservationTypes
        ''' <summary>
        ''' Holds the collection number that IsInstrumentPreserved compares first. The shown lists
        ''' use the values 1, 3 to 19, 23 and 24. Nothing bounds it, so 0 or a negative number is
        ''' kept and simply never matches a shown entry. Because Preservation is a class, the
        ''' module's lists hold references. Setting CollectionIndex on an entry read from
        ''' InstrumentPreservationsMin therefore changes answers for the whole program: moving (1,
        ''' 37) to collection 2 makes (1, 37) report False and (2, 37) report True.
        ''' </summary>
        Public Property CollectionIndex As Integer
        ''' <summary>
        ''' Holds the table index that IsInstrumentPreserved compares second, and only after the
        ''' collection matches, so an entry from another collection never has this value read at
        ''' all. The shown lists use values from 24 to 38. Only the constructor keeps it
        ''' non-negative. An entry built as (5, 29) and later given TableIndex = -1 through this
        ''' setter keeps -1 without any error. It is the only collection 5 entry in
        ''' InstrumentPreservationsMin, so from then on (5, -1) would be reported as preserved while
        ''' (5, 29) would not.
        ''' </summary>
        Public Property TableIndex As Integer

        ''' <summary>
        ''' Only TableIndex is checked. A negative value throws ArgumentException and zero is
        ''' accepted. CollectionIndex takes any value, including negatives. The public setters let
        ''' later assignments skip this check.
        ''' </summary>
        Public Sub New(PreservationType As PreservationTypes, CollectionIndex As Integer, TableIndex As Integer)
            ' Me. is required on these assignments. The parameters share their names with the
            ' properties, and Visual Basic resolves an unqualified name to the parameter inside
            ' this method. Writing PreservationType = PreservationType would copy the parameter
            ' onto itself and leave the property at its default, Sample. The type is stored before
            ' the TableIndex check runs. If that check throws, the New expression never completes,
            ' so no caller ever receives an object that has only its first properties set.
            Me.PreservationType = PreservationType
            ' CollectionIndex is stored without any check, so New Preservation(Instrument, -3, 10)
            ' succeeds, and 0 or a number above 24 is accepted just the same. Such values only
            ' matter through the comparison in IsInstrumentPreserved, where a collection number
            ' with no listed entry gives False. Like PreservationType, it is written before the
            ' TableIndex check. Moving the check to the top of the method would change nothing a
            ' caller can see, because a throw leaves no object behind either way.
            Me.CollectionIndex = CollectionIndex
            ' The boundary is between -1 and 0. Every entry built in the module's Sub New has a
            ' table index of 24 or more, so none of them reaches the throw. If one did, the
            ' exception would escape the module's shared constructor and the runtime would wrap it
            ' in a TypeInitializationException. Every later use of the module's lists or of
            ' IsInstrumentPreserved would then throw for the rest of the process.
            If TableIndex < 0 Then
                ' The exception carries only this message and no parameter name, so a handler that
                ' inspects ParamName gets Nothing and has to rely on the text. Once it leaves the
                ' constructor, the object under construction is discarded, and a variable on the
                ' left of the assignment keeps its previous value. A caller that builds entries
                ' inside a collection initializer, as the module does, loses the whole list when
                ' one entry throws, because the list is assigned only after every element has been
                ' added.
                Throw New ArgumentException("NSPC index not set")
            Else
                ' Reached only when TableIndex is 0 or more, so every object this constructor
                ' returns starts with a non-negative TableIndex. For example, New
                ' Preservation(Sample, 1, 0) stores 0 and succeeds. There is no upper bound, so
                ' 1000 is kept just as 37 is, and only the comparisons in IsInstrumentPreserved
                ' decide whether it ever matches anything.
                Me.TableIndex = TableIndex
            End If
        End Sub

    End Class

End Namespace
