' Dialog for editing an event's time and one byte value. The caller sets Time and Value before
' showing it and reads them back after OK. Time is kept as text in txtTime, filtered to digits on
' each edit, and parsed with DigitsToUInt16 when read.
Imports System.ComponentModel

Namespace Controls
Public Class frmEventByteValue

    ''' <summary>
    ''' These attributes hide the property from the designer's property grid and keep its value out
    ''' of the designer-generated initialisation code.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Property Time() As UInt16
        Get
            Return DigitsToUInt16(txtTime.Text)
        End Get
        Set(ByVal value As UInt16)
            txtTime.Text = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Property Value() As Byte
        Get
            Return nudValue.Value
        End Get
        Set(ByVal value As Byte)
            nudValue.Value = value
        End Set
    End Property

    Private Sub frmEventByteValue_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Each edit passes through ToNumbersOnly, so the text that DigitsToUInt16 parses for Time has
    ''' already been filtered.
    ''' </summary>
    Private Sub OnControlTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTime.TextChanged
        Dim Control As TextBox = sender
        Control.Text = ToNumbersOnly(Control.Text)
    End Sub

    ''' <summary>
    ''' Closing with DialogResult OK lets the caller tell a confirmed edit from a cancelled one.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
