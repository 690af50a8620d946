' Dialog for editing a note's time, length, volume and ring, exposed as typed properties over
' numeric up-down controls. The caller sets them, shows the form, and reads them back after btnOK
' sets DialogResult to OK.
Namespace Controls
Public Class frmNoteProperties

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Accessors"

    Public Property Time() As UInt16
        Get
            Return nudTime.Value
        End Get
        Set(ByVal value As UInt16)
            nudTime.Value = value
        End Set
    End Property

    Public Property Length() As UInt16
        Get
            Return nudLength.Value
        End Get
        Set(ByVal value As UInt16)
            nudLength.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Volume and Ring are zero-based in code but shown one-based: a stored 0 displays as 1, and a
    ''' displayed 16 reads back as 15.
    ''' </summary>
    Public Property Volume() As Byte
        Get
            Return nudVolume.Value - 1
        End Get
        Set(ByVal value As Byte)
            nudVolume.Value = value + 1
        End Set
    End Property

    Public Property Ring() As Byte
        Get
            Return nudRing.Value - 1
        End Get
        Set(ByVal value As Byte)
            nudRing.Value = value + 1
        End Set
    End Property

#End Region

    Private Sub frmNoteProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Private Sub OnControlTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim c As TextBox = CType(sender, TextBox)
        c.Text = Globals.ToNumbersOnly(c.Text)
    End Sub

    ''' <summary>
    ''' DialogResult is set before Close so a ShowDialog caller sees OK; closing the form any other
    ''' way does not report OK.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
End Namespace
