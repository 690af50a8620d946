' A WinForms control that shows one project sound file's 16-bit samples in a waveform view and
' plays them from a piano keyboard or by a click on the waveform. Samples are copied into
' MemoryStreams and wrapped in NAudio RawSourceWaveStreams that share one 32 kHz, 16-bit mono
' format. One cached pair of streams follows the loaded file and is rebuilt through ResetWave,
' while each playback builds its own pair and output device. A background thread polls the device
' position and moves the playback cursor on the UI thread. A file passed in before Load is held
' and loaded when Load runs.
Imports System.ComponentModel
Imports NAudio
Imports NAudio.Wave
Imports SMME.Common
Imports SMME.Sound

Namespace Controls

<DockingAttribute(DockingBehavior.Ask)> _
Public Class ctlSoundFileView
    Implements SMME.Interfaces.IProjectItemView

#Region "Declarations"

#Region "CONSTANTS"

    Private Const EnablePlayback As Boolean = True

    ''' <summary>
    ''' Scales piano key velocity into output volume, so a velocity of 1 plays at volume 0.15.
    ''' </summary>
    Private Const VolumeModifier As Double = 0.15

#End Region

#Region "Members"

    Private BaseKey As PianoKeys = PianoKeys.C2

#Region "Playback Members"

    ''' <summary>
    ''' WithEvents lets PlayerOutput_PlaybackStopped run; PlayWave creates a new device for each
    ''' playback and FreePlayerWaveStream disposes it.
    ''' </summary>
    Private WithEvents PlayerOutput As NAudio.Wave.IWavePlayer
    ''' <summary>
    ''' Per-playback copy of the samples (resampled when pitch-shifted), kept apart from the cached
    ''' RawWaveStream and released by FreePlayerWaveStream.
    ''' </summary>
    Private PlayerByteStream As System.IO.MemoryStream
    Private PlayerWaveStream As NAudio.Wave.RawSourceWaveStream

    Private StopSignal As Boolean = False

    'debug stuff
    ' Written by the UI thread and the cursor thread, so it is a synchronized list.
    Private pbdebug1 As ArrayList

#End Region

#End Region

#End Region

#Region "Properties"

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SoundFile As SMME.Project.SoundFile
        Get
            Return _SoundFile
        End Get
        Set(value As SMME.Project.SoundFile)
            ' The body runs only when SetWithDiff returns True. Clearing the file frees both
            ' cached streams, while a new file rebuilds them through ResetWave, which does nothing
            ' before Load.
            If SetWithDiff(_SoundFile, value) Then
                If value Is Nothing Then
                    FreeRawWaveStream()
                    FreeWaveStream()
                Else
                    ResetWave()
                End If
                RefreshDebugInfo()
            End If
        End Set
    End Property
    Private _SoundFile As SMME.Project.SoundFile

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property IsLoaded As Boolean = False

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property SoundFileToLoad As SMME.Project.SoundFile

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property EditingControls As Control()

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property RawWaveStream As System.IO.MemoryStream
        Get
            ' Lazy: reading the property builds the stream from SoundFile's samples, and it stays
            ' Nothing while no file is set.
            If _RawWaveStream Is Nothing Then InitRawWaveStream()
            Return _RawWaveStream
        End Get
        Set(value As System.IO.MemoryStream)
            _RawWaveStream = value
        End Set
    End Property
    Private _RawWaveStream As System.IO.MemoryStream

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property WaveStream As NAudio.Wave.RawSourceWaveStream
        Get
            If _WaveStream Is Nothing Then InitWaveStream()
            Return _WaveStream
        End Get
        Set(value As NAudio.Wave.RawSourceWaveStream)
            _WaveStream = value
        End Set
    End Property
    Private _WaveStream As NAudio.Wave.RawSourceWaveStream

#Region "Cached Properties"

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property wvMaxSpp As Integer
        Get
            ' Samples per pixel of the waveform view, at least 1; e.g. 64000 samples across a
            ' 640-pixel view give 100.
            Return Math.Max(1, SoundFile.WaveData.Length / WaveView.ClientSize.Width)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Shared ReadOnly Property Format() As NAudio.Wave.WaveFormat
        Get
            If _Format Is Nothing Then
                ' One format for every instance: 32000 samples per second, 16 bits, one channel,
                ' matching the Int16 values written to the streams, so one second is 64000 bytes.
                _Format = New NAudio.Wave.WaveFormat(32000, 16, 1)
            End If
            Return _Format
        End Get
    End Property
    Private Shared _Format As NAudio.Wave.WaveFormat

#End Region

#Region "UI/View"

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property PitchShift As Integer
        Get
            Return _PitchShift
        End Get
        Set(value As Integer)
            If SetWithDiff(_PitchShift, value) Then
                ' Ratio of 2 to the power of semitones/12: a shift of 12 gives 2, -12 gives 0.5
                ' and 7 about 1.498. The cursor thread uses it to map output position back to a
                ' source sample.
                PitchRatio = Math.Pow(2, value / 12)
                ResetWave()
            End If
        End Set
    End Property
    Private _PitchShift As Integer = 0

    Private Property PitchRatio As Double = 1

#Region "Playback Properties"

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property Velocity As Double = 1

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private Property PlaybackCursorUpdateThread As System.Threading.Thread

#End Region

#End Region

#Region "Control Properties"

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ActiveItem As SMME.Project.ProjectItem Implements SMME.Interfaces.IProjectItemView.ActiveItem
        Get
            Return Me.SoundFile
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ReadOnlyMode As Boolean
        Get
            Return _ReadOnlyMode
        End Get
        Set(value As Boolean)
            If SetWithDiff(_ReadOnlyMode, value) Then
                OnReadOnlyModeChange()
            End If
        End Set
    End Property
    Private _ReadOnlyMode As Boolean

#End Region

#End Region

#Region "Methods"

#Region "Event Handlers"

    Private Sub ctlSoundFileView_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' An empty array lets the For Each loops in the read-only handlers run zero times instead
        ' of reading Nothing.
        ReDim EditingControls(-1)

        ' Drops any file assigned straight to SoundFile before Load; files queued through
        ' LoadSoundFile wait in SoundFileToLoad instead.
        SoundFile = Nothing

        ' Must be True before LoadSoundFile runs, or that call would only queue the file again.
        IsLoaded = True
        If SoundFileToLoad IsNot Nothing Then
            LoadSoundFile(SoundFileToLoad)
            SoundFileToLoad = Nothing
        End If

        Me.grpDebugInfo.Visible = False
    End Sub

    Private Sub ctlSoundFileView_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps the right margin equal to the left; with a client width of 500 and Left of 10 the
        ' view is 480 wide, and Max keeps it at least 1.
        Me.WaveView.Width = CInt(Math.Max(1, Me.ClientSize.Width - (Me.WaveView.Left * 2)))
        Me.Piano.Width = CInt(Math.Max(1, Me.ClientSize.Width - (Me.Piano.Left * 2)))
    End Sub

#Region "Controls/UI"

    Public Sub NotifyKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Implements SMME.Interfaces.IProjectItemView.NotifyKeyDown

    End Sub

    Public Sub NotifyKeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Implements SMME.Interfaces.IProjectItemView.NotifyKeyUp

    End Sub

    Private Sub WaveView_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles WaveView.MouseDown
        'clicking on the waveview plays the sample at its base pitch
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Resetting the shift to 0 also sets PitchRatio back to 1 and, if it had changed,
            ' rebuilds the cached stream.
            PitchShift = 0
            PlayWave()
        End If
    End Sub

    Private Sub WaveView_LoopChanged() Handles WaveView.LoopChanged
        ' Writes the loop point chosen in the view back into the file.
        SoundFile.LoopPoint(True) = WaveView.LoopSample
        RefreshDebugInfo()
    End Sub

    Private Sub Piano_PianoKeyDown(sender As Object, e As PianoKeyDownEventArgs) Handles Piano.PianoKeyDown
        ' The note is used directly as the semitone shift, and the velocity is scaled by
        ' VolumeModifier before PlayWave reads it.
        Me.PitchShift = e.Note
        Me.Velocity = e.Velocity * VolumeModifier
        DebugWindow_SetValue("e.Key", e.Key)
        DebugWindow_SetValue("e.Note", e.Note)
        DebugWindow_SetValue("BaseKey", BaseKey)
        DebugWindow_SetValue("pitsht", PitchShift)
        DebugWindow_SetValue("pitrat", PitchRatio)
        PlayWave()
    End Sub

    Private Sub Piano_PianoKeyUp(sender As Object, e As PianoKeyUpEventArgs) Handles Piano.PianoKeyUp
        ' Releasing the key stops the sound and frees the device and both player streams.
        FreePlayerWaveStream()
    End Sub

    Private Sub PlayerOutput_PlaybackStopped(sender As Object, e As StoppedEventArgs) Handles PlayerOutput.PlaybackStopped
        StopSignal = False
        StopPlaybackCursorUpdateThread()
    End Sub

#End Region

#End Region

    Public Sub LoadSoundFile(SoundFile As SMME.Project.SoundFile)
        ' Before Load the file is only queued, and the Load handler calls this method again with
        ' it.
        If IsLoaded Then
            Me.SoundFile = SoundFile

            With SoundFile
                WaveView.WaveData = .WaveData
                WaveView.IsLooped = .IsLooped
                If .IsLooped Then
                    WaveView.LoopSample = .LoopPoint(True)
                Else
                    ' -1 tells the view there is no loop point.
                    WaveView.LoopSample = -1
                End If

                ' The setter only toggles the editing controls when the value changes.
                ReadOnlyMode = .IsReadOnly
            End With

            ' Rebuilds the cached wave stream, reusing the raw stream if the SoundFile setter
            ' already built it.
            InitWaveStream()
        Else
            SoundFileToLoad = SoundFile
        End If
        RefreshDebugInfo()
    End Sub

    Private Sub ResetWave()
        ' Skipped before Load, since LoadSoundFile builds the streams once the control is loaded.
        If IsLoaded Then
            FreeRawWaveStream()
            InitWaveStream()
        End If
    End Sub

    Private Sub InitRawWaveStream()
        ' A previous raw stream and its wave stream are released first; with no file the field
        ' stays Nothing.
        If _RawWaveStream IsNot Nothing Then FreeRawWaveStream()
        If SoundFile Is Nothing Then Exit Sub

        _RawWaveStream = New System.IO.MemoryStream()
        Dim bw As New System.IO.BinaryWriter(_RawWaveStream)
        ' BinaryWriter writes each Int16 as two little-endian bytes, the 16-bit PCM layout of
        ' Format, so 1000 samples become 2000 bytes.
        For Each d As Int16 In SoundFile.WaveData
            bw.Write(d)
        Next

        'reset position after writing
        _RawWaveStream.Position = 0
    End Sub

    Private Sub InitWaveStream()
        If _RawWaveStream Is Nothing Then InitRawWaveStream()

        ' Passes the property rather than the field, so its getter builds the raw stream if the
        ' call above left it empty.
        _WaveStream = New RawSourceWaveStream(RawWaveStream, Format)
    End Sub

    Private Sub FreeRawWaveStream()
        ' The wave stream reads from the raw stream, so it is released first and never outlives
        ' its source.
        If _WaveStream IsNot Nothing Then FreeWaveStream()

        If _RawWaveStream IsNot Nothing Then
            ' Close and Dispose each have their own Try, so a failure in one still lets the other
            ' run and the field be cleared; errors are discarded.
            Try
                _RawWaveStream.Close()
            Catch ex As Exception

            End Try
            Try
                _RawWaveStream.Dispose()
            Catch ex As Exception

            End Try
            _RawWaveStream = Nothing
        End If
    End Sub

    Private Sub FreeWaveStream()
        If _WaveStream IsNot Nothing Then
            Try
                _WaveStream.Close()
            Catch ex As Exception

            End Try
            Try
                _WaveStream.Dispose()
            Catch ex As Exception

            End Try
            _WaveStream = Nothing
        End If
    End Sub

    Private Sub PlayWave()
        ' Starts a new trace for this playback; the cursor thread appends to it and hands the
        ' joined text to DOCL under the Playback category when it ends.
        pbdebug1 = ArrayList.Synchronized(New ArrayList)
        pbdebug1.Add("ENTER PlayWave()")
        If SoundFile Is Nothing Then Exit Sub
        If Not IsLoaded Then Exit Sub

        ' Stops and frees any earlier playback first, so at most one output device and one pair of
        ' player streams are alive.
        FreePlayerWaveStream()

        PlayerByteStream = New System.IO.MemoryStream
        Dim bw As New System.IO.BinaryWriter(PlayerByteStream)

        'setup wavestream
        ' write wave data to the player stream

        If PitchShift = 0 Then
            For Each d As Int16 In SoundFile.WaveData
                bw.Write(d)
            Next
        Else
            ' A shifted note writes a resampled copy built with the factor from GetFreqFactor
            ' instead of the original samples.
            Dim vdb As Double = Sound.Globals.GetFreqFactor(PitchShift)
            Dim rnp() As Int16 = Sound.Globals.Resample2(SoundFile.WaveData, vdb)
            For Each b As Int16 In rnp
                bw.Write(b)
            Next
        End If

        'reset position after writing
        PlayerByteStream.Position = 0

        ' Reads from its own byte stream, so playing never moves the position of the cached
        ' WaveStream.
        PlayerWaveStream = New RawSourceWaveStream(PlayerByteStream, Format)

        'setup wavePLAYER and play
        ' WaveOut needs winmm.dll, which only Windows has; elsewhere the stand-in device plays. A
        ' WaveOut whose Init failed would still crash the finalizer thread, so it is not tried.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            PlayerOutput = New WaveOut()
        Else
            PlayerOutput = New Stubs.SoundDevice()
        End If
        ' Init must come before Play; the volume is set between them from the scaled velocity.
        PlayerOutput.Init(PlayerWaveStream)
        PlayerOutput.Volume = CSng(Velocity)
        PlayerOutput.Play()
        ' Started after Play so the thread's first poll sees the device playing.
        StartPlaybackCursorUpdateThread()
        pbdebug1.Add("EXIT PlayWave()")
    End Sub

    Private Sub FreePlayerWaveStream()
        If PlayerOutput IsNot Nothing Then
            ' Stop is only called on a device that is not already stopped, and the device is
            ' disposed before the streams it reads from.
            If PlayerOutput.PlaybackState <> Wave.PlaybackState.Stopped Then
                PlayerOutput.Stop()
            End If
            Try
                PlayerOutput.Dispose()
            Catch ex As Exception

            End Try
            PlayerOutput = Nothing
        End If

        If PlayerWaveStream IsNot Nothing Then
            Try
                PlayerWaveStream.Close()
            Catch ex As Exception

            End Try
            Try
                PlayerWaveStream.Dispose()
            Catch ex As Exception

            End Try
            PlayerWaveStream = Nothing
        End If

        If PlayerByteStream IsNot Nothing Then
            Try
                PlayerByteStream.Close()
            Catch ex As Exception

            End Try
            Try
                PlayerByteStream.Dispose()
            Catch ex As Exception

            End Try
            PlayerByteStream = Nothing
        End If
    End Sub

    Private Sub StartPlaybackCursorUpdateThread()
        pbdebug1.Add("ENTER StartPlaybackCursorUpdateThread()")
        ' Any earlier cursor thread is ended first, so only one thread polls the device.
        StopPlaybackCursorUpdateThread()
        PlaybackCursorUpdateThread = New Threading.Thread(AddressOf PlaybackCursorUpdateProc)
        PlaybackCursorUpdateThread.Priority = Threading.ThreadPriority.AboveNormal
        PlaybackCursorUpdateThread.Start()
        pbdebug1.Add("EXIT StartPlaybackCursorUpdateThread()")
    End Sub

    Private Sub StopPlaybackCursorUpdateThread()
        pbdebug1.Add("ENTER StopPlaybackCursorUpdateThread()")
        If PlaybackCursorUpdateThread IsNot Nothing Then
            If PlaybackCursorUpdateThread.IsAlive Then
                ' Join waits until the aborted thread has run its Catch block and logged its
                ' trace.
                PlaybackCursorUpdateThread.Abort()
                PlaybackCursorUpdateThread.Join()
            End If
            PlaybackCursorUpdateThread = Nothing
        End If
        pbdebug1.Add("EXIT StopPlaybackCursorUpdateThread()")
    End Sub

    Private Sub PlaybackCursorUpdateProc()
        pbdebug1.Add("ENTER PlaybackCursorUpdateProc()")
        Try
            ' Invalidate is not safe off the UI thread under Mono, so the cursor is moved there,
            ' once per change.
            Dim ShownSample As Integer = -1
            Do
                ' The position is in bytes: halving it gives output samples, and PitchRatio maps
                ' them back to source samples. At 64000 bytes and ratio 2 the cursor sits on
                ' source sample 64000.
                Dim p As Long = CType(PlayerOutput, IWavePosition).GetPosition
                Dim ap As Int32 = Math.Floor(p * PitchRatio / 2)
                ' The cursor is only marshalled when the sample changes, and BeginInvoke queues it
                ' on the UI thread without waiting.
                If ap <> ShownSample Then
                    ShownSample = ap
                    WaveView.BeginInvoke(Sub() WaveView.PlaybackSample = ap)
                End If
                pbdebug1.Add(String.Format("p:{0} ap:{1}", p, ap))
                ' The loop ends once the device leaves Playing or an abort is requested on this
                ' thread.
                If PlayerOutput.PlaybackState <> Wave.PlaybackState.Playing Then
                    pbdebug1.Add("PlaybackState NOT Playing")
                    Exit Do
                End If
                If PlaybackCursorUpdateThread.ThreadState = System.Threading.ThreadState.AbortRequested Then
                    pbdebug1.Add("AbortRequested")
                    Exit Do
                End If
            Loop
            ' The cursor is hidden with -1 only when the device has fully stopped.
            If PlayerOutput.PlaybackState = Wave.PlaybackState.Stopped Then
                WaveView.BeginInvoke(Sub() WaveView.PlaybackSample = -1)
            End If
        Catch ex As Threading.ThreadAbortException
            pbdebug1.Add("ThreadAbortException")
        Catch ex As Exception

        End Try
        pbdebug1.Add("EXIT PlaybackCursorUpdateProc()")
        DOCL(String.Join(vbCrLf, pbdebug1.ToArray), TraceCategories.Playback)
    End Sub

    Public Sub RefreshItemData() Implements SMME.Interfaces.IProjectItemView.RefreshItemData
        ' Drops the cached streams, then reloads the same file so the view gets its current
        ' samples, loop point and read-only flag.
        ResetWave()
        LoadSoundFile(SoundFile)
    End Sub

    Private Sub OnReadOnlyModeChange()
        If ReadOnlyMode Then
            SetReadOnlyMode()
        Else
            ResetReadOnlyMode()
        End If
    End Sub

    Private Sub SetReadOnlyMode()
        ' Disables each registered editing control and puts the waveform view in read-only mode;
        ' ResetReadOnlyMode undoes both.
        For Each con As Control In EditingControls
            con.Enabled = False
        Next
        Me.WaveView.ReadOnlyMode = True
    End Sub

    Private Sub ResetReadOnlyMode()
        For Each con As Control In EditingControls
            con.Enabled = True
        Next
        Me.WaveView.ReadOnlyMode = False
    End Sub

    Private Sub RefreshDebugInfo()

    End Sub
#End Region

    Public Sub NotifyDeactivate() Implements SMME.Interfaces.IProjectItemView.NotifyDeactivate

    End Sub

End Class
End Namespace
