Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports SMME.Controls

''' <summary>
''' Playback through the views' own commands and handlers, over the stand-in emulator
''' and sound device. Mouse presses go through the controls' own OnMouseDown/OnMouseUp.
''' </summary>
Public Class PlaybackTests
    ''' <summary>
    ''' Runs the message loop. An exception in it (a paint, a timer tick) ends the program's
    ''' Application.Run, so it fails the test.
    ''' </summary>
    Private Shared Sub Pump(Milliseconds As Integer)
        Dim Fault As Exception = Nothing
        Dim OnFault As Threading.ThreadExceptionEventHandler = Sub(s, e) Fault = If(Fault, e.Exception)
        AddHandler Application.ThreadException, OnFault
        Dim Clock = Stopwatch.StartNew
        Do While Clock.ElapsedMilliseconds < Milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
        RemoveHandler Application.ThreadException, OnFault
        Assert.Null(Fault)
    End Sub

    ''' <summary>
    ''' Like frmSmme: the view sits hidden in the shown form, is loaded, then switched on.
    ''' </summary>
    Private Shared Function Open(Of T As {Control, New})(f As Form, Load As Action(Of T)) As T
        Dim v As New T With {.Dock = DockStyle.Fill, .Visible = False}
        f.Controls.Add(v)
        f.Show()
        Load(v)
        v.Visible = True
        Application.DoEvents()
        Return v
    End Function

    Private Shared Sub Mouse(c As Control, Name As String, X As Integer, Y As Integer)
        GetType(Control).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
    End Sub

    <Fact> Public Sub PatternViewPlaysAndStops()
        Dim Pat = TestProject.Build().Collections(1).Songs(0).Sheets(0).Patterns(0)
        Using f As New Form With {.Size = New Size(1000, 700)}
            Dim v = Open(Of ctlPatternView)(f, Sub(x)
                                                   x.Reset(True)
                                                   x.LoadPattern(Pat, True, Pat.Channel, True)
                                               End Sub)

            Assert.True(v.ProcessKeys(Keys.Space))
            Pump(100)
            Assert.True(v.IsPlaying)
            Assert.True(Globals.SoundPlayer.PlayedSampleCounter > 0)
            Assert.True(v.PlaybackMarkerTime > 0)

            ' A pause holds the sound with the marker, and play goes on from there.
            v.PausePlayback()
            Dim Held = Globals.SoundPlayer.PlayedSampleCounter
            Pump(100)
            Assert.Equal(Held, Globals.SoundPlayer.PlayedSampleCounter)
            v.StartPlayback(True)

            ' The pattern is 48 ticks, about 0.4 s at the default tempo: the marker's end stops
            ' playback and unloads the player.
            Pump(500)
            Assert.False(v.IsPlaying)
            Assert.Equal(0, Globals.SoundPlayer.PlayedSampleCounter)
        End Using
    End Sub

    <Fact> Public Sub InstrumentPianoPlaysPreviewSong()
        Dim Inst = TestProject.Build().Collections(1).Instruments.Single()
        Using f As New Form With {.Size = New Size(1000, 700)}
            Dim v = Open(Of ctlInstrumentView)(f, Sub(x) x.LoadInstrument(Inst))
            Dim Piano = v.Controls.Find("Piano", True).Single()

            Mouse(Piano, "OnMouseDown", Piano.Width \ 2, Piano.Height - 2)
            Pump(100)
            Assert.True(Globals.SoundPlayer.PlayedSampleCounter > 0)

            Mouse(Piano, "OnMouseUp", Piano.Width \ 2, Piano.Height - 2)
            Assert.Equal(0, Globals.SoundPlayer.PlayedSampleCounter)
        End Using
    End Sub

    <Fact> Public Sub SoundFilePreviewEnds()
        Dim Sf = TestProject.Build().Collections(1).SoundFiles.Single()
        Sf.BrrData = New Byte(200 * 9 - 1) {} ' 3200 samples, 100 ms
        Using f As New Form With {.Size = New Size(1000, 700)}
            Dim v = Open(Of ctlSoundFileView)(f, Sub(x) x.LoadSoundFile(Sf))
            Dim Wave = v.Controls.Find("WaveView", True).Single()

            Mouse(Wave, "OnMouseDown", 10, 10)
            Dim Device As NAudio.Wave.IWavePlayer = v.GetType().GetProperty("PlayerOutput", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(v)
            Dim Stopped As Boolean
            AddHandler Device.PlaybackStopped, Sub() Stopped = True
            Pump(250)
            Assert.True(Stopped)
            Assert.Equal(6400L, DirectCast(Device, NAudio.Wave.IWavePosition).GetPosition())
        End Using
    End Sub
End Class
