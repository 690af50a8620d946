' Hosts an interactive test of sample playback. On load it builds an instrument from a generated
' sawtooth, wraps it in a PlaybackManager initialised against the form, and starts playback.
' Buttons and three press-and-hold labels then start or stop playback, retrigger and release
' notes, load an instrument from a BRR file, or show the manager's debug counters. PM is the state
' all of these share. The buttons that use it check it for Nothing, because MyDispose clears it.
' Note calls go through only while the manager reports Playing.
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports SMME.Sound
Imports SlimDX
Imports SlimDX.DirectSound
Namespace Forms
<Obsolete()> _
Public Class frmTestSampleStream
    ''' <summary>
    ''' Declared WithEvents so PM_DebugInfo receives its DebugInfo event; once MyDispose sets it to
    ''' Nothing, the guarded paths do nothing.
    ''' </summary>
    Private WithEvents PM As PlaybackManager
    ''' <summary>
    ''' The default sawtooth instrument from InitSound; btnBrr hands the manager a new instrument
    ''' without changing this field.
    ''' </summary>
    Private WithEvents Inst As Instrument
    ''' <summary>
    ''' Tracks the Start/Stop button text; only StartPlayback and StopPlayback change it, which
    ''' keeps btnStartStop toggling in step.
    ''' </summary>
    Private IsStarted As Boolean = False

    ''' <summary>
    ''' Order matters: the manager must be created and initialised before StartPlayback calls
    ''' PM.Start.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitSound()
        StartPlayback()
        HitLabel = lblHit
    End Sub
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        MyDispose()
    End Sub
    ''' <summary>
    ''' Called from FormClosing, from the Dispose override and from btnDispose, so it can run more
    ''' than once. PM is cleared afterwards.
    ''' </summary>
    Private Sub MyDispose()
        DOCL("frmTestSampleStream.MyDispose", TraceCategories.ObjectLifetime)
        If PM IsNot Nothing Then
            ' The playback thread is ended only while Playing; Dispose runs in either state.
            If PM.PlaybackState = PlaybackManager.PlaybackStates.Playing Then
                PM.Renderer.EndPlaybackThread()
            End If
            PM.Dispose()
            PM = Nothing
        End If
    End Sub

    Private Sub btnResampler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResampler.Click
    End Sub
    Private Sub btnNote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNote.Click
        If PM IsNot Nothing Then
            PM.ReleaseNote()
            ' Releasing before playing restarts the note on every click.
            PM.PlayNote(NumericUpDown1.Value)
        End If
    End Sub
    Private Sub btnStartStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartStop.Click
        If PM IsNot Nothing AndAlso PM.Renderer IsNot Nothing Then
            If IsStarted Then
                StopPlayback()
            Else
                StartPlayback()
            End If
        End If
    End Sub
    Private Sub btnDispose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDispose.Click
        MyDispose()
    End Sub

    ''' <summary>
    ''' Shared by three labels, so exactly one branch matches. The note is the spinner value, one
    ''' above it or one below it; for example, 60 gives 61 for lblPlayPlus. The note lasts until
    ''' MouseUp.
    ''' </summary>
    Private Sub lblPlay_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblPlay.MouseDown, lblPlayMinus.MouseDown, lblPlayPlus.MouseDown
        Dim lbl As Label = sender
        lbl.BackColor = Color.Green
        Dim Note As Integer
        If lbl.Equals(lblPlay) Then
            Note = NumericUpDown1.Value
        ElseIf lbl.Equals(lblPlayPlus) Then
            Note = NumericUpDown1.Value + 1
        ElseIf lbl.Equals(lblPlayMinus) Then
            Note = NumericUpDown1.Value - 1
        End If
        StartNote(Note)
    End Sub
    Private Sub lblPlay_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblPlay.MouseUp, lblPlayMinus.MouseUp, lblPlayPlus.MouseUp
        Dim lbl As Label = sender
        lbl.BackColor = SystemColors.Control
        EndNote()
    End Sub
    ''' <summary>
    ''' Copies the ten counters and cursors of each DebugInfo report onto the debug labels.
    ''' </summary>
    Private Sub PM_DebugInfo(ByVal sender As System.Object, ByVal e As DebugInfoArgs) Handles PM.DebugInfo
        Dim Dbg As PlaybackManager.DebugValues = e.Info
        XtSetText(lblDbg1, Dbg.LoopCounter)
        XtSetText(lblDbg2, Dbg.PrePlayCursor)
        XtSetText(lblDbg3, Dbg.PreWriteCursor)
        XtSetText(lblDbg4, Dbg.PostPlayCursor)
        XtSetText(lblDbg5, Dbg.PostWriteCursor)
        XtSetText(lblDbg6, Dbg.NotifyIndex)
        XtSetText(lblDbg7, Dbg.NotifyPosition)
        XtSetText(lblDbg8, Dbg.Timestamp)
        XtSetText(lblDbg9, Dbg.WritePosition)
        XtSetText(lblDbg10, Dbg.CurrentTimestamp)
    End Sub
    ''' <summary>
    ''' Points at lblHit once Load has run, so other code can reach the label without a form
    ''' reference.
    ''' </summary>
    Public Shared HitLabel As Label
    Private Sub btnET_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnET.Click
        ' Signals the renderer's stop handle directly rather than going through StopPlayback, so
        ' IsStarted and the button text stay unchanged.
        If PM IsNot Nothing Then PM.Renderer.StopPlaybackThreadHandle.Set()
    End Sub
    Private Sub btnBrr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrr.Click
        ' Loading is allowed only after Init has moved the manager out of Uninitialized.
        If PM IsNot Nothing AndAlso PM.PlaybackState <> PlaybackManager.PlaybackStates.Uninitialized Then
            Using OpenDialog As New OpenFileDialog
                OpenDialog.Title = "Open BRR File"
                OpenDialog.Filter = "BRR Files (*.brr)|*.brr|All Files (*.*)|*.*"
                OpenDialog.FilterIndex = 0
                OpenDialog.DefaultExt = "brr"
                If OpenDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Dim brr As New Formats.BrrFile(OpenDialog.FileName)
                    ' Uses the same second argument, 40, as the default instrument in InitSound.
                    PM.SetInstrument(New Instrument(brr.Waveform, 40))
                End If
            End Using
        End If
    End Sub

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        If PM IsNot Nothing AndAlso PM.Instrument IsNot Nothing Then
            Dim Hi, Mid, Lo As Integer
            Dim HiData(), MidData(), LoData() As Short
            MidData = PM.Instrument.GetNote(PM.Instrument.BaseNote).WaveData
            HiData = PM.Instrument.GetNote(PM.Instrument.BaseNote + 17).WaveData
            LoData = PM.Instrument.GetNote(PM.Instrument.BaseNote - 12).WaveData
            Mid = 1
        End If
    End Sub

    Private Sub bttBrrEnc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttBrrEnc.Click
        SMME.Test.TestingModule.TestBrrEncoding()
    End Sub
    Private Sub InitSound()
        Inst = New Instrument(GenSawWaveSigned(160000, 440, 0.3), 40)
        PM = New PlaybackManager(Inst)
        PM.Init(Me)
    End Sub
    ''' <summary>
    ''' Samples 16-bit samples at 32 kHz of a sawtooth rising from -Volume to +Volume of full scale,
    ''' Frequency times a second: 160000 samples at 440 Hz and 0.3 are five seconds peaking at 9830.
    ''' </summary>
    Private Function GenSawWaveSigned(ByVal Samples As Integer, ByVal Frequency As Double, ByVal Volume As Double) As Short()
        Dim Wave(Samples - 1) As Short
        For i As Integer = 0 To Samples - 1
            ' Phase is the position within the current cycle, in the range [0,1). For i = 100,
            ' 100*440/32000 = 1.375, so Phase is 0.375. The sample is then (0.75-1)*0.3*32767 =
            ' -2457.525, which CShort rounds to -2458.
            Dim Phase As Double = (i * Frequency / 32000) Mod 1
            Wave(i) = CShort((Phase * 2 - 1) * Volume * Short.MaxValue)
        Next
        Return Wave
    End Function
    Private Sub StartPlayback()
        PM.Start()
        btnStartStop.Text = "Stop"
        IsStarted = True
    End Sub
    Private Sub StopPlayback()
        PM.Stop()
        btnStartStop.Text = "Start"
        IsStarted = False
    End Sub
    Public Sub StartNote(ByVal Note As Integer)
        ' Presses are ignored unless playing, so the labels do nothing after Stop or after
        ' MyDispose.
        If PM IsNot Nothing AndAlso PM.PlaybackState = PlaybackManager.PlaybackStates.Playing Then
            PM.PlayNote(Note)
        End If
    End Sub
    Public Sub EndNote()
        ' Uses the same guard as StartNote, so a MouseUp after stopping or disposing is harmless.
        If PM IsNot Nothing AndAlso PM.PlaybackState = PlaybackManager.PlaybackStates.Playing Then
            PM.ReleaseNote()
        End If
    End Sub
End Class
End Namespace
