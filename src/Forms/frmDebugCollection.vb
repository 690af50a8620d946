' Shows two disassembly texts side by side, in rtbLeft and rtbRight, inside a splitter that is
' kept at half width. SetData may arrive before Load. In that case the texts are held in LeftText
' and RightText, and Load applies them once and then clears them. After Load, SetData writes
' straight to the text boxes.
Imports System.ComponentModel
Imports SMME.NSPC

Namespace Forms
Public Class frmDebugCollection

    Private SyncingScroll As Boolean = False

    ' Storage in case it gets SetData'd before we're Loaded
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property Loaded As Boolean = False
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property LeftText As String = ""
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property RightText As String = ""

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property LeftCollection As DebugCollectionData
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property RightCollection As DebugCollectionData


    Private Sub frmDebugCollection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetSplit()
        Loaded = True

        ' A buffered pair is applied if either text is non-empty. IsNullOrEmpty already covers
        ' Nothing.
        If (LeftText IsNot Nothing AndAlso Not String.IsNullOrEmpty(LeftText)) Or (RightText IsNot Nothing AndAlso Not String.IsNullOrEmpty(RightText)) Then
            Me.SetDataForReal(LeftText, RightText)
            LeftText = ""
            RightText = ""
        End If
    End Sub

    Private Sub frmDebugCollection_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        SetSplit()
    End Sub

    Private Sub SetSplit()
        ' Integer division is not used here, so CInt rounds halves to even: a width of 801 gives
        ' 400.5 and becomes 400, while 803 gives 401.5 and becomes 402.
        splDebugPattern.SplitterDistance = CInt(splDebugPattern.ClientSize.Width / 2)
    End Sub

    Private Sub SetDataForReal(ByVal LeftText As String, ByVal RightText As String)
        rtbLeft.Text = LeftText
        rtbRight.Text = RightText
    End Sub

    ''' <summary>
    ''' Neither argument may be Nothing. Inside this method, the parameter Left hides the form's
    ''' Left property.
    ''' </summary>
    Public Sub SetData(ByVal Left As DebugPatternData, ByVal Right As DebugPatternData)
        If Loaded Then
            SetDataForReal(Left.Disassembly, Right.Disassembly)
        Else
            LeftText = Left.Disassembly
            RightText = Right.Disassembly
        End If
    End Sub
End Class
End Namespace
