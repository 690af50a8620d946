' A busy-indicator form with one shared instance that is created on first use. It shows text in
' lblBusy through SetText and has a Cancel button that asks for confirmation before calling
' DoCancel. Closing depends on ShouldClose: Load sets it back to False, and FormClosing refuses
' every close until a caller sets it to True, so callers must set ShouldClose before closing the
' form. The Paint handler draws a 3D border around the client area, and the other overrides pass
' straight through to the base Form.
Imports SMME.Forms

Namespace Forms
<Obsolete("Don't use busy form. Use worker form")> _
Public Class frmBusy
    Private Shared _BusyForm As frmBusy
    ''' <summary>
    ''' Creates the instance on the first read and returns that same instance on every later read.
    ''' </summary>
    Private Shared ReadOnly Property BusyForm As frmBusy
        Get
            If _BusyForm Is Nothing Then
                _BusyForm = New frmBusy
            End If

            Return _BusyForm
        End Get
    End Property

    Private _ShouldClose As Boolean
    ''' <summary>
    ''' Must be set to True before Close is called, or FormClosing cancels the close; Load resets it
    ''' for each new showing.
    ''' </summary>
    Public Property ShouldClose As Boolean
        Get
            Return _ShouldClose
        End Get
        Set(ByVal value As Boolean)
            _ShouldClose = value
        End Set
    End Property

    ''' <summary>
    ''' This override and the painting and sizing overrides below return or call the base
    ''' implementation unchanged.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Return MyBase.CreateParams
        End Get
    End Property

    Public Overloads Sub SetText(ByVal Text As String)
        Globals.XtSetText(Me.lblBusy, Text)
    End Sub

    Public Sub DoCancel()
    End Sub

    Private Sub frmBusy_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' While ShouldClose is False, every close request is refused. That includes the Cancel
        ' button's DialogResult when the form is shown modally.
        If Not ShouldClose Then
            e.Cancel = True
        End If
    End Sub

    Private Sub frmBusy_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared on each Load so a reshown form waits for ShouldClose again before closing.
        ShouldClose = False
    End Sub

    Private Sub frmBusy_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' The Paint event is raised from within MyBase.OnPaint, so this border is drawn only while
        ' the OnPaint override keeps calling its base.
        System.Windows.Forms.ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Only a Yes answer reaches DoCancel; a No answer leaves everything as it was. Closing is
        ' still governed by ShouldClose.
        If MsgBox("Are you sure?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Cancel") = MsgBoxResult.Yes Then
            DoCancel()
        End If
    End Sub

    Public Overrides ReadOnly Property DisplayRectangle As System.Drawing.Rectangle
        Get
            Return MyBase.DisplayRectangle
        End Get
    End Property

    Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As System.Windows.Forms.BoundsSpecified)
        MyBase.SetBoundsCore(x, y, width, height, specified)
    End Sub

    Protected Overrides Sub SetClientSizeCore(x As Integer, y As Integer)
        MyBase.SetClientSizeCore(x, y)
    End Sub

    Protected Overrides Function SizeFromClientSize(clientSize As System.Drawing.Size) As System.Drawing.Size
        Return MyBase.SizeFromClientSize(clientSize)
    End Function
End Class
End Namespace
