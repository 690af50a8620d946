' Runs the work a subclass puts in StartWork on a thread of its own and reports the outcome
' through State and events. Go moves the worker from NotStarted to Running once and starts
' ThreadProc, which calls StartWork, then sets a final state and raises Completed, Cancelled or
' Failed on the worker thread. While it runs, StartWork reports progress through Status and
' SubStatus, which raise Update and SubUpdate. The StatusCallback properties hand those two
' methods out as delegates. Cancel and CancelAndWait abort the thread only while State is Running.
Imports SMME.Exceptions
Imports System.Threading

Namespace Async
Public MustInherit Class AsyncWorker
    Public Event Completed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Cancelled(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Failed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Update(ByVal sender As Object, ByVal e As UpdateArgs)
    Public Event SubUpdate(ByVal sender As Object, ByVal e As UpdateArgs)

    Public Enum WorkerStates
        [NotStarted]
        [Running]
        [Cancelled]
        [Failed]
        [Completed]
    End Enum

    Public MustOverride ReadOnly Property PercentComplete As Double

    Public MustOverride ReadOnly Property TaskName As String

    ''' <summary>
    ''' Only Go moves State to Running, and only OnCompleted, OnCancelled or OnFailed move it on
    ''' from there, so a worker runs at most once.
    ''' </summary>
    Private _State As WorkerStates = WorkerStates.NotStarted
    Public ReadOnly Property State As WorkerStates
        Get
            Return _State
        End Get
    End Property

    ''' <summary>
    ''' Set by the constructor or by Go(Params) before the thread starts, so StartWork can read it
    ''' without it changing underneath.
    ''' </summary>
    Protected ReadOnly Property Params As Object
    Private Property WorkerThread As Thread

    Private _StatusCallback As Globals.StatusCallback
    Private _SubStatusCallback As Globals.StatusCallback

    ''' <summary>
    ''' The delegate is built on the first read and cached, so every read returns the same instance,
    ''' bound to this worker's Status.
    ''' </summary>
    Public ReadOnly Property StatusCallback() As Globals.StatusCallback
        Get
            If _StatusCallback Is Nothing Then _StatusCallback = New Globals.StatusCallback(AddressOf Status)
            Return _StatusCallback
        End Get
    End Property
    Public ReadOnly Property SubStatusCallback() As Globals.StatusCallback
        Get
            If _SubStatusCallback Is Nothing Then _SubStatusCallback = New Globals.StatusCallback(AddressOf SubStatus)
            Return _SubStatusCallback
        End Get
    End Property

    Protected MustOverride Sub StartWork()

    Public Sub New()
        ' Nothing for now
    End Sub

    Public Sub New(ByVal Params As Object)
        Me._Params = Params
    End Sub

    ''' <summary>
    ''' Returns without waiting; the abort surfaces as ThreadAbortException in ThreadProc, which
    ''' raises Cancelled on the worker thread.
    ''' </summary>
    Public Sub Cancel()
        If Not State = WorkerStates.Running Then Exit Sub
        WorkerThread.Abort()
    End Sub

    Public Sub CancelAndWait()
        If Not State = WorkerStates.Running Then Exit Sub
        WorkerThread.Abort()
        ' The thread gets up to 1000 ms to end; past that, this throws and State is left
        ' untouched.
        If Not WorkerThread.Join(1000) Then Throw New Exception("Could not abort thread???")
        ' If the worker thread did not reach OnCancelled, OnCompleted or OnFailed itself, Cancelled
        ' is raised here on the calling thread.
        If State = WorkerStates.Running Then OnCancelled()
    End Sub

    ''' <summary>
    ''' A call in any state other than NotStarted is ignored.
    ''' </summary>
    Public Sub Go()
        If Not State = WorkerStates.NotStarted Then Exit Sub

        ' State is set to Running before the thread starts, so a second Go returns at once and
        ' StartWork already sees Running.
        _State = WorkerStates.Running
        WorkerThread = New Thread(AddressOf ThreadProc)
        WorkerThread.Start()
        ExtraThreads.Add(WorkerThread)
    End Sub

    ''' <summary>
    ''' Params is replaced only while NotStarted; a later call leaves Params and the running worker
    ''' as they were.
    ''' </summary>
    Public Sub Go(ByVal Params As Object)
        If Not State = WorkerStates.NotStarted Then Exit Sub

        Me._Params = Params
        Go()
    End Sub

    ''' <summary>
    ''' The Update handlers run synchronously on whichever thread calls this, normally the worker
    ''' thread inside StartWork.
    ''' </summary>
    Protected Sub Status(ByVal Text As String)
        RaiseEvent Update(Me, New UpdateArgs(Text))
    End Sub

    Protected Sub SubStatus(ByVal Text As String)
        RaiseEvent SubUpdate(Me, New UpdateArgs(Text))
    End Sub

    ''' <summary>The exception that ended StartWork when State is Failed, else Nothing.</summary>
    Public ReadOnly Property FailedException As Exception
        Get
            Return _FailedException
        End Get
    End Property
    Private _FailedException As Exception

    Private Sub ThreadProc()
        ' Any exception from StartWork marks the worker Failed and is kept in FailedException, so
        ' it never ends the program from this thread.
        Try
            StartWork()
            ' OnCompleted is inside the Try, so an exception thrown by a Completed handler is
            ' caught below, and the worker then ends as Failed after Completed was raised.
            OnCompleted()
        Catch ex As ThreadAbortException
            OnCancelled()
        Catch ex As Exception
            _FailedException = ex
            OnFailed()
        End Try
    End Sub

    ''' <summary>
    ''' Each On method sets State before raising its event, so handlers already read the final
    ''' state.
    ''' </summary>
    Private Sub OnCompleted()
        _State = WorkerStates.Completed
        RaiseEvent Completed(Me, EventArgs.Empty)
    End Sub

    Private Sub OnCancelled()
        _State = WorkerStates.Cancelled
        RaiseEvent Cancelled(Me, EventArgs.Empty)
    End Sub

    Private Sub OnFailed()
        _State = WorkerStates.Failed
        RaiseEvent Failed(Me, EventArgs.Empty)
    End Sub
End Class
End Namespace
