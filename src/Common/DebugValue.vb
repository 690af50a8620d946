' DebugValue records a named value and keeps two counts: how many times it has been set, and how
' many of those sets SetWithDiff reported as a change. NameLabel, ValueLabel and Visible are held
' here for display but are not used by this code.
Namespace Common
Public Module DebugWindowModule
    Public Property DebugWindow As Forms.frmDebug
        Get
            Return Nothing
        End Get
        Set(ByVal value As Forms.frmDebug)

        End Set
    End Property
    Public Property DebugValueDictionary As Dictionary(Of String, DebugValue)


    Public Sub DebugWindow_Init()

    End Sub
    Public Function EnsureDebugWindowExists() As Boolean
        Return False
    End Function
    Public Sub BringDebugWindowToFront()

    End Sub
    Public Sub MatchDebugWindowWithSmme()

    End Sub



    Public Sub DebugWindow_SetValue(ByVal Name As String, ByVal Instance As Object)

    End Sub

    Public Sub DebugWindow_DoLayout(ByVal HandleLayout As Boolean)

    End Sub

    Public Sub DebugWindow_RemoveValue(ByVal Name As String)

    End Sub
End Module

Public Class DebugValue
    Public Property Name As String
    Private _Instance As Object
    Public Property Instance As Object
        Get
            Return _Instance
        End Get
        Set(ByVal value As Object)
            ' The setter stores into _Instance only through this SetWithDiff call. SetCounter
            ' counts every assignment, while ChangeCounter counts only those where SetWithDiff
            ' returns True.
            If SetWithDiff(_Instance, value) Then
                ChangeCounter += 1
            End If
            SetCounter += 1
        End Set
    End Property
    Public Property SetCounter As Long
    Public Property ChangeCounter As Long


    Public Property NameLabel As Windows.Forms.Label
    Public Property ValueLabel As Windows.Forms.Label

    ''' <summary>
    ''' The counters are zeroed before the first assignment, so after construction SetCounter is 1.
    ''' Instance is passed ByRef but only read, so the caller's variable is not changed.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByRef Instance As Object)
        Me.Name = Name
        SetCounter = 0
        ChangeCounter = 0
        Me.Instance = Instance
        Visible = True
    End Sub

    Public Property Visible As Boolean
End Class
End Namespace
