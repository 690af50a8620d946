' Declares Win32 entry points from Kernel32 and user32 as Friend shared members, so code in this
' assembly can read the high-resolution performance counter and its frequency, send a window
' message, switch to a window, and load or destroy a cursor from a file.
Imports System.Runtime.InteropServices

Namespace Common
Public Class NativeMethods

    <DllImportAttribute("Kernel32.dll", EntryPoint:="QueryPerformanceCounter")> _
    Friend Shared Function QueryPerformanceCounter_Imp(ByRef perfcount As Long) As Boolean
    End Function

    <DllImportAttribute("Kernel32.dll", EntryPoint:="QueryPerformanceFrequency")> _
    Friend Shared Function QueryPerformanceFrequency_Imp(ByRef freq As Long) As Boolean
    End Function

    ''' <summary>
    ''' Declared as a Sub, so the result SendMessageA returns is dropped.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessageA")> _
    Friend Shared Sub SendMessage_Imp(ByVal hWnd As IntPtr, ByVal msg As UInteger, ByVal wParam As UInteger, ByVal lParam As UInteger)
    End Sub

    <DllImport("user32.dll", EntryPoint:="SwitchToThisWindow")> _
    Friend Shared Sub SwitchToThisWindow_Imp(ByVal hWnd As IntPtr, ByVal fAltTab As Boolean)
    End Sub

    ''' <summary>
    ''' Ansi marshals the path as a single-byte string to match the LoadCursorFromFileA alias.
    ''' </summary>
    Friend Declare Ansi Function LoadCursorFromFile Lib "user32.dll" Alias "LoadCursorFromFileA" ( _
            ByVal str As String) As IntPtr

    Friend Declare Ansi Function DestroyCursor Lib "user32.dll" ( _
            ByVal handle As IntPtr) As Boolean

End Class
End Namespace
