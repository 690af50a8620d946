' Shows two pattern disassemblies side by side, with rows aligned by time step. A line with at
' least three space-separated fields carries its time step in the third field. SetDataForReal
' gathers the sorted set of steps from both texts. For each step it emits the lines that each side
' has for that step, and pads the side with fewer lines using blank lines so that lines of the
' same step share rows. If SetData runs before Load, the texts wait in LeftText and RightText.
' TextChanged colours each step group in alternating colours, and the VScroll handlers mirror the
' vertical position, with SyncingScroll stopping the echo.
Imports SMME.Common
Imports SMME.NSPC

Namespace Forms
Public Class frmDebugPattern

#Region "Fields"

    ''' <summary>
    ''' Dark red and dark blue; RichTextBox_TextChanged switches between them each time the time
    ''' step changes.
    ''' </summary>
    Private Shared MainColor As Color = Color.FromArgb(255, 160, 0, 0)
    Private Shared AltColor As Color = Color.FromArgb(255, 0, 0, 160)
    Private SyncingScroll As Boolean = False
    ''' <summary>
    ''' One-based position of the time-step field, so GetTimeStepFromLine reads index 2.
    ''' </summary>
    Private Const TimeStepColumn As Integer = 3

#End Region

#Region "Properties"

    ''' <summary>
    ''' False until Load has run; SetData uses it to choose between laying out now and stashing the
    ''' texts.
    ''' </summary>
    Private _Loaded As Boolean = False
    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public Property Loaded() As Boolean
        Get
            Return _Loaded
        End Get
        Set(ByVal value As Boolean)
            _Loaded = value
        End Set
    End Property

    ''' <summary>
    ''' Disassembly handed to SetData before the form loaded; Load lays it out and then empties it.
    ''' </summary>
    Private _LeftText As String = ""
    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public Property LeftText() As String
        Get
            Return _LeftText
        End Get
        Set(ByVal value As String)
            _LeftText = value
        End Set
    End Property

    Private _RightText As String = ""
    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public Property RightText() As String
        Get
            Return _RightText
        End Get
        Set(ByVal value As String)
            _RightText = value
        End Set
    End Property

    Private _LeftPattern As DebugPatternData
    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public Property LeftPattern() As DebugPatternData
        Get
            Return _LeftPattern
        End Get
        Set(ByVal value As DebugPatternData)
            _LeftPattern = value
        End Set
    End Property

    Private _RightPattern As DebugPatternData
    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public Property RightPattern() As DebugPatternData
        Get
            Return _RightPattern
        End Get
        Set(ByVal value As DebugPatternData)
            _RightPattern = value
        End Set
    End Property

#End Region

    Private Sub frmDebugPattern_Load(sender As Object, e As EventArgs) Handles Me.Load
        SetSplit()
        Loaded = True

        ' Lays out if either side has stashed text, so a pattern with only one side still shows.
        If String.IsNullOrEmpty(LeftText) = False Or String.IsNullOrEmpty(RightText) = False Then
            SetDataForReal(Me.LeftText, Me.RightText)
            Me.LeftText = ""
            Me.RightText = ""
        End If
    End Sub

    Private Sub frmDebugPattern_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        SetSplit()
    End Sub

    Private Sub SetSplit()
        ' Dividing with "/" gives a Double, which is converted to the Integer distance; this runs
        ' again on every resize so the two panes stay equal.
        splDebugPattern.SplitterDistance = splDebugPattern.ClientSize.Width / 2
    End Sub

    Public Sub SetData(ByVal Left As DebugPatternData, ByVal Right As DebugPatternData)
        If Loaded = True Then
            SetDataForReal(Left.Disassembly, Right.Disassembly)
        Else
            LeftText = Left.Disassembly
            RightText = Right.Disassembly
        End If
    End Sub

    Private Sub SetDataForReal(ByVal LeftText As String, ByVal RightText As String)
        'First, get the timesteps.
        Dim TimeSteps As Int32() = GetTimeSteps(LeftText, RightText)

        Dim LeftBuild As New System.Text.StringBuilder
        Dim RightBuild As New System.Text.StringBuilder

        ' Splitting on both CR and LF with RemoveEmptyEntries stops CRLF pairs from making empty
        ' entries, but it also drops blank lines from the input.
        Dim LeftLines = LeftText.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        Dim RightLines = RightText.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

        Dim LeftLine As Int32 = 0
        Dim RightLine As Int32 = 0

        ' Example: left steps 0,0,5 and right steps 0,5,5 give Step_ values 0 and 5. For step 0,
        ' both first lines are written; then left writes its second line while right pads a blank.
        ' For step 5, both write, and then right writes its last line while the finished left side
        ' adds nothing. The result is left 0,0,5 and right 0,blank,5,5.
        For Each Step_ In TimeSteps
            Dim LeftEOS As Boolean = False
            Dim RightEOS As Boolean = False
            Do
                If LeftLine >= LeftLines.Count Then LeftEOS = True
                If RightLine >= RightLines.Count Then RightEOS = True

                Dim LeftAdd As Boolean
                If LeftEOS = False Then
                    Dim LeftTxtLine As String = LeftLines(LeftLine)
                    Dim LeftTStep As Int32 = GetTimeStepFromLine(LeftTxtLine)

                    ' A line without a time step counts as part of the current step, so it stays
                    ' with the lines before it.
                    If LeftTStep = -1 Then LeftTStep = Step_
                    LeftAdd = Not LeftTStep = Step_
                End If

                Dim RightAdd As Boolean
                If RightEOS = False Then
                    Dim RightTxtLine As String = RightLines(RightLine)
                    Dim RightTStep As Int32 = GetTimeStepFromLine(RightTxtLine)

                    If RightTStep = -1 Then RightTStep = Step_
                    RightAdd = Not RightTStep = Step_
                End If

                ' Neither side has another line for this step, or it has run out, so move to the
                ' next step.
                If (LeftAdd Or LeftEOS) And (RightAdd Or RightEOS) Then Exit Do

                If LeftEOS = False Then
                    If LeftAdd = False Then
                        LeftBuild.AppendLine(LeftLines(LeftLine))
                        LeftLine += 1
                    Else
                        ' Padding row: the other side still has a line for this step.
                        LeftBuild.AppendLine()
                    End If
                End If
                If RightEOS = False Then
                    If RightAdd = False Then
                        RightBuild.AppendLine(RightLines(RightLine))
                        RightLine += 1
                    Else
                        RightBuild.AppendLine()
                    End If
                End If

            Loop

            ' Both sides are used up, so any steps still in the list are not needed.
            If LeftEOS = True And RightEOS = True Then Exit For
        Next

        rtbLeft.Text = LeftBuild.ToString
        rtbRight.Text = RightBuild.ToString
    End Sub

    Private Function GetTimeStepFromLine(ByVal Line As String) As Int32
        Dim Bits = Line.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        ' Fewer than three fields returns -1, meaning "no time step"; Int32.Parse throws if the
        ' third field is not a decimal number.
        If Bits.Count < TimeStepColumn Then
            Return -1
        End If
        Return Int32.Parse(Bits(TimeStepColumn - 1))
    End Function

    Private Function GetTimeSteps(ByVal LeftText As String, ByVal RightText As String) As Int32()
        ' The right text's steps come first, the left text adds only steps not already present,
        ' and the union is sorted ascending.
        Dim List As New List(Of Int32)(GetTimeSteps(LeftText, GetTimeSteps(RightText)))
        List.Sort()
        Return List.ToArray
    End Function

    Private Function GetTimeSteps(ByVal Text As String, Optional BaseList As Int32() = Nothing) As Int32()
        Dim TheList As List(Of Int32)

        If BaseList Is Nothing Then
            TheList = New List(Of Int32)
        Else
            TheList = New List(Of Int32)(BaseList)
        End If

        Dim Lines As String() = Globals.GetLines(Text)
        For Each Line In Lines
            Dim Bits = Line.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            ' Same three-field rule as GetTimeStepFromLine, with the index written directly as 2.
            If Bits.Length < 3 Then Continue For
            Dim Val As Int32 = Int32.Parse(Bits(2))
            ' Duplicates are skipped, so each step appears once in the result.
            If TheList.Contains(Val) = False Then TheList.Add(Val)
        Next

        Return TheList.ToArray
    End Function

    Private Sub RichTextBox_TextChanged(sender As Object, e As EventArgs) Handles rtbLeft.TextChanged, rtbRight.TextChanged
        Dim RTB As RichTextBox = sender

        ' Colouring moves the selection line by line, so the user's caret and selection are saved
        ' here and restored after the loop.
        Dim startpos As Integer, slen As Integer
        startpos = RTB.SelectionStart
        slen = RTB.SelectionLength

        Dim Current As Int32 = 0
        Dim Using_ As Boolean = False

        For i = 0 To RTB.Lines.Count - 1
            Dim l As String = RTB.Lines(i)

            ' Using_ flips whenever the third field differs from the last step seen. Because
            ' Current starts at 0, steps 0,0,5,5,9 colour Main,Main,Alt,Alt,Main, while a first
            ' step of 3 starts in AltColor.
            Dim parts As String() = l.Split(" ", 4, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length < 3 Then Continue For

            Dim st As Int32 = Int32.Parse(parts(2))
            If Current <> st Then
                Using_ = Not Using_
                Current = st
            End If

            ' The last line has no next line start, so its selection runs to the end of the text.
            If i < RTB.Lines.Count - 1 Then
                RTB.Select(RTB.GetFirstCharIndexFromLine(i), RTB.GetFirstCharIndexFromLine(i + 1) - RTB.GetFirstCharIndexFromLine(i))
            Else
                RTB.Select(RTB.GetFirstCharIndexFromLine(i), RTB.TextLength - RTB.GetFirstCharIndexFromLine(i))
            End If

            If Using_ Then
                RTB.SelectionColor = AltColor
            Else
                RTB.SelectionColor = MainColor
            End If
        Next

        RTB.SelectionStart = startpos
        RTB.SelectionLength = slen

        RTB.Invalidate()
    End Sub

    Private Sub rtbLeft_VScroll(sender As Object, e As EventArgs) Handles rtbLeft.VScroll
        ' SetScrollPos on the other box can raise that box's VScroll; this guard stops the two
        ' handlers from calling each other back.
        If SyncingScroll = True Then Exit Sub

        SyncingScroll = True

        'First step - what do we have where.
        Dim posLeft As Point = Common.Win32.GetScrollPos(rtbLeft.Handle)
        ' Only the vertical position is copied; the target box keeps its own horizontal position.
        Dim posRight As Point = Common.Win32.GetScrollPos(rtbRight.Handle)

        'Second step - set a new position
        Dim newpos As New Point(posRight.X, posLeft.Y)

        'Third step - scroll
        Common.Win32.SetScrollPos(rtbRight.Handle, newpos)
        SyncingScroll = False
    End Sub

    Private Sub rtbRight_VScroll(sender As Object, e As EventArgs) Handles rtbRight.VScroll
        ' Same guard as in rtbLeft_VScroll, with the roles of the two boxes swapped.
        If SyncingScroll = True Then Exit Sub

        SyncingScroll = True

        'First step - what do we have where.
        Dim posLeft As Point = Common.Win32.GetScrollPos(rtbLeft.Handle)
        Dim posRight As Point = Common.Win32.GetScrollPos(rtbRight.Handle)

        'Second step - set a new position
        Dim newpos As New Point(posLeft.X, posRight.Y)

        'Third step - scroll
        Common.Win32.SetScrollPos(rtbLeft.Handle, newpos)
        SyncingScroll = False
    End Sub

End Class
End Namespace
