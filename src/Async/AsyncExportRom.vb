' Produces a patched ROM by copying the project's base ROM to the output path and then overwriting
' parts of the copy with the project's export deltas. StartWork gathers the deltas through the
' worker's status callbacks. If no deltas come back, it fails before touching the disk; otherwise
' it writes each delta's bytes at that delta's offset.
Imports SMME.NSPC
Imports SMME.Project.Project
Imports System.IO
Imports SMME.NSPC.NspcExport

Namespace Async
Public Class AsyncExportRom
    Inherits AsyncWorker


#Region "Properties"

    Private Property RomPath() As String
    Private Property Options() As ExportOptions
    Private Property ProjectObject() As Project.Project

    Public Overrides ReadOnly Property PercentComplete() As Double
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property TaskName() As String
        Get
            Return "Export ROM"
        End Get
    End Property

#End Region

#Region "Constructors"
    Public Sub New(ByVal RomPath As String, ByVal ProjectObject As Project.Project)
        ' Falls back to export options read from configuration.
        Me.New(RomPath, ProjectObject, ExportOptions.FromConfig)
    End Sub
    Public Sub New(ByVal RomPath As String, ByVal ProjectObject As Project.Project, ByVal Options As ExportOptions)
        Me.RomPath = RomPath
        Me.Options = Options
        Me.ProjectObject = ProjectObject
    End Sub
#End Region

#Region "Methods"

    Protected Overrides Sub StartWork()

        'Gather Deltas
        Dim ExportDeltas() As NspcExport.Delta = ProjectObject.ToExportDeltas(Options, _
            StatusCallback, SubStatusCallback)
        If ExportDeltas Is Nothing Then
            Throw New Exceptions.WorkFailedException("Failed to create deltas for export")
        End If

        'Copy ROM
        Status("Writing output ROM file")
        ' Overwrite is enabled, so an existing file at RomPath is replaced. The copy must come
        ' first because the stream below opens with FileMode.Open, which requires the file to
        ' already exist.
        File.Copy(ProjectObject.BaseRomPath, RomPath, True)

        'Write deltas
        Using F As New FileStream(RomPath, FileMode.Open, FileAccess.ReadWrite)
            ' Deltas are written in array order, so where two overlap, the later delta's bytes
            ' win.
            For Each Delta As Delta In ExportDeltas
                F.Position = Delta.Offset
                ' CInt throws an OverflowException if Length is outside the Int32 range.
                F.Write(Delta.Bytes, 0, CInt(Delta.Length))
            Next
            F.Close()
        End Using

        Status("Done.")
    End Sub

#End Region

End Class
End Namespace
