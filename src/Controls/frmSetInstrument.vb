' Dialog that lets the user pick a time and an instrument. The caller fills the list with
' LoadComboBox from a pattern, may preset Time and Instrument, and shows the form. Once btnOK sets
' DialogResult to OK, the caller reads the two properties back. Instrument lookups, in the setter
' and in the item equality operators, compare by InstrumentId unless both sides have id -1, in
' which case the instruments themselves are compared; the time text box is filtered through
' Globals.ToNumbersOnly as it changes.
Imports SMME.Project

Namespace Controls
Public Class frmSetInstrument

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False)> _
    Public Property Time() As UShort
        Get
            ' OnControlTextChanged keeps the text box to what Globals.ToNumbersOnly allows, and
            ' Globals.DigitsToUInt16 turns that text into the value.
            Return Globals.DigitsToUInt16(txtTime.Text)
        End Get
        Set(ByVal value As UShort)
            txtTime.Text = CStr(value)
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False)> _
    Public Property Instrument() As SMME.Project.Instrument
        Get
            ' With nothing selected the property returns Nothing instead of failing on the cast.
            If cboInstrument.SelectedItem Is Nothing Then
                Return Nothing
            Else
                Return DirectCast(cboInstrument.SelectedItem, InstrumentComboBoxItem).Instrument
            End If
        End Get
        Set(ByVal value As SMME.Project.Instrument)
            For Each item As InstrumentComboBoxItem In cboInstrument.Items
                ' Instruments with InstrumentId -1 are matched only against other id -1 items,
                ' using the Instrument type's own = operator; any other id matches the first item
                ' with the same id, so setting an instrument with id 5 selects the first listed id
                ' 5. With no match the selection stays as it was.
                If (item.Instrument.InstrumentId = -1 AndAlso value.InstrumentId = -1 _
                    AndAlso item.Instrument = value) OrElse _
                    (value.InstrumentId <> -1 AndAlso item.Instrument.InstrumentId = value.InstrumentId) Then
                    cboInstrument.SelectedItem = item
                    Exit For
                End If
            Next
        End Set
    End Property

    Private Sub frmSetInstrument_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub OnControlTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTime.TextChanged
        Dim c As TextBox = CType(sender, TextBox)
        c.Text = Globals.ToNumbersOnly(c.Text)
    End Sub

    ''' <summary>
    ''' Wraps an instrument for the combo box so the list shows its GlobalName and items compare by
    ''' the same id rule as the Instrument setter.
    ''' </summary>
    Public Class InstrumentComboBoxItem
        Private _Instrument As SMME.Project.Instrument
        Public Property Instrument() As SMME.Project.Instrument
            Get
                Return _Instrument
            End Get
            Set(ByVal value As SMME.Project.Instrument)
                _Instrument = value
            End Set
        End Property
        Public Sub New(ByVal Instrument As SMME.Project.Instrument)
            Me.Instrument = Instrument
        End Sub
        Public Overrides Function ToString() As String
            If Instrument Is Nothing Then Return "(null)"
            Return Instrument.GlobalName
        End Function
        Public Shared Operator =(ByVal o1 As InstrumentComboBoxItem, ByVal o2 As InstrumentComboBoxItem) As Boolean
            If o1.Instrument.InstrumentId = -1 AndAlso o2.Instrument.InstrumentId = -1 Then
                Return o1.Instrument = o2.Instrument
            Else
                Return o1.Instrument.InstrumentId = o2.Instrument.InstrumentId
            End If
        End Operator
        Public Shared Operator <>(ByVal o1 As InstrumentComboBoxItem, ByVal o2 As InstrumentComboBoxItem) As Boolean
            Return Not o1 = o2
        End Operator
    End Class

    ''' <summary>
    ''' Rebuilds the list from scratch: the pattern's own collection first, then only the shared
    ''' instruments of the project's common collection. The selection is cleared first, so
    ''' Instrument reads as Nothing until one is chosen or set.
    ''' </summary>
    Public Sub LoadComboBox(ByVal Pattern As SMME.Project.Pattern)
        cboInstrument.SelectedItem = Nothing
        cboInstrument.Items.Clear()
        Dim item As InstrumentComboBoxItem
        For Each Instrument As SMME.Project.Instrument In Pattern.Collection.Instruments
            item = New InstrumentComboBoxItem(Instrument)
            cboInstrument.Items.Add(item)
        Next
        For Each Instrument As SMME.Project.Instrument In Pattern.Project.CommonCollection.Instruments
            If Instrument.IsShared Then
                item = New InstrumentComboBoxItem(Instrument)
                cboInstrument.Items.Add(item)
            End If
        Next
    End Sub
 
End Class
End Namespace
