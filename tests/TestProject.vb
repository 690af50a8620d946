' Forms from test classes running side by side crash Mono's font code, so the tests run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A project built by Project.NewProject from the synthetic ROM (behind the base-ROM check, which
''' refuses that ROM). Each call builds a fresh one; RomPath is the ROM file it came from.
''' </summary>
Public Module TestProject
    Private _RomPath As String

    Public ReadOnly Property RomPath As String
        Get
            If _RomPath Is Nothing Then
                _RomPath = IO.Path.Combine(IO.Path.GetTempPath(), "smme-test-" & Process.GetCurrentProcess().Id & ".smc")
                TestRom.WriteTo(_RomPath)
            End If
            Return _RomPath
        End Get
    End Property

    Public Function Build() As SMME.Project.Project
        Return SMME.Project.Project.NewProject(RomPath)
    End Function
End Module
