' Drives single-note playback of one instrument through a Renderer that owns a streaming
' DirectSound buffer. Calls go New, then Init (which creates the renderer and enters Stopped),
' then Start and Stop alternately; calling either in the wrong state throws. PlayNote only queues
' a note number. The renderer's BufferHit event starts the queued note and then writes 1600
' samples of note data or silence at the write position tied to the notify index. Dispose disposes
' the renderer.
Imports SlimDX.DirectSound

Namespace Sound
    Public Class PlaybackManager
        Implements IDisposable

        Const PostDebugInfo As Boolean = False

        Public Event LoopCounterChanged(ByVal sender As Object, ByVal e As LoopCounterArgs)
        Public Event DebugInfo(ByVal sender As Object, ByVal e As DebugInfoArgs)

        Public TestWave As Short()
        Public Property PlayingNote As PlayingNote
        ''' <summary>
        ''' A pending note number, set by PlayNote and consumed and cleared on the next buffer hit.
        ''' </summary>
        Public Property QueuedNote As Integer?
        Public Property Instrument As Instrument
        ''' <summary>
        ''' Declared WithEvents so the Handles clauses below bind to whichever renderer the Renderer
        ''' property assigns.
        ''' </summary>
        Private WithEvents _Renderer As Renderer
        Public Property Renderer As Renderer
            Get
                Return _Renderer
            End Get
            Set(ByVal value As Renderer)
                _Renderer = value
            End Set
        End Property
        Public Property PlaybackState As PlaybackStates

        Public Sub New(ByVal Instrument As Instrument)
            SMME.Globals.DOCL("PlaybackManager.New", TraceCategories.Playback)
            Me.Instrument = Instrument
            Me.PlaybackState = PlaybackStates.Uninitialized
        End Sub

        ''' <summary>
        ''' Must run before Start, because Start throws unless the state is Stopped.
        ''' </summary>
        Public Sub Init(ByVal Owner As System.Windows.Forms.Control)
            SMME.Globals.DOCL("PlaybackManager.Init", TraceCategories.Playback)
            Me.Renderer = New Renderer
            Me.Renderer.Init(Owner)
            InitTest()
            Me.PlaybackState = PlaybackStates.Stopped
        End Sub

        Public Sub InitTest()
            ' Builds 1600 samples that alternate four samples at the maximum with four at the
            ' minimum, a square wave with an 8-sample period.
            TestWave = New Short(1599) {}
            For i As Integer = 0 To 1599
                If i Mod 8 < 4 Then
                    TestWave(i) = 32767
                Else
                    TestWave(i) = -32768
                End If
            Next
        End Sub

        Public Sub Start()
            SMME.Globals.DOCL("PlaybackManager.Start", TraceCategories.Playback)
            If Me.PlaybackState = PlaybackStates.Stopped Then
                ' Clears any leftover note so the first buffer hit after starting writes silence.
                Me.PlayingNote = Nothing
                Me.QueuedNote = Nothing
                Me.Renderer.Play()
                Me.PlaybackState = PlaybackStates.Playing
            Else
                Throw New Exception
            End If
        End Sub

        Public Sub [Stop]()
            SMME.Globals.DOCL("PlaybackManager.[Stop]", TraceCategories.Playback)
            If Me.PlaybackState = PlaybackStates.Playing Then
                Me.Renderer.Stop()
                Me.PlaybackState = PlaybackStates.Stopped
            Else
                Throw New Exception
            End If
        End Sub

        ''' <summary>
        ''' Cuts the current note at once and defers the new one to the next BufferHit, so the note
        ''' starts on a buffer boundary.
        ''' </summary>
        Public Sub PlayNote(ByVal NoteValue As Integer)
            Me.PlayingNote = Nothing
            Me.QueuedNote = NoteValue
        End Sub

        <Obsolete> Public Sub PlayNote2(ByVal NoteValue As Integer)
            If Me.PlayingNote IsNot Nothing Then
                Me.PlayingNote.NoteOff(CInt(Me.Renderer.CurrentTimestamp))
            End If
            Dim InstrumentNote As InstrumentNote = Me.Instrument.GetNote(NoteValue)
            Me.PlayingNote = New PlayingNote(CInt(Me.Renderer.CurrentTimestamp), InstrumentNote)
        End Sub

        Private Sub StartQueuedNote(ByVal Timestamp As Long)
            ' QueuedNote is Nullable; the only caller checks HasValue before converting it here.
            Dim InstrumentNote As InstrumentNote = Me.Instrument.GetNote(QueuedNote)
            Me.PlayingNote = New PlayingNote(Timestamp, InstrumentNote)
            Me.QueuedNote = Nothing
        End Sub

        Public Sub ReleaseNote()
            ' Drops the note outright, so the next buffer is silence.
            Me.PlayingNote = Nothing
        End Sub

        Public Sub SetInstrument(ByVal NewInstrument As Instrument)
            ' Ignored before Init. Otherwise the queued and playing notes are cleared because they
            ' belong to the old instrument.
            If Me.PlaybackState = PlaybackStates.Uninitialized Then
                Exit Sub
            End If
            Me.QueuedNote = Nothing
            Me.PlayingNote = Nothing
            Me.Instrument = NewInstrument
        End Sub

        Private Sub Renderer_BufferHit(ByVal sender As Object, e As BufferHitArgs) Handles _Renderer.BufferHit
            ' The target position is fixed from the notify index before any note starts.
            Dim WriteCursor As Integer = Me.Renderer.GetWritePositionForNotifyIndex(e.Index)
            If QueuedNote.HasValue Then
                StartQueuedNote(Me.Renderer.CurrentTimestamp)
            End If

            Dim Data As Short() = New Short() {}
            If Me.PlayingNote Is Nothing Then
                Data = Me.Renderer.BlockSilence
            Else
                ' A result shorter than 1600 samples, or Nothing, means the note has ended. The
                ' data is padded with silence to exactly 1600 and the note is cleared; for
                ' example, 1200 returned samples get 400 of silence.
                Data = Me.PlayingNote.GetData(CInt(Me.Renderer.CurrentTimestamp), 1600, Me.Renderer.Format)
                If Data Is Nothing Then
                    Data = New Short() {}
                End If
                Dim SilenceToAdd As Integer = 1600 - Data.Length
                If SilenceToAdd > 0 Then
                    Dim SilenceData() As Short = Sound.Renderer.GetSilence(SilenceToAdd)
                    Data = SMME.Globals.ConcatArray(Data, SilenceData)
                    Me.PlayingNote = Nothing
                End If
            End If

            Me.Renderer.Buffer.Write(Data, WriteCursor, LockFlags.None)
        End Sub

        Private Sub Renderer_LoopCounterChanged(ByVal sender As Object, e As LoopCounterArgs) Handles _Renderer.LoopCounterChanged
            ' Re-raises the renderer's event so callers need no reference to the renderer.
            RaiseEvent LoopCounterChanged(sender, e)
        End Sub

        Public Structure DebugValues
            Public LoopCounter As Long
            Public PrePlayCursor As Integer
            Public PreWriteCursor As Integer
            Public PostPlayCursor As Integer
            Public PostWriteCursor As Integer
            Public NotifyIndex As Integer
            Public NotifyPosition As Integer
            Public Timestamp As Long
            Public WritePosition As Integer
            Public CurrentTimestamp As Long
        End Structure

        ''' <summary>
        ''' To detect redundant calls
        ''' </summary>
        Public ReadOnly Property Disposed As Boolean
            Get
                Return disposedValue
            End Get
        End Property
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ''' <summary>
        ''' The cleanup runs only on the first call with disposing True, while disposedValue is set
        ''' on every call.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            SMME.Globals.DOCL("PlaybackManager.Dispose(" & disposing.ToString & ")", TraceCategories.Playback)
            If Not Me.disposedValue Then
                If disposing Then
                    MyDispose()
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Private Sub MyDispose()
            SMME.Globals.DOCL("PlaybackManager.MyDispose", TraceCategories.Playback)
            ' Skips a renderer that was never created by Init or is already disposed.
            If Not Me.Renderer Is Nothing AndAlso Not Me.Renderer.Disposed Then
                Me.Renderer.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Uninitialized lasts until Init; Start and Stop then move between Stopped and Playing.
        ''' </summary>
        Enum PlaybackStates
            Uninitialized
            Stopped
            Playing
        End Enum
    End Class
End Namespace
