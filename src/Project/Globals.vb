' Converts project item paths between stored and displayed form by replacing the segment equal to
' the project name with the %ProjectName% token, and back again.
Namespace Project
Public Module ProjectGlobals

    Public Const ItemPathToken_ProjectName As String = "%ProjectName%"


    ''' <summary>
    ''' Only paths starting with a backslash change, and every segment equal to the token becomes
    ''' the project name; for example, \%ProjectName%\Songs with project Demo gives \Demo\Songs.
    ''' </summary>
    Public Function UnescapeFullItemPath(ByVal Path As String, _
        ByVal Project As Project) As String
        'to read paths for items, if no natural global defined
        If Project Is Nothing OrElse Not Path.StartsWith("\") Then Return Path
        Dim Parts() As String = Path.Split("\")
        For i As Integer = 0 To Parts.Length - 1
            If Parts(i) = TokenTypeToToken(ProjectItemPathTokenTypes.ProjectName) Then _
                Parts(i) = Project.Name
        Next
        Dim x As String = String.Join("\", Parts)
        Return x
    End Function

    Public Function EscapeFullItemPath(ByVal Path As String, _
        ByVal Project As Project) As String
        'to store paths for items, if no natural global defined
        If Project Is Nothing OrElse Not Path.StartsWith("\") Then Return Path
        Dim Parts() As String = Path.Split("\")
        Dim i1 As Integer
        If Path.StartsWith("\") Then i1 = 1 Else i1 = 0
        ' Past the early return the path always starts with a backslash, so i1 is 1 and only the
        ' first real segment is tested; the project name appearing deeper in the path stays
        ' unchanged.
        If (Parts.Length > i1) AndAlso (Parts(i1) = Project.Name) Then
            Parts(i1) = TokenTypeToToken(ProjectItemPathTokenTypes.ProjectName)
            Dim x As String = String.Join("\", Parts)
            Return x
        End If
        Return Path
    End Function

    ''' <summary>
    ''' Only ProjectName has a token; any other value throws NotImplementedException.
    ''' </summary>
    Public Function TokenTypeToToken(ByVal TokenType As ProjectItemPathTokenTypes) As String
        Select Case TokenType
            Case ProjectItemPathTokenTypes.ProjectName : Return ItemPathToken_ProjectName
        End Select
        Throw New NotImplementedException()
    End Function
End Module
End Namespace
