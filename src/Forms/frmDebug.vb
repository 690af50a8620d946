' A debug window that hides itself while the main form is open, instead of closing. Hidden
' controls Visible: while Hidden is True, any value given to Visible is ignored, and clearing
' Hidden hands visibility to MatchDebugWindowWithSmme. Load creates the name and value label
' dictionaries and places the window against the main form's left edge. A double-click re-runs
' DebugWindow_DoLayout.
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.Text.RegularExpressions.Regex
Imports SMME.Common
Imports SMME.Forms
Imports SMME.NLS
Imports SMME.Common.DebugWindowModule
Imports SMME.SmmeSong

Namespace Forms
Public Class frmDebug
    Property NameLabels As Dictionary(Of String, Label)
    Property ValueLabels As Dictionary(Of String, Label)
    Private _Hidden As Boolean = False
    Public Property Hidden As Boolean
        Get
            Return _Hidden
        End Get
        Set(ByVal value As Boolean)
            ' Visibility changes only when SetWithDiff returns True. Hiding writes MyBase.Visible
            ' directly, which skips the Hidden check in Visible.
            If SetWithDiff(_Hidden, value) Then
                If value Then
                    MyBase.Visible = False
                Else
                    MatchDebugWindowWithSmme()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Overloads hides Form.Visible by name, so only calls made through a frmDebug-typed reference
    ''' pass through this gate.
    ''' </summary>
    Public Overloads Property Visible As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            If Not Hidden Then
                MyBase.Visible = value
            End If
        End Set
    End Property

    Private Sub frmDebug_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    End Sub

    Private Sub frmDebug_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The close goes ahead only if the main form is absent or already closing.
        If MainSmmeForm IsNot Nothing AndAlso Not MainSmmeForm.IsFormClosing Then
            e.Cancel = True
            Hidden = True
        End If
    End Sub

    Private Sub frmDebug_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        NameLabels = New Dictionary(Of String, Label)
        ValueLabels = New Dictionary(Of String, Label)

        ' Puts the window's right edge on the main form's left edge. This requires MainSmmeForm to
        ' be set before Load.
        Left = MainSmmeForm.Left - Width
    End Sub

    Private Sub frmDebug_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        DebugWindow_DoLayout(False)
    End Sub
End Class
End Namespace
