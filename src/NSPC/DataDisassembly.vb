' Disassembles a whole NSPC data set by wrapping each of its blocks in a BlockDisassembly and
' joining their text one line per block. Blocks stays Nothing until Disassemble runs, and ToString
' runs it first if it has not run yet.
Namespace NSPC
Public Class DataDisassembly
    Private _Data As NspcData
    Property Data As NspcData
        Get
            Return _Data
        End Get
        Set(value As NspcData)
            _Data = value
        End Set
    End Property

    Private _Blocks As List(Of BlockDisassembly)
    Property Blocks As List(Of BlockDisassembly)
        Get
            Return _Blocks
        End Get
        Set(value As List(Of BlockDisassembly))
            _Blocks = value
        End Set
    End Property

    Private _IsDisassembled As Boolean = False
    Property IsDisassembled As Boolean
        Get
            Return _IsDisassembled
        End Get
        Set(value As Boolean)
            _IsDisassembled = value
        End Set
    End Property

    Public Sub New(Data As NspcData)
        Me.Data = Data
    End Sub

    Public Sub Disassemble()
        ' Each call builds a new list, so running it again replaces the earlier wrappers instead
        ' of adding to them.
        Blocks = New List(Of BlockDisassembly)

        For Each Block As NspcBlock In Data.Blocks
            Blocks.Add(New BlockDisassembly(Block))
        Next

        ' Every wrapper is built before any is disassembled, so a block with no ROM or SPC address
        ' throws before any disassembly starts.
        For Each Block As BlockDisassembly In Blocks
            Block.Disassemble()
        Next

        IsDisassembled = True
    End Sub

    Public Overrides Function ToString() As String
        If Not IsDisassembled Then Disassemble()

        Dim sb As New Text.StringBuilder

        For Each Block As BlockDisassembly In Blocks
            sb.AppendLine(Block.ToString())
        Next

        Return sb.ToString()
    End Function
End Class
End Namespace
