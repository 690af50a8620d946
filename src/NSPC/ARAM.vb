' Wraps a 65536-byte buffer, exposed as Data and stored in the field _Data, behind an IList(Of
' Byte) view whose indexer, Count and search members all read that same array. A byte array
' converts implicitly into a new instance. Copies come out as fresh 65536-byte arrays, as the live
' array itself, or as a whole new instance through MakeCopy. Members that would change the list's
' size leave the buffer untouched and only raise a message box. Each instance also carries an
' address map, ROM location fields and a per-address owner table.
Namespace NSPC
<System.Diagnostics.DebuggerDisplay("First 8 bytes: {Data(0):X2} {Data(1):X2} {Data(2):X2} {Data(3):X2} {Data(4):X2} {Data(5):X2} {Data(6):X2} {Data(7):X2}")>
Public Class ARAM
    Implements IList(Of Byte)

    ''' <summary>
    ''' Auto-implemented, so its backing field is _Data, which the other members read and write
    ''' directly; assigning a new array here changes what all of them see.
    ''' </summary>
    Public Property Data As Byte()

    Public ReadOnly Property Length As Integer
        Get
            Return _Data.Count
        End Get
    End Property

    Public Property IsCommon As Boolean
    'sets the address map for the original data, and for this location (CommonBank or inner bank)
    Public Property AddressTable As AddressMap
    Public Property CollectionRomAddress As UInt32
    Public Property CollectionRomOffset As UInt32
    Public Property CollectionRomLength As UInt32
    ''' <summary>
    ''' One byte per address across 0–65535, allocated per instance; MakeCopy does not carry it
    ''' over, so a copy starts with all zeroes.
    ''' </summary>
    Public Property OwnerMap As Byte() = New Byte(65535) {}

    Public Overloads Property Item(offset As Integer) As Byte Implements IList(Of Byte).Item
        Get
            Return _Data(offset)
        End Get
        Set(value As Byte)
            _Data(offset) = value
        End Set
    End Property

    Public ReadOnly Property Count As Integer Implements ICollection(Of Byte).Count
        Get
            Return _Data.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of Byte).IsReadOnly
        Get
            Return _Data.IsReadOnly
        End Get
    End Property

    Public Sub New()
        TraceMethodStart("NSPC.ARAM.New")
        'Initialize the RAM array (in Bytes) (64K obviously (65536) = ARAM Limited to 64K
        ReDim _Data(65535)
        AddressTable = New AddressMap
        TraceMethodEnd()
    End Sub

    Public Shared Widening Operator CType(array() As Byte) As ARAM
        Dim OutputRAM As New ARAM
        With OutputRAM
            ' Copies at most 65536 bytes: a 100-byte array fills addresses 0–99 and leaves the
            ' rest zero, while a 70000-byte array is cut to its first 65536.
            System.Array.ConstrainedCopy(array, 0, OutputRAM.Data, 0, Math.Min(array.Length, OutputRAM.Length))
        End With

        Return OutputRAM
    End Operator

    Public Function ToArray() As Byte()
        ' CopyTo throws if _Data is longer than 65536 bytes; a shorter buffer leaves the tail
        ' zeroed.
        Dim Output() As Byte = New Byte(65535) {}
        _Data.CopyTo(Output, 0)
        Return Output
    End Function

    Public Function ToArray2() As Byte()
        Dim OutputData() As Byte = New Byte(65535) {}
        ' Unlike ToArray, trims a longer buffer to 65536 bytes instead of throwing.
        System.Array.Copy(_Data, OutputData, Math.Min(_Data.Length, 65536))
        Return OutputData
    End Function

    Public Function ToArrayRef() As Byte()
        ' Returns the live array, so writes through the result change this instance.
        Return _Data
    End Function

    Public Sub WriteBlock(DataToWrite() As Byte, Offset As Integer, Length As Integer)
        SMME.Globals.WriteBlock(Me._Data, DataToWrite, Offset, Length)
    End Sub

    Private Sub Add(item As Byte) Implements ICollection(Of Byte).Add
        ' Static locals in an instance method are kept per instance, so each instance shows this
        ' message at most once; Insert, Remove, RemoveAt and GetEnumeratorByte use the same
        ' pattern.
        Static tolog As Boolean = True
        If tolog Then
            tolog = False
            MsgBox("Add() reached.")
        End If
    End Sub

    Public Sub Clear() Implements ICollection(Of Byte).Clear
        Array.Clear(_Data, 0, _Data.Length)
    End Sub

    Public Function Contains(item As Byte) As Boolean Implements ICollection(Of Byte).Contains
        Return _Data.Contains(item)
    End Function

    Public Sub CopyTo(array() As Byte, arrayIndex As Integer) Implements ICollection(Of Byte).CopyTo
        _Data.CopyTo(array, arrayIndex)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _Data.GetEnumerator
    End Function

    Private Function GetEnumeratorByte() As IEnumerator(Of Byte) Implements IEnumerable(Of Byte).GetEnumerator
        Static tolog As Boolean = True
        If tolog Then
            tolog = False
            MsgBox("GetEnumerator(Of Byte) reached. This is unexpected and might be bad.")
        End If
        Return DirectCast(_Data, IEnumerable(Of Byte)).GetEnumerator()
    End Function

    Public Function IndexOf(item As Byte) As Integer Implements IList(Of Byte).IndexOf
        Return Array.IndexOf(_Data, item)
    End Function

    Private Sub Insert(index As Integer, item As Byte) Implements IList(Of Byte).Insert
        Static tolog As Boolean = True
        If tolog Then
            tolog = False
            MsgBox("Insert() reached.")
        End If
    End Sub

    ''' <summary>
    ''' No value is assigned, so this returns False.
    ''' </summary>
    Private Function Remove(item As Byte) As Boolean Implements ICollection(Of Byte).Remove
        Static tolog As Boolean = True
        If tolog Then
            tolog = False
            MsgBox("Remove() reached.")
        End If
    End Function

    Private Sub RemoveAt(index As Integer) Implements IList(Of Byte).RemoveAt
        Static tolog As Boolean = True
        If tolog Then
            tolog = False
            MsgBox("RemoveAt() reached.")
        End If
    End Sub

    Public Function MakeCopy() As ARAM
        Dim NewData As New ARAM

        ' ReDim without Preserve gives the copy a zeroed array of the source's length, which the
        ' next line fills.
        ReDim NewData.Data(Data.Length - 1)
        Data.CopyTo(NewData.Data, 0)

        NewData.IsCommon = IsCommon
        ' The address map gets its own copy, so later edits to either map stay separate.
        NewData.AddressTable = AddressTable.MakeCopy
        NewData.CollectionRomAddress = CollectionRomAddress
        NewData.CollectionRomLength = CollectionRomLength
        NewData.CollectionRomOffset = CollectionRomOffset

        Return NewData
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' First use obvious, easy comparisons to exit early if possible.
        ' Note: for speed, we are comparing Types instead of Classes of every object and possible subclass, making this a non-DRY inheritance dependant.
        '       However, there is almost no risk that future versions would inherit from this class, and even if they did, comparision speedup would still be beneficial.

        If obj Is Nothing OrElse
        Not Me.GetType().Equals(obj.GetType()) Then
            Return False ' Return false if the Types do not match.
        End If

        ' obj is enumerated through its IEnumerable(Of Byte) implementation, GetEnumeratorByte,
        ' which raises its one-time message box; only byte contents are compared, not the address
        ' map or ROM fields.
        Return Data.SequenceEqual(CType(obj, ARAM))
    End Function

End Class
End Namespace
