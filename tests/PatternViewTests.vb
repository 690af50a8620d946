Imports System.Drawing
Imports System.Windows.Forms
Imports SMME.Controls
Imports SMME.Project

Public Class PatternViewTests
    ''' <summary>Raises real mouse input on the view, as a user's clicks do.</summary>
    Private Class MouseView
        Inherits ctlPatternView
        Sub Press(Button As MouseButtons, X As Integer, Y As Integer, Optional Clicks As Integer = 1)
            Dim e As New MouseEventArgs(Button, Clicks, X, Y, 0)
            MyBase.OnMouseDown(e)
            MyBase.OnMouseUp(e)
            If Clicks = 2 Then MyBase.OnMouseDoubleClick(e)
        End Sub
        Sub Hover(X As Integer, Y As Integer)
            MyBase.OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, X, Y, 0))
        End Sub
    End Class

    ''' <summary>As frmSmme.HandleView: the hidden view is Reset(True), loaded, then shown.</summary>
    Private Shared Function ShowPattern(Pat As Pattern) As MouseView
        Dim f As New Form With {.ClientSize = New Size(1000, 700)}
        Dim v As New MouseView With {.Dock = DockStyle.Fill, .Visible = False}
        f.Controls.Add(v)
        f.Show()
        v.Reset(True)
        v.LoadPattern(Pat, True, Pat.Channel, True)
        v.Visible = True
        Application.DoEvents()
        Return v
    End Function

    ''' <summary>
    ''' Answers the next modal dialog: one of type T is filled in and OKed, any other is closed.
    ''' Dispose the timer after the action that should show the dialog.
    ''' </summary>
    Private Shared Function Answer(Of T As Form)(Fill As Action(Of T)) As Timer
        Dim tim As New Timer With {.Interval = 20}
        AddHandler tim.Tick, Sub()
                                 Dim d = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(x) x.Modal AndAlso x.Visible)
                                 If d Is Nothing Then Return
                                 tim.Stop()
                                 If TypeOf d Is T Then
                                     Fill(DirectCast(d, T))
                                     d.AcceptButton.PerformClick()
                                 Else
                                     d.Close()
                                 End If
                             End Sub
        tim.Start()
        Return tim
    End Function

    ' The first pattern of collection 1's first song: C3 (36) at tick 0 for 48 ticks (the whole
    ' sheet) and a SetInstrument at tick 0. In a 1000x700 client the best-fit zoom is 0.25 (16 px
    ' per tick from x 48), note rows are 16 px with C3's row at y 303, and the event lane starts
    ' at y 547 (700 - 136 - 17).
    Private Shared Function FirstPattern() As Pattern
        Return TestProject.Build().Collections(1).Songs(0).Sheets(0).Patterns(0)
    End Function

    <Fact> Public Sub PencilAddsAndRightClickDeletesANote()
        Dim Pat = FirstPattern()
        Dim v = ShowPattern(Pat)
        Try
            ' The pencil's cursor comes from the resource bytes even where user32 is missing.
            v.Hover(48 + 24 * 16 + 4, 303 - 16 * 4 + 8)
            Assert.Same(CType(PatternViewCursors.Cur_Pencil, Cursor), v.Cursor)
            v.Press(MouseButtons.Left, 48 + 24 * 16 + 4, 303 - 16 * 4 + 8) ' tick 24, four rows above C3
            Assert.Equal(2, Pat.Notes.Count)
            Dim Added = Pat.Notes.Single(Function(n) n.Tick <> 0)
            ' One minor grid division of the sheet (48 / 16) long.
            Assert.Equal({40, 24, 3}, {CInt(Added.NoteValue), Added.Tick, Added.Length})

            v.Press(MouseButtons.Right, 48 + 24 * 16 + 4, 303 - 16 * 4 + 8)
            Assert.Equal(36, Pat.Notes.Single().NoteValue)
        Finally
            v.FindForm().Dispose()
        End Try
    End Sub

    <Fact> Public Sub LoadingZoomsToTheClosestLevelThatFitsFourSheets()
        Dim Pat = FirstPattern()
        ' 4 sheets of 48 ticks fit the 935 px roll at zoom 0.25 (16 px a tick); of 480 ticks only
        ' at zoom 4 (1 px a tick).
        Dim v = ShowPattern(Pat)
        Try
            Assert.Equal(0.25, v.ZoomLevel)
            Pat.Sheet.Length = 480
            v.Reset(True)
            v.LoadPattern(Pat, True, Pat.Channel, True)
            Assert.Equal(4.0, v.ZoomLevel)
            ' Loaded again with clearing and no Reset: the view shows the pattern's note once.
            v.LoadPattern(Pat, True, Pat.Channel, True)
            Assert.Single(v.Notes)
        Finally
            v.FindForm().Dispose()
        End Try
    End Sub

    <Fact> Public Sub InstrumentModeShowsTheInstrumentEventAndItsDialogSetsIt()
        Dim Pat = FirstPattern()
        Dim Evt = Pat.Events.Single()
        Dim Shared0 = Pat.Project.CommonCollection.Instruments.Single()
        Dim v = ShowPattern(Pat)
        Try
            Dim Shown As Instrument = Nothing
            v.EventViewMode = EventViewModes.Instrument
            Using Answer(Of frmSetInstrument)(Sub(d)
                                                  Shown = d.Instrument
                                                  d.Instrument = Shared0
                                              End Sub)
                v.Press(MouseButtons.Left, 48 + 4, 547 + 8, 2) ' the instrument box at tick 0
            End Using
            Assert.Same(Pat.Collection.Instruments.Single(), Shown)
            Assert.Same(Shared0, Evt.InstRef)
            Assert.Equal(Shared0.InstrumentId, Evt.InstrumentId)
        Finally
            v.FindForm().Dispose()
        End Try
    End Sub

    <Fact> Public Sub NoteDialogShowsAndSetsTheNote()
        Dim Pat = FirstPattern()
        Dim Note = Pat.Notes.Single()
        Note.VolMultIndex = 9
        Dim v = ShowPattern(Pat)
        Try
            Dim Shown As Integer() = Nothing
            Using Answer(Of frmNoteProperties)(Sub(d)
                                                   Shown = {d.Time, d.Length, d.Volume}
                                                   d.Volume = 4
                                                   d.Length = 24
                                               End Sub)
                v.Press(MouseButtons.Left, 48 + 100, 303 + 8, 2) ' on C3
            End Using
            Assert.Equal({0, 48, 9}, Shown)
            Assert.Equal({4, 24}, {CInt(Note.VolMultIndex), Note.Length})
        Finally
            v.FindForm().Dispose()
        End Try
    End Sub

    <Fact> Public Sub PanAndByteDialogsShowAndSetTheEvent()
        Dim Pat = FirstPattern()
        Dim PanEvt = Pat.AddEvent(12, 0, EventTypes.ChannelPan, CByte(&H20 Or 13))
        Dim VolEvt = Pat.AddEvent(24, 0, EventTypes.ChannelVolume, CByte(200))
        Dim v = ShowPattern(Pat)
        Try
            Dim Shown As Integer() = Nothing
            v.EventViewMode = EventViewModes.Pan
            Using Answer(Of frmPan)(Sub(d)
                                        Shown = {d.Time, d.PanValue, CInt(d.InvertRight)}
                                        d.PanValue = -5
                                    End Sub)
                v.EventView_Pan_OpenDialog(v.EventObjects.Single(Function(o) o.ProjectEvent Is PanEvt))
            End Using
            Assert.Equal({12, 3, -1}, Shown)
            Assert.Equal(&H20 Or 5, PanEvt.Param1)

            v.EventViewMode = EventViewModes.ChannelVolume
            Using Answer(Of frmEventByteValue)(Sub(d)
                                                   Shown = {d.Time, d.Value}
                                                   d.Value = 100
                                                   d.Time = 6
                                               End Sub)
                v.EventView_ChannelVolume_OpenDialog(v.EventObjects.Single(Function(o) o.ProjectEvent Is VolEvt))
            End Using
            Assert.Equal({24, 200}, Shown)
            Assert.Equal(100, VolEvt.Param1)
            ' Moved before the pan event: the pattern and the view keep their events in tick order.
            Assert.Equal({0, 6, 12}, Pat.Events.Select(Function(e) e.Tick))
            Assert.Equal({0, 6, 12}, v.EventObjects.Select(Function(o) o.Tick))

            ' A cleared time box reads as tick 0, and a number past the last tick as the last tick.
            Using Answer(Of frmPan)(Sub(d) d.Controls.Find("txtTime", True)(0).Text = "")
                v.EventView_Pan_OpenDialog(v.EventObjects.Single(Function(o) o.ProjectEvent Is PanEvt))
            End Using
            Assert.Equal(0, PanEvt.Tick)
            Using Answer(Of frmEventByteValue)(Sub(d) d.Controls.Find("txtTime", True)(0).Text = "70000")
                v.EventView_ChannelVolume_OpenDialog(v.EventObjects.Single(Function(o) o.ProjectEvent Is VolEvt))
            End Using
            Assert.Equal(65535, VolEvt.Tick)
        Finally
            v.FindForm().Dispose()
        End Try
    End Sub
End Class
