' Partial piece of a piano-roll control for editing a pattern. It implements the channel-volume
' event lane and declares the state used by the other event lanes, the designer child controls,
' zoom, the note range, selection, playback, cursors and the layout rectangles. In the
' channel-volume lane, a mouse location goes through CheckCursor to CursorHitTest, which picks a
' pencil cursor from the modifier keys. AddEvent snaps the location to a tick, rejects ticks
' already used, registers the new event with both the pattern and this view, then re-sorts and
' repaints. AddEvent and ChangeEvent both leave MouseState at SettingEventValue, and YToValue and
' ValueToY are inverse linear maps between a pixel row and a 0–255 value.
Imports SMME.SnesApu
Imports SMME.Project
Imports SMME.DirectSound
Imports SMME.SMMEMidi.MIDIEvents
Imports System.ComponentModel

Namespace Controls
    <Description("A piano roll control.")> _
    <InitializationEvent("HandleCreated")> _
    <Docking(DockingBehavior.Ask)> _
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    <DefaultProperty("Name")> _
    <DefaultEvent("HandleCreated")> _
    <DesignerCategory("Component")> _
    Partial Public Class ctlPatternView
        Inherits Control
        Implements Interfaces.IProjectItemView, Interfaces.IKeyProcessor

#Region " EventView_ChannelVolume "

        'NOTE: Unless you want the object parented twice on the Pattern, only add the object through the pattern

        'NOTE: This particular event is not singularly associated with a stack.

        'communal variables
        Dim EventView_ChannelVolume_MinHeight As Integer

        'data variables
        Private _EventObjects_ChannelVolume As List(Of EventObject)

        ''' <summary>
        ''' Rebuilds the channel-volume subset of EventObjects on every read, keeping only events
        ''' whose EventType is ChannelVolume, in the order EventObjects yields them. EventHitTest
        ''' uses consecutive entries as neighbours on the time axis, so it depends on that order
        ''' being ascending by tick.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Private ReadOnly Property EventObjects_ChannelVolume As List(Of EventObject)
            Get
                ' The backing list is created on the first read only and is reused after that.
                If Me._EventObjects_ChannelVolume Is Nothing Then
                    Me._EventObjects_ChannelVolume = New List(Of EventObject)
                Else
                    ' Every read empties and refills the same list instance, so a reference
                    ' obtained from an earlier read changes under its holder. EventHitTest takes a
                    ' ToArray copy before iterating for this reason.
                    Me._EventObjects_ChannelVolume.Clear()
                End If
                For Each EV As EventObject In Me.EventObjects
                    If EV.EventType = SMME.Project.EventTypes.ChannelVolume Then
                        Me._EventObjects_ChannelVolume.Add(EV)
                    End If
                Next
                Return Me._EventObjects_ChannelVolume
            End Get
        End Property

        'EventView
        '---------

        Public Sub EventView_ChannelVolume_Init()
        End Sub

        ''' <summary>
        ''' Chooses the pencil cursor from the modifier state, and only while the mouse is in the
        ''' Normal state. Ctrl, Shift and Alt each get their own pencil variant. Any other value
        ''' from GetModKeyState, including no modifier, gets the plain pencil.
        ''' </summary>
        Private Sub EventView_ChannelVolume_CursorHitTest(ByVal Location As Point)
            If Me.MouseState = MouseStates.Normal Then
                Dim M As ModKeyStates = GetModKeyState()
                If M = ModKeyStates.Ctrl Then
                    DOCL("EventView_ChannelVolume_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilPlus", TraceCategories.Cursor)
                    Me.LocalCursor = PatternViewCursors.Cur_PencilPlus
                ElseIf M = ModKeyStates.Shift Then
                    DOCL("EventView_ChannelVolume_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilMinus", TraceCategories.Cursor)
                    Me.LocalCursor = PatternViewCursors.Cur_PencilMinus
                ElseIf M = ModKeyStates.Alt Then
                    DOCL("EventView_ChannelVolume_CursorHitTest: LocalCursor = PatternViewCursors.Cur_PencilEllipsis", TraceCategories.Cursor)
                    Me.LocalCursor = PatternViewCursors.Cur_PencilEllipsis
                Else
                    DOCL("EventView_ChannelVolume_CursorHitTest: LocalCursor = PatternViewCursors.Cur_Pencil", TraceCategories.Cursor)
                    Me.LocalCursor = PatternViewCursors.Cur_Pencil
                End If
            End If
        End Sub

        ''' <summary>
        ''' Splits the lane horizontally into bands. Each event owns the span from its own x
        ''' position up to the next event's x, and the last event's band runs on to the end of the
        ''' roll. With EventViewRect.X = 48, ScrollX = 0, TickWidth = 4 and events at ticks 0 and
        ''' 48, the first band covers x 49 to 240 and the second starts at 241. A point at x 100
        ''' returns the first event. An empty lane never enters the loop and returns Nothing.
        ''' </summary>
        Private Function EventView_ChannelVolume_EventHitTest(ByVal Location As Point) As EventObject
            If Not Me.EventViewRect.Contains(Location) Then Return Nothing
            Dim arrEVs() As EventObject = Me.EventObjects_ChannelVolume.ToArray
            Dim EvX As Integer
            Dim EvRect As Rectangle
            Dim EvX2 As Integer
            For i As Integer = 0 To arrEVs.Length - 1
                Dim EV As EventObject = arrEVs(i)
                ' Same tick-to-pixel mapping that AddEvent inverts, including the +1 offset, so a
                ' clicked pixel and the tick stored for it line up.
                EvX = Me.EventViewRect.X + (EV.Tick * Me.TickWidth) - Me.ScrollX + 1
                If i = 0 Then
                    'If the point lands before our first event, we know there's no event hit
                    If Location.X < EvX Then Return Nothing
                End If
                ' The last event has no successor, so its band extends to the right end of the
                ' virtual roll. A click anywhere after the final volume change still hits that
                ' event.
                If i = arrEVs.Count - 1 Then
                    EvX2 = Me.VirtualRollRect.Right + Me.EventViewRect.Left - 1
                Else
                    EvX2 = Me.EventViewRect.X + (arrEVs(i + 1).Tick * Me.TickWidth) - Me.ScrollX + 1
                End If
                EvRect.X = EvX
                EvRect.Width = EvX2 - EvX
                ' Each band spans the full lane height, so only X decides the hit. The event's
                ' drawn value height plays no part.
                EvRect.Y = Me.EventViewRect.Y
                EvRect.Height = Me.EventViewRect.Height
                If EvRect.Contains(Location) Then
                    Return EV
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Convenience overload for callers without a mouse-event location. It reads the current
        ''' screen mouse position and converts it to client coordinates.
        ''' </summary>
        Private Sub EventView_ChannelVolume_CheckCursor()
            EventView_ChannelVolume_CheckCursor(Me.PointToClient(Control.MousePosition))
        End Sub

        ''' <summary>
        ''' Does nothing outside the lane's outer rectangle, in any mouse state other than Normal,
        ''' or with any tool other than Pencil. In those cases the cursor is left as it was.
        ''' </summary>
        Private Sub EventView_ChannelVolume_CheckCursor(ByVal Location As Point)
            If Not Me.EventViewOuterRect.Contains(Location) Then
                Return
            End If
            Select Case Me.MouseState
                Case MouseStates.Normal
                    Select Case Me.ToolState
                        Case ToolStates.Pencil
                            'Set cursor for pencil tool
                            EventView_ChannelVolume_CursorHitTest(Location)
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Inverts the pixel mapping to get a tick. With X = 100, ScrollX = 0, EventViewRect.X = 48
        ''' and TickWidth = 4, the raw value is (100 - 49) / 4 = 12.75. VB's "/" keeps this as a
        ''' Double, which is then passed to GetSnappedValue.
        ''' </summary>
        Private Sub EventView_ChannelVolume_AddEvent(ByVal Location As Point)
            Dim Tick As Integer = GetSnappedValue((Location.X + Me.ScrollX - Me.EventViewRect.X - 1) / Me.TickWidth, False)
            ' Only one channel-volume event is allowed per tick. On a duplicate the method returns
            ' before changing MouseState, and nothing is created.
            For Each EV In Me.EventObjects_ChannelVolume
                If EV.Tick = Tick Then
                    Return
                End If
            Next
            ' The mouse state is switched before the event exists, so the press that created the
            ' event continues as a value-setting gesture.
            Me.MouseState = MouseStates.SettingEventValue
            ' The model Event is added to the pattern first and only then wrapped in an
            ' EventObject for this view. This matches the rule that lane objects are added through
            ' the pattern.
            Dim NewEvent As New [Event](Me.ProjectPattern)
            NewEvent.EventType = EventTypes.ChannelVolume
            NewEvent.Tick = Tick
            ' The initial value comes from the click height, through the same mapping that
            ' ValueToY reverses for drawing.
            NewEvent.Param1 = Me.EventView_ChannelVolume_YToValue(Location.Y)
            Me.ProjectPattern.AddEvent(NewEvent)

            Dim newEventObject As New EventObject(NewEvent)
            Me.AddEventObject(newEventObject)

            ' Both the pattern and the view are re-sorted after insertion. This keeps the tick
            ' order that EventHitTest relies on when it derives band edges from neighbouring
            ' events.
            Me.ProjectPattern.SortItems()
            Me.SortItems()
            Me.InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Removal goes through DeleteEventObject, and then only the event lane is invalidated.
        ''' </summary>
        Private Sub EventView_ChannelVolume_RemoveEvent(ByVal evt As EventObject)
            Me.DeleteEventObject(evt)
            Me.InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Writes the value straight onto the existing EventObject's Param1. The tick is untouched,
        ''' so no re-sort is done here, and MouseState is kept at SettingEventValue while the drag
        ''' continues.
        ''' </summary>
        Private Sub EventView_ChannelVolume_ChangeEvent(ByVal evt As EventObject, ByVal NewValue As Byte)
            Me.MouseState = MouseStates.SettingEventValue
            evt.Param1 = NewValue
            Me.InvalidateEventView()
        End Sub

        ''' <summary>
        ''' Linear map from a pixel row to 0–255. Row rBottom gives 0 and row rTop gives 255.
        ''' Example: EventViewRect.Y = 300, Bottom = 436, MinHeight = 0 gives hRange = 136. Y = 368
        ''' gives hPos = 68, ratio 0.5 and target 127.5, which CInt rounds half-to-even to 128.
        ''' </summary>
        Private Function EventView_ChannelVolume_YToValue(ByVal Y As Integer) As Byte
            Dim rTop As Integer = Me.EventViewRect.Y 'Should be less than rBottom
            ' MinHeight lifts the zero line above the lane's bottom edge. Clicks in that bottom
            ' strip give hPos 0 through Math.Max and so map to 0.
            Dim rBottom As Integer = Me.EventViewRect.Bottom - Me.EventView_ChannelVolume_MinHeight
            Dim hRange As Integer = rBottom - rTop
            Dim hPos As Integer = Math.Max(0, rBottom - Y)
            Dim ratio As Double = hPos / hRange
            Dim targetValue As Double = ratio * &HFF
            Dim CV As Byte
            ' A click above rTop gives a ratio above 1 and a target above 255. The integer target
            ' goes through Clamp before landing in the Byte.
            Clamp(CV, CInt(targetValue))
            Return CV
        End Function

        ''' <summary>
        ''' Inverse of YToValue: 0 maps to rBottom and 255 to rTop. With the same geometry, value
        ''' 128 gives ratio 0.502, hPos CInt(68.27) = 68 and Y = 436 - 68 = 368. Clicking that row
        ''' gives back 128.
        ''' </summary>
        Private Function EventView_ChannelVolume_ValueToY(ByVal CV As Byte) As Integer
            Dim rTop As Integer = Me.EventViewRect.Y 'Should be less than rBottom
            Dim rBottom As Integer = Me.EventViewRect.Bottom - Me.EventView_ChannelVolume_MinHeight
            Dim hRange As Integer = rBottom - rTop
            Dim ratio As Double = CV / &HFF
            Dim hPos As Integer = CInt(ratio * hRange)
            Return rBottom - hPos
        End Function


#End Region

#Region " EventView_Echo "
        'data variables
        Private _EventObjects_Echo As List(Of EventObject)

#End Region

#Region " EventView_FineTune "
        ''' <summary>
        ''' Fine-tune lane counterpart of the channel-volume MinHeight, plus its own cached event
        ''' subset.
        ''' </summary>
        Private EventView_FineTune_MinHeight As Integer
        Private _EventObjects_FineTune As List(Of EventObject)

#End Region

#Region " EventView_Instrument "
        'communal variables
        Private Const EventMarginY_Instrument = 4
        Private Const EventHeight_Instrument As Integer = 16
        ''' <summary>
        ''' Each instrument row is 20 pixels: a 16-pixel event plus a 4-pixel margin.
        ''' </summary>
        Private Const EventRowHeight_Instrument As Integer = EventHeight_Instrument + EventMarginY_Instrument
        Private Const TeleDrop_Alpha As Single = 0.5F

        'data variables
        Private _EventObjects_Instrument As List(Of EventObject)
        ''' <summary>
        ''' Nullable, so the absence of a drop tick is held as Nothing rather than as some tick
        ''' value.
        ''' </summary>
        Private _DropTeleTick As Int32?
        Private _DraggedInstrument As SMME.Project.Instrument
        Private _DropTeleObject As EventObject

        'child form variables
        Private _SetInstrumentForm As frmSetInstrument
        Private _EventByteValueForm As frmEventByteValue

        'EventView
        '---------

#End Region

#Region " EventView_Pan "

        'communal variables
        Private _PanForm As frmPan
        ''' <summary>
        ''' Click location kept for the pan lane, so later mouse handling can refer back to where
        ''' the gesture began.
        ''' </summary>
        Private _EVNV_ClickLocation As Point

        Private EventView_Pan_CenterWorkHeight As Integer
        Private EventView_Pan_CenterDrawHeight As Integer

        'data variables
        Private _EventObjects_Pan As List(Of EventObject)

        'EventView

#End Region

#Region " EventView_PercussionBase "
        ''' <summary>
        ''' Cached subset lists like this one follow the pattern of EventObjects_ChannelVolume, one
        ''' list per lane type.
        ''' </summary>
        Private _EventObjects_PercussionBase As List(Of EventObject)

#End Region

#Region " EventView_SongVolume "
        Private EventView_SongVolume_MinHeight As Integer
        Private _EventObjects_SongVolume As List(Of EventObject)
        'EventView

#End Region

#Region " EventView_Template "
        'Communal objects

        'Data objects
        Private _EventObjects_Template As List(Of EventObject)

        'EventView

#End Region

#Region " EventView_Tempo "
        Private EventView_Tempo_MinHeight As Integer

        Private _EventObjects_Tempo As List(Of EventObject)

#End Region

#Region " Controls "

        ''' <summary>
        ''' Designer-style container for components owned by this control.
        ''' </summary>
        Private components As System.ComponentModel.IContainer
        ''' <summary>
        ''' Child controls are declared Friend WithEvents, so other parts of this partial class can
        ''' attach handlers with Handles clauses.
        ''' </summary>
        Friend WithEvents VertScrollbar As System.Windows.Forms.VScrollBar
        Friend WithEvents lblDebug1 As System.Windows.Forms.Label
        Friend WithEvents lblDebug2 As System.Windows.Forms.Label
        Friend WithEvents lblDebug3 As System.Windows.Forms.Label
        Friend WithEvents lblDebug4 As System.Windows.Forms.Label
        Friend WithEvents pbDebug1 As System.Windows.Forms.PictureBox
        Friend WithEvents pbDebug2 As System.Windows.Forms.PictureBox
        Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
        Friend WithEvents btnTsToolPencil As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsToolSelect As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsToolPlay As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsSep1 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents btnTsUndo As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsRedo As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsSep2 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents btnTsCut As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsCopy As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsPaste As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsDelete As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsSep3 As System.Windows.Forms.ToolStripSeparator
        ''' <summary>
        ''' The snap split button is paired with the mnuSnapTo drop-down and its bar and
        ''' beat-fraction items declared below.
        ''' </summary>
        Friend WithEvents btnTsSnap As System.Windows.Forms.ToolStripSplitButton
        Friend WithEvents btnTsZoomIn As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsZoomOut As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsSep4 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents btnTsRewind As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsStop As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsPlayFromStart As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsPlay As System.Windows.Forms.ToolStripButton
        Friend WithEvents mnuSnapTo As System.Windows.Forms.ToolStripDropDownMenu
        Friend WithEvents mnuSnapToBar As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuSnapToBeat As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuSnapToHalfBeat As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuSnapToThirdBeat As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuSnapToQuarterBeat As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuSnapToSixthBeat As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuSnapToEighthBeat As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents btnTsGhostNotes As System.Windows.Forms.ToolStripButton
        ''' <summary>
        ''' A WinForms timer, so its Tick events arrive on the UI thread.
        ''' </summary>
        Friend WithEvents timDragScrollTimer As System.Windows.Forms.Timer
        Friend WithEvents ctxEventViewMode As System.Windows.Forms.ContextMenuStrip
        Friend WithEvents txtTsTpb As System.Windows.Forms.ToolStripTextBox
        Friend WithEvents btnTsSep5 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents lblTsTpb As System.Windows.Forms.ToolStripLabel
        Friend WithEvents btnTsPlayAllFromStart As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsPause As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsPlayAll As System.Windows.Forms.ToolStripButton
        Friend WithEvents btnTsRepeat As System.Windows.Forms.ToolStripButton

#End Region

#Region " Declarations "

        ''' <summary>
        ''' MinZoom and MaxZoom are the first and last entries of ZoomLevels. The presets 0.25, 0.5,
        ''' 1, 2, 4 and 8 each double the one before.
        ''' </summary>
        Private Const MaxZoom As Double = 8 'changing this while running could introduce bugs
        Private Const MinZoom As Double = 0.25
        ''' <summary>Array of pre-set zoom levels.</summary>
        Private ZoomLevels() As Double = {MinZoom, 0.5, 1, 2, 4, MaxZoom}
        Private IsInited As Boolean 'change this to a DateTime if you need to cache it
        Public Event Load As LoadEventHandler
        Public Event PatternLoaded As PatternLoadedEventHandler
        ''' <summary>
        ''' Starts at 1, which is the third of the six presets in ZoomLevels.
        ''' </summary>
        Private _ZoomLevel As Double = 1 'Temporarily kept in this scope.
        Private _NotePropertiesForm As frmNoteProperties
        Dim _ReadOnlyMode As Boolean
        Private _Dirty As Boolean
#End Region

#Region " Project Constants "
        'project settings
        Public Const ShowEntireNoteRange As Boolean = True

        'constants
        Public Const NoteSizeWidth = 5                              'default is 5. The width of a note, in ticks
        Public Const DefaultNoteHeight As Integer = 16    'default is 16? Doesn't really matter because it changes based on Rect data
        Public Const MinNoteHeight As Integer = 12                  'default is 12.
        Public Const MaxNoteHeight As Integer = 32                  'default is 32.
        'This should be the default height for the whole thing, then the original height of each part relative to that height (PercussionBasePercent?)
        Public Const HighestPossibleNote As Short = 198
        ''' <summary>
        ''' The possible-note range, -128 to 198, is wider than the playable range, 0 to 84. Notes
        ''' outside the playable span can therefore be held in the data.
        ''' </summary>
        Public Const LowestPossibleNote As Short = -128
        Public Const HighestPlayableNote As Short = 84              'default is 84 - Number of notes on the roll - the number of notes at the bottom needed to play the lowest of standard notes 84
        Public Const LowestPlayableNote As Short = 0                'default is 0 - the number of notes at the bottom needed to play the lowest of standard notes 0
        Public Const DefaultHighestNoteOnRoll As Short = 84         'default is 84 - The default highest note value on the roll to show.
        Public Const DefaultLowestNoteOnRoll As Short = 0           'default is 0 - The default lowest note value on the roll to show.
        Public Const LowestHighNote As Short = 60                   'default is 60 - (distance between highest playable and highest high note (540Hz or 12kHz)) - If you go too high, there're no percussion headers that ring properly.
        Public Const HighestLowNote As Short = 12 'default is 12 - If you go any lower, the headers start to overlap. If you go higher, the headers won't repeat in time with themselves.
        Public Const ExtraNotes As Short = 24                       'default is 24

        'note snapping
        Public Const EventSizeWidth = 5                             'default is 5
        ''' <summary>
        ''' Width used for events drawn without a defined length, compared with EventSizeWidth for
        ''' sized ones.
        ''' </summary>
        Public Const IndefEventWidth = 24                           'default is 24
        Public Const EventHeight As Integer = 12          'default is 12
        Public Const EventSpacing = 2                               'default is 2
        Public Const EventRowHeight As Integer = EventHeight + EventSpacing 'default is 14
        ''' <summary>
        ''' Pixel padding for note text, with a one-pixel offset for its shadow.
        ''' </summary>
        Private Const NoteTextPadding As Integer = 2
        Private Const NoteTextShadowAdjust As Integer = 1
        Public Const ShrinkOnDrag = True
#End Region

#Region " Project Data Variables "

        ''' <summary>
        ''' View-side wrappers for the pattern's notes and events. The per-lane subsets such as
        ''' EventObjects_ChannelVolume are filtered from the EventObjects collection.
        ''' </summary>
        Private _Notes As List(Of NoteObject)
        Private _EventObjects As List(Of EventObject)

#Region " Project Private Selection "

        'Selection objects are associated with an assoc. container to avoid lazy objects such as the border note object, and the row delimiter event object.
        Private _SelectedNotes As NoteSelectionList
        ''' <summary>
        ''' Note being edited, with its saved pre-edit state and grab offset, so a drag can be
        ''' measured from where it began and compared with the original.
        ''' </summary>
        Private _ChangingNote As NoteObject
        Private _ChangingSelectedNotes As NoteSelectionList
        Private _SavedNoteState As BackupNoteObject
        Private _SavedSelectedNoteStates As NoteSelectionList
        Private _NoteGrabOffset As Point
        ''' <summary>
        ''' The last length, volume and ring values used, kept between edits.
        ''' </summary>
        Private _LastNoteLength As Integer
        Private _LastNoteVolume As Integer
        Private _LastNoteRing As Integer
        Private _SelectedEvents As EventSelectionList
        ''' <summary>
        ''' Event-side counterparts of the note editing fields above.
        ''' </summary>
        Private _ChangingEvent As EventObject
        Private _ChangingSelectedEvents As List(Of EventObject)
        Private _SavedEventState As BackupEventObject
        Private _SavedSelectedEventStates As List(Of EventObject)
        Private _EventGrabOffset As Point
        Private _LastEventLength As Integer

#End Region

        'code variables
        Private _NoteValueBeingPlayed As Int32?

        'project variables
        Private _HighestNoteOnRoll As Short
        Private _LowestNoteOnRoll As Short
        ''' <summary>
        ''' The previous note bounds are kept alongside the current ones, so a change in the shown
        ''' range can be compared against the last one.
        ''' </summary>
        Private _PrevHighestNoteToShow As Short
        Private _PrevLowestNoteToShow As Short
        Private _PrevHighestNoteOnSheet As Short
        Private _PrevLowestNoteOnSheet As Short

        'visual variables
        'tick width is actually a function, not a variable
        Private _NoteHeight As Integer

#End Region

#Region " EventView Modes "

        Const ModeButtonMargin As Integer = 2
        Const ModeButtonPadding As Integer = 1
        ''' <summary>
        ''' Private constant set to False. Any code guarded by it keeps the event-lane mode from
        ''' being persisted.
        ''' </summary>
        Private Const PersistEventViewMode As Boolean = False

#End Region

#Region " Normal Variables/Properties "

#Region " EventView Modes "

        Private _EventViewMode As EventViewModes
        Private _EventViewModeMenuInited As Boolean
        Private _EventViewMenu As EventViewMenuItems
        ''' <summary>
        ''' Normal and bold fonts for the event-lane mode menu, declared together on one line.
        ''' </summary>
        Private _EventViewMenuFontNormal, _EventViewMenuFontBold As Font

#End Region

        ''' <summary>
        ''' Disposable objects gathered in one list, so they can be released together.
        ''' </summary>
        Private _Disposables As List(Of IDisposable)

#End Region

#Region " View Events "

        Public Event PlaybackStarted As PlaybackStartedEventHandler
        Public Event PlaybackStopped As PlaybackStoppedEventHandler
        ''' <summary>
        ''' The existing note gives the timing. Handlers see the selection only after it has
        ''' settled.
        ''' </summary>
        Public Event SelectionChanged As SelectionChangedEventHandler 'Raised after the program finishes the selection process (selecting nothing, selecting one or more notes, changing the selection of one or more notes, etc.)
        Public Event DebugUpdate As DebugUpdateEventHandler

#End Region

#Region " Graphic Variables"

        ''' <summary>
        ''' Eight channels, matching the eight per-channel colours ChannelColor0 to ChannelColor7
        ''' below.
        ''' </summary>
        Private Const NumChannels As Integer = 8
        Private SelectedColor As Color
        Private PlayingColor As Color
        Private ChannelColor0 As Color
        Private ChannelColor1 As Color
        Private ChannelColor2 As Color
        Private ChannelColor3 As Color
        Private ChannelColor4 As Color
        Private ChannelColor5 As Color
        Private ChannelColor6 As Color
        Private ChannelColor7 As Color
        Private Const EventTextFontSize As Integer = 9

#End Region

#Region " Graphic Objects "

#Region " Permanent Reusable Objects "
        'Graphic objects list
#End Region

#Region " Permanent Indep Objects "
        ''' <summary>
        ''' Accumulator for mouse-wheel deltas.
        ''' </summary>
        Private WheelTicks As Integer

#End Region

#End Region

#Region " Project Properties "

        Private _ProjectSheet As Sheet

#End Region

#Region " Visual Properties "

        ''' <summary>
        ''' Ticks per measure is stored as a field rather than a constant.
        ''' </summary>
        Private _TicksPerMeasure As Integer 'Leave this here, in case we want to use multiple types of meausre setups in the future

#End Region

#Region " Playback Properties "

        Const PLAYBACK_TICKS_PER_MS As Double = 1

        ''' <summary>
        ''' WithEvents, so the sound player's events can be handled by this control.
        ''' </summary>
        Private WithEvents _SoundPlayer As Player

        Private _PlaybackMarkerVisible As Boolean
        ''' <summary>
        ''' Playback marker position, together with the flag that shows or hides it.
        ''' </summary>
        Private _PlaybackMarkerTime As Int32

        Private WithEvents _PlaybackTimer As Timer

        Private _StartPlaybackTime As Long

        ''' <summary>
        ''' Start, marker and last positions are kept as Long counter values, so elapsed playback
        ''' time can be found by subtracting them.
        ''' </summary>
        Private _PlaybackMarkerPcTicks As Long
        Private _StartPlaybackPcTicks As Long
        Private _LastPlaybackPcTicks As Long
        Private _IsPlaying As Boolean

        Private _PlaybackTempo As Integer

        Private _PlayedNote As NoteObject

#End Region

#Region " Mouse State "

#End Region

#Region " Mouse Variables "

#End Region

#Region " Component Model "

#End Region

#Region " Cursor Variables "

        ''' <summary>
        ''' Two cursor slots. Pencil hit testing writes LocalCursor, and GlobalCursor is held
        ''' separately.
        ''' </summary>
        Dim _LocalCursor As Cursor
        Dim _GlobalCursor As Cursor

#End Region

#Region " Form Host Events "
        ''' <summary>
        ''' WithEvents reference to the containing form, so this control can react to its events.
        ''' </summary>
        Dim WithEvents _HostForm As Form

#End Region

#Region " Layout Variables "

#Region " General Layout Variables "

        ''' <summary>
        ''' Fixed layout sizes in pixels: scrollbar 17, time bar 24, note label panel 48, and an
        ''' initial event-lane height of 136.
        ''' </summary>
        Private Const ScrollbarThickness As Integer = 17
        Private Const TimebarHeight As Integer = 24
        Private Const NoteLabelPanelWidth As Integer = 48
        ''' <summary>
        ''' Base pixels per tick before zoom.
        ''' </summary>
        Private Const TickWidthBase As Integer = 4
        Private Const Init_EventViewHeight As Integer = 136


#End Region

#Region " Component Rectangles "

        Private Const TrackExtraBeats As Integer = 32               'default is 32 for some reason
        ''' <summary>
        ''' Default track length, with 32 extra beats defined by TrackExtraBeats above.
        ''' </summary>
        Private Const DefaultTrackLength As Integer = 384

        ''' <summary>
        ''' Cached layout rectangles for the control's regions, including the unused corner areas.
        ''' </summary>
        Dim _OuterRollRect As Rectangle
        Dim _OuterRollNoScrollRect As Rectangle
        Dim _TimebarRect As Rectangle
        Dim _NoteLabelPanelRect As Rectangle
        Dim _RollViewRect As Rectangle
        Dim _NotesAndRollRect As Rectangle
        Dim _EventsAndRollRect As Rectangle
        Dim _EventsTimeAndRollRect As Rectangle
        Dim _EventViewRect As Rectangle
        Dim _EventViewLeftPanelRect As Rectangle
        Dim _UnusedNWRect As Rectangle
        Dim _UnusedNERect As Rectangle
        Dim _UnusedSERect As Rectangle

        ''' <summary>
        ''' Origins for panning: the click point and the roll position at that moment, so the view
        ''' offset can be computed from the mouse movement.
        ''' </summary>
        Private _PanClickOrigin As Point
        Private _PanRollOrigin As Point

        Dim _TimeGridMinorTicks As Integer

        ''' <summary>
        ''' Current event-lane height, separate from the constant initial value.
        ''' </summary>
        Dim _EventViewHeight As Integer

#End Region

#Region " Control Constants "
        Private Const NoteLabelMargin As Integer = 5
        Private Const TimeLabelMarginLeft As Integer = 3
        Private Const NoteNoteMargin As Integer = 3
        Private Const EventRowTopMargin As Integer = 3

#End Region

#Region " Layout Variables "

        Private _ShowGhostNotes As Boolean

#End Region

#Region " Graphic Code Variables "

        Private _PrevLineCursorX As Integer
        ''' <summary>
        ''' Previous and pending x positions of the line cursor, so a repaint can cover both the old
        ''' and the new position.
        ''' </summary>
        Private _LineCursorToPaintX As Integer

#End Region

#End Region

    End Class
End Namespace
