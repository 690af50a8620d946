' Runs an AsyncWorker behind a modal progress dialog and reports how it ended. The shared Go
' creates the form, assigns the worker and shows it modally. Load then starts the worker, so the
' worker must be assigned before the form is shown. While the worker runs, its events update two
' status labels and close the dialog. Go reads the resulting DialogResult and the worker's state.
Imports SMME.Async

Namespace Forms
Public Class frmWorker
    ''' <summary>
    ''' WithEvents means the Handles clauses below follow whatever worker is assigned through
    ''' Worker, so reassigning it moves all the event handlers to the new worker.
    ''' </summary>
    Private WithEvents _Worker As AsyncWorker
    Public Property Worker() As AsyncWorker
        Get
            Return _Worker
        End Get
        Set(ByVal Value As AsyncWorker)
            _Worker = Value
        End Set
    End Property

    ''' <summary>
    ''' DoEvents lets pending window messages be processed, so the dialog can paint before the title
    ''' is set and the worker started.
    ''' </summary>
    Private Sub frmWorker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Application.DoEvents()
        If Worker IsNot Nothing Then
            Me.Text = Worker.TaskName
        End If
        Worker.Go()
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog closes with OK, which only the Completed handler sets;
    ''' user cancel or any other close gives False. A failed worker's exception is thrown on to the
    ''' caller, which shows its message.
    ''' </summary>
    Public Overloads Shared Function Go(ByVal ParentForm As Form, ByVal Worker As AsyncWorker) As Boolean
        ' Using disposes the form once the modal ShowDialog returns, whichever way the dialog was
        ' closed.
        Using frm As New frmWorker()
            frm.Worker = Worker
            Select Case frm.ShowDialog(ParentForm)
                Case Windows.Forms.DialogResult.OK : Return True
            End Select
            If Worker.State = AsyncWorker.WorkerStates.Failed Then Throw Worker.FailedException
            Return False
        End Using
    End Function

    ''' <summary>
    ''' A cancel closes the dialog through btnCancel setting DialogResult, so this handler has
    ''' nothing to do.
    ''' </summary>
    Private Sub _Worker_Cancelled() Handles _Worker.Cancelled

    End Sub

    ''' <summary>
    ''' DialogResult is left unset, so the modal dialog does not return OK and Go goes on to check
    ''' for failure.
    ''' </summary>
    Private Sub _Worker_Failed() Handles _Worker.Failed
        CloseMe()
    End Sub

    Private Sub _Worker_Completed() Handles _Worker.Completed
        ' DialogResult is set before closing so that ShowDialog in Go returns OK.
        DialogResult = Windows.Forms.DialogResult.OK
        CloseMe()
    End Sub
    ''' <summary>
    ''' Worker events may be raised off the UI thread; in that case CloseMe re-runs itself on the UI
    ''' thread through Invoke and returns. Any exception from Invoke or Close is swallowed.
    ''' </summary>
    Private Sub CloseMe()
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New Globals.XsubDelegate(AddressOf CloseMe))
                Return
            End If
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A new main status clears the substatus line, so detail from the previous step is not left
    ''' showing.
    ''' </summary>
    Private Sub _Worker_Update(ByVal sender As Object, ByVal e As UpdateArgs) Handles _Worker.Update
        XtSetText(Me.lblStatus, e.Text)
        XtSetText(Me.lblSubstatus, "")
    End Sub
    Private Sub _Worker_SubUpdate(ByVal sender As Object, ByVal e As UpdateArgs) Handles _Worker.SubUpdate
        XtSetText(Me.lblSubstatus, e.Text)
    End Sub

    ''' <summary>
    ''' Only a Yes answer cancels; setting DialogResult ends the modal dialog once this handler
    ''' returns, so Go returns False.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If MsgBox("Are you sure?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Cancel") = MsgBoxResult.Yes Then
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Worker.CancelAndWait()
        End If
    End Sub
End Class
End Namespace
