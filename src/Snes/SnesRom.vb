Imports SMME.Exceptions
Imports SMME.Globals
Imports System.Diagnostics


Namespace Snes

<DebuggerDisplay("Hash:{HashString}")> _
Public Class SnesRom
    Implements IDisposable

    Protected _SavedOffset As Integer = 0
    ''' <summary>
    ''' _SavedOffset holds a single position; the stack allows nested saves but is created only by
    ''' the path constructors.
    ''' </summary>
    Protected _PositionStack As Stack(Of Integer)


#Region "Properties"


    Private _Path As String
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal value As String)
            _Path = value
            ' Setting a path to an image with a 512-byte extra header throws
            ' HeaderedRomNotSupportedException.
            AssertNotHeadered()
        End Set
    End Property

    Private _Stream As IO.Stream
    Public Property Stream() As IO.Stream
        Get
            ' Reading this property opens the file when it is closed; IsOpened checks the fields
            ' directly so it doesn't trigger this.
            If _Stream Is Nothing Then Open()
            Return _Stream
        End Get
        Set(ByVal value As IO.Stream)
            _Stream = value
        End Set
    End Property

    Private _Reader As IO.BinaryReader
    Public Property Reader() As IO.BinaryReader
        Get
            If _Reader Is Nothing Then Open()
            Return _Reader
        End Get
        Set(ByVal value As IO.BinaryReader)
            _Reader = value
        End Set
    End Property

    Public ReadOnly Property IsOpened() As Boolean
        Get
            If _Stream Is Nothing OrElse _Reader Is Nothing Then Return False
            Return True
        End Get
    End Property

    Private _Hash As Byte() = Nothing
    Public Property Hash() As Byte()
        Get
            Return _Hash
        End Get
        Set(ByVal value As Byte())
            _Hash = value
        End Set
    End Property

    Public ReadOnly Property HashString() As String
        Get
            If Hash Is Nothing Then Return "Nothing"
            ' Two hex characters per byte, so a 16-byte MD5 gives a 32-character string.
            Dim k(0 To Hash.Length * 2 - 1) As Char
            For i As Integer = 0 To Hash.Length - 1
                Dim s As String = Hash(i).ToString("X2")
                k(i * 2) = s(0)
                k(i * 2 + 1) = s(1)
            Next
            Return New String(k)
        End Get
    End Property

    Private _IsHeadered As Boolean?
    Public ReadOnly Property IsHeadered As Boolean
        Get
            If _IsHeadered Is Nothing Then
                ' A missing file reports False without caching, so the check runs again on the
                ' next read.
                If Not IO.File.Exists(Path) Then Return False
                Dim length As Integer
                If IsOpened Then
                    length = CInt(_Stream.Length)
                Else
                    Dim fi = New IO.FileInfo(Path)
                    length = CInt(fi.Length)
                End If
                ' A header adds 512 bytes to a size that is otherwise a multiple of 1024;
                ' 3,146,240 bytes leaves 512 and counts as headered. The result is cached.
                _IsHeadered = (length Mod 1024 = 512)
            End If
            Return _IsHeadered
        End Get
    End Property


#End Region


#Region "Methods"


    Protected Sub New()
        ' currently designed to be inherited by the Sm Rom class
    End Sub


    Sub New(ByVal Path As String)
        Me.New(Path, False)
    End Sub

    Sub New(Path As String, ReadHash As Boolean)

        ' Path is set first so a headered image throws before any file is opened; that exception
        ' is outside the Try and reaches the caller.
        Me.Path = Path
        Try
            Me.Stream = New IO.FileStream(Path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            If ReadHash Then
                GetHash(Stream)
            End If
            Me.Reader = New IO.BinaryReader(Me.Stream)
            _PositionStack = New Stack(Of Integer)
        Catch ex As Exception
            ' A failure while opening or hashing closes what was opened and is passed on to the
            ' caller.
            Close()
            Throw
        End Try

    End Sub

    Public Sub Close()

        Try
            If Reader IsNot Nothing Then
                Reader.Close()
            ElseIf Stream IsNot Nothing Then
                Stream.Close()
            End If
        Catch ex As Exception
        End Try
        Reader = Nothing
        Stream = Nothing

    End Sub

    ''' <summary>
    ''' Opens the file resources for the given Path so the .Stream and .Reader objects
    ''' will be available for any operation that requires them
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Open()

        If _Stream Is Nothing Then _Stream = New IO.FileStream(Path, IO.FileMode.Open, IO.FileAccess.Read)
        If _Reader Is Nothing Then _Reader = New IO.BinaryReader(_Stream)

    End Sub


    ''' <summary>
    ''' returns a byte array representing the given offset with the given length; it opens
    ''' the file resources if they are closed
    ''' </summary>
    ''' <param name="Offset"></param>
    ''' <param name="Length"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBytes(Offset As Long, Length As Long) As Byte()

        ' Moves the stream position; callers that need the old position should push it first.
        Stream.Seek(Offset, IO.SeekOrigin.Begin)
        Return Reader.ReadBytes(CInt(Length))

    End Function

    Public Sub SaveOffset()
        ' Only one saved slot, so a second SaveOffset overwrites the first; use PushOffset to
        ' nest.
        _SavedOffset = CInt(Stream.Position)
    End Sub

    Public Sub RestoreOffset()
        Stream.Seek(_SavedOffset, IO.SeekOrigin.Begin)
    End Sub

    Public Sub PushOffset()
        _PositionStack.Push(CInt(Stream.Position))
    End Sub

    Public Sub PopOffset()
        ' Popping an empty stack throws, so each PopOffset needs a matching PushOffset.
        Stream.Seek(_PositionStack.Pop, IO.SeekOrigin.Begin)
    End Sub

    ''' <summary>
    ''' gets the md5 hash of a known stream; the position of the stream afterwards is
    ''' not affected; the entire stream is checked it is expected that this function
    ''' be used against the rom stream at load time which is just header data and
    ''' pre-defined data; the rom object position is not reset
    ''' </summary>
    ''' <param name="Stream"></param>
    ''' <remarks></remarks>
    Private Sub GetHash(Stream As IO.Stream)

        Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create
            PushPosition(Stream)
            ' Hashes the whole stream, not a region of it.
            Me.Hash = md5.ComputeHash(Stream)
            PopPosition(Stream)
        End Using

    End Sub

    Private Sub AssertNotHeadered()

        If IsHeadered Then
            Throw New HeaderedRomNotSupportedException
        End If

    End Sub

    ''' <summary>
    ''' Converts a stndard lorom offset value to a stndard lorom full address; ie, a value
    ''' starting at &H8000 for every section. Namely, if binary data for the 65816 resides
    ''' in the rom then the offset may may be converted to an address representing how the
    ''' cpu will interpret it
    ''' </summary>
    ''' <param name="Offset"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OffsetToLoROM(Offset As UInteger) As UInteger

        ' LoROM maps 128 banks of 32 KB, so offsets at or above 4 MB have no address.
        If Offset >= &H400000 Then
            Throw New ArgumentException("Not a valid LoROM offset")
        End If

        ' Example: offset &H12345 is bank 2, &H2345 into it, giving address &H82A345.
        Dim bank As Integer = CInt(Math.Floor(Offset / &H8000))
        Dim rom_offset As Integer = CInt(Offset Mod &H8000)

        Dim LoByte, HiByte As Integer
        HiByte = &H80 + bank
        LoByte = &H8000 + rom_offset

        Return CUInt((HiByte << 16) + LoByte)

    End Function

    ''' <summary>
    ''' Converts a LoROM Address to an offset, input value must be an address
    ''' </summary>
    ''' <param name="LoROM">LoRom Address</param>
    ''' <returns>Offset</returns>
    ''' <remarks></remarks>
    Public Shared Function LoROMToOffset(LoROM As UInteger) As UInteger

        ' Addresses below bank $80, or in the lower half of a bank, return 0, the same value as
        ' the first byte of the rom.
        Const offset As Integer = &H8000

        'Bank is the number minus &H80
        'Rom offset minus &H8000
        'Mulptiply bank by &H8000
        'Add the roms offset to the bank result
        If LoROM < &H808000 Or LoROM > &HFFFFFF Or (LoROM And &HFFFF&) < &H8000 Then Return 0

        Dim bank As Integer = CInt((LoROM And &HFF0000&) >> 16)
        Dim rom_offset As Integer = CInt(LoROM And &HFFFF&)

        ' Example: &H82A345 gives 2 * &H8000 + &H2345 = &H12345, the inverse of OffsetToLoROM.
        Return CUInt((bank - &H80) * offset + (rom_offset - offset))

    End Function

    ''' <summary>
    ''' Gets Project64 Debugger String for the address
    ''' </summary>
    ''' <param name="LoROM">LoROM Address</param>
    ''' <returns>Project64 Debugger String</returns>
    ''' <remarks></remarks>
    Public Shared Function LoROMToPJString(LoROM As UInteger) As String
        ' Example: &H8F8000 formats as $8F:8000.
        Dim bank As Byte = CByte((LoROM And &HFF0000) >> 16 And &HFF)
        Dim offset As UShort = CUShort(LoROM And &HFFFF)
        Return String.Format("${0:X2}:{1:X4}", bank, offset)
    End Function

    ''' <summary>
    ''' Returns a string that represents the address for the offset of a given LoROM address
    ''' </summary>
    ''' <param name="LoROM">LoROM address</param>
    ''' <param name="Offset">Value to add to the address</param>
    ''' <returns>New Address after offset is added</returns>
    ''' <remarks></remarks>
    Public Shared Function LoROMToPJString(LoROM As UInteger, Offset As UInteger) As String
        ' Offset is added as a file offset so the result crosses bank boundaries; $80:FFFF plus 1
        ' gives $81:8000.
        Return LoROMToPJString(OffsetToLoROM(LoROMToOffset(LoROM) + Offset))
    End Function

#End Region

#Region "IDisposable Members"

    'Code inserted for DisposablePattern template

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Calls after the first do nothing.
        If Not disposedValue Then
            If disposing Then
                ' The reader is disposed before the stream under it.
                TryDispose(_Reader)
                TryDispose(_Stream)
            End If

            Hash = Nothing
            If _PositionStack IsNot Nothing Then _PositionStack.Clear()
            _PositionStack = Nothing

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable
    ' pattern.  Do not change this code.  Put cleanup code in
    ' Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class

End Namespace
