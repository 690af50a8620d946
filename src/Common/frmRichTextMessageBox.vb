' Shows a modal message box whose text sits in a rich text control, with its buttons chosen from a
' Visual Basic MsgBoxStyle value and built at run time. ShowRichMsgBox is the only entry point: it
' decodes the style, creates and lays out the buttons, fills the text, picks an owner window and
' shows the dialog. Each button's Click handler sets the form's DialogResult, and that value is
' cast back to a MsgBoxResult for the caller.
Namespace Common
Public Class frmRichTextMessageBox

    ''' <summary>
    ''' Button size and the horizontal gap between buttons, in pixels; the centring arithmetic in
    ''' ShowRichMsgBox uses all three.
    ''' </summary>
    Private Const ButtonWidth As Integer = 75
    Private Const ButtonHeight As Integer = 23
    Private Const ButtonSpacing As Integer = 13

    ''' <summary>
    ''' Holds the created buttons in display order, which also becomes their tab order; it is filled
    ''' fresh for each call.
    ''' </summary>
    Private Property ButtonList As List(Of Button)

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach as soon as a button is assigned; buttons
    ''' not needed stay Nothing and raise no events.
    ''' </summary>
    Private WithEvents btnOK As Button
    Private WithEvents btnCancel As Button
    Private WithEvents btnAbort As Button
    Private WithEvents btnRetry As Button
    Private WithEvents btnIgnore As Button
    Private WithEvents btnYes As Button
    Private WithEvents btnNo As Button

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            ' The three style fields are overwritten with fixed values, not combined with the base
            ' values, so any base window, extended and class styles are discarded.
            Dim cp = Copy(MyBase.CreateParams)
            cp.Style = &H94C801C5
            cp.ExStyle = &H10101
            cp.ClassStyle = &H808
            Return cp
        End Get
    End Property

    Public Shared Function ShowRichMsgBox(Prompt As Object,
                                          Optional Buttons As Microsoft.VisualBasic.MsgBoxStyle = Microsoft.VisualBasic.MsgBoxStyle.OkOnly,
                                          Optional Title As Object = Nothing) As Microsoft.VisualBasic.MsgBoxResult
        Using msg As New frmRichTextMessageBox
            ' A missing or empty title falls back to the name of the assembly that called this
            ' method.
            If Title Is Nothing OrElse String.IsNullOrEmpty(Title.ToString()) Then msg.Text = System.Reflection.Assembly.GetCallingAssembly().GetName().Name Else msg.Text = Title.ToString()

            Dim ShowOKButton As Boolean = False, ShowYesNo As Boolean = False, ShowCancelButton As Boolean = False, ShowNoButton As Boolean = False, ShowIgnoreButton As Boolean = False, ShowAbortButton As Boolean = False, ShowRetryButton As Boolean = False

            With msg
                .ButtonList = New List(Of Button)
                Dim Selector As MsgBoxStyle
                ' Only the low three bits pick the button set, so icon, default-button and
                ' modality flags are ignored; for example YesNoCancel (3) plus Critical (16) gives
                ' 19 And 7 = 3.
                Selector = Buttons And (&H1 Or &H2 Or &H4) 'VbOkCancel Or VbAbortRetryIgnore Or VbYesNo
                Select Case Selector
                    Case Microsoft.VisualBasic.MsgBoxStyle.OkOnly, Microsoft.VisualBasic.MsgBoxStyle.OkCancel
                        ShowOKButton = True
                        If Selector = Microsoft.VisualBasic.MsgBoxStyle.OkCancel Then ShowCancelButton = True
                    Case Microsoft.VisualBasic.MsgBoxStyle.AbortRetryIgnore
                        ShowAbortButton = True
                        ShowRetryButton = True
                        ShowIgnoreButton = True
                    Case Microsoft.VisualBasic.MsgBoxStyle.YesNo, Microsoft.VisualBasic.MsgBoxStyle.YesNoCancel
                        ShowYesNo = True
                        ShowNoButton = True
                        If Selector = Microsoft.VisualBasic.MsgBoxStyle.YesNoCancel Then ShowCancelButton = True
                    Case Microsoft.VisualBasic.MsgBoxStyle.RetryCancel
                        ShowRetryButton = True
                        ShowCancelButton = True
                    ' Masked values 6 and 7 match no standard button set and throw.
                    Case Else
                        Throw New Exception("Unknown button value")
                End Select

                ' Buttons are added in a fixed order (OK, Yes, Abort, No, Retry, Cancel, Ignore),
                ' so YesNoCancel shows Yes, No, Cancel. Where several are set, the later
                ' assignment wins: YesNoCancel makes Cancel the Escape button and AbortRetryIgnore
                ' makes Ignore the Escape button.
                If ShowOKButton Then
                    .btnOK = New Button : .btnOK.Text = "OK" : .btnOK.Width = ButtonWidth : .btnOK.Height = ButtonHeight : .btnOK.TabStop = True : .ButtonList.Add(.btnOK)
                    .AcceptButton = .btnOK
                End If
                If ShowYesNo Then
                    .btnYes = New Button : .btnYes.Text = "Yes" : .btnYes.Width = ButtonWidth : .btnYes.Height = ButtonHeight : .btnYes.TabStop = True : .ButtonList.Add(.btnYes)
                    .AcceptButton = .btnYes
                End If
                If ShowAbortButton Then
                    .btnAbort = New Button : .btnAbort.Text = "Abort" : .btnAbort.Width = ButtonWidth : .btnAbort.Height = ButtonHeight : .btnAbort.TabStop = True : .ButtonList.Add(.btnAbort)
                End If
                If ShowNoButton Then
                    .btnNo = New Button : .btnNo.Text = "No" : .btnNo.Width = ButtonWidth : .btnNo.Height = ButtonHeight : .btnNo.TabStop = True : .ButtonList.Add(.btnNo)
                    .CancelButton = .btnNo
                End If
                If ShowRetryButton Then
                    .btnRetry = New Button : .btnRetry.Text = "Retry" : .btnRetry.Width = ButtonWidth : .btnRetry.Height = ButtonHeight : .btnRetry.TabStop = True : .ButtonList.Add(.btnRetry)
                    .AcceptButton = .btnRetry
                End If
                If ShowCancelButton Then
                    .btnCancel = New Button : .btnCancel.Text = "Cancel" : .btnCancel.Width = ButtonWidth : .btnCancel.Height = ButtonHeight : .btnCancel.TabStop = True : .ButtonList.Add(.btnCancel)
                    .CancelButton = .btnCancel
                End If
                If ShowIgnoreButton Then
                    .btnIgnore = New Button : .btnIgnore.Text = "Ignore" : .btnIgnore.Width = ButtonWidth : .btnIgnore.Height = ButtonHeight : .btnIgnore.TabStop = True : .ButtonList.Add(.btnIgnore)
                    .CancelButton = .btnIgnore
                End If

                Dim ButtonCount As Integer = .ButtonList.Count
                ' Width of the whole row: three buttons need 3*75 + 2*13 = 251.
                Dim SpacingWidth As Integer = ButtonCount * ButtonWidth + (ButtonCount - 1) * ButtonSpacing
                Dim FreeWidth As Integer = .pnlButtons.Width - SpacingWidth
                ' The "/" gives a Double that is rounded on conversion; with a 400-pixel panel,
                ' (400-251)/2 = 74.5 becomes 74, giving lefts of 74, 162 and 250. If the row is
                ' wider than the panel, the start is negative.
                Dim HalfFreeWidth As Integer = FreeWidth / 2
                Dim Left As Integer = HalfFreeWidth
                Dim Spacing As Integer = ButtonWidth + ButtonSpacing
                Dim i As Integer
                Dim btn As Button
                For i = 0 To ButtonCount - 1
                    btn = .ButtonList.Item(i)
                    btn.Top = 0
                    btn.Left = Left + i * Spacing
                    btn.TabIndex = i
                    .pnlButtons.Controls.Add(btn)
                Next
                ' A Nothing Prompt makes ToString throw a NullReferenceException before the dialog
                ' is shown.
                .rtbMsgBox.Text = Prompt.ToString()
                Dim Owner As Form = Nothing
                ' The owner is MainSmmeForm when set, otherwise the first open form; with neither,
                ' the dialog is shown without an owner.
                If MainSmmeForm IsNot Nothing Then
                    Owner = MainSmmeForm
                ElseIf Application.OpenForms.Count > 0 Then
                    Owner = Application.OpenForms.Item(0)
                End If
                If Owner Is Nothing Then
                    ' DialogResult and MsgBoxResult share numeric values, so the cast maps OK to
                    ' OK, No to No and so on. Closing by the title bar yields Cancel. Using
                    ' disposes the form after the return value is taken.
                    Return CType(.ShowDialog(), MsgBoxResult)
                Else
                    Return CType(.ShowDialog(Owner), MsgBoxResult)
                End If
            End With
        End Using
    End Function

    ''' <summary>
    ''' Each handler records its own result and closes the form, which ends ShowDialog in
    ''' ShowRichMsgBox and returns that result.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub btnAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbort.Click
        DialogResult = Windows.Forms.DialogResult.Abort
        Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub btnIgnore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIgnore.Click
        DialogResult = Windows.Forms.DialogResult.Ignore
        Close()
    End Sub

    Private Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.Click
        DialogResult = Windows.Forms.DialogResult.No
        Close()
    End Sub

    Private Sub btnRetry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRetry.Click
        DialogResult = Windows.Forms.DialogResult.Retry
        Close()
    End Sub

    Private Sub btnYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYes.Click
        DialogResult = Windows.Forms.DialogResult.Yes
        Close()
    End Sub
End Class
End Namespace
