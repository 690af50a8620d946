' Holds a file as four raw byte sections in a fixed order: a 256-byte header, 64 KiB of RAM, 256
' DSP bytes and whatever follows. Load fills the sections in that order and Save writes them back
' in the same order, so loading and then saving without changes reproduces the file.
Imports System.IO

Namespace Formats
Public Class SpcFile
    Public Const HeaderSize As Integer = &H100
    Public Const RamSize As Integer = &H10000
    Public Const DspSize As Integer = &H100

    ''' <summary>
    ''' The arrays start at their full sizes, so a new instance that was never loaded still saves a
    ''' file of the full fixed length.
    ''' </summary>
    Public Property HeaderBytes As Byte() = New Byte(HeaderSize - 1) {}
    Public Property RamBytes As Byte() = New Byte(RamSize - 1) {}
    Public Property DspBytes As Byte() = New Byte(DspSize - 1) {}
    Public Property RestBytes As Byte() = New Byte() {}

    Public Sub New()
    End Sub
    Public Sub New(Path As String)
        Me.New()
        Load(Path)
    End Sub

    Public Sub Load(Path As String)
        Dim fs As New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.Read)
        Dim br As New BinaryReader(fs)

        ' ReadBytes returns fewer bytes at the end of the stream, so a short file leaves shorter
        ' sections instead of failing.
        HeaderBytes = br.ReadBytes(HeaderSize)
        RamBytes = br.ReadBytes(RamSize)
        DspBytes = br.ReadBytes(DspSize)
        ' Whatever lies past the three fixed sections is kept in RestBytes, so that Save writes it
        ' back unchanged.
        Dim restLength As Integer = CInt(fs.Length - fs.Position)
        If restLength = 0 Then
            RestBytes = New Byte() {}
        Else
            RestBytes = br.ReadBytes(restLength)
        End If

        br.Close()
    End Sub

    Public Sub Save(Path As String)
        Dim fs As New FileStream(Path, FileMode.Create, FileAccess.Write, FileShare.None)
        Dim bw As New BinaryWriter(fs)

        bw.Write(HeaderBytes)
        bw.Write(RamBytes)
        bw.Write(DspBytes)
        If RestBytes.Length > 0 Then bw.Write(RestBytes)

        bw.Close()
    End Sub
End Class
End Namespace
