' Wraps a mouse cursor loaded through the native cursor loader, from a file path or from raw bytes
' staged in a temporary file. It falls back to the managed Cursor constructor when the native
' library or entry point is unavailable, and the narrowing conversion hands out the wrapped
' Cursor.
Imports SMME.Common

Namespace Controls
    Public Class AdvCursor

        Private Property Handle As IntPtr
        Private Property Cursor As Cursor
        Private Property IsManaged As Boolean

        Public Sub New(ByVal Path As String)
            MyNew(Path)
            Me.IsManaged = False
        End Sub

        Public Sub New(ByVal Data() As Byte)
            Dim FileName As String = IO.Path.GetTempFileName
            ' The bytes go to disk because both loaders read from a path; the temporary file is
            ' deleted once the cursor is built.
            IO.File.WriteAllBytes(FileName, Data)
            MyNew(FileName)
            IO.File.Delete(FileName)
            Me.IsManaged = False
        End Sub

        Private Sub MyNew(ByVal Path As String)
            Try
                Me.Handle = SMME.Common.NativeMethods.LoadCursorFromFile(Path)
                Me.Cursor = New Cursor(Me.Handle)
            Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                ' Without user32 (e.g. under Mono) the managed loader reads the same file.
                Me.Cursor = New Cursor(Path)
            End Try
        End Sub

        Public Sub TestFinalize()
            Me.Finalize()
        End Sub

        Public Overloads Shared Narrowing Operator CType(ByVal Cursor As AdvCursor) As Cursor
            Return Cursor.Cursor
        End Operator

    End Class
End Namespace
