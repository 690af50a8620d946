' Dialog for editing a pan event: a time, a pan position from -10 to 10 and two invert flags.
' RawValue packs the three settings into one byte and unpacks them again through the conversion
' functions on ctlPatternView. Callers set Time and RawValue before showing the dialog and read
' them back after OK. The label describing the pan is refreshed on load, when PanValue is set and
' when the track bar is scrolled.
Imports System.ComponentModel

Namespace Controls
Public Class frmPan

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Property Time() As UInt16
        Get
            Return DigitsToUInt16(txtTime.Text)
        End Get
        Set(ByVal value As UInt16)
            txtTime.Text = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Property RawValue() As Byte
        Get
            Return ValuesToRaw(PanValue, InvertLeft, InvertRight)
        End Get
        Set(ByVal value As Byte)
            ' RawToValues returns the pan at index 0, invert left at index 1 and invert right at
            ' index 2, and this setter relies on that order.
            Dim Values() As Object = RawToValues(value)
            PanValue = Values(0)
            InvertLeft = Values(1)
            InvertRight = Values(2)
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Property PanValue() As SByte
        Get
            ' The track bar runs opposite to the pan value, so a track position of -3 reads as
            ' PanValue 3. Values are clamped to ±10 before negation.
            Return -ClampTo(tbPan.Value, -10, 10)
        End Get
        Set(ByVal value As SByte)
            ' The value is negated to match the getter and clamped first, so an out-of-range value
            ' such as 50 becomes 10 and sets the track bar to -10. The label is updated directly
            ' because setting the value in code does not go through tbPan_Scroll.
            tbPan.Value = -ClampTo(value, -10, 10)
            UpdateValueLabel()
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Property InvertLeft() As Boolean
        Get
            Return chkInvertLeft.Checked
        End Get
        Set(ByVal value As Boolean)
            chkInvertLeft.Checked = value
        End Set
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Property InvertRight() As Boolean
        Get
            Return chkInvertRight.Checked
        End Get
        Set(ByVal value As Boolean)
            chkInvertRight.Checked = value
        End Set
    End Property

    Function ValuesToRaw(ByVal Pan As SByte, ByVal InvertLeft As Boolean, ByVal InvertRight As Boolean) As Byte
        Return ctlPatternView.EventView_Pan_ValuesToRawValue(Pan, InvertLeft, InvertRight)
    End Function
    ''' <summary>
    ''' Returns the three decoded parts as boxed values in one array, which the RawValue setter
    ''' converts back as it assigns each part.
    ''' </summary>
    Function RawToValues(ByVal RawValue As Byte) As Object()
        Dim Values(2) As Object
        Values(0) = ctlPatternView.EventView_Pan_RawValueToPanValue(RawValue)
        Values(1) = ctlPatternView.EventView_Pan_RawValueToInvertLeft(RawValue)
        Values(2) = ctlPatternView.EventView_Pan_RawValueToInvertRight(RawValue)
        Return Values
    End Function

    ''' <summary>
    ''' Positive pan means left and negative means right, so PanValue -4 displays "RIGHT +4" and
    ''' PanValue 0 displays "CENTER".
    ''' </summary>
    Private Sub UpdateValueLabel()
        Dim Pan As SByte = PanValue
        If Pan = 0 Then
            lblValue.Text = "CENTER"
        ElseIf Pan > 0 Then
            lblValue.Text = "LEFT +" & CInt(Math.Abs(Pan))
        Else
            lblValue.Text = "RIGHT +" & CInt(Math.Abs(Pan))
        End If
    End Sub

    ''' <summary>
    ''' Shows the label for the starting track position even if PanValue was never set before the
    ''' dialog opened.
    ''' </summary>
    Private Sub frmPan_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateValueLabel()
    End Sub

    Private Sub OnControlTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTime.TextChanged
        Dim Control As TextBox = sender
        Control.Text = ToNumbersOnly(Control.Text)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Keeps the label in step while the user drags the track bar.
    ''' </summary>
    Private Sub tbPan_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPan.Scroll
        UpdateValueLabel()
    End Sub
End Class
End Namespace
