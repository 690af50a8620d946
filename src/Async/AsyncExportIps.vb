' Builds an IPS patch file from a project's export deltas as a background worker task. StartWork
' asks the project for its deltas and passes the worker's status callbacks through. It then adds
' each delta to a new IpsFile as either a plain data record or a run-length record. Finally it
' saves the file to the given path and only then exposes it through IpsFile.
Imports SMME.NSPC
Imports SMME.Project.Project
Imports SMME.Formats

Namespace Async
Public Class AsyncExportIps
    Inherits AsyncWorker


#Region "Properties"

    Private Property IpsPath() As String
    Private Property Options() As ExportOptions
    Private Property ProjectObject() As Project.Project
    Public Property IpsFile() As IpsFile

    ''' <summary>
    ''' Progress is not tracked, so this always reports 0.
    ''' </summary>
    Public Overrides ReadOnly Property PercentComplete() As Double
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property TaskName() As String
        Get
            Return "Export IPS"
        End Get
    End Property

#End Region

#Region "Constructors"
    Public Sub New(ByVal IpsPath As String, ByVal ProjectObject As Project.Project)
        Me.New(IpsPath, ProjectObject, ExportOptions.FromConfig)
    End Sub
    Public Sub New(ByVal IpsPath As String, ByVal ProjectObject As Project.Project, ByVal Options As ExportOptions)
        Me.IpsPath = IpsPath
        Me.Options = Options
        Me.ProjectObject = ProjectObject
    End Sub
#End Region

#Region "Methods"

    Protected Overrides Sub StartWork()
        'Gather Deltas
        Dim ExportDeltas() As NspcExport.Delta = ProjectObject.ToExportDeltas(Options, _
            StatusCallback, SubStatusCallback)
        ' A Nothing result from the project means delta generation failed, so the task stops
        ' before any file is written.
        If ExportDeltas Is Nothing Then
            Throw New Exceptions.WorkFailedException("Failed to create deltas for export")
        End If

        Status("Writing output IPS file")
        Dim NewIpsFile As New IpsFile
        For Each Delta As NspcExport.Delta In ExportDeltas
            ' Delta types other than Data and RLE match no case and are left out of the patch.
            Select Case Delta.DeltaType
                Case NspcExport.Delta.DeltaTypes.Data
                    NewIpsFile.AddData(Delta.Offset, Delta.Bytes)
                Case NspcExport.Delta.DeltaTypes.RLE
                    ' An RLE delta carries its fill byte and run length on the RleDelta subtype,
                    ' which is why the cast is needed.
                    Dim D As NspcExport.RleDelta = DirectCast(Delta, NspcExport.RleDelta)
                    NewIpsFile.AddRLE(D.Offset, D.RleByte, D.RleLength)
            End Select
        Next
        NewIpsFile.Save(IpsPath)
        ' This is assigned after Save, so IpsFile stays unset if saving throws.
        IpsFile = NewIpsFile

        Status("Done.")
    End Sub

#End Region

End Class
End Namespace
