' Adjusts the window creation parameters of a text box so its border follows its own BorderStyle
' property, and draws marker lines over the painted surface. Changing BorderStyle rebuilds the
' window handle, because style bits in CreateParams are read only when the handle is created.
Namespace Controls
    Partial Public Class DebugTextBox

        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Const WS_EX_CLIENTEDGE As Integer = &H200

                Const WS_BORDER As Integer = &H800000

                Dim cp As CreateParams = MyBase.CreateParams

                cp.Style = cp.Style Or &H40
                ' Both border bits are cleared first so that exactly one, or neither, is set by
                ' the Select below.
                cp.Style = cp.Style And Not WS_BORDER

                cp.ExStyle = cp.ExStyle And Not WS_EX_CLIENTEDGE

                ' FixedSingle sets only WS_BORDER, Fixed3D sets only WS_EX_CLIENTEDGE, and None
                ' leaves both cleared.
                Select Case BorderStyle
                    Case BorderStyle.Fixed3D
                        cp.ExStyle = cp.ExStyle Or WS_EX_CLIENTEDGE  ' set the ClientEdge.
                        Exit Select
                    Case BorderStyle.FixedSingle
                        cp.Style = cp.Style Or WS_BORDER              ' The FixedSingle set  the single border.
                        Exit Select
                End Select

                Return cp
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawLine(Pens.Blue, Me.ClientRectangle.Left, 50, Me.ClientRectangle.Right, 50)
        End Sub
        Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaintBackground(e)
            e.Graphics.DrawLine(Pens.Red, Me.ClientRectangle.Left, 100, Me.ClientRectangle.Right, 100)
        End Sub

        Public Event BorderStyleChanged(ByVal sender As [Object], ByVal e As EventArgs)

        Dim _BorderStyle As BorderStyle = BorderStyle.Fixed3D
        <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("Border Style")> _
        Public Property BorderStyle() As BorderStyle
            Get
                Return _BorderStyle
            End Get
            Set(ByVal value As BorderStyle)
                If _BorderStyle <> value Then
                    _BorderStyle = value
                    UpdateStyles()
                    ' Recreating the handle makes the window pick up the new CreateParams; the
                    ' event fires only on an actual change.
                    RecreateHandle()
                    RaiseEvent BorderStyleChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property
    End Class
End Namespace
