' Memoizes resampled notes by note number for one instrument, building missing entries through
' Instrument.MakeNote. Every member takes the same lock object. SyncLock is reentrant on the
' owning thread, so the indexer can call IsInCache, GetFromCache and AddToCache while it already
' holds the lock.
Namespace Sound
    Public Class InstrumentNoteCache
        Private SyncObject As New Object
        Private Property CachedNotes As New Dictionary(Of Integer, InstrumentNote)
        Public Property Instrument As Instrument

        ''' <summary>
        ''' The check and the creation happen under one lock, so two threads asking for the same
        ''' uncached note cannot both resample it. A cache built without an instrument throws
        ''' NotSupportedException on a miss.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Note As Integer) As InstrumentNote
            Get
                SyncLock SyncObject
                    If IsInCache(Note) Then
                        Return GetFromCache(Note)
                    Else
                        If Me.Instrument IsNot Nothing Then
                            Dim NewNote As InstrumentNote = Me.Instrument.MakeNote(Note)
                            AddToCache(Note, NewNote)
                            Return NewNote
                        Else
                            Throw New NotSupportedException("Instrument not set for cache.")
                        End If
                    End If
                End SyncLock
            End Get
        End Property

        Public Sub New()
            'nop
        End Sub
        Public Sub New(ByVal Instrument As Instrument)
            Me.New()
            Me.Instrument = Instrument
        End Sub

        Public Function IsInCache(ByVal Note As Integer) As Boolean
            SyncLock SyncObject
                Return CachedNotes.ContainsKey(Note)
            End SyncLock
        End Function

        ''' <summary>
        ''' Overwrites an existing entry instead of failing the way Dictionary.Add does on a
        ''' duplicate key.
        ''' </summary>
        Public Sub AddToCache(ByVal Note As Integer, ByVal InstrumentNote As InstrumentNote)
            SyncLock SyncObject
                If IsInCache(Note) Then
                    CachedNotes(Note) = InstrumentNote
                Else
                    CachedNotes.Add(Note, InstrumentNote)
                End If
            End SyncLock
        End Sub

        Private Function GetFromCache(ByVal Note As Integer) As InstrumentNote
            SyncLock SyncObject
                Return CachedNotes(Note)
            End SyncLock
        End Function
    End Class
End Namespace
