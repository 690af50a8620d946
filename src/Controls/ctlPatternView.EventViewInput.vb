' Routes input on the pattern view's event area (mouse button, move, wheel, enter, leave,
' double-click, drag-and-drop and key notifications) to per-mode handlers, choosing the handler by
' the current EventViewMode. Each dispatcher is a Select Case over the same set of modes, and each
' returns early while IsPlaying is true, so the event area cannot be edited during playback. Modes
' with an empty Case do nothing, and so do modes with no Case at all, except in the three drag
' dispatchers, where a Case Else sends them to the Unused handlers that refuse the drop. The left
' panel paints a mode button, and clicking it opens a context menu whose chosen item's Tag becomes
' the new EventViewMode, which redirects every dispatcher from the next event on.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.ComponentModel
Imports SMME.Interfaces

Namespace Controls
Partial Public Class ctlPatternView
    Inherits Control
    Implements IProjectItemView
    Implements IKeyProcessor

#Region "Internal Members"

#Region "Objects"

    ''' <summary>
    ''' Browsable(False) hides these from the property grid, and
    ''' DesignerSerializationVisibility.Hidden stops the designer from writing their values into
    ''' generated code, so they must be assigned at run time before painting uses them.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property RollBgBrush As Brush
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property NoteGridPen() As Pen
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property TimeGridMinorPen() As Pen
#End Region

#End Region

' This code deals with all of the mouse interaction with patterns and the events within them.

#Region "Event View Mouse Events, Keyboard Events, and Drag/Drop"

#Region "Event View Mouse Events"
    ' These handlers handle eventview mouse moves and file drags between the left panel and the eventview itself. Use these
    ' when the left panel's not involved. Only place code that has to be executed regardless of mode here.

    Private Sub EventView_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Returning here during playback means no mode handler sees the press, so no drag or edit
        ' can begin while the pattern is playing.
        If IsPlaying Then Return
        ' Modes whose Case has no statement, such as SlidePan or EchoParams, ignore the press;
        ' modes not listed at all, such as Tremolo and Vibrato, also do nothing because this
        ' Select has no Case Else.
        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_MouseDown(sender, e)
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_MouseDown(sender, e)
            Case EventViewModes.Echo : EventView_Echo_MouseDown(sender, e)
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_MouseDown(sender,e)
            Case EventViewModes.Instrument : EventView_Instrument_MouseDown(sender, e)
            Case EventViewModes.NoteRing : EventView_NoteRing_MouseDown(sender, e)
            Case EventViewModes.NoteVolume : EventView_NoteVolume_MouseDown(sender, e)
            Case EventViewModes.PercussionBase : EventView_PercussionBase_MouseDown(sender, e)
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_MouseDown(sender,e)
            Case EventViewModes.Tempo : EventView_Tempo_MouseDown(sender,e)
        End Select
    End Sub

    ''' <summary>
    ''' Follows the same mode-to-handler mapping as MouseDown, so a press and its release in one
    ''' mode reach the matching pair of handlers, as long as EventViewMode does not change in
    ''' between.
    ''' </summary>
    Private Sub EventView_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If IsPlaying Then Return
        ' Nothing in this method sets the flag to False, so every release that gets past the
        ' IsPlaying check ends with MouseState set to Normal.
        Dim doNormalReset As Boolean = True

        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_MouseUp(sender,e)
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_MouseUp(sender, e)
            Case EventViewModes.Echo : EventView_Echo_MouseUp(sender, e)
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_MouseUp(sender, e)
            Case EventViewModes.Instrument : EventView_Instrument_MouseUp(sender,e)
            Case EventViewModes.NoteRing : EventView_NoteRing_MouseUp(sender, e)
            Case EventViewModes.NoteVolume : EventView_NoteVolume_MouseUp(sender, e)
            Case EventViewModes.PercussionBase : EventView_PercussionBase_MouseUp(sender, e)
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_MouseUp(sender,e)
            Case EventViewModes.Tempo : EventView_Tempo_MouseUp(sender,e)
        End Select

        ' The reset comes after the mode handler, so that handler can still read the MouseState
        ' left by the press or drag while it completes the action. A release during playback
        ' returns early and leaves MouseState unchanged.
        If doNormalReset Then MouseState = MouseStates.Normal
    End Sub

    ''' <summary>
    ''' Move events fire often and go straight to the mode handler; any hover or drag tracking lives
    ''' there, keyed off the MouseState set on press.
    ''' </summary>
    Private Sub EventView_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If IsPlaying Then Return
        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_MouseMove(sender, e)
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_MouseMove(sender, e)
            Case EventViewModes.Echo : EventView_Echo_MouseMove(sender, e)
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_MouseMove(sender, e)
            Case EventViewModes.Instrument : EventView_Instrument_MouseMove(sender,e)
            Case EventViewModes.NoteRing : EventView_NoteRing_MouseMove(sender, e)
            Case EventViewModes.NoteVolume : EventView_NoteVolume_MouseMove(sender, e)
            Case EventViewModes.PercussionBase : EventView_PercussionBase_MouseMove(sender, e)
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_MouseMove(sender,e)
            Case EventViewModes.Tempo : EventView_Tempo_MouseMove(sender,e)
        End Select
    End Sub

    ''' <summary>
    ''' Wheel input goes to the same per-mode handlers as clicks, so a mode with no wheel handler,
    ''' such as SlideTempo, ignores scrolling here.
    ''' </summary>
    Private Sub EventView_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
        If IsPlaying Then Return
        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_MouseWheel(sender, e)
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_MouseWheel(sender, e)
            Case EventViewModes.Echo : EventView_Echo_MouseWheel(sender, e)
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_MouseWheel(sender, e)
            Case EventViewModes.Instrument : EventView_Instrument_MouseWheel(sender, e)
            Case EventViewModes.NoteRing : EventView_NoteRing_MouseWheel(sender, e)
            Case EventViewModes.NoteVolume : EventView_NoteVolume_MouseWheel(sender, e)
            Case EventViewModes.PercussionBase : EventView_PercussionBase_MouseWheel(sender, e)
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_MouseWheel(sender, e)
            Case EventViewModes.Tempo : EventView_Tempo_MouseWheel(sender,e)
        End Select
    End Sub

    ''' <summary>
    ''' The cursor is reset before the IsPlaying check, so it reverts to the default on entry even
    ''' during playback; a mode handler runs afterwards and can replace it.
    ''' </summary>
    Private Sub EventView_MouseEnter()
        DOCL("EventView_MouseEnter: LocalCursor = Cursors.Default", TraceCategories.Cursor)
        LocalCursor = Cursors.Default
        If IsPlaying Then Return
        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_MouseEnter()
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_MouseEnter()
            Case EventViewModes.Echo : EventView_Echo_MouseEnter()
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_MouseEnter()
            Case EventViewModes.Instrument : EventView_Instrument_MouseEnter()
            Case EventViewModes.NoteRing : EventView_NoteRing_MouseEnter()
            Case EventViewModes.NoteVolume : EventView_NoteVolume_MouseEnter()
            Case EventViewModes.PercussionBase : EventView_PercussionBase_MouseEnter()
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_MouseEnter()
            Case EventViewModes.Tempo : EventView_Tempo_MouseEnter()
        End Select
    End Sub

    ''' <summary>
    ''' Unlike MouseEnter, leave does nothing at all during playback, so any cursor a mode handler
    ''' set stays until the next enter.
    ''' </summary>
    Private Sub EventView_MouseLeave()
        If IsPlaying Then Return
        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_MouseLeave()
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_MouseLeave()
            Case EventViewModes.Echo : EventView_Echo_MouseLeave()
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_MouseLeave()
            Case EventViewModes.Instrument : EventView_Instrument_MouseLeave()
            Case EventViewModes.NoteRing : EventView_NoteRing_MouseLeave()
            Case EventViewModes.NoteVolume : EventView_NoteVolume_MouseLeave()
            Case EventViewModes.PercussionBase : EventView_PercussionBase_MouseLeave()
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_MouseLeave()
            Case EventViewModes.Tempo : EventView_Tempo_MouseLeave()
        End Select
    End Sub

    ''' <summary>
    ''' Double-clicks are routed separately from MouseDown, so a mode handler may see both the press
    ''' events and this one for the same gesture.
    ''' </summary>
    Private Sub EventView_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        If IsPlaying Then Return
        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_MouseDoubleClick(sender,e)
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_MouseDoubleClick(sender,e)
            Case EventViewModes.Echo : EventView_Echo_MouseDoubleClick(sender,e)
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_MouseDoubleClick(sender,e)
            Case EventViewModes.Instrument : EventView_Instrument_MouseDoubleClick(sender,e)
            Case EventViewModes.NoteRing : EventView_NoteRing_MouseDoubleClick(sender,e)
            Case EventViewModes.NoteVolume : EventView_NoteVolume_MouseDoubleClick(sender,e)
            Case EventViewModes.PercussionBase : EventView_PercussionBase_MouseDoubleClick(sender,e)
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_MouseDoubleClick(sender,e)
            Case EventViewModes.Tempo : EventView_Tempo_MouseDoubleClick(sender,e)
        End Select
    End Sub

    ''' <summary>
    ''' NoteRing and NoteVolume have no Case here, so they reach the Unused handler through Case
    ''' Else; Tremolo and Vibrato have empty Cases and do nothing. For example, a drop in NoteVolume
    ''' mode calls EventView_Unused_DragDrop, while one in SlidePan mode calls nothing.
    ''' </summary>
    Private Sub EventView_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        If IsPlaying Then Return
        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_DragDrop(sender,e)
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_DragDrop(sender,e)
            Case EventViewModes.Echo : EventView_Echo_DragDrop(sender,e)
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_DragDrop(sender,e)
            Case EventViewModes.Instrument : EventView_Instrument_DragDrop(sender,e)
            Case EventViewModes.PercussionBase : EventView_PercussionBase_DragDrop(sender,e)
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_DragDrop(sender,e)
            Case EventViewModes.Tempo : EventView_Tempo_DragDrop(sender,e)
            Case EventViewModes.Tremolo
            Case EventViewModes.Vibrato
            Case Else : EventView_Unused_DragDrop(sender,e)
        End Select
    End Sub

    ''' <summary>
    ''' The split matters most here. Case Else modes such as NoteRing get e.Effect = None, which
    ''' refuses the drag, while empty-Case modes such as EchoOff leave e.Effect as it arrived.
    ''' Adding a Case for NoteRing or NoteVolume without a handler would stop the refusal.
    ''' </summary>
    Private Sub EventView_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        If IsPlaying Then Return
        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_DragOver(sender,e)
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_DragOver(sender,e)
            Case EventViewModes.Echo : EventView_Echo_DragOver(sender,e)
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_DragOver(sender,e)
            Case EventViewModes.Instrument : EventView_Instrument_DragOver(sender,e)
            Case EventViewModes.PercussionBase : EventView_PercussionBase_DragOver(sender,e)
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_DragOver(sender,e)
            Case EventViewModes.Tempo : EventView_Tempo_DragOver(sender,e)
            Case EventViewModes.Tremolo
            Case EventViewModes.Vibrato
            Case Else : EventView_Unused_DragOver(sender,e)
        End Select
    End Sub

    ''' <summary>
    ''' Keeps the same Case layout as DragDrop and DragOver, so a mode that reaches Case Else gets
    ''' all three Unused handlers.
    ''' </summary>
    Private Sub EventView_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
        If IsPlaying Then Return
        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_DragLeave(sender,e)
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_DragLeave(sender,e)
            Case EventViewModes.Echo : EventView_Echo_DragLeave(sender,e)
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_DragLeave(sender,e)
            Case EventViewModes.Instrument : EventView_Instrument_DragLeave(sender,e)
            Case EventViewModes.PercussionBase : EventView_PercussionBase_DragLeave(sender,e)
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_DragLeave(sender,e)
            Case EventViewModes.Tempo : EventView_Tempo_DragLeave(sender,e)
            Case EventViewModes.Tremolo
            Case EventViewModes.Vibrato
            Case Else : EventView_Unused_DragLeave(sender,e)
        End Select
    End Sub
#End Region

#Region "Event View Keyboard Events"
    ''' <summary>
    ''' Only five modes forward key-downs: Pan, ChannelVolume, FineTune, SongVolume and Tempo. The
    ''' rest, Echo and Instrument included, are listed but empty, and unlisted modes fall through
    ''' with no Case Else.
    ''' </summary>
    Private Sub EventView_NotifyKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If IsPlaying Then Return
        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_NotifyKeyDown(sender,e)
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_NotifyKeyDown(sender,e)
            Case EventViewModes.Echo
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_NotifyKeyDown(sender,e)
            Case EventViewModes.Instrument
            Case EventViewModes.NoteRing
            Case EventViewModes.NoteVolume
            Case EventViewModes.PercussionBase
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_NotifyKeyDown(sender,e)
            Case EventViewModes.Tempo : EventView_Tempo_NotifyKeyDown(sender,e)
        End Select
    End Sub

    ''' <summary>
    ''' The same five modes forward key-ups as key-downs, so a handler that tracks a held key gets
    ''' its release, provided the mode is unchanged between the two events.
    ''' </summary>
    Private Sub EventView_NotifyKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        If IsPlaying Then Return
        Select Case EventViewMode
            Case EventViewModes.Pan : EventView_Pan_NotifyKeyUp(sender,e)
            Case EventViewModes.SlidePan
            Case EventViewModes.ChannelSlideVolume
            Case EventViewModes.ChannelVolume : EventView_ChannelVolume_NotifyKeyUp(sender,e)
            Case EventViewModes.Echo
            Case EventViewModes.EchoOff
            Case EventViewModes.EchoParams
            Case EventViewModes.EchoSources
            Case EventViewModes.FineTune : EventView_FineTune_NotifyKeyUp(sender,e)
            Case EventViewModes.Instrument
            Case EventViewModes.NoteRing
            Case EventViewModes.NoteVolume
            Case EventViewModes.PercussionBase
            Case EventViewModes.SlideEchoVolume
            Case EventViewModes.SlidePitch
            Case EventViewModes.SlideTempo
            Case EventViewModes.SlideVibrato
            Case EventViewModes.SongSlideVolume
            Case EventViewModes.SongVolume : EventView_SongVolume_NotifyKeyUp(sender,e)
            Case EventViewModes.Tempo : EventView_Tempo_NotifyKeyUp(sender,e)
        End Select
    End Sub
#End Region

#Region "Event View Drag/Drop"

#Region "Unused Events"
    ''' <summary>
    ''' Left empty on purpose within this file, since the matching DragOver refuses the drop for
    ''' these modes.
    ''' </summary>
    Private Sub EventView_Unused_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
    End Sub

    Private Sub EventView_Unused_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        ' Setting None shows the no-drop cursor and declines the data, which is how every mode
        ' routed through Case Else refuses drags.
        e.Effect = DragDropEffects.None
    End Sub

    Private Sub EventView_Unused_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
#End Region

#End Region

#End Region

#Region "Event View Mode Menu"

    ''' <summary>
    ''' Painting is clipped to the left panel's rectangle so the button's fill, text and border
    ''' cannot spill into the event grid; ResetClip at the end must stay, or later drawing on the
    ''' same Graphics would also be clipped to this panel.
    ''' </summary>
    Private Sub DoPaint_EventViewLeftPanel(g As Graphics)
        g.SetClip(EventViewLeftPanelRect)

        ' The origin is inset by two pixels on each axis from the button's top-left, so the text
        ' clears the one-pixel border. For a button at (0, 20) the text starts at (2, 22).
        ' DrawString below takes only this rectangle's Location.
        Dim PaintEventModeButtonRect As Rectangle = New Rectangle( _
            EventModeButtonRect.X + 1 + 1, _
            EventModeButtonRect.Y + 1 + 1, _
            CInt(ModeShortStringSize.Width), _
            CInt(ModeShortStringSize.Height))
        ' Order matters: fill first, then text, then border; filling after the text would paint
        ' over it.
        g.FillRectangle(SystemBrushes.ButtonFace, EventModeButtonRect)

        ' ModeShortString and ModeShortStringSize have to agree, since the size sets the text
        ' rectangle while the string is what gets drawn.
        g.DrawString( _
            ModeShortString, _
            EventModeButtonFont, _
            SystemBrushes.ControlText, _
            PaintEventModeButtonRect.Location)

        ' Draw left borders
        g.DrawRectangle(SystemPens.ButtonShadow, EventModeButtonRect)

        ' Restores the unclipped region so whatever paints after this method can draw anywhere on
        ' the control.
        g.ResetClip()
    End Sub

    ''' <summary>
    ''' Sets the default cursor on entry with no IsPlaying check, so the panel shows the normal
    ''' cursor even during playback.
    ''' </summary>
    Private Sub EventViewLeftPanel_MouseEnter()
        DOCL("EventViewLeftPanel_MouseEnter: LocalCursor = Cursors.Default", TraceCategories.Cursor)
        LocalCursor = Cursors.Default
    End Sub

    Private Sub EventViewLeftPanel_MouseLeave()
    End Sub
    ''' <summary>
    ''' The bitwise And tests the Left flag within e.Button, so a press that includes the left
    ''' button opens the menu and any other button is ignored.
    ''' </summary>
    Private Sub EventViewLeftPanel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If (e.Button And MouseButtons.Left) <> 0 Then
            ' Clicks elsewhere in the left panel do nothing; only the mode button's rectangle
            ' opens the menu.
            If EventModeButtonRect.Contains(e.Location) Then
                ' Menu item colors are refreshed just before showing, so the menu reflects the
                ' state at the moment of the click, not when it was last shown.
                ColorEventViewMenuItems()
                ' e.Location is relative to this control, and PointToScreen converts it to screen
                ' coordinates as Show expects, so the menu opens at the mouse pointer.
                ctxEventViewMode.Show(PointToScreen(e.Location))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each menu item's Tag must hold an EventViewModes value. CType throws InvalidCastException
    ''' for a Tag of another type, and turns a Nothing Tag into the enum's zero value. The new mode
    ''' applies to the next event each dispatcher above receives, not to one already in progress.
    ''' </summary>
    Private Sub OnEventViewModeMenu_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs)
        EventViewMode = CType(e.ClickedItem.Tag, EventViewModes)
    End Sub
#End Region

#Region "Scripting Support"

    Private Sub Init_Events()
    End Sub

#End Region

End Class
End Namespace
