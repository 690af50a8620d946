Imports System.Runtime.InteropServices

Namespace Common
    ''' <summary>
    ''' The public face of NativeMethods.
    ''' </summary>
    Public Class Win32
        ''' <summary>
        ''' Standard Win32 scroll messages. SB_THUMBPOSITION is the scroll code that carries an
        ''' absolute position in the high word of wParam.
        ''' </summary>
        Private Const WM_HSCROLL As UInteger = &H114
        Private Const WM_VSCROLL As UInteger = &H115
        Private Const SB_THUMBPOSITION As UInteger = 4

        <DllImport("user32.dll", EntryPoint:="GetScrollPos")>
        Private Shared Function GetScrollPos_Imp(ByVal hWnd As IntPtr, ByVal nBar As Integer) As Integer
        End Function

        ''' <summary>X is the horizontal scroll bar's position, Y the vertical one's.</summary>
        Public Shared Function GetScrollPos(ByVal hWnd As IntPtr) As Point
            ' The nBar value 0 selects the horizontal bar and 1 the vertical one.
            Return New Point(GetScrollPos_Imp(hWnd, 0), GetScrollPos_Imp(hWnd, 1))
        End Function

        ''' <summary>
        ''' Moves the bars by sending scroll messages rather than setting the bars directly, so the
        ''' window handles them as ordinary scroll input.
        ''' </summary>
        Public Shared Sub SetScrollPos(ByVal hWnd As IntPtr, ByVal Position As Point)
            ' The low word holds the scroll code and the high word holds the position. Example:
            ' X=300 gives &H012C0004. Passing 0 for lParam targets the window's own standard
            ' scroll bar.
            NativeMethods.SendMessage_Imp(hWnd, WM_HSCROLL, SB_THUMBPOSITION Or (CUInt(Position.X) << 16), 0)
            NativeMethods.SendMessage_Imp(hWnd, WM_VSCROLL, SB_THUMBPOSITION Or (CUInt(Position.Y) << 16), 0)
        End Sub

        Public Shared Sub SwitchToThisWindow(ByVal hWnd As IntPtr, ByVal AltTab As Boolean)
            ' AltTab is passed through unchanged.
            NativeMethods.SwitchToThisWindow_Imp(hWnd, AltTab)
        End Sub
    End Class
End Namespace
