' Holds the program's shared state and a wide set of general helpers in one module, so any code
' can reach them without an instance. Shared objects such as the configuration, the sound player
' and the stopwatch are created lazily the first time their property is read, and the main form is
' reached through MainSmmeForm, which callers here test for Nothing before use. The byte helpers
' pack and unpack 16- and 24-bit values in little- and big-endian order, and they come in matching
' pairs that undo each other: ReadUInt16/SetUInt16, AsUInt24/ToUInt24Bytes and the
' BinaryReader/BinaryWriter UInt24 pairs. Stateful helpers need calls in order: PushPosition must
' be matched by PopPosition on the same stream, and PushDrawSettings must be followed by
' PopDrawSettings before the next push. TempFileList and ExtraThreads are filled by other code and
' drained by DeleteTempFiles and ThreadCleanup. Many generic helpers take Object and compare with
' late-bound operators, so they depend on Option Strict being off.
Imports SMME.Common
Imports SMME.Configuration
Imports SMME.Forms
Imports SMME.Project
Imports SMME.Snes
Imports SMME.SnesApu
Imports SMME.SM
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography

Public Module Globals

#Region "Constants And Readonlys"
    ''' <summary>Decimal numerals</summary>
    <Obsolete("Unused")> Public Const Numerals As String = "0123456789"
    ''' <summary>Hexadecimal numerals</summary>
    <Obsolete("Unused")> Public Const HexNumerals As String = "0123456789ABCDEF"
    ''' <summary>
    ''' The eight built-in integer types. Clamp(obj, value) and ClampTo(Of T) test the runtime type
    ''' of their input against this list before the late-bound Math.Min/Math.Max calls. As a result,
    ''' a Single, Double, Decimal or non-numeric value is refused with ArgumentException instead of
    ''' reaching the conversion.
    ''' </summary>
    ReadOnly _IntegerTypes() As Type = {GetType(SByte), GetType(Byte), GetType(Short), GetType(UShort), GetType(Integer), GetType(UInteger), GetType(Long), GetType(ULong)}
    ''' <summary>
    ''' The integer types plus Single, Double and Decimal. The range forms of Clamp and ClampTo need
    ''' obj, Min and Max each to be one of these, so mixed types such as an Integer value with
    ''' Double bounds pass. Nothing fails earlier, at the GetType call.
    ''' </summary>
    ReadOnly _NumberTypes() As Type = {GetType(SByte), GetType(Byte), GetType(Short), GetType(UShort), GetType(Integer), GetType(UInteger), GetType(Long), GetType(ULong), GetType(Single), GetType(Double), GetType(Decimal)}
#End Region


#Region "Properties"

#If DEBUG Then
    ''' <summary>
    ''' Fixed at compile time by the DEBUG symbol, so a branch on IsDebug is decided per build and
    ''' the other branch is never taken in that build.
    ''' </summary>
    Public Const IsDebug As Boolean = True
#Else
    Public Const IsDebug As Boolean = False
#End If

    ''' <summary>
    ''' Keyboard's initializer just below reads this property, and module fields are initialized in
    ''' the order they are written, so Computer has to stay declared above Keyboard.
    ''' </summary>
    Public Property Computer As New Microsoft.VisualBasic.Devices.Computer
    ''' <summary>
    ''' Captured once when the module initializes; GetModKeyState reads the live Ctrl, Shift and Alt
    ''' state through it on every call.
    ''' </summary>
    Public Property Keyboard As Microsoft.VisualBasic.Devices.Keyboard = Computer.Keyboard

    Private _GlobalConfig As Config
    ''' <summary>
    ''' Creates a default Config the first time it is read, so callers, including the Settings
    ''' property, get a usable object even before any configuration has been loaded. Assigning a new
    ''' Config replaces it for every later caller.
    ''' </summary>
    Public Property GlobalConfig As Config
        Get
            If _GlobalConfig Is Nothing Then _GlobalConfig = New Config
            Return _GlobalConfig
        End Get
        Set(value As Config)
            _GlobalConfig = value
        End Set
    End Property

    ''' <summary>
    ''' Indexed pass-through to GlobalConfig.Setting. Reads and writes both go through the lazily
    ''' created GlobalConfig, so a key set here is seen by any code that reads the same key later
    ''' through this property.
    ''' </summary>
    Public Property Settings(ByVal Key As String) As Object
        Get
            If GlobalConfig IsNot Nothing Then
                Return GlobalConfig.Setting(Key)
            Else
                Return Nothing
            End If
        End Get
        Set(value As Object)
            If GlobalConfig IsNot Nothing Then GlobalConfig.Setting(Key) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever frmSmme.MainForm holds at the moment of the call. StatusBar,
    ''' GetNodeFromPath and SelectNodePath test the result for Nothing before use.
    ''' </summary>
    Public ReadOnly Property MainSmmeForm As frmSmme
        Get
            Return frmSmme.MainForm
        End Get
    End Property

    ''' <summary>
    ''' Computed anew on every read from the keys held at that instant, not from the keys that went
    ''' with any earlier input event.
    ''' </summary>
    Public ReadOnly Property ModKeyState As ModKeyStates
        Get
            Return GetModKeyState()
        End Get
    End Property

    Private _SoundPlayer As SnesApu.Player
    ''' <summary>
    ''' Lazily created on the first read. Setting it to Nothing makes the next read build a fresh
    ''' player.
    ''' </summary>
    Public Property SoundPlayer As SnesApu.Player
        Get
            If _SoundPlayer Is Nothing Then _SoundPlayer = New SnesApu.Player
            Return _SoundPlayer
        End Get
        Set(value As SnesApu.Player)
            _SoundPlayer = value
        End Set
    End Property

    Private _PerfTimer As Stopwatch
    ''' <summary>
    ''' Lazily created like SoundPlayer. Assigning Nothing makes the next read hand out a new,
    ''' stopped Stopwatch.
    ''' </summary>
    Public Property PerfTimer As Stopwatch
        Get
            If _PerfTimer Is Nothing Then _PerfTimer = New Stopwatch
            Return _PerfTimer
        End Get
        Set(value As Stopwatch)
            _PerfTimer = value
        End Set
    End Property

    Private ReadOnly Property PerfTimerIsRunning As Boolean
        Get
            Return PerfTimer.IsRunning
        End Get
    End Property

    Private PerfTimerName As String = "Timer"

    ''' <summary>List of temp files to be removed in the finally blocks of the Main subs</summary>
    Public Property TempFileList As New List(Of String)

    ''' <summary>Property: Return the project of the main SMME form</summary>
    ''' 
    <Obsolete("Unused")> Public ReadOnly Property CurrentProject As Project.Project
        Get
            Try
                Return MainSmmeForm.Project
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

#End Region

#Region "SmmeInfo"
    ''' <summary>
    ''' Copyright attribute
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Private _SmmeCopyright As String = Nothing
    Public ReadOnly Property SmmeCopyright As String
        Get
            If _SmmeCopyright Is Nothing Then
                Dim SMMEVer As New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly)
                _SmmeCopyright = SMMEVer.Copyright
            End If
            Return _SmmeCopyright
        End Get
    End Property
#End Region

#Region "Attributes"
    ''' <summary>
    ''' Registry of extra worker threads, filled elsewhere. ThreadCleanup removes the entries that
    ''' are no longer alive.
    ''' </summary>
    Public Property ExtraThreads As New Generic.List(Of System.Threading.Thread)
    Public Property GlobalLoaded As Boolean = False
#End Region

    ''' <summary>
    ''' One flag per TraceCategories value, all False at start. The array length is the number of
    ''' enum values and the enum value itself is used as the index, so the values must run from 0
    ''' upward with no gaps or the indexer goes out of range.
    ''' </summary>
    Private _TraceCategorySwitches(GetType(TraceCategories).GetEnumValues.Length - 1) As Boolean
    ''' <summary>
    ''' Accesses an array of booleans to allow or disallow trace events
    ''' </summary>
    Public Property TraceCategorySwitches(ByVal TraceCategory As TraceCategories) As Boolean
        Get
            Return _TraceCategorySwitches(TraceCategory)
        End Get
        Set(value As Boolean)
            _TraceCategorySwitches(TraceCategory) = value
        End Set
    End Property

    ''' <summary>
    ''' Single saved slot used by PushDrawSettings and PopDrawSettings. Nothing means no settings
    ''' are waiting to be restored.
    ''' </summary>
    Private Property SavedDrawSettings As DrawSettings = Nothing

    ''' <summary>
    ''' Opens a file or address with the system's handler. Mono's shell start does not hand a
    ''' document to the desktop's handler, so outside Windows it goes to xdg-open.
    ''' </summary>
    Public Function OpenWithSystem(ByVal Target As String) As Process
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return Process.Start("xdg-open", Target)
        Return Process.Start(Target)
    End Function

#Region "Generic Framework Methods"

#Region "System.Object"

    ''' <summary>
    ''' Sets obj to value limited to the range of obj's own runtime type; the value obj holds
    ''' beforehand is ignored and only its type is used. For example, if obj holds a Byte and value
    ''' is 300, Math.Max(0, 300) gives 300 and Math.Min(255, 300) gives 255; a value of -7 gives 0.
    ''' </summary>
    Public Sub Clamp(ByRef obj As Object, ByVal value As Object)

        ' Only value's type is tested against _IntegerTypes here. obj's type is checked by the
        ' Select below, and its Case Else throws the same ArgumentException for any non-integer
        ' obj.
        If Not _IntegerTypes.Contains(value.GetType) Then Throw New ArgumentException("Not a vaild number type")

        Select Case obj.GetType
            Case GetType(SByte) : obj = Math.Min(SByte.MaxValue, Math.Max(SByte.MinValue, value))
            Case GetType(Byte) : obj = Math.Min(Byte.MaxValue, Math.Max(Byte.MinValue, value))
            Case GetType(Short) : obj = Math.Min(Short.MaxValue, Math.Max(Short.MinValue, value))
            Case GetType(UShort) : obj = Math.Min(UShort.MaxValue, Math.Max(UShort.MinValue, value))
            Case GetType(Integer) : obj = Math.Min(Integer.MaxValue, Math.Max(Integer.MinValue, value))
            Case GetType(UInteger) : obj = Math.Min(UInteger.MaxValue, Math.Max(UInteger.MinValue, value))
            Case GetType(Long) : obj = Math.Min(Long.MaxValue, Math.Max(Long.MinValue, value))
            Case GetType(ULong) : obj = Math.Min(ULong.MaxValue, Math.Max(ULong.MinValue, value))
            Case Else : Throw New ArgumentException("Not a vaild number type")
        End Select
    End Sub

    ''' <summary>
    ''' Pins obj into the range Min..Max in place. All three must be built-in numeric types and may
    ''' differ from one another, since the comparisons are late-bound.
    ''' </summary>
    Public Sub Clamp(ByRef obj As Object, ByVal Min As Object, ByVal Max As Object)
        If Not (_NumberTypes.Contains(obj.GetType) AndAlso _NumberTypes.Contains(Min.GetType) AndAlso _NumberTypes.Contains(Max.GetType)) Then Throw New ArgumentException("Not a vaild number type")
        ' Bounds are checked before obj. When obj is out of range it receives the Min or Max
        ' object itself, so it takes that bound's type. For example, obj=12, Min=0, Max=10 leaves
        ' obj holding 10.
        If Min > Max Then Throw New ArgumentException("Minimum value cannot be greater than maximum value")
        If obj < Min Then
            obj = Min
        ElseIf obj > Max Then
            obj = Max
        End If
    End Sub

    ''' <summary>
    ''' Returns the limited value without touching obj; the result is whichever of obj, Min or Max
    ''' was chosen, with that object's type. For example, ClampTo(300, 0, 255.0) returns the Double
    ''' 255.0.
    ''' </summary>
    Public Function ClampTo(ByVal obj As Object, ByVal Min As Object, ByVal Max As Object) As Object
        If Not (_NumberTypes.Contains(obj.GetType) AndAlso _NumberTypes.Contains(Min.GetType) AndAlso _NumberTypes.Contains(Max.GetType)) Then Throw New ArgumentException("Not a vaild number type")
        If Min > Max Then Throw New ArgumentException("Minimum value cannot be greater than maximum value")
        If obj < Min Then
            Return Min
        ElseIf obj > Max Then
            Return Max
        Else
            Return obj
        End If
    End Function

    ''' <summary>
    ''' Limits an integer-typed obj to the range of T and converts the result to T on return.
    ''' Because the value is already inside T's range, the conversion cannot overflow. For example,
    ''' ClampTo(Of Byte)(-5) gives 0 and ClampTo(Of SByte)(200) gives 127.
    ''' </summary>
    Public Function ClampTo(Of T)(obj As Object) As T
        If Not _IntegerTypes.Contains(obj.GetType) Then Throw New ArgumentException("Not a vaild number type")
        Select Case GetType(T)
            Case GetType(SByte) : Return Math.Min(SByte.MaxValue, Math.Max(SByte.MinValue, obj))
            Case GetType(Byte) : Return Math.Min(Byte.MaxValue, Math.Max(Byte.MinValue, obj))
            Case GetType(Short) : Return Math.Min(Short.MaxValue, Math.Max(Short.MinValue, obj))
            Case GetType(UShort) : Return Math.Min(UShort.MaxValue, Math.Max(UShort.MinValue, obj))
            Case GetType(Integer) : Return Math.Min(Integer.MaxValue, Math.Max(Integer.MinValue, obj))
            Case GetType(UInteger) : Return Math.Min(UInteger.MaxValue, Math.Max(UInteger.MinValue, obj))
            Case GetType(Long) : Return Math.Min(Long.MaxValue, Math.Max(Long.MinValue, obj))
            Case GetType(ULong) : Return Math.Min(ULong.MaxValue, Math.Max(ULong.MinValue, obj))
            Case Else : Throw New ArgumentException("Not a vaild number type")
        End Select
    End Function

    ''' <summary>
    ''' Casts an object to another one by-value or by-reference
    ''' </summary>
    ''' <typeparam name="TDer"></typeparam>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks>It shouldn't be necessary to directly modify BaseClass objects.
    ''' This method may be used to add the functionality of a derived class to
    ''' an object received from somewhere else, such as a list.
    ''' Be warned however; this method recursively copies all properties from the
    ''' inherited class to the new derived class.</remarks>
    <Obsolete()> _
    Public Function [As](Of TBase, TDer As {TBase, New})(ByRef obj As TBase) As TDer
        ' Makes a new TDer and copies TBase's public, non-indexed properties onto it one level
        ' deep. Each value is assigned as it is, so reference-typed properties end up shared
        ' between obj and the new object.
        Dim NewObject = New TDer
        Dim Properties = GetType(TBase).GetProperties.Where(Function(p As Reflection.PropertyInfo) Not p.GetIndexParameters.Any)
        For Each p In Properties
            ' GetSetMethod with no argument returns only a public setter, so read-only properties
            ' and properties with non-public setters are skipped.
            If p.GetSetMethod IsNot Nothing Then p.SetValue(NewObject, p.GetValue(obj, Nothing), Nothing)
        Next
        Return NewObject
    End Function

    ''' <summary>
    ''' Formats each member of an array to a string using the specified format
    ''' </summary>
    ''' <param name="arr"></param>
    ''' <param name="Format"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Unused")> Public Function FormatEach(ByVal arr As Array, ByVal Format As String) As String()
        Dim str(arr.Length - 1) As String
        If String.IsNullOrEmpty(Format) Then
            For i = 0 To arr.Length - 1
                str(i) = arr(i).ToString
            Next
        Else
            For i = 0 To arr.Length - 1
                Select Case arr(i).GetType

                    Case GetType(Byte)
                        str(i) = CByte(arr(i)).ToString(Format)

                    Case GetType(SByte)
                        str(i) = CSByte(arr(i)).ToString(Format)

                    Case GetType(Short)
                        str(i) = CShort(arr(i)).ToString(Format)

                    Case GetType(UShort)
                        str(i) = CUShort(arr(i)).ToString(Format)

                    Case GetType(Integer)
                        str(i) = CInt(arr(i)).ToString(Format)

                    Case GetType(UInteger)
                        str(i) = CUInt(arr(i)).ToString(Format)

                    Case GetType(Long)
                        str(i) = CLng(arr(i)).ToString(Format)

                    Case GetType(ULong)
                        str(i) = CULng(arr(i)).ToString(Format)

                    Case GetType(Decimal)
                        str(i) = CDec(arr(i)).ToString(Format)

                    Case GetType(Single)
                        str(i) = CSng(arr(i)).ToString(Format)

                    Case GetType(Double)
                        str(i) = CDbl(arr(i)).ToString(Format)

                    Case GetType(Date)
                        str(i) = CDate(arr(i)).ToString(Format)

                    Case GetType(DateTimeOffset)
                        str(i) = CType(arr(i), DateTimeOffset).ToString(Format)

                    Case GetType(Guid)
                        str(i) = CType(arr(i), Guid).ToString(Format)

                    Case GetType(IntPtr)
                        str(i) = CType(arr(i), IntPtr).ToString(Format)

                    Case GetType(TimeSpan)
                        str(i) = CType(arr(i), TimeSpan).ToString(Format)

                    Case Else
                        str(i) = arr(i).ToString
                End Select
            Next
        End If
        Return str
    End Function

    <Obsolete("Unused")> Public Function FormatJoin(ByVal arr As Array, ByVal Seperator As String, ByVal Format As String) As String
        Return String.Join(Seperator, FormatEach(arr, Format))
    End Function

    ''' <summary>
    ''' Clears all elements of the array
    ''' </summary>
    ''' <param name="arr"></param>
    ''' <remarks></remarks>
    Public Sub Clear(ByVal arr As Array)
        ' Sets every element to its type's default value, 0 for numbers and Nothing for
        ' references, and keeps the array's length.
        Array.Clear(arr, 0, arr.Length)
    End Sub

    ''' <summary>
    ''' Changes an entry's key in a dictionary while preserving the value
    ''' </summary>
    ''' <typeparam name="TKey"></typeparam>
    ''' <typeparam name="TValue"></typeparam>
    ''' <param name="dict"></param>
    ''' <param name="OldKey"></param>
    ''' <param name="NewKey"></param>
    ''' <remarks></remarks>
    Public Sub ChangeKey(Of TKey, TValue)(ByRef dict As Dictionary(Of TKey, TValue), ByVal OldKey As TKey, ByVal NewKey As TKey)
        ' The indexer throws KeyNotFoundException when OldKey is missing. Because the remove comes
        ' before the add, NewKey may equal OldKey. If NewKey already belongs to a different entry,
        ' Add throws ArgumentException after OldKey's entry has already been taken out.
        Dim Value = dict(OldKey)
        dict.Remove(OldKey)
        dict.Add(NewKey, Value)
    End Sub

    ''' <summary>
    ''' Changes an entry's key in a dictionary while preserving order
    ''' </summary>
    ''' <typeparam name="TKey"></typeparam>
    ''' <typeparam name="TValue"></typeparam>
    ''' <param name="dict"></param>
    ''' <param name="OldKey"></param>
    ''' <param name="NewKey"></param>
    ''' <remarks></remarks>
    Public Sub ChangeKeyPreserveOrder(Of TKey, TValue)(ByRef dict As Dictionary(Of TKey, TValue), ByVal OldKey As TKey, ByVal NewKey As TKey)
        ' Rebuilds the dictionary in enumeration order, putting NewKey where OldKey was, so the
        ' renamed entry keeps its place among the others.
        Dim NewDict As New Dictionary(Of TKey, TValue)
        Dim CurrentKey As TKey
        Dim CurrentValue As TValue
        For Each CurrentKey In dict.Keys
            CurrentValue = dict(CurrentKey)
            ' OldKey is matched with the source dictionary's own comparer, for example a
            ' case-insensitive one. NewDict is built with the default comparer, however, so after
            ' the swap lookups on dict follow the default comparer.
            If dict.Comparer.Equals(CurrentKey, OldKey) Then
                NewDict.Add(NewKey, CurrentValue)
            Else
                NewDict.Add(CurrentKey, CurrentValue)
            End If
        Next
        ' The original instance is emptied and then the caller's variable, passed ByRef, is
        ' pointed at NewDict. Any other reference to the old dictionary now sees it empty. If an
        ' Add above threw on a duplicate key, this point is never reached and dict is left
        ' untouched.
        dict.Clear()
        dict = NewDict
    End Sub

    <Extension()> _
    Public Function AddUnique(ByRef obj As IList, ByVal value As Object) As Integer
        ' Returns -1 when value is already present (by the list's Contains), and otherwise the
        ' index that IList.Add reports for the new element.
        If obj.Contains(value) Then
            Return -1
        Else
            Return obj.Add(value)
        End If
    End Function

    Public Function MakeCopy(Of T)(obj As List(Of T)) As List(Of T)
        If obj Is Nothing Then
            Return Nothing
        Else
            ' Shallow copy: the new list has its own storage, but reference-typed elements are
            ' shared with the source. Nothing in gives Nothing out.
            Return New List(Of T)(obj.ToArray())
        End If
    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    <Extension()> _
    Public Function GetLowestAbove(ByRef obj As List(Of UShort), ByVal BaseValue As UShort) As UShort?
        ' Finds the smallest element strictly greater than BaseValue. lowest starts at
        ' UShort.MaxValue, and the UShort overload of SetLowest lowers it for each match. For
        ' example, {3, 9, 5} with BaseValue 4 gives 5.
        Dim HasValue As Boolean = False
        Dim lowest As UShort = UShort.MaxValue
        For Each value In obj
            If value > BaseValue Then
                HasValue = True
                SetLowest(lowest, value)
            End If
        Next
        ' When no element is above BaseValue the function runs off its end and returns Nothing, a
        ' null UShort?. HasValue separates this from a real match of 65535.
        If HasValue Then Return lowest
    End Function

    ''' <summary>
    ''' Mirror of GetLowestAbove: finds the largest element strictly less than BaseValue, starting
    ''' from 0. For example, {3, 9, 5} with BaseValue 6 gives 5. With no match it returns a null
    ''' UShort? by reaching the end.
    ''' </summary>
    Public Function GetHighestBelow(ByRef obj As List(Of UShort), ByVal BaseValue As UShort) As UShort?
        Dim HasValue As Boolean = False
        Dim highest As UShort = Nothing
        For Each value In obj
            If value < BaseValue Then
                HasValue = True
                SetHighest(highest, value)
            End If
        Next
        If HasValue Then Return highest
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    Public Function ToYesNo(obj As Boolean) As String
        If obj Then
            Return "Yes"
        Else
            Return "No"
        End If
    End Function

#End Region

#Region "System.SByte"

    ''' <summary>
    ''' Casts a signed byte to an unsigned byte
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()> _
    Public Function ToByte(obj As SByte) As Byte
        ' Reinterprets the two's-complement bits: a negative input is offset by 256 in a wider
        ' type. For example, -1 gives 255 and -128 gives 128.
        If obj < 0 Then
            Dim tmp As UShort = 256
            tmp += obj
            Return tmp And 255
        Else
            Return obj
        End If
    End Function

    ''' <summary>
    ''' Treats an SByte like it's an unsigned byte and stored it in the low byte of an Int32
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()> _
    Public Function ToInt32LoByte(obj As SByte) As Integer
        ' Gives the same bit pattern as ToByte but widened to Integer, with the upper 24 bits
        ' zero. For example, -1 gives 255 rather than -1.
        If obj < 0 Then
            Dim tmp As SByte = obj
            ' Adding 1 before negating keeps the value in SByte range, since -(-128) would
            ' overflow. Then (-(n+1)) Xor 255 equals n+256. Traced for -128: it becomes -127, then
            ' 127, then 127 Xor 255 = 128.
            tmp += 1
            tmp = -tmp
            Dim res As Byte = tmp
            res = res Xor 255
            Return res
        Else
            Return obj
        End If
    End Function

#End Region


#Region "System.Byte"
    'System.Byte

    <Extension()> _
    Public Function ToSByte(obj As Byte) As SByte
        ' Inverse of ToByte: 0..127 pass through unchanged, and 128..255 have 256 subtracted, so
        ' 200 gives -56 and 255 gives -1.
        If obj < 128 Then
            Return obj
        Else
            Dim tmp As Short = -256
            tmp += obj
            Return tmp
        End If
    End Function

    'Byte[]
    <Extension()> _
    Public Function BufferCopy(obj As Byte()) As Byte()
        ' Independent copy of the array, so later writes to either array do not show in the other.
        ' Nothing in gives Nothing out.
        If obj Is Nothing Then
            Return Nothing
        Else
            Dim result(obj.Length - 1) As Byte
            obj.CopyTo(result, 0)
            Return result
        End If
    End Function

    <Extension()> _
    Public Sub MemSet(ByRef obj As Byte(), ByVal offset As Integer, ByVal value As Byte, ByVal Length As Integer)
        ' Fills Length bytes starting at offset and stops silently at the array's end, so an
        ' overlong Length is cut short. A Length of 0 or less writes nothing, and a negative
        ' offset throws IndexOutOfRangeException on the first write.
        For i = offset To offset + Length - 1
            If i >= obj.Length Then
                Exit For
            Else
                obj(i) = value
            End If
        Next
    End Sub

    <Extension()> _
    Public Sub MemSet(ByRef obj As Byte(), ByVal offset As Integer, ByVal value As SByte, ByVal Length As Integer)
        ' Writes the SByte's bit pattern through ToByte, so a value of -1 fills with 255.
        MemSet(obj, offset, ToByte(value), Length)
    End Sub

    <Extension()> _
    Public Function SubArray(obj As Byte(), Length As Integer) As Byte()
        ' Copies the first Length bytes into a new array. Array.Copy throws when Length is larger
        ' than obj.
        Dim arr(Length - 1) As Byte
        Array.Copy(obj, arr, Length)
        Return arr
    End Function

    <Extension()> _
    Public Function SubArray(obj As Byte(), Offset As Integer, Length As Integer) As Byte()
        Dim arr(Length - 1) As Byte
        ' ConstrainedCopy either copies the whole range or leaves the target unchanged. An
        ' Offset+Length past the end of obj throws ArgumentException.
        Array.ConstrainedCopy(obj, Offset, arr, 0, Length)
        Return arr
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function ToCsvHex(obj As Byte(), Prefix As String, Postfix As String) As String
        Dim str(obj.Length - 1) As String
        For i = 0 To obj.Length - 1
            str(i) = Prefix & obj(i).ToString("X2") & Postfix
        Next
        Return String.Join(",", str)
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function ToCsvHex(obj As Byte()) As String
        Return ToCsvHex(obj, "", "")
    End Function

    <Extension()> _
    Public Sub WriteBlock(obj As Byte(), DataToWrite As Byte(), Offset As Integer, Length As Integer)
        ' Copies the first Length bytes of DataToWrite over obj starting at Offset. Both arrays
        ' must be long enough, or nothing is written and an exception is raised.
        Array.ConstrainedCopy(DataToWrite, 0, obj, Offset, Length)
    End Sub
#End Region

    <Extension()> _
    Public Function ReadUInt16(obj As Byte(), Offset As Integer) As UInt16
        ' Little-endian read, low byte first. Bytes 34 12 at Offset give 0x1234. SetUInt16 writes
        ' the same layout back.
        Return obj(Offset) Or CUShort(obj(Offset + 1)) << 8
    End Function

    <Extension()> _
    Public Sub SetUInt16(obj As Byte(), Offset As Integer, Value As UInt16)
        ' Low byte goes first and high byte second, so 0x1234 is stored as 34 12. This is the
        ' inverse of ReadUInt16.
        obj(Offset) = Value And 255
        obj(Offset + 1) = (Value And 65280) >> 8
    End Sub

    <Extension()> _
    Public Function AsAscii(obj As Byte()) As String
        Try
            ' Each byte above 0x7F decodes to '?' under the ASCII encoding. Any exception, such as
            ' Nothing as input, is caught and gives Nothing instead of a string.
            Return System.Text.Encoding.ASCII.GetString(obj)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    <Extension()> _
    Public Function AsUInt24(obj As Byte()) As UInteger
        If obj.Length < 3 Then
            Throw New ArgumentException
        Else
            ' Little-endian 24-bit read of the first three bytes; any further bytes are ignored.
            ' {0x56, 0x34, 0x12} gives 0x123456. ToUInt24Bytes produces this layout.
            Return CInt(obj(0)) Or CInt(obj(1)) << 8 Or CInt(obj(2)) << 16
        End If
    End Function

    <Extension()> _
    Public Function AsUInt24_BE(obj As Byte()) As UInteger
        If obj.Length < 3 Then
            Throw New ArgumentException
        Else
            ' Big-endian form of AsUInt24: the same bytes {0x56, 0x34, 0x12} give 0x563412 here.
            Return CInt(obj(0)) << 16 Or CInt(obj(1)) << 8 Or CInt(obj(2))
        End If
    End Function

#Region "System.Short"
    'System.Int16
    <Extension(), Obsolete("Unused")> _
    Public Function SubArray(obj As Short(), Length As Integer) As Short()
        Return SubArray(Of Short)(obj, Length)
    End Function

    <Extension()> _
    Public Function SubArray(obj As Short(), Offset As Integer, Length As Integer) As Short()
        ' Hands off to the generic SubArray(Of T), so the same ConstrainedCopy bounds rules apply.
        Return SubArray(Of Short)(obj, Offset, Length)
    End Function

    'Short[]
    <Extension()> _
    Public Function BufferCopy(obj As Short()) As Short()
        If obj Is Nothing Then
            Return Nothing
        Else
            Dim result(obj.Length - 1) As Short
            obj.CopyTo(result, 0)
            Return result
        End If
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function BitTest(obj As UShort, position As Byte) As Boolean
        Return CBool((1 << (position And 15)) And obj)
    End Function
#End Region

#Region "System.UInt16"
    'System.UInt16

    <Extension()> _
    Public Function GetHiByte(obj As UShort) As Byte
        ' Shifting right by 8 leaves the top 8 bits, so 0x1234 gives 0x12.
        Return obj >> 8
    End Function

    <Extension()> _
    Public Function GetLoByte(obj As UShort) As Byte
        Return obj And 255
    End Function

    <Extension()> _
    Public Sub SetHiByte(ByRef obj As UShort, val As Byte)
        ' Keeps the low byte and replaces the high one: obj=0x1234 with val=0xAB becomes 0xAB34.
        ' The CUShort widening is needed so that the shift does not happen within a Byte.
        obj = (obj And 255) Or CUShort(val) << 8
    End Sub

    <Extension()> _
    Public Sub SetLoByte(ByRef obj As UShort, val As Byte)
        ' Keeps the high byte and replaces the low one: obj=0x1234 with val=0xAB becomes 0x12AB.
        obj = (obj And 65280) Or val
    End Sub

    <Extension()> _
    Public Sub SetLowest(ByRef obj As UShort, ByVal value As UShort)
        ' Lowers obj to value only when value is smaller; equal values leave obj unchanged.
        ' GetLowestAbove builds its running minimum on this.
        If value < obj Then obj = value
    End Sub

    <Extension()> _
    Public Sub SetHighest(ByRef obj As UShort, ByVal value As UShort)
        If value > obj Then obj = value
    End Sub

    <Obsolete("Unused")> _
    Public Function UnpackBits(ByVal obj As UInt16, ByVal Position As Byte, ByVal NumBits As Byte) As UInt16
        Return (obj >> (Position And 15)) And ((1 << NumBits) - 1)
    End Function

    'Ref-types
    <Extension(), Obsolete("Unused")> _
    Public Sub Dec(ByRef obj As Int32)
        obj -= 1
    End Sub

    <Extension(), Obsolete("Unused")> _
    Public Sub Inc(ByRef obj As Int32)
        obj += 1
    End Sub
#End Region

    <Extension()> _
    Public Function LoByteToSByte(obj As Integer) As SByte
        ' Accepts only 0..255 and throws OverflowException for anything else, then reads that byte
        ' as a signed value.
        If obj < 0 OrElse obj > 255 Then
            Throw New OverflowException
        End If
        Dim value As Byte = obj And 255
        If value < 128 Then
            Return value
        Else
            ' For a byte of 128 or more, -1 - (value Xor 255) equals value - 256. For example, 200
            ' Xor 255 = 55, and -1 - 55 = -56, the same result as ToSByte(200).
            Dim result As SByte = value Xor 255
            result = -1 - result
            Return result
        End If
    End Function

#Region "System.Int32"
    'System.Int32

    'Int32[]
    <Extension()> _
    Public Function BufferCopy(obj As Integer()) As Integer()
        If obj Is Nothing Then
            Return Nothing
        Else
            Dim result(obj.Length - 1) As Integer
            obj.CopyTo(result, 0)
            Return result
        End If
    End Function

#End Region

#Region "System.UInt32"
    'System.UInt32
    <Obsolete("Unused")> _
    Public Function BitTest(obj As UInt32, position As Byte) As Boolean
        Return CBool((1 << position) And obj)
    End Function

    <Extension()> _
    Public Function ToUInt24Bytes(ByVal obj As UInt32) As Byte()
        ' Keeps the low 24 bits in little-endian order, so 0x00123456 gives {0x56, 0x34, 0x12}.
        ' Any top byte is dropped, and AsUInt24 reverses this.
        Dim Result(2) As Byte
        Result(0) = CByte((obj And &HFF&))
        Result(1) = CByte((obj And &HFF00&) >> 8)
        Result(2) = CByte((obj And &HFF0000) >> 16)
        Return Result
    End Function

#End Region

#Region "System.UInt64"
    'System.UInt64
    <Obsolete("Unused")> _
    Public Function BitTest(obj As UInt64, position As Byte) As Boolean
        Return CBool((1 << position) And obj)
    End Function

    <Obsolete("Unused")> _
    Public Function ToBit(obj As Boolean) As ULong
        If obj Then
            Return 1
        Else
            Return 0
        End If
    End Function

    <Obsolete("Unused")> _
    Public Function ToBit(obj As Boolean, shift As Byte) As ULong
        If obj Then
            Return 1 << shift
        Else
            Return 0 << shift
        End If
    End Function
#End Region

#Region "System.String"

    ''' <summary>
    ''' Converts the given character to uppercase
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="Index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension(), Obsolete("Unused")> _
    Public Function CharToUpper(obj As String, Index As Integer) As String
        Dim arr As Char() = obj.ToCharArray
        arr(Index) = Char.ToUpper(arr(Index))
        Return New String(arr)
    End Function

    'String
    <Extension()> _
    Public Function GetLines(obj As String) As String()
        ' Splits on a single line-break style, CRLF or LF, chosen by HasCrLf from the first break
        ' in the text. A CR that is not part of the chosen style stays inside the line.
        Dim lines As New List(Of String)
        Dim UsesCrLf As Boolean = HasCrLf(obj)
        Dim NewLineChars As String
        If UsesCrLf Then
            NewLineChars = ControlChars.CrLf
        Else
            NewLineChars = ControlChars.Lf
        End If
        Dim EndIndices As New List(Of Integer)
        ' Records the start index of every break sequence. When obj is shorter than the sequence
        ' the loop does not run, so an empty string produces one empty line.
        For i = 0 To obj.Length - NewLineChars.Length
            If obj.Substring(i, NewLineChars.Length) = NewLineChars Then EndIndices.Add(i)
        Next
        Dim StartIndex = 0
        For i = 0 To EndIndices.Count - 1
            lines.Add(obj.Substring(StartIndex, EndIndices(i) - StartIndex))
            StartIndex = EndIndices(i) + NewLineChars.Length
        Next
        ' The text after the last break is always added, so "a\r\nb\r\n" gives "a", "b" and a
        ' final empty string.
        lines.Add(obj.Substring(StartIndex, obj.Length - StartIndex))
        Return lines.ToArray
    End Function

    ''' <summary>
    ''' Splits a string into tokens separated by whitespace
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension(), Obsolete("Unused")> _
    Public Function GetTokens(ByVal obj As String) As String()
        Return obj.Split({" "c, Chr(&H9), Chr(&HD), Chr(&HA)}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Extension()> _
    Public Function HasCrLf(obj As String) As Boolean
        ' Looks only at the first line break. A bare LF found first gives False, and a CR directly
        ' followed by LF gives True. Text with no LF, or a single LF as the last character, gives
        ' False.
        For i = 0 To obj.Length - 2
            If obj(i) = vbLf Then
                Return False
            ElseIf obj(i) = vbCr And obj(i + 1) = vbLf Then
                Return True
            End If
        Next
        Return False
    End Function

    <Extension()> _
    Public Function MakeCopy(obj As String) As String
        If obj Is Nothing Then
            Return Nothing
        Else
            ' String.Copy returns a new string instance with the same characters. Nothing in gives
            ' Nothing out.
            Return String.Copy(obj)
        End If
    End Function

    <Extension()> _
    Public Function ToCamel(obj As String) As String
        ' Title-cases with ToProper in the current culture, then removes spaces and tabs. "hello
        ' big world" becomes "HelloBigWorld". Other whitespace, such as line breaks, is kept.
        Return ToProper(obj).Replace(" ", "").Replace(Chr(&H9), "")
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function ToCamel(obj As String, culture As Globalization.CultureInfo) As String
        Return ToProper(obj, culture).Replace(" ", "").Replace(Chr(&H9), "")
    End Function

    <Extension()> _
    Public Function ToCamelInvariant(obj As String) As String
        ' Same as ToCamel, but the casing uses the invariant culture, so the result does not
        ' depend on the machine's language settings.
        Return ToProperInvariant(obj).Replace(" ", "").Replace(Chr(&H9), "")
    End Function

    <Extension()> _
    Public Function ToCapital(obj As String) As String
        ' Lowercases the whole string in the current culture and then capitalizes only the first
        ' character, and only if it is a letter. "hELLO wORLD" becomes "Hello world".
        Dim Temp As Char() = obj.ToLower.ToCharArray
        If Temp.Length > 0 AndAlso Char.IsLetter(Temp(0)) Then Temp(0) = Char.ToUpper(Temp(0))
        Return New String(Temp)
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function ToCapital(obj As String, culture As Globalization.CultureInfo) As String
        Dim Temp As Char() = obj.ToLower(culture).ToCharArray
        If Temp.Length > 0 AndAlso Char.IsLetter(Temp(0)) Then Temp(0) = Char.ToUpper(Temp(0), culture)
        Return New String(Temp)
    End Function

    <Extension()> _
    Public Function ToCapitalInvariant(obj As String) As String
        ' Invariant-culture form of ToCapital, with the same first-letter rule.
        Dim Temp As Char() = obj.ToLowerInvariant.ToCharArray
        If Temp.Length > 0 AndAlso Char.IsLetter(Temp(0)) Then Temp(0) = Char.ToUpperInvariant(Temp(0))
        Return New String(Temp)
    End Function

    <Extension()> _
    Public Function ToProper(obj As String) As String
        ' Lowercases everything, then capitalizes the first character and every letter that
        ' directly follows a whitespace character. "hELLO   wORLD" becomes "Hello   World". A
        ' letter after punctuation, as in "o'neil", stays lowercase.
        Dim Temp As Char() = obj.ToLower.ToCharArray
        If Temp.Length > 0 AndAlso Char.IsLetter(Temp(0)) Then Temp(0) = Char.ToUpper(Temp(0))
        For i = 0 To Temp.Length - 2
            If Char.IsWhiteSpace(Temp(i)) AndAlso Char.IsLetter(Temp(i + 1)) Then
                Temp(i + 1) = Char.ToUpper(Temp(i + 1))
            End If
        Next
        Return New String(Temp)
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function ToProper(obj As String, culture As Globalization.CultureInfo) As String
        Dim Temp As Char() = obj.ToLower(culture).ToCharArray
        If Temp.Length > 0 AndAlso Char.IsLetter(Temp(0)) Then Temp(0) = Char.ToUpper(Temp(0), culture)
        For i = 0 To Temp.Length - 2
            If Char.IsWhiteSpace(Temp(i)) AndAlso Char.IsLetter(Temp(i + 1)) Then
                Temp(i + 1) = Char.ToUpper(Temp(i + 1), culture)
            End If
        Next
        Return New String(Temp)
    End Function

    <Extension()> _
    Public Function ToProperInvariant(obj As String) As String
        ' Invariant-culture form of ToProper, with the same whitespace rule.
        Dim Temp As Char() = obj.ToLowerInvariant.ToCharArray
        If Temp.Length > 0 AndAlso Char.IsLetter(Temp(0)) Then Temp(0) = Char.ToUpperInvariant(Temp(0))
        For i = 0 To Temp.Length - 2
            If Char.IsWhiteSpace(Temp(i)) AndAlso Char.IsLetter(Temp(i + 1)) Then
                Temp(i + 1) = Char.ToUpperInvariant(Temp(i + 1))
            End If
        Next
        Return New String(Temp)
    End Function

    <Extension()> _
    Public Function ToNumbersOnly(obj As String) As String
        Dim Result As New StringBuilder
        ' Keeps only the characters found in Numerals, the ASCII digits, and drops everything
        ' else, so "$12a3" gives "123". The result may be empty.
        For Each c As Char In obj
            If Numerals.Contains(c) Then Result.Append(c)
        Next
        Return Result.ToString
    End Function

    ''' <summary>
    ''' Reads a box that ToNumbersOnly keeps to digits: empty text gives 0, and a number too large
    ''' for UInt16 gives UInt16.MaxValue.
    ''' </summary>
    Public Function DigitsToUInt16(Text As String) As UInt16
        ' TryParse handles a normal value. If it fails, empty text gives 0 and any other text
        ' gives 65535, so "70000" gives 65535. Text must not be Nothing, since its Length is read.
        Dim Result As UInt16
        If UInt16.TryParse(Text, Result) Then Return Result
        If Text.Length = 0 Then Return 0
        Return UInt16.MaxValue
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function SubArray(obj As String(), Length As Integer) As String()
        Dim arr(Length - 1) As String
        Array.Copy(obj, arr, Length)
        Return arr
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function SubArray(obj As String(), Offset As Integer, Length As Integer) As String()
        Dim arr(Length - 1) As String
        Array.ConstrainedCopy(obj, Offset, arr, 0, Length)
        Return arr
    End Function

#End Region

#Region "System.Drawing"

    '
    ' Summary:
    '     Makes an independant copy of this rectangle.
    <Extension(), Obsolete("Unused")> _
    Public Function MakeCopy(ByRef obj As Rectangle) As Rectangle
        Dim result As New Rectangle(obj.X, obj.Y, obj.Width, obj.Height)
        Return result
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function IntersectsAny(obj As Rectangle, RectArray As Rectangle()) As Boolean
        For Each rect As Rectangle In RectArray
            If obj.IntersectsWith(rect) Then Return True
        Next
        Return False
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function IntersectsAny(obj As Rectangle, RectArray As List(Of Rectangle)) As Boolean
        For Each rect As Rectangle In RectArray
            If obj.IntersectsWith(rect) Then Return True
        Next
        Return False
    End Function

#End Region

#Region "System"
    'System.Exception
    <Extension()> _
    Public Function Dump(obj As Exception) As String
        Try
            Dim Result As New StringBuilder
            Dim Previous As Exception = Nothing
            Dim Current As Exception = obj
            Dim Count As Integer = 0
            ' Walks the InnerException chain from the outermost exception and numbers each level
            ' from 0. Levels are separated by a blank line.
            Do
                If Current Is Nothing Then Exit Do
                ' Stops when an exception equals the one just written, so an exception set as its
                ' own inner exception cannot loop forever.
                If Current.Equals(Previous) Then Exit Do
                If Count > 0 Then
                    Result.AppendLine()
                    Result.AppendLine()
                End If
                Result.Append("Exception [" & Count.ToString & "]: " & Current.Message)
                If Not String.IsNullOrEmpty(Current.Source) Then
                    Result.AppendLine()
                    Result.Append("Source: " & Current.Source)
                End If
                If Current.TargetSite IsNot Nothing Then
                    Result.AppendLine()
                    Result.Append("Target: " & Current.TargetSite.Name)
                End If
                If Not String.IsNullOrEmpty(Current.StackTrace) Then
                    Result.AppendLine()
                    Result.AppendLine("Stack:")
                    Result.Append(Current.StackTrace)
                End If
                If Current.Data IsNot Nothing AndAlso Current.Data.Keys.Count > 0 Then
                    Result.AppendLine()
                    Result.Append("Data:")
                    For Each Key As Object In Current.Data.Keys
                        Result.AppendLine()
                        ' Writes each Data entry as "key": "value" on its own indented line. If
                        ' any step throws, for example a Data value of Nothing, all the text built
                        ' so far is dropped and the catch below returns its fixed message instead.
                        Result.Append("   """ & Key.ToString & """: """ & Current.Data(Key).ToString & """")
                    Next
                End If
                Previous = Current
                Current = Current.InnerException
                Count += 1
            Loop
            Return Result.ToString
        Catch ex As Exception
            Return "ERROR DUMPING EXCEPTION" & vbNewLine & ex.Message
        End Try
    End Function
#End Region

#Region "System.IO"
    'IO.BinaryReader
    <Extension()> _
    Public Function PeekByte(obj As IO.BinaryReader) As Byte
        ' Reads one byte and seeks back, so the next read sees the same byte. The base stream must
        ' support seeking. At the end of the stream ReadByte throws EndOfStreamException.
        Dim Offset As Long = obj.BaseStream.Position
        Dim Result As Byte = obj.ReadByte
        obj.BaseStream.Position = Offset
        Return Result
    End Function

    <Extension()> _
    Public Function ReadAscii(ByVal obj As IO.BinaryReader, ByVal Count As Integer) As String
        ' ReadBytes returns fewer bytes near the end of the stream, so the string can be shorter
        ' than Count. Bytes above 0x7F decode to '?'.
        Dim Result As Byte() = obj.ReadBytes(Count)
        Return System.Text.Encoding.ASCII.GetString(Result)
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function ReadAsciiNullTerminated(ByVal obj As IO.BinaryReader) As String
        Dim Temp As New List(Of Byte)
        Dim Current As Byte
        Do
            Current = obj.ReadByte
            If Current = 0 Then Exit Do
            Temp.Add(Current)
        Loop
        Return System.Text.Encoding.ASCII.GetString(Temp.ToArray)
    End Function

    <Extension()> _
    Public Function ReadUInt16_BE(ByVal obj As IO.BinaryReader) As UInt16
        Dim Temp As Byte() = obj.ReadBytes(2)
        ' Big-endian: the first byte is the high one, so 12 34 gives 0x1234. If fewer than 2 bytes
        ' remain, indexing Temp throws.
        Dim Value As UInt16 = CUShort(Temp(0)) << 8 Or Temp(1)
        Return Value
    End Function

    <Extension()> _
    Public Function ReadInt24(obj As IO.BinaryReader) As Int32
        ' Reads three little-endian bytes into a four-byte buffer. The top byte is set by the sign
        ' test below, and then BitConverter's little-endian layout turns the buffer into an Int32.
        Dim b As Byte() = New Byte() {obj.ReadByte, obj.ReadByte, obj.ReadByte, 0}
        ' Sign-extends using bit 7 of the highest byte. FF FF FF gives -1, 00 00 80 gives
        ' -8388608, and FF FF 7F gives 8388607.
        If (b(2) And &H80) <> 0 Then b(3) = 255 Else b(3) = 0
        Return BitConverter.ToInt32(b, 0)
    End Function

    <Extension()> _
    Public Function ReadUInt24(ByVal obj As IO.BinaryReader) As UInteger
        Dim Temp As Byte() = obj.ReadBytes(3)
        ' Unsigned little-endian 24-bit read: 56 34 12 gives 0x123456. This is the inverse of
        ' WriteUInt24.
        Dim Value As UInteger = Temp(0) Or CType(Temp(1), UInteger) << 8 Or CType(Temp(2), UInteger) << 16
        Return Value
    End Function

    <Extension()> _
    Public Function ReadUInt24_BE(ByVal obj As IO.BinaryReader) As UInteger
        Dim Temp As Byte() = obj.ReadBytes(3)
        ' Big-endian 24-bit read: 12 34 56 gives 0x123456. This is the inverse of WriteUInt24_BE.
        Dim Value As UInteger = CType(Temp(0), UInteger) << 16 Or CType(Temp(1), UInteger) << 8 Or Temp(2)
        Return Value
    End Function

    'IO.BinaryWriter
    <Extension()> _
    Public Sub WriteAscii(ByVal obj As IO.BinaryWriter, ByVal text As String)
        ' Writes the raw bytes only. Writing the Byte array avoids the length prefix that
        ' BinaryWriter.Write(String) adds. Characters outside ASCII are written as '?'.
        obj.Write(System.Text.Encoding.ASCII.GetBytes(text))
    End Sub

    <Extension(), Obsolete("Unused")> _
    Public Sub WriteAsciiNullTerminated(ByVal obj As IO.BinaryWriter, ByVal text As String)
        WriteAscii(obj, text)
        WriteByte(obj, 0)
    End Sub

    <Extension()> _
    Public Sub WriteByte(ByVal obj As IO.BinaryWriter, ByVal value As ValueType)
        ' CByte converts the boxed value with an overflow check and rounding. A value outside
        ' 0–255 throws OverflowException, and a fractional value is rounded to a whole byte.
        obj.Write(CByte(value))
    End Sub

    <Extension(), Obsolete("Unused")> _
    Public Sub WriteByteMulti(ByVal obj As IO.BinaryWriter, ByVal value As ValueType, ByVal count As Integer)
        For i = 0 To count - 1
            obj.Write(CByte(value))
        Next
    End Sub

    <Extension(), Obsolete("Unused")> _
    Public Sub WriteInt16(ByVal obj As IO.BinaryWriter, ByVal value As ValueType)
        obj.Write(CShort(value))
    End Sub

    <Extension()> _
    Public Sub WriteInt32(ByVal obj As IO.BinaryWriter, ByVal value As ValueType)
        ' Writes 4 bytes in BinaryWriter's little-endian order after CInt; a value outside the
        ' Integer range throws OverflowException.
        obj.Write(CInt(value))
    End Sub

    <Extension(), Obsolete("Unused")> _
    Public Sub WriteSByte(ByVal obj As IO.BinaryWriter, ByVal value As ValueType)
        obj.Write(CSByte(value))
    End Sub

    <Extension()> _
    Public Sub WriteUInt16(ByVal obj As IO.BinaryWriter, ByVal value As ValueType)
        ' Writes 2 little-endian bytes after CUShort, so negative values or values above 65535
        ' throw OverflowException.
        obj.Write(CUShort(value))
    End Sub

    <Extension()> _
    Public Sub WriteUInt16_BE(ByVal obj As IO.BinaryWriter, ByVal value As UShort)
        ' High byte first: 0x1234 is written as 12 34. ReadUInt16_BE reads it back.
        Dim Hi As Byte = (value And &HFF00&) >> 8
        Dim Lo As Byte = value And &HFF
        obj.Write(Hi)
        obj.Write(Lo)
    End Sub

    <Extension()> _
    Public Sub WriteUInt24(ByVal obj As IO.BinaryWriter, ByVal value As UInt32)
        ' Low byte first, using only the low 24 bits. 0x123456 is written as 56 34 12, and any
        ' bits above bit 23 are dropped.
        Dim b0 As Byte = (value And &HFF&)
        Dim b1 As Byte = (value And &HFF00&) >> 8
        Dim b2 As Byte = (value And &HFF0000) >> 16
        obj.Write(b0)
        obj.Write(b1)
        obj.Write(b2)
    End Sub

    <Extension()> _
    Public Sub WriteUInt24_BE(ByVal obj As IO.BinaryWriter, ByVal value As UInt32)
        ' High byte first over the low 24 bits: 0x123456 is written as 12 34 56.
        Dim b0 As Byte = (value And &HFF0000) >> 16
        Dim b1 As Byte = (value And &HFF00&) >> 8
        Dim b2 As Byte = value And &HFF&
        obj.Write(b0)
        obj.Write(b1)
        obj.Write(b2)
    End Sub

    <Extension()> _
    Public Sub WriteUInt32(ByVal obj As IO.BinaryWriter, ByVal value As ValueType)
        obj.Write(CUInt(value))
    End Sub

    <Extension()> _
    Public Sub WriteUInt32Multi(ByVal obj As IO.BinaryWriter, ByVal value As ValueType, ByVal count As Integer)
        For i = 0 To count - 1
            ' Writes count copies of the same 4-byte little-endian value. A count of 0 or less
            ' writes nothing.
            obj.Write(CUInt(value))
        Next
    End Sub

    <Extension()> _
    Public Sub PopPosition(obj As IO.Stream)
        ' Restores the position saved by the most recent PushPosition on the same stream. Pops
        ' must mirror pushes in last-in, first-out order. A pop with no saved position throws
        ' InvalidOperationException from Stack.Pop.
        PushPopPosition(obj, False)
    End Sub

    Private Sub PushPopPosition(obj As IO.Stream, IsPush As Boolean)
        Dim CurrentStack As Stack(Of Long)
        ' On a stream that cannot seek, both push and pop return at once. Pairs of calls then have
        ' no effect, and an unbalanced pop raises no error.
        If obj.CanSeek = False Then Exit Sub
        ' A Static local, so it lives for the whole run and is created only once. Each stream gets
        ' its own stack, and the dictionary keeps a reference to every stream that has been pushed
        ' or popped.
        Static PositionStackCollection As New Dictionary(Of IO.Stream, Stack(Of Long))
        If PositionStackCollection.ContainsKey(obj) Then
            CurrentStack = PositionStackCollection(obj)
        Else
            CurrentStack = New Stack(Of Long)
            PositionStackCollection.Add(obj, CurrentStack)
        End If
        If IsPush Then
            CurrentStack.Push(obj.Position)
        Else
            ' Setting Position seeks the stream directly. A saved position beyond a stream that
            ' has since been shortened is set without complaint here.
            obj.Position = CurrentStack.Pop
        End If
    End Sub

    <Extension()> _
    Public Sub PushPosition(obj As IO.Stream)
        ' Saves the current position on this stream's own stack, so nested push/pop pairs on one
        ' stream work.
        PushPopPosition(obj, True)
    End Sub
#End Region

#Region "System.Text.StringBuilder"
    Private Sub IndentStringBuilder(ByVal sb As StringBuilder, ByVal indent As Integer)
        For i = 0 To indent - 1
            sb.Append(ControlChars.Tab)
        Next
    End Sub

    <Extension(), Obsolete("Unused")> _
    Public Sub AppendIndented(ByVal obj As StringBuilder, ByVal value As String, ByVal indent As Integer)
        IndentStringBuilder(obj, indent)
        obj.Append(value)
    End Sub

    <Extension(), Obsolete("Unused")> _
    Public Sub AppendLineIndented(ByVal obj As StringBuilder, ByVal value As String, ByVal indent As Integer)
        IndentStringBuilder(obj, indent)
        obj.AppendLine(value)
    End Sub

    <Extension(), Obsolete("Unused")> _
    Public Sub InsertTabs(ByVal sb As StringBuilder, ByVal IndentLevel As Integer)
        For i As Integer = 0 To IndentLevel - 1
            sb.Append(ControlChars.Tab)
        Next
    End Sub

    <Extension(), Obsolete("Unused")> _
    Public Function AppendFormatLine(ByVal obj As StringBuilder, ByVal format As String, ByVal arg0 As Object) As StringBuilder
        obj.AppendFormat(format, arg0)
        obj.AppendLine()
        Return obj
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function AppendFormatLine(ByVal obj As StringBuilder, ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object) As StringBuilder
        obj.AppendFormat(format, arg0, arg1)
        obj.AppendLine()
        Return obj
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function AppendFormatLine(ByVal obj As StringBuilder, ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object, ByVal arg2 As Object) As StringBuilder
        obj.AppendFormat(format, arg0, arg1, arg2)
        obj.AppendLine()
        Return obj
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function AppendFormatLine(ByVal obj As StringBuilder, ByVal format As String, ByVal ParamArray args As Object()) As StringBuilder
        obj.AppendFormat(format, args)
        obj.AppendLine()
        Return obj
    End Function

    <Extension(), Obsolete("Unused")> _
    Public Function AppendFormatLine(ByVal obj As StringBuilder, ByVal provider As System.IFormatProvider, ByVal format As String, ByVal ParamArray args As Object()) As StringBuilder
        obj.AppendFormat(provider, format, args)
        obj.AppendLine()
        Return obj
    End Function

#End Region

#Region "System.Windows.Forms"

#Region "System.Windows.Forms.TreeNode"
    <Extension()> _
    Public Function IsFullyExpanded(obj As System.Windows.Forms.TreeNode) As Boolean
        ' A node with no children counts as fully expanded. Otherwise the node itself must be
        ' expanded and every descendant, checked recursively, must be fully expanded too.
        If obj.Nodes.Count = 0 Then Return True
        If obj.IsExpanded = False Then Return False
        For Each node As System.Windows.Forms.TreeNode In obj.Nodes
            ' Returns on the first collapsed branch found, so the rest of the tree is not visited.
            If node.IsFullyExpanded = False Then Return False
        Next
        Return True
    End Function

    <Extension(), Obsolete> _
    Public Sub CollapseRecursively(obj As System.Windows.Forms.TreeNode)
        obj.Collapse(False)
    End Sub

#End Region

#Region "System.Windows.Forms.Control"

    Public Function GetHostForm(obj As System.Windows.Forms.Control) As Form
        ' Climbs the Parent chain starting at obj itself, so a Form passed in returns itself.
        ' Nested forms return the innermost Form found.
        Dim Current As System.Windows.Forms.Control = obj
        Do
            If IsObjectExactTypeOrInheritedFromType(Of Form)(Current) Then
                'We've reached the host form, this is the one.
                Return CType(Current, Form)
            Else
                ' Stops with Nothing at the top of the chain, and also when a control reports
                ' itself as its own parent, which would otherwise loop forever.
                If Current.Parent Is Nothing OrElse Current.Parent.Equals(Current) Then
                    'We've reached an end or a root, no luck.
                    Return Nothing
                Else
                    Current = Current.Parent
                End If
            End If
        Loop
    End Function

    ''' <summary>
    ''' Searches for a child node by name in the specified collection
    ''' </summary>
    ''' <param name="Nodes"></param>
    ''' <param name="Name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetChildNodeByName(ByVal Nodes As TreeNodeCollection, ByVal Name As String) As TreeNode
        ' Looks the node up by its key, which is the TreeNode's Name and not its displayed Text. A
        ' missing name gives Nothing instead of an exception.
        If Nodes.ContainsKey(Name) Then
            Return Nodes(Name)
        Else
            Return Nothing
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetNodeFromPath(obj As System.Windows.Forms.TreeView, Path As String) As TreeNode
        Dim TranslatedPath As String
        ' When a project is open, the path first goes through UnescapeFullItemPath with that
        ' project; otherwise it is used exactly as given.
        If MainSmmeForm IsNot Nothing AndAlso MainSmmeForm.Project IsNot Nothing Then
            TranslatedPath = UnescapeFullItemPath(Path, MainSmmeForm.Project)
        Else
            TranslatedPath = Path
        End If
        ' Splits on the tree's own PathSeparator and drops empty segments, so doubled or leading
        ' separators are ignored. An empty path leaves CurrentNode as Nothing, and Nothing is
        ' returned.
        Dim Keys As String() = TranslatedPath.Split(obj.PathSeparator.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        Dim CurrentNode As TreeNode = Nothing
        Dim CurrentChildNodes As TreeNodeCollection = obj.Nodes
        Dim CurrentKey As String
        For Each CurrentKey In Keys
            CurrentNode = GetChildNodeByName(CurrentChildNodes, CurrentKey)
            ' Fails as soon as one level is missing instead of returning the deepest match found
            ' so far.
            If CurrentNode Is Nothing Then Return Nothing
            CurrentChildNodes = CurrentNode.Nodes
        Next
        Return CurrentNode
    End Function

    <Extension()> _
    Public Function SelectNodePath(obj As System.Windows.Forms.TreeView, Path As String) As Boolean
        Dim TranslatedPath As String
        If MainSmmeForm IsNot Nothing AndAlso MainSmmeForm.Project IsNot Nothing Then
            TranslatedPath = UnescapeFullItemPath(Path, MainSmmeForm.Project)
        Else
            TranslatedPath = Path
        End If
        Dim CurrentNode As TreeNode = GetNodeFromPath(obj, TranslatedPath)
        If CurrentNode Is Nothing Then Return False
        ' EnsureVisible expands the node's ancestors and scrolls it into view before it is
        ' selected. When no node is found, the function returns False and the current selection
        ' stays as it was.
        CurrentNode.EnsureVisible()
        obj.SelectedNode = CurrentNode
        Return True
    End Function

#End Region

#Region "System.Windows.Forms.CreateParams"
    <Extension(), Obsolete("Unused")> _
    Public Function Copy(obj As CreateParams) As CreateParams
        Dim cp As New CreateParams
        cp.Parent = obj.Parent
        cp.Caption = obj.Caption
        cp.ClassName = obj.ClassName
        cp.Style = obj.Style
        cp.ExStyle = obj.ExStyle
        cp.ClassStyle = obj.ClassStyle
        cp.Param = obj.Param
        cp.X = obj.X
        cp.Y = obj.Y
        cp.Width = obj.Width
        cp.Height = obj.Height
        Return cp
    End Function
#End Region

#End Region

#End Region

#Region "SMME"

#Region "Clean Up"

    Public Sub TryDispose(ByRef obj As IDisposable)
        ' Disposes and then clears the caller's variable, since it is passed ByRef, so a second
        ' call does nothing. Any exception from Dispose is swallowed and the variable is still set
        ' to Nothing.
        If obj IsNot Nothing Then
            Try
                obj.Dispose()
            Catch ex As Exception
            End Try
            obj = Nothing
        End If
    End Sub

#End Region

#Region "Misc"


    <Obsolete("Unused")> _
    Public Sub GetSampleAddresses(ROM As SnesRom)
        Dim SampleUsage As New Dictionary(Of UInteger, UShort)
        For i = -1 To SM.Globals.NumMusicPointers - 2
            Dim State = Formats.Converter.ToNspcState(CType(ROM, SmRom), i, False, True)
            Dim Collection = Formats.Converter.ToNspcCollection(State)
            For j = 0 To Collection.UsedSamples.Length - 1
                Try
                    Dim Sample As NSPC.Music.Sample = Collection.UsedSamples(j)
                    If Sample IsNot Nothing Then
                        Dim SampleData As NSPC.Music.SampleData = Collection.SampleDict(Sample.SampleDataSpcAddress)
                        If Not SampleUsage.ContainsKey(SampleData.RomAddress) Then SampleUsage.Add(SampleData.RomAddress, SampleData.SpcLength)
                    End If
                Catch ex As Exception

                End Try
            Next
        Next
        Dim sb As New StringBuilder
        Dim Keys As New List(Of UInteger)(SampleUsage.Keys)
        Keys.Sort()
        For Each Key In Keys
            sb.Append(Key.ToString("X6"))
            sb.Append(ControlChars.Tab)
            sb.AppendLine(SampleUsage(Key).ToString)
        Next
        File.WriteAllText("samples-dump.txt", sb.ToString)
    End Sub


    <Obsolete("Unused")> _
    Public Function BitToBit(value As Byte, InBit As Byte, OutBit As Byte) As Byte
        If InBit > 7 OrElse OutBit > 7 Then
            Throw New ArgumentException
        ElseIf (value And (1 << InBit)) Then
            Return 1 << OutBit
        Else
            Return 0
        End If
    End Function


    <Extension()> _
    Public Function ConcatArray(Of T)(obj1 As T(), obj2 As T()) As T()
        ' The result holds all of obj1 followed by all of obj2: {1, 2} with {3} gives {1, 2, 3}.
        ' Either input being Nothing throws when its Length is read.
        Dim arr(obj1.Length + obj2.Length - 1) As T
        For i = 0 To obj1.Length - 1
            arr(i) = obj1(i)
        Next
        For i = 0 To obj2.Length - 1
            arr(obj1.Length + i) = obj2(i)
        Next
        Return arr
    End Function

    <Extension()> _
    Public Function ConcatArray(obj1 As Short(), obj2 As Short()) As Short()
        Return ConcatArray(Of Short)(obj1, obj2)
    End Function

    Public Function EEV(Text As String) As String
        ' Replaces %NAME% references with the values of those environment variables; a name that
        ' is not defined is left in the text unchanged.
        Return Environment.ExpandEnvironmentVariables(Text)
    End Function

    <Obsolete("Unused")> _
    Public Function GetInnerRect(OuterRect As Rectangle, Thickness As Integer) As Rectangle
        Dim result As Rectangle
        If Thickness * 2 > OuterRect.Width Then
            'Inner rect has no width
            result.X = OuterRect.X + Math.Floor(OuterRect.Width / 2)
            result.Width = 1
        Else
            result.X = OuterRect.X + Thickness
            result.Width = OuterRect.Width - (Thickness * 2)
        End If
        If Thickness * 2 > OuterRect.Height Then
            'Inner rect has no height
            result.Y = OuterRect.Y + Math.Floor(OuterRect.Height / 2)
            result.Height = 1
        Else
            result.Y = OuterRect.Y + Thickness
            result.Height = OuterRect.Height - (Thickness * 2)
        End If
        Return result
    End Function

    Public Function HashFile(ByVal Path As String) As Byte()
        ' SHA-1 over the whole file, read into memory in one call, giving 20 bytes. The hasher is
        ' disposed in Finally even when reading the file throws.
        Dim sha1 As New SHA1Managed
        Try
            Return sha1.ComputeHash(File.ReadAllBytes(Path))
        Finally
            sha1.Dispose()
        End Try
    End Function

    <Obsolete("Unused")> _
    Public Function HexDec(Text As String, Optional DefaultToDecimal As Boolean = True) As Integer
        Dim HexDefault As Boolean = False
        If Text.ToLower.StartsWith("0x") Then
            Return Int32.Parse(Text.Substring(2), System.Globalization.NumberStyles.HexNumber)
        ElseIf Text.ToLower.EndsWith("h") Then
            Return Int32.Parse(Text.Substring(0, Text.Length - 1), System.Globalization.NumberStyles.HexNumber)
        ElseIf Text.ToLower.EndsWith("d") Then
            Return Int32.Parse(Text.Substring(0, Text.Length - 1))
        ElseIf DefaultToDecimal Then
            Return Int32.Parse(Text)
        Else
            Return Int32.Parse(Text, System.Globalization.NumberStyles.HexNumber)
        End If
    End Function

    Public Function IsObjectExactType(Of T)(obj As Object) As Boolean
        If obj Is Nothing Then
            ' A Nothing object always gives False, because GetType(T) is never Nothing. Otherwise
            ' only the exact runtime type matches, and a derived type does not.
            Return GetType(T) Is Nothing
        Else
            Return obj.GetType Is GetType(T)
        End If
    End Function

    Public Function IsObjectExactTypeOrInheritedFromType(Of T)(obj As Object) As Boolean
        ' Unlike IsObjectExactType, this matches T itself, any derived class and any implemented
        ' interface. Nothing gives False.
        Return TypeOf obj Is T
    End Function

    <Obsolete("Unused")> _
    Public Function IsZipFile(ByVal Path As String) As Boolean
        Dim fInfo As New FileInfo(Path)
        If fInfo.Length < 2 Then Return False
        Dim IsZip As Boolean = False
        Using fs As New FileStream(Path, FileMode.Open)
            Dim header(1) As Byte
            fs.Read(header, 0, 2)
            fs.Close()
            If header(0) = Asc("P") AndAlso header(1) = Asc("K") Then
                IsZip = True
            Else
                IsZip = False
            End If
        End Using
        Return IsZip
    End Function

    Public Function Limit(Value As Integer, Min As Integer, Max As Integer) As Object
        ' Clamps and boxes the result as Object. Limit(15, 0, 10) gives 10. If Min is greater than
        ' Max, Max wins: Limit(5, 10, 0) gives 0.
        Return Math.Min(Max, Math.Max(Min, Value))
    End Function

    Public Function Limit(Value As Double, Min As Double, Max As Double) As Object
        Return Math.Min(Max, Math.Max(Min, Value))
    End Function

    Public Function MakeWord(ByVal LoByte As Byte, ByVal HiByte As Byte) As UInt16
        Dim Result As UInt16
        ' Builds a 16-bit value high byte first: MakeWord(&H34, &H12) gives &H1234. This matches
        ' the little-endian order used by ReadUInt16.
        Result = HiByte
        Result = (Result << 8) Or LoByte
        Return Result
    End Function

    Public Function MakeDword(ByVal LoByte As Byte, ByVal LoMidByte As Byte, ByVal HiMidByte As Byte, ByVal HiByte As Byte) As UInt32
        Dim Result As UInt32
        ' Builds a 32-bit value by shifting in from the highest byte down: bytes 78 56 34 12 as
        ' LoByte..HiByte give &H12345678.
        Result = HiByte
        Result = (Result << 8) Or HiMidByte
        Result = (Result << 8) Or LoMidByte
        Result = (Result << 8) Or LoByte
        Return Result
    End Function

    Public Function MakeQword(b0 As Byte, b1 As Byte, b2 As Byte, b3 As Byte, b4 As Byte, b5 As Byte, b6 As Byte, b7 As Byte) As UInt64
        Dim Result As UInt64
        ' b0 is the lowest byte and b7 the highest; each step shifts the partial result left by 8
        ' and ORs in the next lower byte.
        Result = b7
        Result = (Result << 8) Or b6
        Result = (Result << 8) Or b5
        Result = (Result << 8) Or b4
        Result = (Result << 8) Or b3
        Result = (Result << 8) Or b2
        Result = (Result << 8) Or b1
        Result = (Result << 8) Or b0
        Return Result
    End Function

    <Obsolete("Unused")> _
    Public Function SearchForFile(ByVal Filename As String, ByVal SearchDirs As String()) As String
        If IO.File.Exists(Filename) Then Return System.IO.Path.GetFullPath(Filename)
        If Not System.IO.Path.IsPathRooted(Filename) Then
            For Each Path In SearchDirs
                If IO.File.Exists(IO.Path.Combine(Path, Filename)) Then Return IO.Path.Combine(Path, Filename)
            Next
        End If
        Return Filename
    End Function

    <Obsolete("Unused")> _
    Public Function SubArray(Of T)(ByVal obj As T(), ByVal Length As Integer) As T()
        Dim arr(Length - 1) As T
        Array.Copy(obj, arr, Length)
        Return arr
    End Function

    <Extension()> _
    Public Function SubArray(Of T)(ByVal obj As T(), ByVal Offset As Integer, ByVal Length As Integer) As T()
        ' Generic copy of Length elements starting at Offset. ConstrainedCopy either copies the
        ' whole range or throws ArgumentException and copies nothing.
        Dim arr(Length - 1) As T
        Array.ConstrainedCopy(obj, Offset, arr, 0, Length)
        Return arr
    End Function

    <Obsolete("Unused")> _
    Public Function SubPts(Point1 As Point, Point2 As Point) As Point
        Dim Result As New Point(Point1.X - Point2.X, Point1.Y - Point2.Y)
        Return Result
    End Function

    Public Function WaitForTrue(ByRef obj As Boolean, Timeout As Long, Interval As Long) As Boolean
        Dim start As New Long
        start = 0
        ' Splits Timeout into whole Interval steps plus a remainder. Timeout 1000 with Interval
        ' 300 gives 3 checks with a 300 ms sleep each, then one check with a 100 ms sleep, then a
        ' final read. Interval must be positive, since a 0 makes the floored quotient unusable as
        ' a Long.
        Dim IntervalMults As Long = Math.Floor(Timeout / Interval)
        Dim LastLoopInterval As Long = Timeout - (IntervalMults * Interval)
        For i = 0 To IntervalMults - 1
            ' obj is ByRef, so a field passed in is re-read on every check. A property passed in
            ' is copied once by VB, so later changes to it are never seen here. Thread.Sleep
            ' blocks the calling thread for the whole wait.
            If obj Then Return True
            Threading.Thread.Sleep(Interval)
        Next
        If LastLoopInterval > 0 Then
            If obj Then Return True
            Threading.Thread.Sleep(LastLoopInterval)
        End If
        ' After the full timeout, returns whatever the flag holds at that moment, so a change made
        ' during the last sleep still counts.
        Return obj
    End Function

    <Obsolete("Unused")> _
    Public Function WaitForTrue(callback As WaitBool, Timeout As Long, Interval As Long) As Boolean
        Dim start As New Long
        start = 0
        Dim IntervalMults As Long = Math.Floor(Timeout / Interval)
        Dim LastLoopInterval As Long = Timeout - (IntervalMults * Interval)
        For i = 0 To IntervalMults - 1
            If callback.Invoke Then Return True
            Threading.Thread.Sleep(Interval)
        Next
        If LastLoopInterval > 0 Then
            If callback.Invoke Then Return True
            Threading.Thread.Sleep(LastLoopInterval)
        End If
        Return callback.Invoke
    End Function

#End Region

#Region "Threading"

    Public Delegate Sub XsubDelegate()
    Public Delegate Sub XstDelegate(ByVal ctl As Control, ByVal [text] As String)

    Public Sub XtSetText(ByVal ctl As Control, _
      ByVal [text] As String)
        ' InvokeRequired required compares the thread ID of the calling 
        ' thread to the thread ID of the creating thread. 
        If ctl.InvokeRequired Then
            ' When called from a thread other than the one that created ctl, the call marshals
            ' itself onto the UI thread. Invoke waits until that call has finished, and there
            ' InvokeRequired is False, so the Else branch sets the text.
            Dim d As New XstDelegate(AddressOf XtSetText)
            ctl.Invoke(d, New Object() {ctl, [text]})
        Else
            ctl.Text = [text]
        End If
    End Sub

#End Region

#Region "Functions"

    Public Delegate Sub StatusCallback(ByVal Text As String)
    Public Delegate Function WaitBool() As Boolean

    Public Function StopwatchMilliseconds(ByVal Watch As Stopwatch) As Double
        Dim elapsedTicks As Double = Watch.ElapsedTicks
        ' Converts raw ticks using the Stopwatch frequency in order to keep fractions of a
        ' millisecond. With a frequency of 10,000,000, 25,000 ticks give 2.5 ms.
        Dim elapsedMs As Double = elapsedTicks / (Stopwatch.Frequency / 1000.0)
        Return elapsedMs
    End Function

#End Region

#Region "File IO"

    <Obsolete("Unused")> _
    Public Function NotifyNeedProjectFolder() As Boolean
        If MainSmmeForm Is Nothing Then
            Return False
        ElseIf MainSmmeForm.Project Is Nothing Then
            Return False
        Else
            Return MainSmmeForm.Project.EnsureProjectFolderExists
        End If
    End Function

#End Region

#Region "Math"

    Public Function GetClosestInterval(ByVal Value As Single, ByVal Interval As Single) As Single
        ' Rounds to the nearest multiple of Interval. Math.Round sends halves to even, so 7.3 with
        ' Interval 2 gives 8, while 5 with Interval 2 gives 2.5 rounded to 2, that is 4.
        Return Interval * Math.Round(Value / Interval)
    End Function

    Public Function IsPowerOfTwo(ByVal input As Long) As Boolean
        ' A power of two has a single set bit, so input And (input-1) clears it to 0. For 8, 8 And
        ' 7 = 0 gives True. For 6, 6 And 5 = 4 gives False. Zero and negative numbers give False.
        Return If(input > 0, (input And (input - 1)) = 0, False)
    End Function

    <Obsolete("Unused")> _
    Public Function IsInteger(ByVal input As Double) As Boolean
        Return (input Mod 1) = 0
    End Function

    Public Function IsDivisible(ByVal Numerator As Double, ByVal Denomenator As Double) As Boolean
        ' Floating-point remainder, so 7.5 and 2.5 give True, but 0.3 Mod 0.1 is not exactly 0 and
        ' gives False. A Denomenator of 0 gives NaN, which is not 0.
        Return Numerator Mod Denomenator = 0
    End Function

#End Region

#Region "Temp Files"

    Public Sub DeleteTempFiles()
        ' Deletes each listed file and ignores any failure, such as a locked file. The list itself
        ' is not cleared, so its entries stay after the call.
        For Each File As String In TempFileList
            Try
                IO.File.Delete(File)
            Catch ex As Exception

            End Try
        Next
    End Sub

#End Region

#Region "String Validation"

    Public Function IsValidFilename(ByVal Filename As String) As Boolean
        ' Null, empty or all-whitespace names give False, as does a name containing any character
        ' the current platform bars from file names. Path separators are among those characters,
        ' so a path with folders gives False.
        If String.IsNullOrWhiteSpace(Filename) Then Return False
        For Each FileChar As Char In IO.Path.GetInvalidFileNameChars
            If Filename.Contains(FileChar) Then
                Return False
            End If
        Next
        Return True
    End Function

    <Obsolete("Unused")> _
    Public Function IsValidFilePath(ByVal Path As String) As Boolean
        For Each FileChar As Char In IO.Path.GetInvalidPathChars
            If Path.Contains(FileChar) Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Function CheckSignature(ByVal Buffer As Byte(), ByVal Signature As String) As Boolean
        Dim SignatureChars As Char() = Signature.ToCharArray
        ' Compares only the first Signature.Length bytes, so an empty signature gives True. Buffer
        ' must be at least that long or indexing throws. Chr maps bytes 0–127 as ASCII; higher
        ' bytes depend on the current code page.
        For i = 0 To SignatureChars.Length - 1
            If Chr(Buffer(i)) <> SignatureChars(i) Then Return False
        Next
        Return True
    End Function

    <Obsolete("Unused")> _
    Public Function CheckSignature(ByVal Buffer As Byte(), ByVal Signature As String, ByVal Offset As Integer) As Boolean
        Dim SignatureChars As Char() = Signature.ToCharArray
        For i = 0 To SignatureChars.Length - 1
            If Chr(Buffer(i + Offset)) <> SignatureChars(i) Then Return False
        Next
        Return True
    End Function

    <Obsolete("Unused")> _
    Public Function CheckSignature(ByVal Buffer As Byte(), ByVal Signature As Byte()) As Boolean
        For i = 0 To Signature.Length - 1
            If Buffer(i) <> Signature(i) Then Return False
        Next
        Return True
    End Function

    <Obsolete("Unused")> _
    Public Function CheckSignature(ByVal Buffer As Byte(), ByVal Signature As Byte(), ByVal Offset As Integer) As Boolean
        For i = 0 To Signature.Length - 1
            If Buffer(i + Offset) <> Signature(i) Then Return False
        Next
        Return True
    End Function

#End Region

#Region "Conversion"

    Public Function BytesToWordHexString(ByVal LoByte As Byte, ByVal HiByte As Byte) As String
        ' The high byte is printed first, giving the word as it reads, so (&H34, &H12) gives
        ' "1234".
        Return HiByte.ToString("X2") & LoByte.ToString("X2")
    End Function

    Public Function BytesToHexString(ByVal Buffer As Byte(), Optional ByVal Seperator As String = " ") As String
        Dim Output As New List(Of String)
        ' Two uppercase hex digits per byte, joined with Seperator: {&H0A, &HFF} gives "0A FF". An
        ' empty buffer gives an empty string.
        For Each b As Byte In Buffer
            Output.Add(b.ToString("X2"))
        Next
        Return String.Join(Seperator, Output.ToArray)
    End Function

    Public Function HexDump(ByVal Buffer As Byte(), ByVal Offset As Integer, ByVal Length As Integer, Optional ByVal Seperator As String = " ") As String
        Dim Output As New List(Of String)
        ' Dumps only the bytes at Offset..Offset+Length-1. The range must lie inside Buffer, and a
        ' Length of 0 gives an empty string.
        For p = Offset To Offset + (Length - 1)
            Output.Add(Buffer(p).ToString("X2"))
        Next
        Return String.Join(Seperator, Output.ToArray)
    End Function

    Public Function HexDump2(ByVal Buffer As Byte(), ByVal Offset As Integer, ByVal Length As Integer, Optional ByVal Width As Integer = 16, Optional ByVal Seperator As String = " ") As String
        Dim sb As New StringBuilder
        Dim outList As New List(Of String)
        For i = Offset To Offset + (Length - 1)
            ' CurrentReadOffset counts from 0 within the dumped range, so rows break every Width
            ' bytes from Offset, not from multiples of Width in the buffer.
            Dim CurrentReadOffset As Integer = i - Offset
            Dim CurrentHexDumpRow As Integer = Math.Floor(CurrentReadOffset / Width)
            Dim ColIndex As Integer = CurrentReadOffset Mod Width
            If ColIndex = 0 Then
                ' Each row begins with the absolute buffer index of its first byte, at least 4 hex
                ' digits. With Offset &H10, Length 20 and Width 16, the rows start "0010" and
                ' "0020", and the second row holds 4 bytes.
                sb.Append((i).ToString("X4") & "    ")
                outList.Clear()
            End If
            outList.Add(Buffer(i).ToString("X2"))
            ' A row is written when it fills up or the last byte is reached. A line break goes
            ' only between rows, so the result has no trailing newline.
            If ColIndex = Width - 1 OrElse i = Offset + (Length - 1) Then
                sb.Append(String.Join(Seperator, outList.ToArray))
                If i = Offset + (Length - 1) Then
                    Exit For
                Else
                    sb.AppendLine()
                End If
            End If
        Next
        Return sb.ToString
    End Function

#End Region

#Region "Generics"

    'Sets obj to value if value is lower than obj's current value
    Public Sub SetLowest(ByRef obj As Object, ByVal value As Object)
        ' Late-bound comparison, so obj and value may be of mixed numeric types. obj takes value,
        ' and value's type with it, only when value is smaller.
        If value < obj Then obj = value
    End Sub

    Public Sub SetHighest(ByRef obj As Object, ByVal value As Object)
        If value > obj Then obj = value
    End Sub

    <Extension()> _
    Public Function GetNextValue(ByVal List As Generic.List(Of UInt16), ByVal BaseValue As UInt16) As UInt16
        ' Returns the first element, in list order, that is greater than BaseValue, and enumerates
        ' a copied snapshot of the list. The first match is the smallest such element only if the
        ' list is sorted ascending.
        For Each Value In New Generic.List(Of UInt16)(List.ToArray)
            If Value > BaseValue Then Return Value
        Next
        ' 65535, the largest UInt16, is returned when no element is above BaseValue.
        Return (1 << 16) - 1
    End Function

#End Region

#Region "Interface"
    Function RichMsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        ' Shows the rich-text message box with the given style and title and returns the button
        ' the user picked, in MsgBoxResult form.
        Return frmRichTextMessageBox.ShowRichMsgBox(Prompt, Buttons, Title)
    End Function
#End Region

    ''' <summary>
    ''' Returns true if two files are byte-for-byte identical
    ''' </summary>
    ''' <param name="Path1"></param>
    ''' <param name="Path2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AreFilesIdentical(ByVal Path1 As String, ByVal Path2 As String) As Boolean
        ' Compares lengths first, so files of different sizes return False without being opened.
        ' Files of equal length are then read in parallel 64 KiB blocks.
        If FileLen(Path1) <> FileLen(Path2) Then Return False
        Using fs1 As New IO.FileStream(Path1, IO.FileMode.Open, IO.FileAccess.Read), fs2 As New IO.FileStream(Path2, IO.FileMode.Open, IO.FileAccess.Read)
            'Assume that both files have the same length since FileLen checked
            Dim FileLen1 As Long = fs1.Length
            Dim FileLen2 As Long = fs2.Length
            Dim FilePos1 As Long = 0
            Dim FilePos2 As Long = 0
            Dim LoadBuffer1(65536 - 1) As Byte
            Dim LoadBuffer2(65536 - 1) As Byte
            Try
                While FileLen1 > 0 AndAlso FileLen2 > 0
                    ' Each read asks for at most the bytes that are left, so the final block is
                    ' short. Two empty files skip the loop and count as identical.
                    Dim bytesRead1 As Integer = fs1.Read(LoadBuffer1, 0, Math.Min(65536, FileLen1))
                    Dim bytesRead2 As Integer = fs2.Read(LoadBuffer2, 0, Math.Min(65536, FileLen2))
                    ' Both streams are read with the same request size, so differing counts mean
                    ' one read returned early, and that is raised as an exception. A count of 0
                    ' means the end was reached.
                    If bytesRead1 <> bytesRead2 Then
                        Throw New Exception("AreFilesIdentical(): Different sizes returned.")
                    ElseIf bytesRead1 = 0 Then
                        Exit While
                    End If
                    FilePos1 += bytesRead1
                    FilePos2 += bytesRead2
                    FileLen1 -= bytesRead1
                    FileLen2 -= bytesRead2
                    For i = 0 To bytesRead1 - 1
                        If LoadBuffer1(i) <> LoadBuffer2(i) Then
                            Return False
                        End If
                    Next
                End While
            Finally
                fs1.Close()
                fs2.Close()
            End Try
            'If the program reached this point, the files were found to be identical
            Return True
        End Using
    End Function

    Public Function ControlToScreenIndex(ctl As Control) As Integer
        ' Finds which monitor holds most of the control, then returns its index in
        ' Screen.AllScreens by matching DeviceName; -1 if none matches.
        Dim CurrentScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.FromControl(ctl)
        If CurrentScreen Is Nothing Then Return -1
        For i = 0 To System.Windows.Forms.Screen.AllScreens.Length - 1
            Dim TargetScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.AllScreens(i)
            If TargetScreen.DeviceName = CurrentScreen.DeviceName Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Sub ThreadCleanup()
        ' Entries can be Nothing or threads that were never started; both are removed along with
        ' finished threads.
        If Not ExtraThreads Is Nothing Then
            For Each thread In ExtraThreads.ToArray
                ' A thread that is no longer alive, or not yet started, is removed. The loop runs
                ' over a copy, so removing entries is allowed.
                If thread Is Nothing OrElse Not thread.IsAlive Then
                    ExtraThreads.Remove(thread)
                End If
            Next
        End If
    End Sub

    Public Sub PushDrawSettings(g As Graphics, Settings As DrawSettings)
        ' Only one set of settings can be saved at a time. A second push before a pop throws,
        ' while the current state of g is captured and the new settings are applied.
        If SavedDrawSettings IsNot Nothing Then Throw New Exception("Can't push draw settings until previously saved draw settings have been restored")
        SavedDrawSettings = DrawSettings.FromGraphics(g)
        Settings.ApplyToGraphics(g)
    End Sub

    Public Sub PopDrawSettings(g As Graphics)
        ' Restores onto whichever Graphics is passed in, because the saved state is not tied to
        ' the Graphics it came from. A pop with nothing saved does nothing.
        If SavedDrawSettings IsNot Nothing Then
            SavedDrawSettings.ApplyToGraphics(g)
            SavedDrawSettings = Nothing
        End If
    End Sub

    Public Function GetModKeyState() As ModKeyStates
        ' Shift Alt Ctrl
        ' 000	0x0	No modifier keys held down.
        ' 001	0x1	Ctrl key held down.
        ' 010	0x2	Shift key held down.
        ' 011	0x3	Ctrl and Shift keys held down.
        ' 100	0x4	Alt key held down.
        ' 101	0x5	Ctrl and Alt keys held down.
        ' 110	0x6	Shift and Alt keys held down.
        ' 111	0x7	Ctrl, Shift, and Alt keys held down.
        Dim bits As Integer = 0
        If Keyboard.CtrlKeyDown Then bits = bits Or 1
        If Keyboard.ShiftKeyDown Then bits = bits Or 2
        If Keyboard.AltKeyDown Then bits = bits Or 4
        ' Each modifier sets its own bit, so bits is always 0 to 7 and the Case Else is never
        ' reached.
        Select Case bits
            Case 0 : Return ModKeyStates.None
            Case 1 : Return ModKeyStates.Ctrl
            Case 2 : Return ModKeyStates.Shift
            Case 3 : Return ModKeyStates.CtrlShift
            Case 4 : Return ModKeyStates.Alt
            Case 5 : Return ModKeyStates.CtrlAlt
            Case 6 : Return ModKeyStates.ShiftAlt
            Case 7 : Return ModKeyStates.CtrlShiftAlt
            Case Else : Return ModKeyStates.Invalid
        End Select
    End Function

    ''' <summary>Compares the Target with the Value and returns True if they differ</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Diff(Target As Object, Value As Object) As Boolean
        ' Xor is True when exactly one side is Nothing. Otherwise Value.Equals decides, so boxed
        ' values of different types differ: Diff(1, 1L) is True because a Long never equals an
        ' Integer.
        If Target Is Nothing Xor Value Is Nothing Then
            'One is null but the other is not, so they are different
            Return True
        ElseIf Target Is Nothing And Value Is Nothing Then
            'Both are null, so they are the same
            Return False
        ElseIf Value.Equals(Target) Then
            ' Equals is called on Value, so a type with its own Equals override decides equality
            ' here even when Target is of another type.
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>Sets Target to Value and returns True if the value changed</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetWithDiff(ByRef Target As Object, Value As Object) As Boolean
        ' Only when Diff reports a change is Target replaced, through ByRef, and True returned.
        ' Callers can use the result to skip redundant work such as repainting.
        If Diff(Target, Value) Then
            'Actual values differ, need to update
            Target = Value
            Return True
        Else
            Return False
        End If
    End Function

    <DebuggerStepThrough()> _
    Public Sub TraceLine()
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TraceLine(ByVal Text As String)
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TraceIndent()
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TraceUnindent()
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TraceMethodStart(ByVal FunctionName As String)
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TraceMethodEnd()
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TraceLine2()
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TraceLine2(ByVal Text As String)
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TraceIndent2()
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TraceUnindent2()
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TraceMethodStart2(ByVal FunctionName As String)
    End Sub

    <DebuggerStepThrough()> _
    Public Sub TraceMethodEnd2()
    End Sub

    Public Sub StartPerfTimer(ByVal Name As String)
    End Sub

    Public Sub StartPerfTimer()
    End Sub

    Public Sub StopPerfTimer()
    End Sub

    Public Sub CatWriteLine(ByVal Text As String, ByVal Category As TraceCategories)
        If TraceCategorySwitches(Category) Then
        End If
    End Sub

    Public Sub CatWrite(ByVal Text As String, ByVal Category As TraceCategories)
        If TraceCategorySwitches(Category) Then
        End If
    End Sub

    Public Sub DOCL(ByVal Text As String, Category As TraceCategories)
        CatWriteLine(Text, Category)
    End Sub

    Public Sub DOC(ByVal Text As String, Category As TraceCategories)
        CatWrite(Text, Category)
    End Sub

    ''' <summary>
    ''' Fills the main form's four status labels from the arguments in order. Labels without a
    ''' matching argument are cleared, and arguments after the fourth are ignored. For example,
    ''' StatusBar("Loading") sets label 1 and empties labels 2 to 4.
    ''' </summary>
    Public Sub StatusBar(ParamArray Text As String())

        'Ignore the call if the main SMME window is not open to display the status text
        If MainSmmeForm Is Nothing Then Exit Sub

        ' Text(0) goes to label 1, and calling with no arguments clears it.
        If Text.Length >= 1 Then
            MainSmmeForm.lblStatus1.Text = Text(0)
        Else
            MainSmmeForm.lblStatus1.Text = ""
        End If

        If Text.Length >= 2 Then
            MainSmmeForm.lblStatus2.Text = Text(1)
        Else
            MainSmmeForm.lblStatus2.Text = ""
        End If

        If Text.Length >= 3 Then
            MainSmmeForm.lblStatus3.Text = Text(2)
        Else
            MainSmmeForm.lblStatus3.Text = ""
        End If

        If Text.Length >= 4 Then
            MainSmmeForm.lblStatus4.Text = Text(3)
        Else
            MainSmmeForm.lblStatus4.Text = ""
        End If

    End Sub

#End Region

End Module
