' Implements the pattern view's geometry, hit testing and editing of its note and event lists, and
' builds and drives the menu that picks which kind of event the lower event area shows. Client
' rectangles for notes and events are computed from tick, width per tick and horizontal scroll,
' then tested against RollViewRect or EventViewRect for visibility or against a mouse point for
' hit tests, which scan their lists from the end. The add, delete and clear routines share the
' Notes, SelectedNotes and EventObjects lists and finish by invalidating the roll, and deleting
' notes recomputes the shown note range and the scrollbars. Init_EventViewModeMenu must run before
' the EventViewMode setter updates check marks, since that setter indexes menu items by mode
' value. The same ten modes get an init routine, a painter and an enabled menu entry.
Imports System.ComponentModel
Imports SMME.Project

Namespace Controls
    Partial Public Class ctlPatternView
        Inherits System.Windows.Forms.Control
        Implements Interfaces.IProjectItemView, Interfaces.IKeyProcessor

#Region " Constants "

        ''' <summary>
        ''' Default highest note value on the roll. CheckNoteRange always shows at least 0 to this
        ''' value and falls back to exactly that range when there are no notes.
        ''' </summary>
        Public Const DefaultNumNotesOnRoll As Integer = 84

#End Region

#Region " Event View Bits "

#Region " EventView Mode "

#End Region

#End Region

#Region "Controls"

#End Region

#Region " Rect Functions "

        'does not check hScroll.Visible nor vScroll.Visible
        Private Function IsNoteTimeVisible(ByVal Note As NoteObject) As Boolean
            ' Keeps the note's horizontal span but replaces its vertical span with the roll's full
            ' height, so only time overlap counts. A note scrolled above or below the view still
            ' reports visible. For example, a note at X 500 with width 20 against a roll spanning
            ' X 0 to 400 reports not visible.
            With GetNoteClientRect(Note)
                Dim clipped As New Rectangle(.X, RollViewRect.Y, .Width, RollViewRect.Height)
                Return clipped.IntersectsWith(RollViewRect)
            End With
        End Function
        Private Function IsGhostNoteVisible(ByVal Note As GhostNote) As Boolean
            ' Unlike IsNoteTimeVisible, a ghost note must overlap the roll on both axes.
            With GetGhostNoteClientRect(Note)
                Return .IntersectsWith(RollViewRect)
            End With
        End Function
        Private Function IsNoteValueVisible(ByVal NoteValue As Integer) As Boolean

            ' This is the counterpart of IsNoteTimeVisible. The row for the note value gets the
            ' outer roll's full width, so only the vertical position decides visibility.
            Dim rect = GetNoteValueClientRect(NoteValue)
            With rect
                .X = OuterRollRect.X
                .Width = OuterRollRect.Width

                Return .IntersectsWith(RollViewRect)
            End With
        End Function
        Private Function NoteHitTest(ByVal Location As Point) As NoteObject
            ' Walks from index Count-1 down to 0 (i = 1 gives the last note), so when notes
            ' overlap, the one latest in the list wins. With an empty list the loop body never
            ' runs and Nothing is returned.
            For i As Integer = 1 To Notes.Count
                If NoteHitTest(Notes(Notes.Count - i), Location) Then Return Notes(Notes.Count - i)
            Next
            Return Nothing
        End Function
        Private Function NoteHitTest(ByVal Note As NoteObject, ByVal Location As Point) As Boolean
            Return GetNoteClientRect(Note).Contains(Location)
        End Function
        ''' <summary>
        ''' Searches back to front like NoteHitTest, but against the note's rectangle from
        ''' GetNoteEventClientRect rather than its roll rectangle.
        ''' </summary>
        Private Function NoteEventHitTest(ByVal Location As Point) As NoteObject
            For i As Integer = 1 To Notes.Count
                If NoteEventHitTest(Notes(Notes.Count - i), Location) Then Return Notes(Notes.Count - i)
            Next
            Return Nothing
        End Function
        Private Function NoteEventHitTest(ByVal Note As NoteObject, ByVal Location As Point) As Boolean
            Return GetNoteEventClientRect(Note).Contains(Location)
        End Function

        Private Function NoteMoveHitTest(ByVal Note As NoteObject, ByVal Location As Point) As Boolean
            ' The move zone is the note rectangle minus a trigger strip on its right edge.
            ' NoteSizeHitTest tests exactly that strip, so the two zones split the note without
            ' overlap.
            Dim rect = GetNoteClientRect(Note)
            With rect
                ' The trigger is at most 5 px and shrinks for short notes. For example, with a
                ' length of 4 ticks, TickWidth 3 and MinNoteMoveWidth 4, the value is 12 - 4 = 8,
                ' capped to 5. A note narrower than MinNoteMoveWidth gives a negative trigger, and
                ' the move zone then extends past the right edge.
                Dim iTrigger As Integer = CInt(Math.Min(5, Note.Length * TickWidth - MinNoteMoveWidth))
                .Width -= iTrigger
                Return .Contains(Location)

            End With
        End Function
        Private Function NoteSizeHitTest(ByVal Note As NoteObject, ByVal Location As Point) As Boolean
            ' Selects the rightmost trigger-wide strip of the note. For example, a rect at X 100
            ' with width 12 and trigger 5 gives iNewWidth 7, so the strip starts at X 107 with
            ' width 5. The move zone covers X 100 to 106.
            Dim rect = GetNoteClientRect(Note)
            With rect
                Dim iTrigger As Integer = CInt(Math.Min(5, Note.Length * TickWidth - MinNoteMoveWidth))
                ' When the trigger is negative, iNewWidth exceeds the full width and the strip's
                ' width goes negative. Rectangle.Contains never matches a negative width, so such
                ' notes have no resize zone.
                Dim iNewWidth = .Width - iTrigger
                .X += iNewWidth
                .Width -= iNewWidth
                Return .Contains(Location)

            End With
        End Function

        Private Sub DeleteNote(ByVal Note As NoteObject)
            DeleteNote(Note, True)
        End Sub
        ''' <summary>
        ''' Removes a note from the project pattern first, then from the view's list and selection,
        ''' then recomputes the shown note range. Pass Invalidate False when deleting many notes so
        ''' the caller repaints once at the end.
        ''' </summary>
        Private Sub DeleteNote(ByVal Note As NoteObject, ByVal Invalidate As Boolean)
            If ReadOnlyMode Then Exit Sub
            ' If any step throws, the later steps in the block are skipped, but AdjustScrollbars
            ' below still runs.
            Try
                Note.RemoveFromProjectPattern()
                Notes.Remove(Note)
                If SelectedNotes.Contains(Note) Then
                    SelectedNotes.Remove(Note)
                End If
                CheckNoteRange()
                If Invalidate Then InvalidateOuterRoll()
            Catch ex As Exception

            End Try
            AdjustScrollbars()
        End Sub
        Private Sub AddNote(ByVal Note As NoteObject)
            AddNote(Note, True)
        End Sub
        ''' <summary>
        ''' This only appends to the view's Notes list. It does not call the project pattern,
        ''' CheckNoteRange or AdjustScrollbars, so the caller is responsible for those.
        ''' </summary>
        Private Sub AddNote(ByVal Note As NoteObject, ByVal Invalidate As Boolean)
            Try
                Notes.Add(Note)
                If Invalidate Then InvalidateOuterRoll()
            Catch ex As Exception

            End Try
        End Sub
        Private Sub ClearNotes()
            ClearNotes(True)
        End Sub
        ''' <summary>
        ''' Does nothing in read-only mode. Otherwise deletes every note one by one so that each is
        ''' also removed from the project pattern and the selection.
        ''' </summary>
        Private Sub ClearNotes(ByVal Invalidate As Boolean)
            If ReadOnlyMode Then Exit Sub
            If Notes IsNot Nothing Then
                ' Snapshots the list because DeleteNote removes from Notes while the loop runs.
                ' Enumerating Notes directly would fail once the collection changed. Each
                ' DeleteNote call also reruns CheckNoteRange, and the last one resets the range to
                ' the default.
                Dim allNotes = Notes.ToArray
                For Each n In allNotes
                    DeleteNote(n, False)
                Next
            End If
            If Invalidate Then InvalidateOuterRoll()
            AdjustScrollbars()
        End Sub
        ''' <summary>
        ''' Checks if we should change the Note Range
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CheckNoteRange()
            ' The roll always shows at least 0 to DefaultNumNotesOnRoll and widens to include any
            ' notes outside that range. The Prev* fields cache the last applied range, so
            ' ChangeNoteRangeAndAdjustScrollbar runs only when the range actually changes.
            Dim highestNoteOnSheet As Short
            Dim lowestNoteOnSheet As Short
            Dim highestNoteToShow As Short
            Dim lowestNoteToShow As Short

            ' With no notes, the range resets to 0 to DefaultNumNotesOnRoll, and only if it is not
            ' already there.
            If Notes Is Nothing OrElse Notes.Count = 0 Then
                'We have no notes - go back to default range
                If PrevLowestNoteToShow <> 0 OrElse PrevHighestNoteToShow <> DefaultNumNotesOnRoll Then
                    'not default - change to it
                    ChangeNoteRangeAndAdjustScrollbar(0, CShort(DefaultNumNotesOnRoll), True)
                    PrevLowestNoteOnSheet = 0
                    PrevHighestNoteOnSheet = CShort(DefaultNumNotesOnRoll)
                    PrevLowestNoteToShow = 0
                    PrevHighestNoteToShow = CShort(DefaultNumNotesOnRoll)
                End If
            Else
                'We have notes to display
                'Get the new highest/lowest of them
                lowestNoteOnSheet = LowestNote
                ' LowestNote and HighestNote give the extreme note values currently on the sheet.
                highestNoteOnSheet = HighestNote

                'We want to display at most the default range, but add more as reqd
                lowestNoteToShow = Math.Min(lowestNoteOnSheet, CShort(0))
                highestNoteToShow = Math.Max(highestNoteOnSheet, CShort(DefaultNumNotesOnRoll))

                'Compare with current values and see if we need to change
                If PrevHighestNoteToShow <> highestNoteToShow Or _
                    PrevLowestNoteToShow <> lowestNoteToShow Then
                    'We have a change
                    ChangeNoteRangeAndAdjustScrollbar(lowestNoteToShow, highestNoteToShow, True)
                    ' The on-sheet extremes are stored only when the shown range changes, so they
                    ' can lag behind the notes while the range stays the same.
                    PrevLowestNoteOnSheet = lowestNoteOnSheet
                    PrevHighestNoteOnSheet = highestNoteOnSheet
                    PrevLowestNoteToShow = lowestNoteToShow
                    PrevHighestNoteToShow = highestNoteToShow
                End If
            End If
        End Sub
        Private Sub CheckNoteRangeForDrag(ByVal DraggedNoteValue As Short)

        End Sub
        Public Sub AddEventObject(ByVal [Event] As EventObject)
            AddEventObject([Event], True)
        End Sub
        ''' <summary>
        ''' Like AddNote, this only appends to the view's list and optionally repaints. The project
        ''' pattern is not touched.
        ''' </summary>
        Public Sub AddEventObject(ByVal [Event] As EventObject, ByVal Invalidate As Boolean)
            EventObjects.Add([Event])
            If Invalidate Then InvalidateOuterRoll()
        End Sub
        Public Sub DeleteEventObject(ByVal [Event] As EventObject)
            DeleteEventObject([Event], True)
        End Sub

        Public Sub DeleteEventObject(ByVal [Event] As EventObject, _
                                     ByVal Invalidate As Boolean)
            ' Detaches the event from the project pattern before dropping it from the view list.
            ' There is no Try block, so an exception from either call reaches the caller.
            If ReadOnlyMode Then Exit Sub
            [Event].RemoveFromProjectPattern()
            EventObjects.Remove([Event])
            If Invalidate Then InvalidateOuterRoll()
        End Sub
        Public Sub ClearEventObjects()
            ClearEventObjects(True)
        End Sub
        Public Sub ClearEventObjects(ByVal Invalidate As Boolean)
            If ReadOnlyMode Then Exit Sub
            ' Iterates a snapshot because DeleteEventObject removes from EventObjects during the
            ' loop. Passing False avoids a repaint per event, so the single repaint comes at the
            ' end.
            If EventObjects IsNot Nothing Then
                Dim AllEvents = EventObjects.ToArray
                For Each evt In AllEvents
                    DeleteEventObject(evt, False)
                Next
            End If
            If Invalidate Then InvalidateOuterRoll()
        End Sub

        Private Function GetEventClientRect(ByVal evt As EventObject) As Rectangle
            Return GetEventClientRect(evt, GetEventRow(evt))
        End Function
        Private Function GetEventClientRect(ByVal evt As EventObject, ByVal iRow As Byte) As Rectangle
            ' X is the event's tick scaled to pixels, shifted left by the horizontal scroll, and Y
            ' is the row band. For example, with Tick 96, TickWidth 2, ScrollX 50 and
            ' EventViewRect.X 40, X is 40 + 192 - 50 = 182. Row 3 with EventRowHeight 12 gives a Y
            ' 36 px below EventViewRect.Y.
            GetEventClientRect.X = CInt(EventViewRect.X + evt.Tick * TickWidth - ScrollX)
            GetEventClientRect.Y = EventViewRect.Y + CInt(iRow * EventRowHeight)
            Dim length As Integer = evt.UiLength
            ' Width comes from UiLength, while the move and size triggers below use Length.
            GetEventClientRect.Width = CInt(length * TickWidth)
            GetEventClientRect.Height = EventRowHeight
        End Function
        Private Function IsEventVisible(ByVal evt As EventObject) As Boolean
            ' Row 0 lies on the top edge of the event view, so this effectively tests horizontal
            ' overlap only, whichever row the event really occupies.
            With GetEventClientRect(evt, 0)
                Return .IntersectsWith(EventViewRect)
            End With
        End Function
        Private Function EventHitTest(ByVal Location As Point) As EventObject
            ' Same back-to-front search as NoteHitTest. Because rows are shared by several event
            ' types, overlapping events in one row resolve to the one latest in the list.
            For i As Integer = 1 To EventObjects.Count
                If EventHitTest(EventObjects(EventObjects.Count - i), Location) Then Return EventObjects(EventObjects.Count - i)
            Next
            Return Nothing
        End Function
        Private Function EventHitTest(ByVal [Event] As EventObject, _
                                      ByVal Location As Point) As Boolean
            Return GetEventClientRect([Event], GetEventRow([Event])).Contains(Location)
        End Function
        Private Function EventMoveHitTest(ByVal [Event] As EventObject, _
                                          ByVal Location As Point) As Boolean
            ' The rectangle's width comes from UiLength but the trigger comes from Length, so the
            ' move zone is the UiLength-wide rect minus a strip of up to 5 px on its right. Events
            ' narrower than MinEventMoveWidth get a negative trigger, as with notes.
            Dim rect = GetEventClientRect([Event], GetEventRow([Event]))
            With rect
                Dim iTrigger As Integer = CInt(Math.Min(5, [Event].Length * TickWidth - MinEventMoveWidth))
                .Width -= iTrigger
                Return .Contains(Location)

            End With
        End Function
        Private Function EventSizeHitTest(ByVal [Event] As EventObject, _
                                          ByVal Location As Point) As Boolean
            ' This is the complement of EventMoveHitTest: the rightmost trigger-wide strip of the
            ' event rect. A negative trigger produces a negative width, which never contains a
            ' point.
            Dim rect = GetEventClientRect([Event], GetEventRow([Event]))
            With rect
                Dim iTrigger As Integer = CInt(Math.Min(5, [Event].Length * TickWidth - MinEventMoveWidth))
                Dim iNewWidth = .Width - iTrigger
                .X += iNewWidth
                .Width -= iNewWidth
                Return .Contains(Location)

            End With
        End Function
        ''' <summary>
        ''' Maps each event type to its row in the event area. Channel-level types use rows 0 to 7,
        ''' while echo, song and fast-forward types reuse rows 0 to 5, so types from both groups can
        ''' share a row. Any type not listed, such as ChannelTranspose, goes to row 8 in Pattern
        ''' mode and row 5 otherwise.
        ''' </summary>
        Private Function GetEventRow([Event] As EventObject) As Integer
            Select Case [Event].EventType
                Case EventTypes.SetInstrument
                    Return 0
                Case EventTypes.ChannelVolume, EventTypes.ChannelSlideVolume, EventTypes.ChannelMute
                    Return 1
                Case EventTypes.ChannelPan, EventTypes.ChannelSlidePan
                    Return 2
                Case EventTypes.NoteLength
                    Return 3
                Case EventTypes.Tremolo
                    Return 4
                Case EventTypes.Vibrato, EventTypes.SlideVibrato
                    Return 5
                Case EventTypes.SlidePitch, EventTypes.SlideIn, EventTypes.SlideOut, EventTypes.EndSlide
                    Return 6
                Case EventTypes.FineTune
                    Return 7
                Case EventTypes.EchoSources, EventTypes.EchoOff, EventTypes.EchoParams
                    Return 0

                Case EventTypes.SlideEchoVolume
                    Return 0
                Case EventTypes.SongVolume, EventTypes.SongSlideVolume
                    Return 3
                Case EventTypes.Tempo, EventTypes.SongSlideTempo
                    Return 2
                Case EventTypes.SongTranspose
                    Return 4
                Case EventTypes.PercussionBase
                    Return 1
                Case EventTypes.FastForwardOff
                    Return 5
                Case EventTypes.FastForwardOn
                    Return 5

                Case Else
                    If Mode = Modes.Pattern Then
                        Return 8
                    Else
                        Return 5
                    End If
            End Select

        End Function

        Private Sub SortItems()
            ' Orders both lists by tick. This also sets which overlapping item the back-to-front
            ' hit tests return first.
            Notes.Sort(New NoteObject.TickComparer)
            EventObjects.Sort(New EventObject.TickComparer)
        End Sub

#End Region

#Region " Public Properties "

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property EventViewMode As EventViewModes
            Get
                ' The designer always sees Instrument, whatever the stored field holds.
                If DesignMode Then Return EventViewModes.Instrument

                Return _EventViewMode
            End Get
            Set(ByVal value As EventViewModes)
                ' Keeps the old mode so its menu item can be unchecked. InitViewMode runs on every
                ' assignment, even when the value is unchanged.
                Dim x = _EventViewMode
                _EventViewMode = value
                InitViewMode(value)
                If IsInited Then
                    ' Menu items are indexed by the mode's numeric value, which only works because
                    ' Init_EventViewModeMenu adds them in value order from 0 to 21. For example,
                    ' switching from mode 3 to mode 7 unchecks item 3 and checks item 7. If the
                    ' old and new modes match, the item ends up checked.
                    DirectCast(ctxEventViewMode.Items(x), ToolStripMenuItem).Checked = False
                    DirectCast(ctxEventViewMode.Items(value), ToolStripMenuItem).Checked = True
                    InvalidateOuterEventView()
                End If
            End Set
        End Property

        <Browsable(False)> _
         <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Private Property EventViewModeMenuInited As Boolean
            Get
                Return _EventViewModeMenuInited
            End Get
            Set(ByVal value As Boolean)
                _EventViewModeMenuInited = value
            End Set
        End Property
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Private ReadOnly Property EventModeButtonSize As SizeF
            Get
                Dim ms = ModeShortStringSize
                ' Adds 2 px of padding on each side of the measured label. For example, a label of
                ' 30 by 13 gives a button of 34 by 17.
                Return New SizeF(ms.Width + 2.0F + 2.0F, ModeShortStringSize.Height + 2.0F + 2.0F)
            End Get
        End Property
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Private ReadOnly Property EventModeButtonRect As Rectangle
            Get
                ' Places the button 2 px inside the top-left corner of the event view's left
                ' panel. CInt rounds the float size to whole pixels.
                Return New Rectangle(EventViewLeftPanelRect.X + 2, EventViewLeftPanelRect.Y + 2, CInt(EventModeButtonSize.Width), CInt(EventModeButtonSize.Height))
            End Get
        End Property
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
       <Browsable(False)> _
        Private ReadOnly Property ModeShortString As String
            Get
                Return EventViewModeToShortName(EventViewMode)
            End Get
        End Property
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Private ReadOnly Property ModeShortStringSize As SizeF
            Get
                ' Reading Handle creates the control's window handle if it does not exist yet. The
                ' Using block disposes the Graphics after measuring.
                Using g = Graphics.FromHwnd(Handle)
                    Return g.MeasureString(ModeShortString, EventModeButtonFont)
                End Using
            End Get
        End Property
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Private ReadOnly Property EventViewMenu As EventViewMenuItems
            Get
                ' Created on first access, so callers never see Nothing here.
                If _EventViewMenu Is Nothing Then _EventViewMenu = New EventViewMenuItems
                Return _EventViewMenu
            End Get
        End Property
        <Browsable(False)> _
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
       Private Property EventViewMenuFontNormal As Font
            Get
                Return _EventViewMenuFontNormal
            End Get
            Set(ByVal value As Font)
                _EventViewMenuFontNormal = value
            End Set
        End Property
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Private Property EventViewMenuFontBold As Font
            Get
                Return _EventViewMenuFontBold
            End Get
            Set(ByVal value As Font)
                _EventViewMenuFontBold = value
            End Set
        End Property
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Private Property Disposables As Generic.List(Of IDisposable)
            Get
                Return _Disposables
            End Get
            Set(ByVal value As Generic.List(Of IDisposable))
                _Disposables = value
            End Set
        End Property

#End Region

#Region " General Functions "

        ''' <summary>
        ''' Initialises the EventView specific items.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Init_EventView()
            ' The mode menu is built once, guarded by the flag. The byte value form is created
            ' anew on every call.
            If Not EventViewModeMenuInited Then Init_EventViewModeMenu()

            EventByteValueForm = New frmEventByteValue

        End Sub
        ''' <summary>
        ''' This initialiases the EventViewMode and the associated controls
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Init_EventViewModeMenu()
            With ctxEventViewMode
                ' Clearing the items first makes a rebuild start from an empty menu. The normal
                ' font is taken from the menu itself, and the bold copy is what
                ' ColorEventViewMenuItems applies.
                .Items.Clear()
                ' ColorEventViewMenuItems sets modes with data in bold.
                EventViewMenuFontNormal = .Font
                EventViewMenuFontBold = New Font(.Font, FontStyle.Bold)

                Dim mi As ToolStripMenuItem
                ' Adds one item per mode value from 0 to 21. Each item's position equals its mode
                ' value, which the EventViewMode setter and EventViewIndexToMode rely on.
                For x As Byte = 0 To 21
                    Dim currentMode As EventViewModes = CType(x, EventViewModes)
                    mi = New ToolStripMenuItem(EventViewModeToLongName(currentMode))
                    ' Each item is registered in Disposables, tagged with its mode, and recorded
                    ' in EventViewMenu so that ColorEventViewMenuItems can reach it by name.
                    Disposables.Add(mi)
                    mi.Tag = currentMode
                    mi.Checked = (x = EventViewMode)
                    ' An unimplemented mode stays enabled only if it is the current one, so the
                    ' active mode is always selectable.
                    mi.Enabled = (x = EventViewMode OrElse IsModeImplemented(currentMode))
                    .Items.Add(mi)
                    EventViewMenu.SetItem(mi, currentMode)
                Next

                ' In the designer the mode is forced to Instrument before initialising, matching
                ' what the getter reports there.
                If DesignMode Then
                    _EventViewMode = EventViewModes.Instrument
                    InitViewMode(_EventViewMode)
                Else
                    InitViewMode(_EventViewMode)
                End If
            End With
            EventViewModeMenuInited = True

        End Sub
        ''' <summary>
        ''' Gives the compact label used for the mode button. Any value without a case returns
        ''' "???".
        ''' </summary>
        Public Function EventViewModeToShortName(ByVal Mode As EventViewModes) As String
            Select Case Mode
                Case EventViewModes.Pan
                    Return "Pan(ch)"
                Case EventViewModes.SlidePan
                    Return "SlPan(ch)"
                Case EventViewModes.ChannelSlideVolume
                    Return "SlVol(ch)"
                Case EventViewModes.ChannelVolume
                    Return "Vol(ch)"
                Case EventViewModes.Echo
                    Return "Echo"
                Case EventViewModes.EchoOff
                    Return "EchoOff"
                Case EventViewModes.EchoParams
                    Return "EchoPar"
                Case EventViewModes.EchoSources
                    Return "EchoSrc"
                Case EventViewModes.FineTune
                    Return "Fine"
                Case EventViewModes.Instrument
                    Return "Inst"
                Case EventViewModes.NoteRing
                    Return "NoteRing"
                Case EventViewModes.NoteVolume
                    Return "NoteVol"
                Case EventViewModes.PercussionBase
                    Return "PercBase"
                Case EventViewModes.SlideEchoVolume
                    Return "SlEcVol"
                Case EventViewModes.SlidePitch
                    Return "SlPitch"
                Case EventViewModes.SlideTempo
                    Return "SlTempo"
                Case EventViewModes.SlideVibrato
                    Return "SlVib"
                Case EventViewModes.SongSlideVolume
                    Return "SlVol(sng)"
                Case EventViewModes.SongVolume
                    Return "Vol(sng)"
                Case EventViewModes.Tempo
                    Return "Tempo"
                Case EventViewModes.Tremolo
                    Return "Trem"
                Case EventViewModes.Vibrato
                    Return "Vib"
            End Select

            Return "???"
        End Function
        ''' <summary>
        ''' Gives the full label used for the menu items. Any value without a case returns "???".
        ''' </summary>
        Public Function EventViewModeToLongName(ByVal Mode As EventViewModes) As String
            Select Case Mode
                Case EventViewModes.Pan
                    Return "Pan (Channel)"
                Case EventViewModes.SlidePan
                    Return "Slide Pan (Channel)"
                Case EventViewModes.ChannelSlideVolume
                    Return "Slide Volume (Channel)"
                Case EventViewModes.ChannelVolume
                    Return "Volume (Channel)"
                Case EventViewModes.Echo
                    Return "Echo"
                Case EventViewModes.EchoOff
                    Return "Echo Off"
                Case EventViewModes.EchoParams
                    Return "Echo Parameters"
                Case EventViewModes.EchoSources
                    Return "Echo Sources"
                Case EventViewModes.FineTune
                    Return "Fine Tune"
                Case EventViewModes.Instrument
                    Return "Instrument"
                Case EventViewModes.NoteRing
                    Return "Note Ring"
                Case EventViewModes.NoteVolume
                    Return "Note Volume"
                Case EventViewModes.PercussionBase
                    Return "Percussion Base"
                Case EventViewModes.SlideEchoVolume
                    Return "Slide Echo Volume"
                Case EventViewModes.SlidePitch
                    Return "Slide Pitch"
                Case EventViewModes.SlideTempo
                    Return "Slide Tempo"
                Case EventViewModes.SlideVibrato
                    Return "Slide Vibrato"
                Case EventViewModes.SongSlideVolume
                    Return "Slide Volume (Song)"
                Case EventViewModes.SongVolume
                    Return "Volume (Song)"
                Case EventViewModes.Tempo
                    Return "Tempo"
                Case EventViewModes.Tremolo
                    Return "Tremolo"
                Case EventViewModes.Vibrato
                    Return "Vibrato"
            End Select
            Return "???"
        End Function
        Public Function EventViewModeToIndex(ByVal Mode As EventViewModes) As Integer
            ' The index is simply the enum's numeric value, which is also the menu item position.
            Return Mode
        End Function
        Public Function EventViewIndexToMode(ByVal Index As Byte) As EventViewModes
            ' No range check is made, so an index outside the defined modes yields an undefined
            ' enum value.
            Return CType(Index, EventViewModes)
        End Function

        Private Sub InitViewMode(ByVal ViewMode As EventViewModes)
            ' Only the ten modes that IsModeImplemented accepts have an init routine. Any other
            ' mode leaves the view state unchanged.
            Select Case ViewMode
                Case EventViewModes.Pan
                    EventView_Pan_Init()

                Case EventViewModes.ChannelVolume
                    EventView_ChannelVolume_Init()

                Case EventViewModes.Echo
                    EventView_Echo_Init()

                Case EventViewModes.FineTune
                    EventView_FineTune_Init()

                Case EventViewModes.NoteRing
                    EventView_NoteRing_Init()

                Case EventViewModes.NoteVolume
                    EventView_NoteVolume_Init()

                Case EventViewModes.PercussionBase
                    EventView_PercussionBase_Init()

                Case EventViewModes.SongVolume
                    EventView_SongVolume_Init()

                Case EventViewModes.Tempo
                    EventView_Tempo_Init()

                Case EventViewModes.Instrument
                    EventView_Instrument_Init()

            End Select

        End Sub

        ''' <summary>
        ''' Checks to highlight menu items with data
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ColorEventViewMenuItems()
            ' Scans the pattern's events once, raising a flag per type found, then shows the menu
            ' items of modes that have data in bold. With no ProjectPattern, every item is set to
            ' the normal font.
            Dim hasNotes = False
            Dim hasEvents = False
            Dim hasInstrument = False
            Dim hasPercussion = False
            Dim hasVolume = False
            Dim hasSongVolume = False
            Dim hasPan = False
            Dim hasSlidePan = False
            Dim hasSlideVolume = False
            Dim hasSongSlideVolume = False
            Dim hasTempo = False
            Dim hasSlideTempo = False
            Dim hasTranspose = False
            Dim hasSongTranspose = False
            Dim hasFineTune = False
            Dim hasTremolo = False
            Dim hasVibrato = False
            Dim hasVibratoSlide = False
            Dim hasPitchSlide = False
            Dim hasEcho = False
            Dim hasEchoSources = False
            Dim hasEchoParams = False
            Dim hasEchoOff = False
            Dim hasEchoSlide = False
            Dim hasFF = False
            Dim hasMute = False
            If ProjectPattern IsNot Nothing Then
                hasNotes = (ProjectPattern.Notes.Count > 0)
                For Each evt In ProjectPattern.Events
                    hasEvents = True
                    Select Case evt.EventType
                        Case EventTypes.ChannelMute
                            hasMute = True
                        Case EventTypes.ChannelPan
                            hasPan = True
                        Case EventTypes.ChannelSlidePan
                            hasSlidePan = True
                        Case EventTypes.ChannelSlideVolume
                            hasSlideVolume = True
                        Case EventTypes.ChannelTranspose
                            hasTranspose = True
                        Case EventTypes.ChannelVolume
                            hasVolume = True
                        Case EventTypes.EchoOff
                            ' Each of EchoOff, EchoParams and EchoSources also marks the general
                            ' Echo entry, so Echo is bold if any of the three exist.
                            hasEcho = True
                            hasEchoOff = True
                        Case EventTypes.EchoParams
                            hasEcho = True
                            hasEchoParams = True
                        Case EventTypes.EchoSources
                            hasEcho = True
                            hasEchoSources = True

                        Case EventTypes.SlidePitch, EventTypes.SlideIn, EventTypes.SlideOut, EventTypes.EndSlide
                            hasPitchSlide = True
                        Case EventTypes.FastForwardOn, EventTypes.FastForwardOff
                            hasFF = True
                        Case EventTypes.FineTune
                            hasFineTune = True
                        Case EventTypes.PercussionBase
                            hasPercussion = True
                        Case EventTypes.SetInstrument
                            hasInstrument = True
                        Case EventTypes.SlideEchoVolume
                            hasEchoSlide = True
                        Case EventTypes.SlideVibrato
                            hasVibratoSlide = True
                        Case EventTypes.SongSlideTempo
                            hasSlideTempo = True
                        Case EventTypes.SongSlideVolume
                            hasSongSlideVolume = True
                        Case EventTypes.Tempo
                            hasTempo = True
                        Case EventTypes.SongTranspose
                            hasSongTranspose = True
                        Case EventTypes.SongVolume
                            hasSongVolume = True
                        Case EventTypes.Tremolo
                            hasTremolo = True
                        Case EventTypes.Vibrato
                            hasVibrato = True
                    End Select
                Next
            End If

            With EventViewMenu
                ' The note-based views are bold whenever the pattern has any notes, since they
                ' display note data rather than events.
                ColorMenuItem(.NoteVolume, hasNotes)
                ColorMenuItem(.NoteRing, hasNotes)
                ColorMenuItem(.Instrument, hasInstrument)
                ColorMenuItem(.PercussionBase, hasPercussion)
                ColorMenuItem(.ChannelVolume, hasVolume)
                ColorMenuItem(.ChannelSlideVolume, hasSlideVolume)
                ColorMenuItem(.SongVolume, hasSongVolume)
                ColorMenuItem(.SongSlideVolume, hasSongSlideVolume)
                ColorMenuItem(.Pan, hasPan)
                ColorMenuItem(.ChannelSlidePan, hasSlidePan)
                ColorMenuItem(.Tempo, hasTempo)
                ColorMenuItem(.SlideTempo, hasSlideTempo)
                ColorMenuItem(.FineTune, hasFineTune)
                ColorMenuItem(.Tremolo, hasTremolo)
                ColorMenuItem(.Vibrato, hasVibrato)
                ColorMenuItem(.SlideVibrato, hasVibratoSlide)
                ColorMenuItem(.SlidePitch, hasPitchSlide)
                ColorMenuItem(.Echo, hasEcho)
                ColorMenuItem(.EchoSources, hasEchoSources)
                ColorMenuItem(.EchoParams, hasEchoParams)
                ColorMenuItem(.EchoOff, hasEchoOff)
                ColorMenuItem(.SlideEchoVolume, hasEchoSlide)
            End With
        End Sub
        Private Sub ColorMenuItem(ByVal item As ToolStripMenuItem, ByVal HasContents As Boolean)
            If HasContents Then
                ' Applies the shared font instances created in Init_EventViewModeMenu, so that
                ' method must have run first.
                item.Font = EventViewMenuFontBold
            Else
                item.Font = EventViewMenuFontNormal
            End If
        End Sub

        Private Function IsModeImplemented(ByVal Mode As EventViewModes) As Boolean
            Select Case Mode
                ' This is the same set of ten modes that InitViewMode and DoPaint_EventView
                ' handle. The menu disables every other mode unless it is the current one.
                Case EventViewModes.NoteVolume, EventViewModes.NoteRing, EventViewModes.Instrument, _
                    EventViewModes.PercussionBase, EventViewModes.ChannelVolume, EventViewModes.SongVolume, _
                    EventViewModes.Pan, EventViewModes.Tempo, EventViewModes.FineTune, EventViewModes.Echo

                    Return True
                Case Else
                    Return False
            End Select

        End Function
#End Region

#Region " Draw Functions "

        Private Sub DoPaint_EventView(ByVal g As Graphics)
            ' Dispatches to the painter for the current mode. Modes with an empty case or no case,
            ' such as SlidePan, Tremolo and Vibrato, draw nothing in the event area.
            Select Case EventViewMode
                Case EventViewModes.Pan
                    EventView_Pan_DoPaint(g)

                Case EventViewModes.SlidePan

                Case EventViewModes.ChannelSlideVolume

                Case EventViewModes.ChannelVolume
                    EventView_ChannelVolume_DoPaint(g)

                Case EventViewModes.Echo
                    EventView_Echo_DoPaint(g)

                Case EventViewModes.EchoOff

                Case EventViewModes.EchoParams

                Case EventViewModes.EchoSources

                Case EventViewModes.FineTune
                    EventView_FineTune_DoPaint(g)

                Case EventViewModes.Instrument
                    EventView_Instrument_DoPaint(g)

                Case EventViewModes.NoteRing
                    DoPaint_EventView_NoteRing(g)

                Case EventViewModes.NoteVolume
                    DoPaint_EventView_NoteVolume(g)


                Case EventViewModes.PercussionBase
                    EventView_PercussionBase_DoPaint(g)

                Case EventViewModes.SlideEchoVolume

                Case EventViewModes.SlidePitch

                Case EventViewModes.SlideTempo

                Case EventViewModes.SlideVibrato

                Case EventViewModes.SongSlideVolume

                Case EventViewModes.SongVolume
                    EventView_SongVolume_DoPaint(g)

                Case EventViewModes.Tempo
                    EventView_Tempo_DoPaint(g)
            End Select

        End Sub

#End Region

    End Class
End Namespace
