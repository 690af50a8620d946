' Hands out positive identifiers and registers IDualIdentifiable objects in a dictionary under
' them; 0 means an object has no identifier. The dictionary is typed Object, so ContainsKey, Add,
' Remove and the indexer are bound late and fail at run time if they are absent.
Imports SMME.Interfaces

Namespace Common
<Obsolete("Unused")>
Public Class Dual
    Public Property LastValue() As Integer = 0

    Public Function Assign() As Integer
        LastValue += 1
        Return LastValue
    End Function
    Public Function Unassign() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Uses LastValue as it stands, bumping only 0 up to 1, without advancing. If LastValue is 3,
    ''' the object gets 3, and a second call also gives 3 and replaces the first object in dict.
    ''' </summary>
    Public Function AssignToDict(ByVal dict As Object, ByVal obj As IDualIdentifiable) As Integer
        If obj.DualIdentifier > 0 Then Throw New Exception("Object already has a dual identifier")
        If LastValue = 0 Then LastValue += 1

        obj.DualIdentifier = LastValue
        If dict.ContainsKey(LastValue) Then
            dict(LastValue) = obj
        Else
            dict.Add(LastValue, obj)
        End If
        Return LastValue
    End Function
    ''' <summary>
    ''' LastValue advances before AssignToDict runs, so from a reset the calls give 1, 2, 3 in turn.
    ''' </summary>
    Public Function AssignNextToDict(ByVal dict As Object, ByVal obj As IDualIdentifiable) As Integer
        If obj.DualIdentifier > 0 Then Throw New Exception("Object already has a dual identifier")
        LastValue += 1

        Return AssignToDict(dict, obj)
    End Function
    ''' <summary>
    ''' The entry is removed only if it is present, the object's identifier goes back to 0, and the
    ''' result is always 0.
    ''' </summary>
    Public Function UnassignFromDict(ByVal dict As Object, ByVal obj As IDualIdentifiable) As Integer
        If obj.DualIdentifier < 1 Then Throw New Exception("Object doesn't have a dual identifier")

        If dict.ContainsKey(obj.DualIdentifier) Then dict.Remove(obj.DualIdentifier)
        obj.DualIdentifier = 0
        Return 0
    End Function

    Public Sub Reset()
        LastValue = 0
    End Sub
End Class
End Namespace
