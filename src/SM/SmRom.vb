' Specializes SnesRom for this program's ROMs without adding members, so opening, headered-file
' rejection and hashing all happen in the base class.
Imports SMME.Snes
Imports SMME.Exceptions
Imports SMME.Globals
Imports System.Diagnostics

Namespace SM
<DebuggerDisplay("Hash:{HashString}")> _
Public Class SmRom
    Inherits SnesRom

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal Path As String)
        MyBase.New(Path)
    End Sub
    ''' <param name="Path"></param>
    ''' <param name="ReadHash"></param>
    Public Sub New(ByVal Path As String, ByVal ReadHash As Boolean)
        ' With ReadHash set, the base computes an MD5 of the whole file before creating the
        ' reader.
        MyBase.New(Path, ReadHash)
    End Sub
    <Obsolete("unused")> _
    Public Sub New(ByVal Rom As SnesRom)
        With Rom
            Me.Stream = .Stream
            Me.Reader = .Reader
            Hash = .Hash
        End With
    End Sub

End Class
End Namespace
