' Plays the edited pattern through the shared sound player and keeps a one-pixel playback marker
' and a highlighted note in step with it on the control. StartPlayback sorts items, builds SPC
' data from a temporary song made from either the pattern alone or its whole sheet, loads and
' starts Globals.SoundPlayer, sets IsPlaying and then starts a timer. On each timer tick the
' player's played-sample count is turned into a music tick, which moves the marker, repaints the
' strips it left and entered, updates PlayedNote and stops playback once the sheet length is
' passed. IsPlaying drives the enabled state of the transport buttons, and ResetPlaybackMarker
' returns all marker fields to zero. The file also holds the control's nested enums, delegates and
' small helper types.
Imports System.ComponentModel
Imports SMME.Common
Imports SMME.Interfaces

Namespace Controls
Partial Public Class ctlPatternView
    Inherits Control
    Implements IProjectItemView
    Implements IKeyProcessor

#Region "Controls"

#End Region

#Region "Playback Timer"

    ''' <summary>Interval used in <see cref="PlaybackTimer"/>. To achieve better performance, this is large
    '''compared to the real-time resolution of <see cref="Microsoft.VisualBasic.DateAndTime.Now.Ticks"/> (10 million ticks/second).
    '''All playback should be synchronized to the beginning of the pattern. This ensures seamless looping if the pattern is played repeatedly.</summary>
    Private Const PLAYBACK_TIMER_INTERVAL As Integer = 50&

    ''' <summary>
    ''' Number of DateTime ticks (100 ns each) per music tick in the wall-clock path of
    ''' OldPlaybackTimerTick: 20000 ticks is 2 ms, so one second of elapsed time (10,000,000 ticks)
    ''' advances the marker by 500 music ticks.
    ''' </summary>
    Private Const PLAYBACK_PC_TICKS_PER_MUSIC_TICK As Double = 20000&

#End Region

#Region "Playback"

#Region "Member Variables"

#End Region

#Region "Properties"

    ''' <summary>
    ''' The marker starts hidden; StartPlayback shows it and ResetPlaybackMarker hides it again.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property PlaybackMarkerVisible As Boolean
        Get
            Return _PlaybackMarkerVisible
        End Get
        Set(value As Boolean)
            _PlaybackMarkerVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Position of the marker in music ticks. NewPlaybackTimerTick sets it from the sound player's
    ''' sample counter, and StartPlayback copies it into StartPlaybackTime.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property PlaybackMarkerTime As Integer
        Get
            Return _PlaybackMarkerTime
        End Get
        Set(value As Integer)
            _PlaybackMarkerTime = value
        End Set
    End Property

    ''' <summary>
    ''' Marker position in roll coordinates, before scrolling; GetPlaybackMarkerClientRect subtracts
    ''' ScrollX to get a client position.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public ReadOnly Property PlaybackMarkerX As Integer
        Get
            Return TickToRollX(PlaybackMarkerTime)
        End Get
    End Property

    ''' <summary>
    ''' Because the Tick handler is bound with Handles _PlaybackTimer.Tick, assigning a new Timer
    ''' through this setter also attaches PlaybackTimer_Tick to it.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Private Property PlaybackTimer As Timer
        Get
            Return _PlaybackTimer
        End Get
        Set(value As Timer)
            _PlaybackTimer = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Private Property StartPlaybackTime As Long
        Get
            Return _StartPlaybackTime
        End Get
        Set(value As Long)
            _StartPlaybackTime = value
        End Set
    End Property

    ''' <summary>
    ''' Start time divided by ZoomLevel, rounded by CInt to the nearest integer with ties to even;
    ''' for example 250 ticks at zoom 4 gives 62.5, which becomes 62.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Private ReadOnly Property StartPlaybackX As Integer
        Get
            Return CInt(StartPlaybackTime / ZoomLevel)
        End Get
    End Property

    ''' <summary>
    ''' Only written by the wall-clock path and by ResetPlaybackMarker; after an
    ''' OldPlaybackTimerTick it equals the current DateTime tick count.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Private Property PlaybackMarkerPcTicks As Long
        Get
            Return _PlaybackMarkerPcTicks
        End Get
        Set(value As Long)
            _PlaybackMarkerPcTicks = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Private Property StartPlaybackPcTicks As Long
        Get
            Return _StartPlaybackPcTicks
        End Get
        Set(value As Long)
            _StartPlaybackPcTicks = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Private Property LastPlaybackPcTicks As Long
        Get
            Return _LastPlaybackPcTicks
        End Get
        Set(value As Long)
            _LastPlaybackPcTicks = value
        End Set
    End Property

    ''' <summary>
    ''' One-pixel-wide client rectangle under the current marker, spanning the full height of the
    ''' time bar and roll area.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public ReadOnly Property PlaybackMarkerRect As Rectangle
        Get
            Return GetPlaybackMarkerClientRect(PlaybackMarkerX)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property IsPlaying As Boolean
        Get
            Return _IsPlaying
        End Get
        Set(value As Boolean)
            ' The toolbar and note-highlight updates below run only when Globals.SetWithDiff
            ' returns True, so setting the same value again does nothing.
            If Globals.SetWithDiff(_IsPlaying, value) Then
                _IsPlaying = value

                If _IsPlaying Then
                    ' Any mouse drag or selection in progress is cancelled as soon as playback
                    ' begins.
                    CancelMouseOperation()
                    btnTsStop.Enabled = True
                    btnTsPause.Enabled = True
                    btnTsPlay.Enabled = False
                    btnTsPlayAll.Enabled = False
                    btnTsPlayFromStart.Enabled = False
                    btnTsPlayAllFromStart.Enabled = False
                Else
                    ' Clearing PlayedNote repaints the last highlighted note so no highlight is
                    ' left once playback ends.
                    PlayedNote = Nothing
                    btnTsStop.Enabled = False
                    btnTsPause.Enabled = False
                    btnTsPlay.Enabled = True
                    btnTsPlayAll.Enabled = True
                    btnTsPlayFromStart.Enabled = True
                    btnTsPlayAllFromStart.Enabled = True
                End If

                DebugWindow_SetValue("IsPlaying", _IsPlaying)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Initial tempo of the last song built by LoadSPC; SamplesToTick divides by it and returns 0
    ''' while it is 0.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property PlaybackTempo As Integer
        Get
            Return _PlaybackTempo
        End Get
        Set(value As Integer)
            _PlaybackTempo = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
    Public Property PlayedNote As NoteObject
        Get
            Return _PlayedNote
        End Get
        Set(value As NoteObject)
            ' Both the old and the new note are repainted, so the previous highlight is erased and
            ' the new one drawn; InvalidateNote ignores Nothing, so going to or from no note is
            ' handled.
            If Globals.Diff(_PlayedNote, value) Then
                Dim OldNote As NoteObject = _PlayedNote
                _PlayedNote = value
                InvalidateNote(OldNote)
                InvalidateNote(_PlayedNote)
            End If
        End Set
    End Property

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Sets up playback state: no timer is running and the marker is hidden at tick 0 until
    ''' StartPlayback is called.
    ''' </summary>
    Private Sub Init_Playback()
        IsPlaying = False
        PlaybackTimer = New Timer

        PlaybackMarkerVisible = False
        ResetPlaybackMarker()
    End Sub

#End Region

#Region "EventHandlers"

#Region "Timer"

    ''' <summary>
    ''' Each timer tick forwards to NewPlaybackTimerTick; OldPlaybackTimerTick is not called from
    ''' here.
    ''' </summary>
    Private Sub PlaybackTimer_Tick(sender As Object, e As EventArgs) Handles _PlaybackTimer.Tick
        NewPlaybackTimerTick()
    End Sub

    Private Sub NewPlaybackTimerTick()

        ' Ticks that arrive while not playing, for example after StopPlayback, change nothing.
        If IsPlaying Then
            Dim PreviousX As Integer = PlaybackMarkerX

            ' Time is taken from the sound player's played-sample count rather than from the
            ' clock, so the marker follows the audio actually produced.
            PlaybackMarkerTime = SamplesToTick(Globals.SoundPlayer.PlayedSampleCounter)

            ' The strips at both the old and new X are repainted so the old marker line
            ' disappears.
            InvalidatePlaybackMarker(PreviousX, PlaybackMarkerX)

            ' Once the marker passes the sheet length, StopPlayback clears IsPlaying, so the
            ' GetPlayedNote call below returns Nothing and the highlight is cleared.
            If PlaybackMarkerTime > ProjectPattern.Sheet.Length(True) Then
                StopPlayback()
            End If

            PlayedNote = GetPlayedNote(PlaybackMarkerTime)
        End If

    End Sub

    Private Sub NewPlaybackTimerTick_DebugStuff()

    End Sub

    ''' <summary>
    ''' Wall-clock version of the tick: the marker time is StartPlaybackTime plus elapsed DateTime
    ''' ticks divided by PLAYBACK_PC_TICKS_PER_MUSIC_TICK.
    ''' </summary>
    Private Sub OldPlaybackTimerTick()
        'Run in UI thread

        Static Within As Boolean = False

        ' The Static flag keeps a second call from running while one is already in progress.
        If Within Then ' SingleThread_Timer Handler running once at a time
            Return
        End If

        Within = True

        Dim iOldX As Integer = PlaybackMarkerX

        ' Playback stops once the marker reaches the width of the virtual roll.
        If PlaybackMarkerX >= VirtualRollRect.Width Then 'Stop playback if past end of pattern
            StopPlayback()
        Else
            Dim lCurrentPcTicks As Long = Microsoft.VisualBasic.DateAndTime.Now.Ticks
            Dim lTempoPcTicks As Long = lCurrentPcTicks - LastPlaybackPcTicks
            Dim lRealTempoPcTicks As Long = lCurrentPcTicks - StartPlaybackPcTicks

            PlaybackMarkerPcTicks = StartPlaybackPcTicks + lRealTempoPcTicks

            ' For example, 0.5 s after start is 5,000,000 DateTime ticks, divided by 20000 gives
            ' 250, so starting from tick 100 the marker goes to tick 350.
            Dim lTempo As Long = CLng(lRealTempoPcTicks / PLAYBACK_PC_TICKS_PER_MUSIC_TICK)
            Dim lCurrentTime As Long = lTempo + StartPlaybackTime

            PlaybackMarkerTime = CInt(lCurrentTime)

            LastPlaybackPcTicks = lCurrentPcTicks
        End If

        InvalidatePlaybackMarker(iOldX, PlaybackMarkerX)

        Within = False
    End Sub

    ''' <summary>
    ''' Runs on the sound-player thread and does nothing. The end of playback is detected instead in
    ''' NewPlaybackTimerTick by comparing the marker with the sheet length.
    ''' </summary>
    Private Sub _SoundPlayer_PlaybackEnded() Handles _SoundPlayer.PlaybackEnded 'Runs in sound-player thread.

    End Sub

#End Region

#End Region

#End Region

#Region "Playback System"

#Region "Resources"

    ''' <summary>
    ''' SingleChannel True builds a temporary song from the pattern alone; False builds one from the
    ''' pattern's whole sheet. In both cases PlaybackTempo is taken from that song before its SPC
    ''' data is loaded. With no ProjectPattern nothing is loaded and PlaybackTempo keeps its old
    ''' value.
    ''' </summary>
    Public Sub LoadSPC(SingleChannel As Boolean)
        Dim Pattern As Project.Pattern = ProjectPattern

        If ProjectPattern IsNot Nothing Then
            If SingleChannel Then
                Dim Song As Project.Song = ProjectPattern.Project.MakeTempProjectForItem(Pattern)

                PlaybackTempo = Song.GetInitialTempo

                Dim Data As Byte() = Song.ExportSpcDataNoPreExport

                LoadSPC(Data)
            Else
                Dim Song As Project.Song = ProjectPattern.Project.MakeTempProjectForItem(Pattern.Sheet)

                PlaybackTempo = Song.GetInitialTempo

                Dim Data As Byte() = Song.ExportSpcDataNoPreExport

                LoadSPC(Data)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Thin overloads that hand a file path or an in-memory SPC image straight to the shared sound
    ''' player.
    ''' </summary>
    Private Sub LoadSPC(Path As String)
        Globals.SoundPlayer.LoadSPC(Path)
    End Sub

    Private Sub LoadSPC(Data As Byte())
        Globals.SoundPlayer.LoadSPC(Data)
    End Sub

#End Region

#Region "Methods"
    '1. Load the pattern into the global sound-player object
    '2. Start the sound player
    '3. Start the playback update timer

    Public Sub StartPlayback(SingleChannel As Boolean)
        ' GetPlayedNote stops scanning at the first note that starts after the current tick, so
        ' the note order matters before the timer begins.
        SortItems()

        ' Assigning the shared player to this field attaches the handler bound with Handles
        ' _SoundPlayer.PlaybackEnded.
        _SoundPlayer = Globals.SoundPlayer

        PlaybackMarkerVisible = True

        ' Playback starts from wherever the marker currently is; StartPlaybackFromStart zeroes it
        ' first.
        StartPlaybackTime = PlaybackMarkerTime
        StartPlaybackPcTicks = Microsoft.VisualBasic.DateAndTime.Now.Ticks
        LastPlaybackPcTicks = StartPlaybackPcTicks

        ' A NotImplementedException from loading or starting stops the player and leaves IsPlaying
        ' and the timer unchanged, and no PlaybackStarted event is raised. Any other exception
        ' propagates.
        Try
            LoadSPC(SingleChannel)

            Globals.SoundPlayer.Play()

            ' IsPlaying is set before the timer starts, so the first tick already sees playback as
            ' active.
            IsPlaying = True

            StartPlaybackTimer()

            RaiseEvent PlaybackStarted(Me, EventArgs.Empty)
        Catch ex As NotImplementedException
            Globals.SoundPlayer.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Pause-then-stop halts the timer and player, raises PlaybackStopped and unloads the SPC.
    ''' Rewinding then sets the marker to 0 so StartPlayback records tick 0 as the start.
    ''' </summary>
    Public Sub StartPlaybackFromStart(SingleChannel As Boolean)
        If IsPlaying Then
            PausePlayback()
            StopPlayback()
        End If

        RewindPlayback()
        StartPlayback(SingleChannel)
    End Sub

    ''' <summary>
    ''' Unloads the player and resets the marker to tick 0. Once IsPlaying is False, later timer
    ''' ticks change nothing.
    ''' </summary>
    Public Sub StopPlayback()
        Globals.SoundPlayer.Unload()
        ResetPlaybackMarker()
        IsPlaying = False
    End Sub

    ''' <summary>
    ''' Unlike StopPlayback, the marker keeps its position. PlaybackStopped is raised even when
    ''' nothing was playing.
    ''' </summary>
    Public Sub PausePlayback()
        If IsPlaying Then
            StopTimer()
            Globals.SoundPlayer.Stop()
            IsPlaying = False
        End If

        RaiseEvent PlaybackStopped(Me, EventArgs.Empty)
    End Sub

    Public Sub RewindPlayback()
        ResetPlaybackMarker()
    End Sub

    ''' <summary>
    ''' Creates the timer on demand and sets its interval each time before starting it.
    ''' </summary>
    Public Sub StartPlaybackTimer()
        If PlaybackTimer Is Nothing Then
            PlaybackTimer = New Timer
        End If

        PlaybackTimer.Interval = PLAYBACK_TIMER_INTERVAL
        PlaybackTimer.Start()
    End Sub

    Public Sub StopTimer()
        PlaybackTimer.Stop()
    End Sub

    Private Sub InvalidatePlaybackMarker(CurrentX As Integer)
        Invalidate(GetPlaybackMarkerClientRect(CurrentX))
    End Sub

    ''' <summary>
    ''' Both rectangles are invalidated separately, so only two one-pixel strips are repainted
    ''' rather than the span between them.
    ''' </summary>
    Private Sub InvalidatePlaybackMarker(PreviousX As Integer, CurrentX As Integer)
        Dim rect1, rect2 As Rectangle
        rect1 = GetPlaybackMarkerClientRect(PreviousX)
        rect2 = GetPlaybackMarkerClientRect(CurrentX)

        Invalidate(rect1)
        Invalidate(rect2)
    End Sub

    ''' <summary>
    ''' Converts a roll X to client coordinates by subtracting ScrollX and adding the left edge of
    ''' EventsTimeAndRollRect. For example, X 300 with ScrollX 100 and a left edge of 40 gives
    ''' client X 240.
    ''' </summary>
    Private Function GetPlaybackMarkerClientRect(X As Integer) As Rectangle
        Dim iRelX As Integer = X - ScrollX
        With EventsTimeAndRollRect
            Return New Rectangle(iRelX + .X, .Y, 1, .Height)
        End With
    End Function
#End Region

#Region "Methods"

#Region "Public"

    ''' <summary>
    ''' Converts a played-sample count to music ticks. For example, 32000 samples at tempo 128 gives
    ''' a tick rate of (256/128)*16 = 32 and a scaled timestamp of 32000*8000/32000 = 8000, so
    ''' 8000/32 floors to tick 250. A tempo of 0 returns 0 instead of dividing by zero.
    ''' </summary>
    Public Function SamplesToTick(Samples As Integer) As Integer
        If PlaybackTempo = 0 Then
            Return 0
        End If

        Dim fCurrentSampleTimestamp As Single = Samples
        Dim fSampleRate As Single = 32000
        Dim fTickRate As Single
        Dim fTickTimestamp As Single
        Dim fDriverRate As Single = 8000 'I think that's the default playback rate for a prototype SAMPLE driver (SNESGSS)

        'Define tempo in tick units of 1/16 second
        'Work out current timestamp in tick units
        fTickRate = (256.0F / PlaybackTempo) * 16.0F
        fTickTimestamp = (fCurrentSampleTimestamp * fDriverRate) / fSampleRate
        Return CInt(Math.Floor(fTickTimestamp / fTickRate))
    End Function

    ''' <summary>
    ''' Unlike PlaybackMarkerX, which uses TickToRollX, this maps the tick through TickToClientX.
    ''' </summary>
    Public Function SamplesToX(Samples As Integer) As Integer
        Return TickToClientX(SamplesToTick(Samples))
    End Function

    ''' <summary>
    ''' The marker strip is invalidated while PlaybackMarkerTime still holds the old value. Zeroing
    ''' the time first would repaint only tick 0 and leave the old line on screen.
    ''' </summary>
    Public Sub ResetPlaybackMarker()
        PlaybackMarkerVisible = False
        InvalidatePlaybackMarker(PlaybackMarkerX)
        PlaybackMarkerTime = 0
        StartPlaybackTime = 0
        PlaybackMarkerPcTicks = 0
        StartPlaybackPcTicks = 0
        LastPlaybackPcTicks = 0
    End Sub

#End Region

#End Region

#End Region

#Region "Notes"

#Region "Methods"

#Region "Public"

    ''' <summary>
    ''' Builds the note's client rectangle from its tick and length in TickWidth units. Rows count
    ''' down from HighestNoteOnRoll: with HighestNoteOnRoll 100, NoteValue 60, NoteHeight 8, ScrollY
    ''' 0 and RollViewRect.Y 20, the top is (100-60-1)*8+20 = 332.
    ''' </summary>
    Public Sub InvalidateNote(Note As NoteObject)
        If Note Is Nothing Then Exit Sub

        Dim invalidRect As RectangleF

        invalidRect.X = RollViewRect.X + Note.Tick * CSng(TickWidth) - ScrollX
        invalidRect.Y = (HighestNoteOnRoll - Note.NoteValue - 1) * CSng(NoteHeight) - ScrollY + RollViewRect.Y
        invalidRect.Width = Math.Round(Note.Length * CSng(TickWidth))
        invalidRect.Height = CSng(NoteHeight)

        Invalidate(Rectangle.Round(invalidRect))  'Invalidate the area where the note is at
    End Sub

    ''' <summary>
    ''' Returns the note sounding at the given tick, or Nothing when not playing or when the tick
    ''' falls in a rest.
    ''' </summary>
    Public Function GetPlayedNote(Ticks As Integer) As NoteObject
        If Not IsPlaying Then Return Nothing

        Dim r As NoteObject = Nothing

        ' The scan stops at the first note that starts after the tick, which only works if Notes
        ' is ordered by Tick. Among notes covering the tick, the first one in that order is
        ' returned.
        For Each Note As NoteObject In Notes
            If Note.Tick > Ticks Then
                r = Nothing
                Exit For
            End If

            ' The end is exclusive. A note at Tick 0 with Length 48 no longer matches at tick 48, so
            ' with back-to-back notes the later one wins on the shared tick.
            If (Ticks >= Note.Tick) AndAlso (Ticks < Note.Tick + Note.Length) Then
                r = Note
                Exit For
            End If
        Next Note

        Return r
    End Function

#End Region

#End Region

#End Region

#Region "Nested Types"

    ''' <summary>
    ''' Holds the event-view menu item for each EventViewModes value so that an item can be looked
    ''' up by mode.
    ''' </summary>
    Private Class EventViewMenuItems

        Public Sub New()
        End Sub

        Public Property NoteVolume As ToolStripMenuItem
        Public Property NoteRing As ToolStripMenuItem
        Public Property Instrument As ToolStripMenuItem
        Public Property PercussionBase As ToolStripMenuItem
        Public Property ChannelVolume As ToolStripMenuItem
        Public Property ChannelSlideVolume As ToolStripMenuItem
        Public Property SongVolume As ToolStripMenuItem
        Public Property SongSlideVolume As ToolStripMenuItem
        Public Property Pan As ToolStripMenuItem
        Public Property ChannelSlidePan As ToolStripMenuItem
        Public Property Tempo As ToolStripMenuItem
        Public Property SlideTempo As ToolStripMenuItem
        Public Property FineTune As ToolStripMenuItem
        Public Property Tremolo As ToolStripMenuItem
        Public Property Vibrato As ToolStripMenuItem
        Public Property SlideVibrato As ToolStripMenuItem
        Public Property SlidePitch As ToolStripMenuItem
        Public Property Echo As ToolStripMenuItem
        Public Property EchoSources As ToolStripMenuItem
        Public Property EchoParams As ToolStripMenuItem
        Public Property EchoOff As ToolStripMenuItem
        Public Property SlideEchoVolume As ToolStripMenuItem

        ''' <summary>
        ''' Stores the item in the property matching the mode; SlidePan is stored in
        ''' ChannelSlidePan. Modes not listed leave every property unchanged.
        ''' </summary>
        Public Sub SetItem(Item As ToolStripMenuItem, Mode As EventViewModes)
            Select Case Mode
                Case EventViewModes.NoteVolume
                    NoteVolume = Item
                Case EventViewModes.NoteRing
                    NoteRing = Item
                Case EventViewModes.Instrument
                    Instrument = Item
                Case EventViewModes.PercussionBase
                    PercussionBase = Item
                Case EventViewModes.ChannelVolume
                    ChannelVolume = Item
                Case EventViewModes.ChannelSlideVolume
                    ChannelSlideVolume = Item
                Case EventViewModes.SongVolume
                    SongVolume = Item
                Case EventViewModes.SongSlideVolume
                    SongSlideVolume = Item
                Case EventViewModes.Pan
                    Pan = Item
                Case EventViewModes.SlidePan
                    ChannelSlidePan = Item
                Case EventViewModes.Tempo
                    Tempo = Item
                Case EventViewModes.SlideTempo
                    SlideTempo = Item
                Case EventViewModes.FineTune
                    FineTune = Item
                Case EventViewModes.Tremolo
                    Tremolo = Item
                Case EventViewModes.Vibrato
                    Vibrato = Item
                Case EventViewModes.SlideVibrato
                    SlideVibrato = Item
                Case EventViewModes.SlidePitch
                    SlidePitch = Item
                Case EventViewModes.Echo
                    Echo = Item
                Case EventViewModes.EchoSources
                    EchoSources = Item
                Case EventViewModes.EchoParams
                    EchoParams = Item
                Case EventViewModes.EchoOff
                    EchoOff = Item
                Case EventViewModes.SlideEchoVolume
                    SlideEchoVolume = Item
            End Select
        End Sub
    End Class

    ''' <summary>
    ''' One flag per layout area of the control, named like the matching LayoutComponents values.
    ''' </summary>
    Private Structure ActiveComponentFlags
        Private ToolBar As Boolean
        Private TimeBar As Boolean
        Private NoteLabelPanel As Boolean
        Private RollView As Boolean
        Private EventView As Boolean
        Private HorzScrollbar As Boolean
        Private VertScrollbar As Boolean
        Private UnusedNW As Boolean
        Private UnusedNE As Boolean
        Private EventViewLeftPanel As Boolean
        Private UnusedSE As Boolean
    End Structure

    Private Enum ChannelEventRows As Integer
        Instrument = 0
        Volume = 1
        Pan = 2
        Length = 3
        Tremolo = 4
        Vibrato = 5
        Pitch = 6
        FineTune = 7
        Other = 8
    End Enum

    Public Delegate Sub DebugUpdateEventHandler(sender As Object, e As EventArgs)

    Public Enum EventTools As Integer
        ChangeInstrument = 0
        Volume = 1
        Pan = 2
        Tremolo = 3
        Vibrato = 4
        FineTune = 5
        SlideVolume = 6
        SlidePan = 7
        SlidePitch = 8
        SlideVibrato = 9
        EchoOn = 10
        EchoOff = 11
        EchoParams = 12
        SongVolume = 13
        SongTempo = 14
        SongSlideVolume = 15
        SongSlideTempo = 16
    End Enum

    Private Enum GlobalEventRows As Integer
        Echo = 0
        Percussion = 1
        Tempo = 2
        Volume = 3
        Pitch = 4
        Other = 5
    End Enum

    ''' <summary>
    ''' Identifies which area of the control's layout a point or operation belongs to; None and
    ''' Unknown sit at either end of the range.
    ''' </summary>
    Private Enum LayoutComponents As Integer
        None = 0
        ClientArea = 1
        OuterRoll = 2
        TimeBar = 3
        NoteLabelPanel = 4
        RollView = 5
        EventView = 6
        HorzScrollbar = 7
        VertScrollbar = 8
        UnusedNW = 9
        UnusedNE = 10
        EventViewLeftPanel = 11
        UnusedSE = 12
        Unknown = 13
    End Enum

    Public Delegate Sub LoadEventHandler(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Pattern and Sheet match the two SingleChannel choices used by LoadSPC, which plays the
    ''' pattern alone or its whole sheet.
    ''' </summary>
    Public Enum Modes As Integer
        Pattern = 0
        Sheet = 1
    End Enum

    ''' <summary>
    ''' PlayingNote and PlacingPlaybackMarker are mouse states tied to playback; IsPlaying cancels
    ''' any of these states through CancelMouseOperation when playback starts.
    ''' </summary>
    Public Enum MouseStates As Integer
        Normal = 0
        DraggingNote = 1
        DraggingNoteSelection = 2
        SizingNote = 3
        SizingNoteSelection = 4
        Panning = 5
        SelectingNotes = 6
        PlayingNote = 7
        DraggingEvent = 8
        DraggingEventSelection = 9
        SizingEvent = 10
        SizingEventSelection = 11
        SelectingEvents = 12
        SelectingNotesByTime = 13
        SelectingEventsByTime = 14
        SelectingNotesAndEventsByTime = 15
        PlacingPlaybackMarker = 16
        SettingEventValue = 17
        SettingEventValueLineDraw = 18
        DraggingInstrument = 19
    End Enum

    Public Enum OmniStates As Integer
        placeholder = 0
    End Enum

    Public Delegate Sub PatternLoadedEventHandler(sender As Object, e As EventArgs)

    Public Structure PlayNoteOnArgs
        Public NoteValue As Integer
        Public Volume As Integer
    End Structure

    Public Delegate Sub PlaybackStartedEventHandler(sender As Object, e As EventArgs)

    Public Delegate Sub PlaybackStoppedEventHandler(sender As Object, e As EventArgs)

    Public Delegate Sub SelectionChangedEventHandler(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Grid divisions that snapping can use, from a whole bar down to an eighth of a beat.
    ''' </summary>
    Public Enum SnapModes As Integer
        Bar = 0
        Beat = 1
        HalfBeat = 2
        ThirdBeat = 3
        QuarterBeat = 4
        SixthBeat = 5
        EighthBeat = 6
    End Enum

    Public Enum ToolStates As Integer
        Pencil = 0
        Selection = 1
        Play = 2
    End Enum

    ''' <summary>
    ''' Same three values as ToolStates, kept as a private enum with Select escaped in brackets
    ''' because it is a keyword.
    ''' </summary>
    Private Enum Tools As Integer
        Pencil = 0
        [Select] = 1
        Play = 2
    End Enum

#End Region

End Class

End Namespace
